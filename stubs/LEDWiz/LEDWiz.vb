' Stand-in for the LED-Wiz board driver (class CLEDWiz) that 008_PinballX drives. No board can be
' had here: the number of boards comes from the setting LEDWIZ_BOARDS (an environment variable,
' none when unset), and each commit prints the ports' states or intensities on the console, so
' what a plug-in plays can be read. Only the members the plug-in calls.
Public Class CLEDWiz

    Private ReadOnly States(15, 31) As Boolean
    Private ReadOnly Intensities(15, 31) As Integer
    Private Boards As Integer = 0

    Public Sub New(hWnd As IntPtr)
    End Sub

    Public ReadOnly Property NumDevices As Integer
        Get
            Return Boards
        End Get
    End Property

    ''' <summary>True when a board is there.</summary>
    Public Function Initialize() As Boolean
        Integer.TryParse(Environment.GetEnvironmentVariable("LEDWIZ_BOARDS"), Boards)
        Log("initialized, " & Boards & " board(s)")
        Return Boards > 0
    End Function

    Public Sub SetSingleLEDIntensityBuffer(id As Integer, port As Integer, intensity As Integer)
        Intensities(id, port) = intensity
    End Sub

    Public Sub SetSingleLEDStateBuffer(id As Integer, port As Integer, state As Boolean)
        States(id, port) = state
    End Sub

    Public Sub SeLEDIntensityCommit()
        For id As Integer = 0 To Boards - 1
            Dim text As String = ""
            For port As Integer = 0 To 31
                text &= " " & Intensities(id, port)
            Next
            Log("device " & id & " intensity" & text)
        Next
    End Sub

    Public Sub SeLEDStateCommit()
        For id As Integer = 0 To Boards - 1
            Dim text As String = ""
            For port As Integer = 0 To 31
                text &= If(States(id, port), "1", "0")
            Next
            Log("device " & id & " ports " & text)
        Next
    End Sub

    Public Sub SetLEDStateAll(state As Boolean)
        For id As Integer = 0 To 15
            For port As Integer = 0 To 31
                States(id, port) = state
            Next
        Next
        SeLEDStateCommit()
    End Sub

    ''' <summary>Releases the boards: later commits reach none until Initialize.</summary>
    Public Sub Shutdown()
        Boards = 0
        Log("shut down")
    End Sub

    Public Sub Dispose()
        Boards = 0
    End Sub

    Private Shared Sub Log(text As String)
        Console.WriteLine(Date.Now.ToString("HH:mm:ss.fff") & " LEDWiz " & text)
    End Sub

End Class
