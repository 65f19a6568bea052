''' <summary>
''' One command row of the settings window: device, action, ports (one-based, space-separated, as
''' the port picker writes them) and wait in ms.
''' </summary>
Public Class UC_CMD

    Private _Plugin As PinballX.Plugin

    ''' <summary>
    ''' Ports come as stored in LED.ini, zero-based with semicolons, and are shown one-based with
    ''' spaces: "0;3" shows "1 4". Entries that are not numbers are dropped.
    ''' </summary>
    Public Sub LoadItem(ByVal Device As Integer, ByVal CMD As Integer, ByVal Ports As String, ByVal Wait As String, ByVal CPlugin As PinballX.Plugin)
        _Plugin = CPlugin
        DropDevice.SelectedIndex = Device
        DropAction.SelectedIndex = CMD

        Dim strPorts As String = ""
        For Each sPort In Split(Ports, ";")
            If IsNumeric(sPort) Then
                If strPorts <> "" Then strPorts &= " "
                strPorts &= (CInt(sPort) + 1).ToString
            End If
        Next
        txtPorts.Text = strPorts
        txtWait.Text = Wait
    End Sub

    Private Sub CmdPorts_Click(sender As System.Object, e As System.EventArgs) Handles CmdPorts.Click
        Dim f As New PortPicker(_Plugin, txtPorts)
        f.ShowDialog()
    End Sub

    ''' <summary>
    ''' The settings window's timer removes the row and closes the gap.
    ''' </summary>
    Private Sub CmdDelete_Click(sender As System.Object, e As System.EventArgs) Handles CmdDelete.Click
        _Plugin.UserControlToDelete = Me
    End Sub

End Class
