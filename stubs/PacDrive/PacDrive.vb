' Stand-in for the PacDrive board driver (class PacDrive) that 008_PinballX's CPACDrive drives. No
' board can be had here: the number of boards comes from the setting PACDRIVE_BOARDS (an
' environment variable, none when unset), and each write prints the 16 ports' states on the
' console, so what a plug-in plays can be read. Only the members the plug-in calls.
Public Class PacDrive

    Private Boards As Integer = 0

    ''' <summary>Returns the number of boards found.</summary>
    Public Function Initialize() As Integer
        Integer.TryParse(Environment.GetEnvironmentVariable("PACDRIVE_BOARDS"), Boards)
        Log("initialized, " & Boards & " board(s)")
        Return Boards
    End Function

    ''' <summary>Releases the boards: later writes reach none until Initialize.</summary>
    Public Sub Shutdown()
        Boards = 0
        Log("shut down")
    End Sub

    ''' <summary>Port x is bit x of data.</summary>
    Public Function SetLEDStates(id As Integer, data As UShort) As Boolean
        If id < 0 OrElse id >= Boards Then Return False
        Dim text As String = ""
        For port As Integer = 0 To 15
            text &= If((data And (1 << port)) <> 0, "1", "0")
        Next
        Log("device " & id & " ports " & text)
        Return True
    End Function

    Private Shared Sub Log(text As String)
        Console.WriteLine(Date.Now.ToString("HH:mm:ss.fff") & " PacDrive " & text)
    End Sub

End Class
