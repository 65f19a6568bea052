' Starts the table's backglass: the backglass program in the table's folder, given the table and
' its ROM. It runs until the launcher ends it.
Public Class cb2s
    Public Sub New(ByVal hWnd As Integer, ByVal ROM As String, ByVal Table As String, ByVal TablePath As String, ByVal Hide As Boolean, ByVal PosX As Integer, ByVal PosY As Integer)
        Dim Start As New ProcessStartInfo(IO.Path.Combine(TablePath, "B2SBackglassServerEXE.exe"), """" & Table & """ """ & ROM & """")
        Start.WorkingDirectory = TablePath
        Start.UseShellExecute = False
        Process.Start(Start)
    End Sub
End Class
