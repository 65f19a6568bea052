Namespace CydaLor
''' <summary>
''' Starts one program with its arguments, from the program's own folder, and does not wait for it.
''' </summary>
Public Class Launcher

    Public Sub New(ByVal ExePath As String, ByVal Arguments As String)

        Dim StartI As New ProcessStartInfo
        With StartI
            .FileName = ExePath
            .WorkingDirectory = IO.Path.GetDirectoryName(ExePath)
            .Arguments = Arguments
            .UseShellExecute = False
        End With
        Process.Start(StartI)

    End Sub

End Class
End Namespace
