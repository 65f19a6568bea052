Imports CydaLor

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Config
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Config))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Combo_Emu_Select = New System.Windows.Forms.ComboBox()
        Me.Group_Process_Info = New System.Windows.Forms.GroupBox()
        Me.Label_Launch_Type = New System.Windows.Forms.Label()
        Me.Label_Process_Args = New System.Windows.Forms.Label()
        Me.Label_Process_Location = New System.Windows.Forms.Label()
        Me.Button_Edit_Process = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button_Add_Process = New System.Windows.Forms.Button()
        Me.Button_Remove_Process = New System.Windows.Forms.Button()
        Me.Combo_Process_Name = New System.Windows.Forms.ComboBox()
        Me.Button_Exit = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.Label_Status_Header = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Label_Status_Info = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Picture_Logo = New System.Windows.Forms.PictureBox()
        Me.GroupBox1.SuspendLayout()
        Me.Group_Process_Info.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.Picture_Logo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Combo_Emu_Select)
        Me.GroupBox1.ForeColor = System.Drawing.Color.DarkGreen
        Me.GroupBox1.Location = New System.Drawing.Point(13, 94)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(549, 54)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "EMULATOR SELECT"
        '
        'Combo_Emu_Select
        '
        Me.Combo_Emu_Select.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo_Emu_Select.FormattingEnabled = True
        Me.Combo_Emu_Select.Location = New System.Drawing.Point(7, 20)
        Me.Combo_Emu_Select.Name = "Combo_Emu_Select"
        Me.Combo_Emu_Select.Size = New System.Drawing.Size(536, 21)
        Me.Combo_Emu_Select.TabIndex = 0
        '
        'Group_Process_Info
        '
        Me.Group_Process_Info.Controls.Add(Me.Label_Launch_Type)
        Me.Group_Process_Info.Controls.Add(Me.Label_Process_Args)
        Me.Group_Process_Info.Controls.Add(Me.Label_Process_Location)
        Me.Group_Process_Info.Controls.Add(Me.Button_Edit_Process)
        Me.Group_Process_Info.Controls.Add(Me.Label4)
        Me.Group_Process_Info.Controls.Add(Me.Label3)
        Me.Group_Process_Info.Controls.Add(Me.Label2)
        Me.Group_Process_Info.Controls.Add(Me.Button_Add_Process)
        Me.Group_Process_Info.Controls.Add(Me.Button_Remove_Process)
        Me.Group_Process_Info.Controls.Add(Me.Combo_Process_Name)
        Me.Group_Process_Info.ForeColor = System.Drawing.Color.DarkGreen
        Me.Group_Process_Info.Location = New System.Drawing.Point(13, 155)
        Me.Group_Process_Info.Name = "Group_Process_Info"
        Me.Group_Process_Info.Size = New System.Drawing.Size(549, 135)
        Me.Group_Process_Info.TabIndex = 2
        Me.Group_Process_Info.TabStop = False
        Me.Group_Process_Info.Text = "PROCESS INFO"
        '
        'Label_Launch_Type
        '
        Me.Label_Launch_Type.ForeColor = System.Drawing.Color.Black
        Me.Label_Launch_Type.Location = New System.Drawing.Point(118, 98)
        Me.Label_Launch_Type.Name = "Label_Launch_Type"
        Me.Label_Launch_Type.Size = New System.Drawing.Size(425, 21)
        Me.Label_Launch_Type.TabIndex = 10
        Me.Label_Launch_Type.Text = "Launch Type Info"
        Me.Label_Launch_Type.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_Process_Args
        '
        Me.Label_Process_Args.ForeColor = System.Drawing.Color.Black
        Me.Label_Process_Args.Location = New System.Drawing.Point(118, 77)
        Me.Label_Process_Args.Name = "Label_Process_Args"
        Me.Label_Process_Args.Size = New System.Drawing.Size(425, 21)
        Me.Label_Process_Args.TabIndex = 9
        Me.Label_Process_Args.Text = "Process Arguments"
        Me.Label_Process_Args.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_Process_Location
        '
        Me.Label_Process_Location.ForeColor = System.Drawing.Color.Black
        Me.Label_Process_Location.Location = New System.Drawing.Point(118, 56)
        Me.Label_Process_Location.Name = "Label_Process_Location"
        Me.Label_Process_Location.Size = New System.Drawing.Size(425, 21)
        Me.Label_Process_Location.TabIndex = 8
        Me.Label_Process_Location.Text = "Process Location"
        Me.Label_Process_Location.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button_Edit_Process
        '
        Me.Button_Edit_Process.ForeColor = System.Drawing.Color.OrangeRed
        Me.Button_Edit_Process.Location = New System.Drawing.Point(387, 23)
        Me.Button_Edit_Process.Name = "Button_Edit_Process"
        Me.Button_Edit_Process.Size = New System.Drawing.Size(75, 21)
        Me.Button_Edit_Process.TabIndex = 3
        Me.Button_Edit_Process.Text = "EDIT"
        Me.Button_Edit_Process.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 98)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 21)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "LAUNCH TYPE:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 21)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "ARGUMENTS:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 21)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "EXE LOCATION:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_Add_Process
        '
        Me.Button_Add_Process.Location = New System.Drawing.Point(306, 23)
        Me.Button_Add_Process.Name = "Button_Add_Process"
        Me.Button_Add_Process.Size = New System.Drawing.Size(75, 21)
        Me.Button_Add_Process.TabIndex = 2
        Me.Button_Add_Process.Text = "ADD"
        Me.Button_Add_Process.UseVisualStyleBackColor = True
        '
        'Button_Remove_Process
        '
        Me.Button_Remove_Process.ForeColor = System.Drawing.Color.DarkRed
        Me.Button_Remove_Process.Location = New System.Drawing.Point(468, 23)
        Me.Button_Remove_Process.Name = "Button_Remove_Process"
        Me.Button_Remove_Process.Size = New System.Drawing.Size(75, 21)
        Me.Button_Remove_Process.TabIndex = 4
        Me.Button_Remove_Process.Text = "REMOVE"
        Me.Button_Remove_Process.UseVisualStyleBackColor = True
        '
        'Combo_Process_Name
        '
        Me.Combo_Process_Name.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo_Process_Name.FormattingEnabled = True
        Me.Combo_Process_Name.Location = New System.Drawing.Point(7, 23)
        Me.Combo_Process_Name.Name = "Combo_Process_Name"
        Me.Combo_Process_Name.Size = New System.Drawing.Size(293, 21)
        Me.Combo_Process_Name.TabIndex = 1
        '
        'Button_Exit
        '
        Me.Button_Exit.Location = New System.Drawing.Point(487, 305)
        Me.Button_Exit.Name = "Button_Exit"
        Me.Button_Exit.Size = New System.Drawing.Size(75, 23)
        Me.Button_Exit.TabIndex = 5
        Me.Button_Exit.Text = "EXIT"
        Me.Button_Exit.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Label_Status_Header, Me.Label_Status_Info})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 340)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(574, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'Label_Status_Header
        '
        Me.Label_Status_Header.ForeColor = System.Drawing.Color.DarkRed
        Me.Label_Status_Header.Name = "Label_Status_Header"
        Me.Label_Status_Header.Size = New System.Drawing.Size(64, 17)
        Me.Label_Status_Header.Text = "LAST RUN:"
        '
        'Label_Status_Info
        '
        Me.Label_Status_Info.Name = "Label_Status_Info"
        Me.Label_Status_Info.Size = New System.Drawing.Size(146, 17)
        Me.Label_Status_Info.Text = "12-27-1977 @ 10:15:33 AM"
        '
        'Picture_Logo
        '
        Me.Picture_Logo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Picture_Logo.Image = Global.My.Resources.Resources.ql_logo
        Me.Picture_Logo.Location = New System.Drawing.Point(13, 13)
        Me.Picture_Logo.Name = "Picture_Logo"
        Me.Picture_Logo.Size = New System.Drawing.Size(549, 74)
        Me.Picture_Logo.TabIndex = 0
        Me.Picture_Logo.TabStop = False
        '
        'Config
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(574, 362)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Button_Exit)
        Me.Controls.Add(Me.Group_Process_Info)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Picture_Logo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Config"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "QuickLaunch"
        Me.GroupBox1.ResumeLayout(False)
        Me.Group_Process_Info.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.Picture_Logo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Picture_Logo As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Combo_Emu_Select As System.Windows.Forms.ComboBox
    Friend WithEvents Group_Process_Info As System.Windows.Forms.GroupBox
    Friend WithEvents Label_Launch_Type As System.Windows.Forms.Label
    Friend WithEvents Label_Process_Args As System.Windows.Forms.Label
    Friend WithEvents Label_Process_Location As System.Windows.Forms.Label
    Friend WithEvents Button_Edit_Process As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button_Add_Process As System.Windows.Forms.Button
    Friend WithEvents Button_Remove_Process As System.Windows.Forms.Button
    Friend WithEvents Combo_Process_Name As System.Windows.Forms.ComboBox
    Friend WithEvents Button_Exit As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Label_Status_Header As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Label_Status_Info As System.Windows.Forms.ToolStripStatusLabel
End Class
