<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddCommand
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Text_Process_Name = New System.Windows.Forms.TextBox()
        Me.Text_Process_Location = New System.Windows.Forms.TextBox()
        Me.Text_Process_Args = New System.Windows.Forms.TextBox()
        Me.Combo_Launch_Type = New System.Windows.Forms.ComboBox()
        Me.Button_Browse = New System.Windows.Forms.Button()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.Browse_EXE = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(106, 21)
        Me.Label1.Text = "PROCESS NAME:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 21)
        Me.Label2.Text = "EXE LOCATION:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 21)
        Me.Label3.Text = "ARGUMENTS:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 93)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 21)
        Me.Label4.Text = "LAUNCH TYPE:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Text_Process_Name
        '
        Me.Text_Process_Name.Location = New System.Drawing.Point(124, 12)
        Me.Text_Process_Name.Name = "Text_Process_Name"
        Me.Text_Process_Name.Size = New System.Drawing.Size(338, 20)
        Me.Text_Process_Name.TabIndex = 0
        '
        'Text_Process_Location
        '
        Me.Text_Process_Location.Location = New System.Drawing.Point(124, 39)
        Me.Text_Process_Location.Name = "Text_Process_Location"
        Me.Text_Process_Location.Size = New System.Drawing.Size(299, 20)
        Me.Text_Process_Location.TabIndex = 1
        '
        'Button_Browse
        '
        Me.Button_Browse.Location = New System.Drawing.Point(429, 39)
        Me.Button_Browse.Name = "Button_Browse"
        Me.Button_Browse.Size = New System.Drawing.Size(33, 20)
        Me.Button_Browse.TabIndex = 2
        Me.Button_Browse.Text = "..."
        Me.Button_Browse.UseVisualStyleBackColor = True
        '
        'Text_Process_Args
        '
        Me.Text_Process_Args.Location = New System.Drawing.Point(124, 66)
        Me.Text_Process_Args.Name = "Text_Process_Args"
        Me.Text_Process_Args.Size = New System.Drawing.Size(338, 20)
        Me.Text_Process_Args.TabIndex = 3
        '
        'Combo_Launch_Type
        '
        Me.Combo_Launch_Type.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo_Launch_Type.FormattingEnabled = True
        Me.Combo_Launch_Type.Items.AddRange(New Object() {"Launch Before", "Launch After", "Also Launch"})
        Me.Combo_Launch_Type.Location = New System.Drawing.Point(124, 93)
        Me.Combo_Launch_Type.Name = "Combo_Launch_Type"
        Me.Combo_Launch_Type.Size = New System.Drawing.Size(338, 21)
        Me.Combo_Launch_Type.TabIndex = 4
        '
        'Button_OK
        '
        Me.Button_OK.Location = New System.Drawing.Point(306, 127)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(75, 23)
        Me.Button_OK.TabIndex = 5
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.Location = New System.Drawing.Point(387, 127)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Button_Cancel.TabIndex = 6
        Me.Button_Cancel.Text = "CANCEL"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'AddCommand
        '
        Me.AcceptButton = Me.Button_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(474, 162)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Text_Process_Name)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Text_Process_Location)
        Me.Controls.Add(Me.Button_Browse)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Text_Process_Args)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Combo_Launch_Type)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.Button_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AddCommand"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "AddCommand"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Text_Process_Name As System.Windows.Forms.TextBox
    Friend WithEvents Text_Process_Location As System.Windows.Forms.TextBox
    Friend WithEvents Text_Process_Args As System.Windows.Forms.TextBox
    Friend WithEvents Combo_Launch_Type As System.Windows.Forms.ComboBox
    Friend WithEvents Button_Browse As System.Windows.Forms.Button
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents Browse_EXE As System.Windows.Forms.OpenFileDialog
End Class
