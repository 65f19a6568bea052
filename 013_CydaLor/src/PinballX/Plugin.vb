Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms

Namespace PinballX
Public Class Plugin

#Region "Inititalization"

    Private disposed As Boolean = False
    Private log As New CydaLor.Logger
    Private xml As New CydaLor.XML
    Private xpadder As New CydaLor.Xpadder

    Public Sub a()
    End Sub

    ' This is called once when PinballX launches to initialize the plugin
    Public Function Initialize(ByVal InfoPtr As IntPtr) As Boolean
        ' Cast it to the top plugin data structure
        Dim ThisPlugInInfo As PlugInInfo_1 = CType(Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1)), PlugInInfo_1)

        ' This must run before the profile check below, because it sets the settings paths,
        ' creates the log folder and loads settings.xml that Check_For_System reads.
        Initialize_Plugin()

        If xml.Check_For_System("PinballX Interface") Then
            log.Log_Data("Found profiles for PinballX Interface! Loading...")

            ' Launch the Xpadder profiles for the current system
            xpadder.Launch("PinballX Interface")
        Else
            xpadder.Close()

            log.Log_Data("No profiles found for PinballX Interface! Closing!")
        End If

        Return True
    End Function

    ' This is only an optional method - if you don't want to provide
    ' configuration support, just remove the method and this will not
    ' be seen in PinballX.
    Public Sub Configure()
        ' show a dialog or form here for configuration
        Dim config As New Config
        config.ShowDialog()
    End Sub



    ' This event fires when PinballX exits
    Public Sub Event_App_Exit()
        ' The mapper is closed on front-end exit whichever system's profiles were loaded.
        xpadder.Close()
    End Sub


    ' This fires when the user selects a game in the UI
    ' but before launch
    Public Sub Event_GameSelect(ByVal InfoPtr As IntPtr)
        ' Cast it
        Dim ThisPlugInInfo As PlugInInfo_1 = CType(Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1)), PlugInInfo_1)

    End Sub

    ' This event fires before the game is launched
    Public Function Event_GameRun(ByVal InfoPtr As IntPtr) As Boolean
        ' Cast it
        Dim ThisPlugInInfo As PlugInInfo_1 = CType(Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1)), PlugInInfo_1)

        ' Profiles are chosen by the launched game's system name. When that system has none, the
        ' mapper is closed so the previous system's profiles do not stay active during the game.
        If xml.Check_For_System(ThisPlugInInfo.SystemName) Then
            log.Log_Data("Found profiles for " & ThisPlugInInfo.SystemName & "! Loading...")

            ' Launch the Xpadder profiles for the current system
            xpadder.Launch(ThisPlugInInfo.SystemName)
        Else
            log.Log_Data("No profiles found for " & ThisPlugInInfo.SystemName & "! Closing!")

            xpadder.Close()
        End If

        Return True
    End Function


    ' This function is called with all input events happening in PinballX.
    ' All Keys are passed as an array of booleans. True is keydown, false is keyup
    Public Function Event_Input(ByVal Input_Keys() As Boolean, ByVal Input_Buttons() As Boolean, ByVal PinballXStatus As Integer) As Boolean

        ' Left shift key
        If Input_Keys(Keys.LShiftKey) Then
        End If

        If Input_Buttons(0) Then
        End If

    End Function

    ' This fires when the user exists a game in the UI
    ' allowing the plugin to modify the input game parameters
    Public Function Event_Parameters(ByVal InfoPtr As IntPtr) As String
        ' Cast it
        Dim ThisPlugInInfo As PlugInInfo_1 = CType(Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1)), PlugInInfo_1)

        ' Return the game parameters, or "" if not changing
        Return ThisPlugInInfo.Parameters
    End Function


    ' This event fires after a game exits
    Public Sub Event_GameExit(ByVal InfoPtr As IntPtr)
        ' Cast it
        Dim ThisPlugInInfo As PlugInInfo_1 = CType(Marshal.PtrToStructure(InfoPtr, GetType(PlugInInfo_1)), PlugInInfo_1)

        ' Unload any tasks done at game run
        If xml.Check_For_System("PinballX Interface") Then
            ' After any game exits, the front-end's own "PinballX Interface" profiles are
            ' restored, or the mapper is closed, the same way as at startup.
            log.Log_Data("Found profiles for PinballX Interface! Loading...")

            ' Launch the Xpadder profiles for the current system
            xpadder.Launch("PinballX Interface")
        Else
            xpadder.Close()

            log.Log_Data("No profiles found for PinballX Interface! Closing!")
        End If
    End Sub


    ' This event fires when the screensaver is starting, stopping, or exiting.
    Public Function Event_ScreenSaver(ByVal Type As Integer) As Boolean

        Select Case Type
            Case 1    ' Screen saver is starting
            Case 2    ' Screen saver is ending
        End Select


        Return True
    End Function


    ' Dispose code to make it happen once per instance
    Public Sub Dispose()
        Dispose(True)
        ' This tells the runtime not to run a finalizer for this instance once it has been
        ' disposed.
        GC.SuppressFinalize(Me)
    End Sub

    ' Cleans up our resources
    Private Sub Dispose(ByVal disposing As Boolean)
        ' The disposed flag makes repeated Dispose calls do nothing after the first.
        If Not Me.disposed Then
            ' Perform Cleanup of unmanaged items here
        End If
        Me.disposed = True
    End Sub

#End Region

#Region "Functions"

    Private Sub Initialize_Plugin()
        'Load the Xpadder profile manager
        CydaLor.Settings.INI_File = Path.Combine(Application.StartupPath, "Config\PinballX.ini")
        ' Application.StartupPath is the folder of the host executable, because the plugin runs
        ' inside the host's process, so all three files resolve under the front-end's install
        ' folder.
        CydaLor.Settings.Log_File = Path.Combine(Application.StartupPath, "Plugins\Xpadder\xpadder.log")
        CydaLor.Settings.Xml_File = Path.Combine(Application.StartupPath, "Plugins\Xpadder\settings.xml")

        Dim LogDirectory As String = Path.GetDirectoryName(CydaLor.Settings.Log_File)

        ' The log folder is created before log.Initialize so the log file can be opened there.
        ' settings.xml shares this folder but is not created here.
        If Not Directory.Exists(LogDirectory) Then Directory.CreateDirectory(LogDirectory)

        ' Initialize the plugin log file
        log.Initialize("Xpadder Plugin", "1.0.1", CydaLor.Settings.Log_File, False)

        ' The XML is loaded once at startup, so later edits to settings.xml take effect only after
        ' the front-end restarts.
        xml.Load(CydaLor.Settings.Xml_File)

        log.Log_Data("Plugin initialized OK!")
    End Sub

#End Region

#Region "V1.0.1"

    'Configuration Properties
    Public ReadOnly Property Name() As String
        Get
            Name = "Xpadder Plugin"
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            ' Keep this in step with the version string passed to log.Initialize in
            ' Initialize_Plugin.
            Version = "1.0.1"
        End Get
    End Property

    Public ReadOnly Property Author() As String
        Get
            Author = "JDoe"
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Description = "An Xpadder plugin for PinballX"
        End Get
    End Property

    Public ReadOnly Property PluginVersion() As String
        Get
            PluginVersion = "1"
        End Get
    End Property

#End Region

#Region "Structures"

    ' Data structure used to send info from PinballX once VBNET PlugIn has been loaded
    Public Structure PlugInInfo_1
        ''' <summary>
        ''' Fields are read from the host's memory in declaration order by Marshal.PtrToStructure,
        ''' so their order and types must match what the host sends. Do not reorder, insert or
        ''' remove fields.
        ''' </summary>
        Public System As String
        Public SystemName As String
        Public INI As String
        Public GameName As String
        Public GameDescription As String
        Public GameShortDescription As String
        Public TableFile As String
        Public TablePath As String
        Public Parameters As String
        Public DisplayWidth As Integer
        Public DisplayHeight As Integer
        Public DisplayRotation As Integer
        Public DisplayWindowed As Boolean
        Public PlayFieldDisplayNbr As Integer
        Public BackGlassDisplayNbr As Integer
        Public DMDDisplayNbr As Integer
        Public Filter As String
        Public VideoImage_Playfield As String
        Public VideoImage_BackGlass As String
        Public VideoImage_DMD As String
        Public VideoImage_Wheel As String
        Public LastPlayed As String
        Public TimesPlayed As Long
        Public SecondsPlayed As Long
        Public HighScore_1 As String
        Public HighScore_2 As String
        Public HighScore_3 As String
    End Structure

#End Region

End Class
End Namespace
