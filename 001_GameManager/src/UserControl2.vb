''' <summary>
''' Clicking Button1 stores this control instance in ControlToDeleteGroup.
''' </summary>
Public Class UserControl2

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ControlToDeleteGroup = Me

    End Sub

End Class
