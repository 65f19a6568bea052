Public Class FormVideo

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click
        If chkp.Checked = False And chkd.Checked = False And chkb.Checked = False And chkt.Checked = False Then
            'Nothing is checked, close form
            Exit Sub
        End If
        ' Pending changes are saved and the system reloaded before launching, so the front-end
        ' works from saved data. Declining or a failed save leaves the dialog open.
        If ChangesMade = True Or ChangesMadeNotComplete = True Then
            If Form1.LoseChangeMade(False) = True Then
                If Form1.CheckAndSaveChanges(False) = True Then
                    Form1.LoadSystem(Form1.ArrSystemNames.Item(Form1.DropSystem.SelectedIndex).ToString, Form1.DropSystem.Items.Item(Form1.DropSystem.SelectedIndex).ToString, Form1.ArrCustomSystemNames.Item(Form1.DropSystem.SelectedIndex).ToString, False)
                Else
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If
        ' This check comes after the save, so changes are kept even when ffmpeg.exe is missing.
        If System.IO.File.Exists(Application.StartupPath & "\ffmpeg.exe") = False Then
            MsgBox( _
               "ffmpeg.exe not found. To use this feature please place ffmpeg.exe in the application folder.", _
               MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, _
               "ffmpeg.exe not found.")
            Me.Close()
            Exit Sub
        End If
        ' The front end's argument is Overwrite, as for -createvideos: True only when Skip is unchecked.
        Dim boolOverwrite As Boolean = False
        If chkSkip.Checked = False Then boolOverwrite = True

        'Get primary and alternate systems
        'Lets figure out our tables. 
        Dim strSystemName As String
        Dim strCustomSystemName As String
        strSystemName = Form1.ArrSystemNames.Item(Form1.DropSystem.SelectedIndex).ToString
        strCustomSystemName = Form1.DropSystem.Items.Item(Form1.DropSystem.SelectedIndex).ToString

        ' An empty custom name is passed for the primary system.
        If LCase(strSystemName) = LCase(strCustomSystemName) Then strCustomSystemName = "" 'Detect if the current system is the primary

        'Keep the names from breaking out of their quotes in the batch file
        strSystemName = Replace(Replace(strSystemName, """", ""), "%", "%%")
        strCustomSystemName = Replace(Replace(strCustomSystemName, """", ""), "%", "%%")

        'Write the tmplaunch.bat to run ALL or Integrity check. 
        Dim fsw As System.IO.StreamWriter
        fsw = System.IO.File.CreateText((Application.StartupPath & "\tmplaunch.bat"))
        ' Writes the drive letter first (for example "C:"), because cd inside the batch does not
        ' switch drives.
        fsw.WriteLine(Mid(Application.StartupPath, 1, 2))
        fsw.WriteLine("cd """ & Application.StartupPath & """")
        ' changes for -createmediaall using the params...
        fsw.WriteLine("""" & Application.StartupPath & "\pinballx.exe"" -createvideosall ""game"" ""description"" """ & strSystemName & """ " & boolOverwrite.ToString & " """ & strCustomSystemName & """ p" & chkp.Checked.ToString.ToLower & " b" & chkb.Checked.ToString.ToLower & " d" & chkd.Checked.ToString.ToLower & " t" & chkt.Checked.ToString.ToLower)
        fsw.Flush()
        fsw.Close()
        fsw.Dispose()
        Try
            ' Waits with no timeout in a hidden window until the batch file, and the front-end it
            ' starts, have exited. Errors are ignored so the temporary batch file is still deleted
            ' and the form still closes.
            Shell("cmd.exe /c """ & Application.StartupPath & "\tmplaunch.bat""", AppWinStyle.Hide, True, -1)
        Catch
        End Try
        Try
            System.IO.File.Delete(Application.StartupPath & "\tmplaunch.bat")
        Catch ex As Exception
        End Try
        Me.Close()
    End Sub

    Private Sub chkb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkb.CheckedChanged

    End Sub
End Class
