' Keeps a 16-by-16 buffer of LED on/off states and sends it to the boards through PacDrive, as one
' 16-bit mask per device. Initialize must run first, because it sets the device count and the
' Enabled flag that every send checks. Ports can be set and sent at once, or buffered and then
' sent together by SetLEDStateCommit.
Imports System.Threading

Class CPACDrive
    Implements IDisposable
    Public Enabled As Boolean = False
    Private PulseThread As System.Threading.Thread = Nothing

    Private m_pacDrive As PacDrive = Nothing
    ''' <summary>
    ''' Rows are device ids 0 to 15 and columns are ports 0 to 15; the constructor fills each row
    ''' with 16 False values.
    ''' </summary>
    Public State(15)() As Boolean
    Public NumDevices As Integer = 0
    Public Sub New()
        m_pacDrive = New PacDrive
        For i = 0 To 15
            State(i) = {False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False}
        Next
    End Sub

    Public Function Initialize() As Integer
        ' Enabled stays False when no device is found, so later sends do nothing.
        NumDevices = m_pacDrive.Initialize()
        If NumDevices < 1 Then
            Enabled = False
            Return 0
        Else
            Enabled = True
            Return NumDevices
        End If
    End Function

    Public Sub Shutdown()
        ' Turning everything off also writes False into State for each found device before the
        ' driver closes.
        SetLEDStateAll(False)
        m_pacDrive.Shutdown()
    End Sub

    Public Sub SetSingleLEDState(id As Integer, port As Integer, isOn As Boolean)
        If port > 15 Then Exit Sub
        State(id)(port) = isOn
        SetLEDState(id, State(id))
    End Sub

    Public Sub SetLEDStateCommit()
        For i As Integer = 0 To NumDevices - 1
            SetLEDState(i, State(i))
        Next
    End Sub

    ''' <summary>
    ''' Changes only the buffer; nothing reaches the board until SetLEDStateCommit or another send
    ''' for this device.
    ''' </summary>
    Public Sub SetSingleLEDStateBuffer(id As Integer, port As Integer, isOn As Boolean)
        If port > 15 Then Exit Sub
        State(id)(port) = isOn
    End Sub

    Public Sub SetLEDStateAll(state As Boolean)
        For i As Integer = 0 To NumDevices - 1
            SetLEDState(i, {state, state, state, state, state, state, state, state, state, state, state, state, state, state, state, state})
        Next
    End Sub

    Public Sub SetLEDState(id As Integer, portStates() As Boolean)
        ' When disabled, returns before State is touched as well.
        If Not Enabled Then Exit Sub

        Dim values As UShort = 0

        For x As Integer = 0 To portStates.Length - 1
            If x = 16 Then Exit For
            ' Port x sets bit x, so ports 0 and 2 on give 1 + 4 = 5; entries past the sixteenth
            ' are ignored.
            If portStates(x) = True Then values = values Or CUShort(1 << x)
            State(id)(x) = portStates(x)
        Next

        ' An id with no board still has its buffer row updated, but nothing is sent.
        If id < NumDevices Then
            m_pacDrive.SetLEDStates(id, values)
        End If
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Shutdown()
    End Sub
End Class
