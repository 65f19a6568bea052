
Namespace CydaLor
''' <summary>
''' The plug-ins' log: appends time-stamped lines to one file. The file is held in a Shared field,
''' so an instance that was never initialized (013's Xpadder) writes to the file that another
''' instance set up, and a write before any Initialize does nothing. One file, linked into 009 and
''' 013.
''' </summary>
Public Class Logger

    Private Shared Log_File As String = Nothing

    ' ##### SUB - Sets the log file; Overwrite starts it afresh, otherwise lines are appended

    Public Sub Initialize(ByVal App As String, ByVal Version As String, ByVal File As String, ByVal Overwrite As Boolean)

        Log_File = File
        If Overwrite = True And IO.File.Exists(File) = True Then IO.File.Delete(File)
        Write("INFO", App & " " & Version & " log started")

    End Sub

    Public Sub Log_Data(ByVal Text As String)

        Write("INFO", Text)

    End Sub

    Public Sub Log_Error(ByVal Text As String)

        Write("ERROR", Text)

    End Sub

    Private Sub Write(ByVal Level As String, ByVal Text As String)

        If Log_File Is Nothing Then Exit Sub
        IO.File.AppendAllText(Log_File, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " [" & Level & "] " & Text & Environment.NewLine)

    End Sub

End Class
End Namespace
