Imports System.IO

Namespace CydaLor
''' <summary>
''' The install path is held in a Shared field. Until one instance has been constructed it is
''' Nothing, and Path.Combine in Paths throws ArgumentNullException.
''' </summary>
Public Class PinballX

    Private Shared PinballX_Install_Path As String = Nothing

    Public Sub New()

        ' Set Installation path when constructor is called the first time

        PinballX_Install_Path = Application.StartupPath
        IsInstalled = True

    End Sub

    Private Shared IsInstalled As Boolean = False

    Public Class Paths

        '##### PROPERTY - Returns the Installation/Application folder path

        Public Shared ReadOnly Property PinballX_Path() As String
            Get
                Return PinballX_Install_Path
            End Get
        End Property

        '##### PROPERTY - Returns the path to the plugins folder

        Public Shared ReadOnly Property Plugin_Path() As String
            Get
                Return Path.Combine(PinballX_Install_Path, "Plugins")
            End Get
        End Property

        '##### PROPERTY - Returns the path to the PinballX.ini file

        Public Shared ReadOnly Property INI_File_Path() As String
            Get
                Return Path.Combine(PinballX_Install_Path, "Config\PinballX.ini")
            End Get
        End Property

    End Class

    Public Class Systems

        Public Sub New()

        End Sub

        ' ##### FUNCTION - Builds and returns a ComboBox of all the Systems setup in PinballX

        Public Function Build_Systems_ComboBox(Optional ByVal Add_Interface As Boolean = True) As ComboBox

            Dim ini As IniFile
            Dim Val As String
            Dim Sys_ComboBox As ComboBox

            Sys_ComboBox = New ComboBox
            If Add_Interface = True Then Sys_ComboBox.Items.Add("PinballX Interface")

            Sys_ComboBox.Items.Add("Visual Pinball")
            Sys_ComboBox.Items.Add("Future Pinball")
            ini = New IniFile
            ini.Load(PinballX.Paths.INI_File_Path, False)
            ' Reads sections System_1 through System_255. Empty names are skipped, so gaps in the
            ' numbering are harmless.
            For s As Integer = 1 To 255
                Val = ini.GetKeyValue("System_" & s.ToString, "Name")
                If Val <> String.Empty Then Sys_ComboBox.Items.Add(Val)
            Next
            ' Sorting also reorders the fixed entries added above, so "PinballX Interface" does
            ' not stay first.
            Sys_ComboBox.Sorted = True

            Return Sys_ComboBox

        End Function

    End Class


End Class
End Namespace
