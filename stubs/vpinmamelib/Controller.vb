' Stand-in for the emulator's COM controller (vpinmamelib.Controller), which can't be had here.
' Run starts a game that runs for a while (VPINMAME_STUB_SECONDS, default 3) or until Stop.
' Every call is logged to vpinmame-stub.log beside this DLL (or to VPINMAME_STUB_LOG), so a run
' can be read: the ROM it ran, its settings, each switch that changed and how the game ended.

Namespace vpinmamelib

    Public Class Controller
        Public GameName As String
        Public Hidden As Boolean
        Private ReadOnly GameSettings As New Dictionary(Of String, GameSettings)
        Private ReadOnly Switches As New Dictionary(Of Integer, Boolean)
        Private RunUntil As Date

        Public ReadOnly Property Games(ByVal Name As String) As GameSettings
            Get
                If Not GameSettings.ContainsKey(Name) Then GameSettings(Name) = New GameSettings
                Return GameSettings(Name)
            End Get
        End Property

        ''' <summary>
        ''' Switch values are only kept here, and a change is logged; the real controller hands them
        ''' to the running game.
        ''' </summary>
        Public Property Switch(ByVal Number As Integer) As Boolean
            Get
                Return Switches.ContainsKey(Number) AndAlso Switches(Number)
            End Get
            Set(ByVal value As Boolean)
                If Switch(Number) <> value Then Log("Switch " & Number & " = " & value)
                Switches(Number) = value
            End Set
        End Property

        Public ReadOnly Property Running As Boolean
            Get
                If RunUntil <> Date.MinValue AndAlso Date.Now >= RunUntil Then
                    RunUntil = Date.MinValue
                    Log("Ended " & GameName & " by itself, held=" & HeldSwitches())
                End If
                Return RunUntil <> Date.MinValue
            End Get
        End Property

        ''' <summary>
        ''' Unlike the real controller, which starts emulating the ROM, this only sets a deadline
        ''' and logs the settings; hWnd is only written to the log.
        ''' </summary>
        Public Sub Run(ByVal hWnd As Integer)
            Dim Seconds As Double
            If Not Double.TryParse(Environment.GetEnvironmentVariable("VPINMAME_STUB_SECONDS"), Seconds) Then Seconds = 3
            RunUntil = Date.Now.AddSeconds(Seconds)
            Dim Settings As New List(Of String)
            For Each Item In Games(GameName).Values
                Settings.Add(Item.Key & "=" & Item.Value)
            Next
            Log("Run " & GameName & " hWnd=" & hWnd & " Hidden=" & Hidden & " " & String.Join(" ", Settings))
        End Sub

        Public Sub [Stop]()
            RunUntil = Date.MinValue
            Log("Stop " & GameName & " held=" & HeldSwitches())
        End Sub

        Private Function HeldSwitches() As String
            Dim Held As New List(Of String)
            For Each Item In Switches
                If Item.Value Then Held.Add(Item.Key.ToString)
            Next
            Return String.Join(",", Held)
        End Function

        Private Shared Sub Log(ByVal Text As String)
            Dim LogFile As String = Environment.GetEnvironmentVariable("VPINMAME_STUB_LOG")
            If String.IsNullOrEmpty(LogFile) Then LogFile = Path.Combine(Path.GetDirectoryName(GetType(Controller).Assembly.Location), "vpinmame-stub.log")
            File.AppendAllText(LogFile, Text & Environment.NewLine)
        End Sub
    End Class

    Public Class GameSettings
        Public ReadOnly Values As New SortedDictionary(Of String, Object)

        Public ReadOnly Property Settings As GameSettings
            Get
                Return Me
            End Get
        End Property

        Public WriteOnly Property Value(ByVal Name As String) As Object
            Set(ByVal v As Object)
                Values(Name) = v
            End Set
        End Property
    End Class

End Namespace
