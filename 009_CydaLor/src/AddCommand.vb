''' <summary>
''' The window that ADD and EDIT open: a process name, its program, its arguments and when it
''' launches (0 before the game, 1 after it, 2 with it). OK writes the process into the loaded
''' Settings.xml through CydaLor.XML and returns DialogResult.OK; the caller saves.
''' </summary>
Public Class AddCommand

    Private xml As New CydaLor.XML
    Private System_Name As String
    Private Switch_Name As String = Nothing

    Public Sub New(ByVal System As String, ByVal Title As String)

        InitializeComponent()
        System_Name = System
        Me.Text = Title
        Me.Combo_Launch_Type.SelectedIndex = 0

    End Sub

    Public Sub New(ByVal System As String, ByVal Switch As String, ByVal Title As String)

        Me.New(System, Title)
        Switch_Name = Switch
        Me.Text_Process_Name.Text = Switch
        Me.Text_Process_Location.Text = xml.Read_Path(System, Switch)
        Me.Text_Process_Args.Text = xml.Read_Command(System, Switch)
        Dim Launch_Type As Integer = xml.Read_Type(System, Switch)
        If Launch_Type >= 0 And Launch_Type <= 2 Then Me.Combo_Launch_Type.SelectedIndex = Launch_Type

    End Sub

    Private Sub Button_Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Browse.Click
        If Browse_EXE.ShowDialog() = DialogResult.OK Then Me.Text_Process_Location.Text = Browse_EXE.FileName
    End Sub

    Private Sub Button_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        Dim Process_Name As String = Me.Text_Process_Name.Text.Trim

        ' A renamed process is written under its new name, so the old entry goes first.
        If Switch_Name IsNot Nothing AndAlso Switch_Name <> Process_Name Then xml.Remove_Switch(System_Name, Switch_Name)

        xml.Write_Path(System_Name, Process_Name, Me.Text_Process_Location.Text)
        xml.Write_Command(System_Name, Process_Name, Me.Text_Process_Args.Text)
        xml.Write_Type(System_Name, Process_Name, Me.Combo_Launch_Type.SelectedIndex.ToString)

        Me.DialogResult = DialogResult.OK
    End Sub

End Class
