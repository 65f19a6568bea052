' The launcher's wrapper around the emulator's controller: it sets the game, its DMD window and
' runs it.
Public Class VPinMAME
    Public controller As vpinmamelib.Controller
    Public LastRom As String

    Public Sub New(ByVal hWnd As Integer, ByVal ROM As String, ByVal Hide As Boolean, ByVal PosX As Integer, ByVal PosY As Integer, ByVal RealDMDSize As Boolean)
        controller = New vpinmamelib.Controller
        controller.GameName = ROM
        controller.Hidden = Hide
        ' The DMD position is written into this ROM's own settings before Run, so the window opens
        ' there.
        controller.Games(ROM).Settings.Value("dmd_pos_x") = PosX
        controller.Games(ROM).Settings.Value("dmd_pos_y") = PosY
        If RealDMDSize Then
            ' With RealDMDSize the DMD is set to 128x32; otherwise any stored size stays.
            controller.Games(ROM).Settings.Value("dmd_width") = 128
            controller.Games(ROM).Settings.Value("dmd_height") = 32
        End If
        LastRom = ROM
        ' Run gets the caller's window handle and starts the game.
        controller.Run(hWnd)
    End Sub

    Public ReadOnly Property IsControllerRunning As Boolean
        Get
            ' Reports the controller's live Running state.
            Return controller.Running
        End Get
    End Property
End Class
