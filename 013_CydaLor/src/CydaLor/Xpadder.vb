' Starts the executable whose path is stored in the shared XML document, in one of three ways: to
' edit one profile, to load up to four profiles of a system, or with the /C switch. Each method
' reads the path first, and if it is unset it logs an error and starts nothing. The XML document
' must already be loaded for these reads to work. Each launch runs hidden, waits until the new
' process is idle or has exited, then releases the handle.
Namespace CydaLor
Public Class Xpadder
    Private xmlStore As New XML
    Private log As New Logger
    Sub Launch_Editor(ByVal System_Name As String, ByVal Profile As Integer)
        Dim Xpadder_EXE As String = xmlStore.Read_EXE_Path()
        ' Nothing is set on a fresh install until the path is picked in the settings window.
        If Xpadder_EXE = Nothing Then
            log.Log_Error("Xpadder.exe path is not set!")
            Exit Sub
        End If
        ' When no profile is stored, Read_Profile gives Nothing and the argument becomes an empty
        ' pair of quotes.
        Dim Args As String = """" & xmlStore.Read_Profile(System_Name, Profile) & """"
        Dim StartI As New ProcessStartInfo
        With StartI
            .FileName = Xpadder_EXE
            ' Runs the executable from its own folder.
            .WorkingDirectory = IO.Path.GetDirectoryName(Xpadder_EXE)
            .Arguments = Args
            .CreateNoWindow = True
            .UseShellExecute = False
            .WindowStyle = ProcessWindowStyle.Hidden
        End With
        Dim Xpadder_Process As New Process
        Xpadder_Process.StartInfo = StartI
        Xpadder_Process.Start()
        ' Blocks until the started program is waiting for input. A program that has already
        ' exited has nothing to wait for, and WaitForInputIdle throws then.
        Try
            Xpadder_Process.WaitForInputIdle()
        Catch ex As InvalidOperationException
        End Try
        Xpadder_Process.Dispose()
    End Sub
    Sub Launch(ByVal System_Name As String)
        Dim Xpadder_EXE As String = xmlStore.Read_EXE_Path()
        If Xpadder_EXE = Nothing Then
            log.Log_Error("Xpadder.exe path is not set!")
            Exit Sub
        End If
        ' Builds quoted profile paths for numbers 1 to 4, each followed by a space, and skips
        ' missing ones. In VB a Nothing string equals the empty string, so an empty profile text
        ' is skipped too. Example: if only profiles 1 = a and 3 = b exist, the arguments are "a"
        ' "b" /M.
        Dim Args As String = Nothing
        Dim val As String = xmlStore.Read_Profile(System_Name, 1)
        If val <> Nothing Then Args += """" & val & """" & " "
        val = xmlStore.Read_Profile(System_Name, 2)
        If val <> Nothing Then Args += """" & val & """" & " "
        val = xmlStore.Read_Profile(System_Name, 3)
        If val <> Nothing Then Args += """" & val & """" & " "
        val = xmlStore.Read_Profile(System_Name, 4)
        If val <> Nothing Then Args += """" & val & """" & " "
        ' If no profile was found, Args is still Nothing and nothing is started.
        If Args = Nothing Then
            log.Log_Error("Could not load Xpadder profiles for " + System_Name + "!")
            Exit Sub
        End If
        Args += "/M"
        Dim StartI As New ProcessStartInfo
        With StartI
            .FileName = Xpadder_EXE
            .WorkingDirectory = IO.Path.GetDirectoryName(Xpadder_EXE)
            .Arguments = Args
            .CreateNoWindow = True
            .UseShellExecute = False
            .WindowStyle = ProcessWindowStyle.Hidden
        End With
        Dim Xpadder_Process As New Process
        Xpadder_Process.StartInfo = StartI
        Xpadder_Process.Start()
        Try
            Xpadder_Process.WaitForInputIdle()
        Catch ex As InvalidOperationException
        End Try
        Xpadder_Process.Dispose()
    End Sub
    Sub Close()
        Dim Xpadder_EXE As String = xmlStore.Read_EXE_Path()
        If Xpadder_EXE = Nothing Then
            log.Log_Error("Xpadder.exe path is not set!")
            Exit Sub
        End If
        Dim Args As String = "/C"
        Dim StartI As New ProcessStartInfo
        With StartI
            .FileName = Xpadder_EXE
            .WorkingDirectory = IO.Path.GetDirectoryName(Xpadder_EXE)
            .Arguments = Args
            .CreateNoWindow = True
            .UseShellExecute = False
            .WindowStyle = ProcessWindowStyle.Hidden
        End With
        Dim Xpadder_Process As New Process
        Xpadder_Process.StartInfo = StartI
        Xpadder_Process.Start()
        Try
            Xpadder_Process.WaitForInputIdle()
        Catch ex As InvalidOperationException
        End Try
        Xpadder_Process.Dispose()
    End Sub
End Class
End Namespace
