' Edits the LED commands stored in the plugin's INI file, with one list for each event section
' chosen in DropEvent. Each command row is a UC_CMD in Panel1. LoadControls builds rows from the
' keys "<section>_1" to "<section>_50", and Save writes them back under the previous selection
' before another section loads. The Test button saves, reloads the boards and runs the section's
' commands on the plugin's thread, which StopTest ends.
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Drawing.Imaging

Public Class Configuration

    Private _Plugin As PinballX.Plugin
    Public Sections As New ArrayList
    ''' <summary>
    ''' Index of the section shown in Panel1; Save writes to this section, so it must change only
    ''' after a save.
    ''' </summary>
    Private LastSelectedIndex As Integer = 0

    Private Sub StopTest()
        If _Plugin._Thread IsNot Nothing Then
            ' Raises the exit flag and polls every 10 ms until the thread ends, blocking the form;
            ' the flag is then cleared so the next launched thread does not exit at once.
            _Plugin.DoExitThread = True
            While _Plugin._Thread.IsAlive
                _Plugin.DoExitThread = True
                System.Threading.Thread.Sleep(10)
            End While
            _Plugin.DoExitThread = False
        End If
    End Sub

    Private Sub Config_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        StopTest()
        ' Boards are shut down only when the plugin loaded them; the current rows are saved last.
        If _Plugin.Initialized Then
            _Plugin.LedWiz.Shutdown()
            _Plugin.PDrive.Shutdown()
        End If
        Save()
    End Sub

    Private Sub Config_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        DropEvent.SelectedIndex = 0
    End Sub

    Public Sub New(CPlugin As PinballX.Plugin)

        ' Cette méthode est requise par le Concepteur Windows Form.
        _Plugin = CPlugin
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Sections.Clear()
        ' The order must match DropEvent's items, since the selected index picks the section name.
        Sections.Add("Commands_Select")
        Sections.Add("Commands_Select_Attract")
        Sections.Add("Commands_Launch")
        Sections.Add("Commands_Input")
    End Sub


    Private Sub DropEvent_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles DropEvent.SelectedIndexChanged
        ' Skips the save on the first selection, made from Config_Load, when Panel1 is still
        ' empty; saving then would mark every command of the first section as deleted.
        Static IsLoaded As Boolean
        If IsLoaded Then
            Save()
        End If
        LoadControls(Sections.Item(DropEvent.SelectedIndex).ToString)
        LastSelectedIndex = DropEvent.SelectedIndex
        IsLoaded = True
    End Sub

    Private Sub Save()
        Dim Cmd As Integer = 1
        With _Plugin.Ini
            Dim Section As String = Sections.Item(LastSelectedIndex).ToString
            ' Rows are numbered by their order in Panel1, so after a deletion the remaining
            ' commands are written as 1, 2, 3 and so on.
            For Each uc As UC_CMD In Panel1.Controls
                .Write(Section & "_" & Cmd.ToString, "Device", uc.DropDevice.SelectedIndex)
                .Write(Section & "_" & Cmd.ToString, "CMD", uc.DropAction.SelectedIndex)

                Dim strPorts As String = ""
                If uc.txtPorts.Text <> "" Then
                    ' Ports are typed 1-based and stored 0-based, so "1 3" is stored as "0;2";
                    ' tokens that are not numbers, including empty ones from double spaces, are
                    ' skipped by the catch.
                    Dim sPorts() As String = Split(uc.txtPorts.Text, " ")
                    For Each sPort In sPorts
                        Try
                            Dim Port As Integer = CInt(sPort) - 1
                            If strPorts <> "" Then strPorts = strPorts & ";"
                            strPorts &= Port.ToString
                        Catch ex As Exception

                        End Try
                    Next
                End If
                .Write(Section & "_" & Cmd.ToString, "Ports", strPorts)

                Dim Wait As Integer = 0
                Try
                    ' A Wait that is not a number is stored as 0.
                    Wait = CInt(uc.txtWait.Text)
                Catch ex As Exception
                End Try
                .Write(Section & "_" & Cmd.ToString, "Wait", Wait)

                Cmd += 1
            Next
            ' Sections past the rows shown are left from deleted rows; a CMD of -1 makes both
            ' readers skip them.
            For i As Integer = Cmd To 50
                If .ReadInteger(Section & "_" & i.ToString, "CMD", -1) <> -1 Then
                    .Write(Section & "_" & i.ToString, "CMD", -1)
                End If
            Next
            .Flush()
        End With
    End Sub

    Private Sub LoadControls(Section As String)

        Panel1.SuspendLayout()
        For i As Integer = 0 To Panel1.Controls.Count - 1
            ' Disposing a control removes it from Panel1.Controls, so index 0 always holds the
            ' next row.
            Dim UC As UC_CMD = Panel1.Controls(0)
            UC.Dispose()
            UC = Nothing
        Next

        Dim Top As Integer = 0
        For i As Integer = 1 To 50
            Dim CMD As Integer = _Plugin.Ini.ReadInteger(Section & "_" & i.ToString, "CMD", -1)
            ' Only CMD values 0 to 4 and devices 0 to 15 make a row; entries given CMD -1 by Save
            ' are skipped here.
            If CMD >= 0 And CMD <= 4 Then
                Dim Device As Integer = _Plugin.Ini.ReadInteger(Section & "_" & i.ToString, "Device", -1)
                If Device >= 0 And Device < 16 Then
                    Dim Wait As Integer = _Plugin.Ini.ReadInteger(Section & "_" & i.ToString, "Wait", 0)
                    Dim Ports As String = _Plugin.Ini.ReadString(Section & "_" & i.ToString, "Ports", "")
                    Dim uc As New UC_CMD

                    uc.Top = Top
                    uc.LoadItem(Device, CMD, Ports, Wait.ToString, _Plugin)
                    Panel1.Controls.Add(uc)
                    Top += uc.Height
                End If
            End If

        Next

        Panel1.ResumeLayout()
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' Row removal is flagged through the plugin and carried out here on the timer tick, then
        ' the remaining rows are stacked again.
        If _Plugin.UserControlToDelete IsNot Nothing Then

            Dim p = Panel1.AutoScrollPosition
            Panel1.SuspendLayout()

            _Plugin.UserControlToDelete.Dispose()
            _Plugin.UserControlToDelete = Nothing

            ' AutoScrollPosition.Y is zero or negative when scrolled, so stacking from it keeps
            ' rows in place relative to the scrolled view.
            Dim Top As Integer = p.Y
            For Each c As UC_CMD In Panel1.Controls
                c.Top = Top
                Top = Top + c.Height
            Next
            Panel1.ResumeLayout()
            _Plugin.UserControlToDelete = Nothing
        End If

        ' Resets the button once the test thread has finished on its own.
        If _Plugin._Thread IsNot Nothing AndAlso _Plugin._Thread.IsAlive = False Then
            If CmdTest.Text = "Stop Test" Then
                CmdTest.Text = "Test"
            End If
        End If

    End Sub

    Private Sub CMDAddCMD_Click(sender As System.Object, e As System.EventArgs) Handles CMDAddCMD.Click
        ' Rows are stacked again first so the new row goes right below the last one.
        Dim Top As Integer = Panel1.AutoScrollPosition.Y
        For Each c As UC_CMD In Panel1.Controls
            c.Top = Top
            Top = Top + c.Height
        Next

        Panel1.SuspendLayout()

        Dim uc As New UC_CMD
        uc.Top = Top
        uc.LoadItem(0, 0, "", "", _Plugin)
        Panel1.Controls.Add(uc)
        Panel1.ResumeLayout()
    End Sub

    Private Sub CmdTest_Click(sender As System.Object, e As System.EventArgs) Handles CmdTest.Click
        ' The running test must stop before the boards are shut down and loaded again, as on
        ' closing.
        StopTest()

        If _Plugin.Initialized Then
            _Plugin.LedWiz.Shutdown()
            _Plugin.PDrive.Shutdown()
        End If

        ' If the boards cannot be loaded again, nothing more happens and the button text is left
        ' as it is.
        If _Plugin.Load() = False Then Exit Sub

        ' Pressing while a test runs only stops it; otherwise the current rows are saved first so
        ' the test runs what is shown.
        If CmdTest.Text = "Stop Test" Then
            CmdTest.Text = "Test"
        Else
            Save()

            CmdTest.Text = "Stop Test"
            Dim CMDS() As PinballX.Plugin.Struct_LEDCommand
            _Plugin.LoadINI(Sections.Item(LastSelectedIndex).ToString, CMDS)
            _Plugin.LaunchThread(CMDS)

        End If
    End Sub

End Class
