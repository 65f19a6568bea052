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
        Me.Group_Xpadder_EXE = New System.Windows.Forms.GroupBox
        Me.Button_Browse_EXE = New System.Windows.Forms.Button
        Me.Text_Xpadder_EXE = New System.Windows.Forms.TextBox
        Me.Group_Profiles = New System.Windows.Forms.GroupBox
        Me.Button_Remove_Profile = New System.Windows.Forms.Button
        Me.Button_Edit_P4 = New System.Windows.Forms.Button
        Me.Button_Edit_P3 = New System.Windows.Forms.Button
        Me.Button_Edit_P2 = New System.Windows.Forms.Button
        Me.Button_Edit_P1 = New System.Windows.Forms.Button
        Me.Label_P4 = New System.Windows.Forms.Label
        Me.Button_Browse_P4 = New System.Windows.Forms.Button
        Me.Text_P4 = New System.Windows.Forms.TextBox
        Me.Label_P3 = New System.Windows.Forms.Label
        Me.Button_Browse_P3 = New System.Windows.Forms.Button
        Me.Text_P3 = New System.Windows.Forms.TextBox
        Me.Label_P2 = New System.Windows.Forms.Label
        Me.Button_Browse_P2 = New System.Windows.Forms.Button
        Me.Text_P2 = New System.Windows.Forms.TextBox
        Me.Label_P1 = New System.Windows.Forms.Label
        Me.Button_Browse_P1 = New System.Windows.Forms.Button
        Me.Combo_Emulator = New System.Windows.Forms.ComboBox
        Me.Text_P1 = New System.Windows.Forms.TextBox
        Me.Button_Exit = New System.Windows.Forms.Button
        Me.Browse_EXE = New System.Windows.Forms.OpenFileDialog
        Me.Browse_Profile = New System.Windows.Forms.OpenFileDialog
        Me.Picture_Logo = New System.Windows.Forms.PictureBox
        Me.Group_Xpadder_EXE.SuspendLayout()
        Me.Group_Profiles.SuspendLayout()
        CType(Me.Picture_Logo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Group_Xpadder_EXE
        '
        Me.Group_Xpadder_EXE.Controls.Add(Me.Button_Browse_EXE)
        Me.Group_Xpadder_EXE.Controls.Add(Me.Text_Xpadder_EXE)
        Me.Group_Xpadder_EXE.Location = New System.Drawing.Point(12, 119)
        Me.Group_Xpadder_EXE.Name = "Group_Xpadder_EXE"
        Me.Group_Xpadder_EXE.Size = New System.Drawing.Size(401, 53)
        Me.Group_Xpadder_EXE.TabIndex = 0
        Me.Group_Xpadder_EXE.TabStop = False
        Me.Group_Xpadder_EXE.Text = "XPADDER.EXE"
        '
        'Button_Browse_EXE
        '
        Me.Button_Browse_EXE.Location = New System.Drawing.Point(361, 20)
        Me.Button_Browse_EXE.Name = "Button_Browse_EXE"
        Me.Button_Browse_EXE.Size = New System.Drawing.Size(33, 20)
        Me.Button_Browse_EXE.TabIndex = 1
        Me.Button_Browse_EXE.Text = "..."
        Me.Button_Browse_EXE.UseVisualStyleBackColor = True
        '
        'Text_Xpadder_EXE
        '
        Me.Text_Xpadder_EXE.BackColor = System.Drawing.Color.White
        Me.Text_Xpadder_EXE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Text_Xpadder_EXE.Location = New System.Drawing.Point(7, 20)
        Me.Text_Xpadder_EXE.Name = "Text_Xpadder_EXE"
        Me.Text_Xpadder_EXE.ReadOnly = True
        Me.Text_Xpadder_EXE.Size = New System.Drawing.Size(348, 20)
        Me.Text_Xpadder_EXE.TabIndex = 0
        '
        'Group_Profiles
        '
        Me.Group_Profiles.Controls.Add(Me.Button_Remove_Profile)
        Me.Group_Profiles.Controls.Add(Me.Button_Edit_P4)
        Me.Group_Profiles.Controls.Add(Me.Button_Edit_P3)
        Me.Group_Profiles.Controls.Add(Me.Button_Edit_P2)
        Me.Group_Profiles.Controls.Add(Me.Button_Edit_P1)
        Me.Group_Profiles.Controls.Add(Me.Label_P4)
        Me.Group_Profiles.Controls.Add(Me.Button_Browse_P4)
        Me.Group_Profiles.Controls.Add(Me.Text_P4)
        Me.Group_Profiles.Controls.Add(Me.Label_P3)
        Me.Group_Profiles.Controls.Add(Me.Button_Browse_P3)
        Me.Group_Profiles.Controls.Add(Me.Text_P3)
        Me.Group_Profiles.Controls.Add(Me.Label_P2)
        Me.Group_Profiles.Controls.Add(Me.Button_Browse_P2)
        Me.Group_Profiles.Controls.Add(Me.Text_P2)
        Me.Group_Profiles.Controls.Add(Me.Label_P1)
        Me.Group_Profiles.Controls.Add(Me.Button_Browse_P1)
        Me.Group_Profiles.Controls.Add(Me.Combo_Emulator)
        Me.Group_Profiles.Controls.Add(Me.Text_P1)
        Me.Group_Profiles.Enabled = False
        Me.Group_Profiles.Location = New System.Drawing.Point(12, 179)
        Me.Group_Profiles.Name = "Group_Profiles"
        Me.Group_Profiles.Size = New System.Drawing.Size(400, 197)
        Me.Group_Profiles.TabIndex = 2
        Me.Group_Profiles.TabStop = False
        Me.Group_Profiles.Text = "PROFILES"
        '
        'Button_Remove_Profile
        '
        Me.Button_Remove_Profile.ForeColor = System.Drawing.Color.Maroon
        Me.Button_Remove_Profile.Location = New System.Drawing.Point(238, 166)
        Me.Button_Remove_Profile.Name = "Button_Remove_Profile"
        Me.Button_Remove_Profile.Size = New System.Drawing.Size(156, 23)
        Me.Button_Remove_Profile.TabIndex = 19
        Me.Button_Remove_Profile.Text = "REMOVE PROFILES"
        Me.Button_Remove_Profile.UseVisualStyleBackColor = True
        '
        'Button_Edit_P4
        '
        Me.Button_Edit_P4.Location = New System.Drawing.Point(354, 134)
        Me.Button_Edit_P4.Name = "Button_Edit_P4"
        Me.Button_Edit_P4.Size = New System.Drawing.Size(40, 20)
        Me.Button_Edit_P4.TabIndex = 17
        Me.Button_Edit_P4.Text = "EDIT"
        Me.Button_Edit_P4.UseVisualStyleBackColor = True
        '
        'Button_Edit_P3
        '
        Me.Button_Edit_P3.Location = New System.Drawing.Point(354, 108)
        Me.Button_Edit_P3.Name = "Button_Edit_P3"
        Me.Button_Edit_P3.Size = New System.Drawing.Size(40, 20)
        Me.Button_Edit_P3.TabIndex = 16
        Me.Button_Edit_P3.Text = "EDIT"
        Me.Button_Edit_P3.UseVisualStyleBackColor = True
        '
        'Button_Edit_P2
        '
        Me.Button_Edit_P2.Location = New System.Drawing.Point(354, 82)
        Me.Button_Edit_P2.Name = "Button_Edit_P2"
        Me.Button_Edit_P2.Size = New System.Drawing.Size(40, 20)
        Me.Button_Edit_P2.TabIndex = 15
        Me.Button_Edit_P2.Text = "EDIT"
        Me.Button_Edit_P2.UseVisualStyleBackColor = True
        '
        'Button_Edit_P1
        '
        Me.Button_Edit_P1.Location = New System.Drawing.Point(354, 56)
        Me.Button_Edit_P1.Name = "Button_Edit_P1"
        Me.Button_Edit_P1.Size = New System.Drawing.Size(40, 20)
        Me.Button_Edit_P1.TabIndex = 14
        Me.Button_Edit_P1.Text = "EDIT"
        Me.Button_Edit_P1.UseVisualStyleBackColor = True
        '
        'Label_P4
        '
        Me.Label_P4.Location = New System.Drawing.Point(6, 134)
        Me.Label_P4.Name = "Label_P4"
        Me.Label_P4.Size = New System.Drawing.Size(65, 20)
        Me.Label_P4.TabIndex = 13
        Me.Label_P4.Text = "PROFILE 4:"
        Me.Label_P4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_Browse_P4
        '
        Me.Button_Browse_P4.Location = New System.Drawing.Point(315, 134)
        Me.Button_Browse_P4.Name = "Button_Browse_P4"
        Me.Button_Browse_P4.Size = New System.Drawing.Size(33, 20)
        Me.Button_Browse_P4.TabIndex = 12
        Me.Button_Browse_P4.Text = "..."
        Me.Button_Browse_P4.UseVisualStyleBackColor = True
        '
        'Text_P4
        '
        Me.Text_P4.BackColor = System.Drawing.Color.White
        Me.Text_P4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Text_P4.Location = New System.Drawing.Point(77, 134)
        Me.Text_P4.Name = "Text_P4"
        Me.Text_P4.ReadOnly = True
        Me.Text_P4.Size = New System.Drawing.Size(232, 20)
        Me.Text_P4.TabIndex = 11
        Me.Text_P4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label_P3
        '
        Me.Label_P3.Location = New System.Drawing.Point(6, 108)
        Me.Label_P3.Name = "Label_P3"
        Me.Label_P3.Size = New System.Drawing.Size(65, 20)
        Me.Label_P3.TabIndex = 10
        Me.Label_P3.Text = "PROFILE 3:"
        Me.Label_P3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_Browse_P3
        '
        Me.Button_Browse_P3.Location = New System.Drawing.Point(315, 108)
        Me.Button_Browse_P3.Name = "Button_Browse_P3"
        Me.Button_Browse_P3.Size = New System.Drawing.Size(33, 20)
        Me.Button_Browse_P3.TabIndex = 9
        Me.Button_Browse_P3.Text = "..."
        Me.Button_Browse_P3.UseVisualStyleBackColor = True
        '
        'Text_P3
        '
        Me.Text_P3.BackColor = System.Drawing.Color.White
        Me.Text_P3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Text_P3.Location = New System.Drawing.Point(77, 108)
        Me.Text_P3.Name = "Text_P3"
        Me.Text_P3.ReadOnly = True
        Me.Text_P3.Size = New System.Drawing.Size(232, 20)
        Me.Text_P3.TabIndex = 8
        Me.Text_P3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label_P2
        '
        Me.Label_P2.Location = New System.Drawing.Point(6, 82)
        Me.Label_P2.Name = "Label_P2"
        Me.Label_P2.Size = New System.Drawing.Size(65, 20)
        Me.Label_P2.TabIndex = 7
        Me.Label_P2.Text = "PROFILE 2:"
        Me.Label_P2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_Browse_P2
        '
        Me.Button_Browse_P2.Location = New System.Drawing.Point(315, 82)
        Me.Button_Browse_P2.Name = "Button_Browse_P2"
        Me.Button_Browse_P2.Size = New System.Drawing.Size(33, 20)
        Me.Button_Browse_P2.TabIndex = 6
        Me.Button_Browse_P2.Text = "..."
        Me.Button_Browse_P2.UseVisualStyleBackColor = True
        '
        'Text_P2
        '
        Me.Text_P2.BackColor = System.Drawing.Color.White
        Me.Text_P2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Text_P2.Location = New System.Drawing.Point(77, 82)
        Me.Text_P2.Name = "Text_P2"
        Me.Text_P2.ReadOnly = True
        Me.Text_P2.Size = New System.Drawing.Size(232, 20)
        Me.Text_P2.TabIndex = 5
        Me.Text_P2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label_P1
        '
        Me.Label_P1.Location = New System.Drawing.Point(6, 56)
        Me.Label_P1.Name = "Label_P1"
        Me.Label_P1.Size = New System.Drawing.Size(65, 20)
        Me.Label_P1.TabIndex = 4
        Me.Label_P1.Text = "PROFILE 1:"
        Me.Label_P1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_Browse_P1
        '
        Me.Button_Browse_P1.Location = New System.Drawing.Point(315, 56)
        Me.Button_Browse_P1.Name = "Button_Browse_P1"
        Me.Button_Browse_P1.Size = New System.Drawing.Size(33, 20)
        Me.Button_Browse_P1.TabIndex = 3
        Me.Button_Browse_P1.Text = "..."
        Me.Button_Browse_P1.UseVisualStyleBackColor = True
        '
        'Combo_Emulator
        '
        Me.Combo_Emulator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo_Emulator.FormattingEnabled = True
        Me.Combo_Emulator.Location = New System.Drawing.Point(7, 20)
        Me.Combo_Emulator.Name = "Combo_Emulator"
        Me.Combo_Emulator.Size = New System.Drawing.Size(387, 21)
        Me.Combo_Emulator.TabIndex = 0
        '
        'Text_P1
        '
        Me.Text_P1.BackColor = System.Drawing.Color.White
        Me.Text_P1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Text_P1.Location = New System.Drawing.Point(77, 56)
        Me.Text_P1.Name = "Text_P1"
        Me.Text_P1.ReadOnly = True
        Me.Text_P1.Size = New System.Drawing.Size(232, 20)
        Me.Text_P1.TabIndex = 2
        Me.Text_P1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Button_Exit
        '
        Me.Button_Exit.Location = New System.Drawing.Point(337, 382)
        Me.Button_Exit.Name = "Button_Exit"
        Me.Button_Exit.Size = New System.Drawing.Size(75, 23)
        Me.Button_Exit.TabIndex = 20
        Me.Button_Exit.Text = "EXIT"
        Me.Button_Exit.UseVisualStyleBackColor = True
        '
        'Browse_EXE
        '
        Me.Browse_EXE.Filter = "Xpadder|xpadder.exe|All Files|*.*"
        Me.Browse_EXE.RestoreDirectory = True
        '
        'Browse_Profile
        '
        Me.Browse_Profile.Filter = "Xpadder Profiles|*.xpadderprofile|All Files|*.*"
        Me.Browse_Profile.RestoreDirectory = True
        '
        'Picture_Logo
        '
        Me.Picture_Logo.Image = Global.My.Resources.Resources.xpadder
        Me.Picture_Logo.Location = New System.Drawing.Point(12, 13)
        Me.Picture_Logo.Name = "Picture_Logo"
        Me.Picture_Logo.Size = New System.Drawing.Size(400, 100)
        Me.Picture_Logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Picture_Logo.TabIndex = 1
        Me.Picture_Logo.TabStop = False
        '
        'Config
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(425, 419)
        Me.Controls.Add(Me.Button_Exit)
        Me.Controls.Add(Me.Group_Profiles)
        Me.Controls.Add(Me.Picture_Logo)
        Me.Controls.Add(Me.Group_Xpadder_EXE)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Config"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Xpadder Plugin (PinballX Edition)"
        Me.Group_Xpadder_EXE.ResumeLayout(False)
        Me.Group_Xpadder_EXE.PerformLayout()
        Me.Group_Profiles.ResumeLayout(False)
        Me.Group_Profiles.PerformLayout()
        CType(Me.Picture_Logo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Group_Xpadder_EXE As System.Windows.Forms.GroupBox
    Friend WithEvents Picture_Logo As System.Windows.Forms.PictureBox
    Friend WithEvents Button_Browse_EXE As System.Windows.Forms.Button
    Friend WithEvents Text_Xpadder_EXE As System.Windows.Forms.TextBox
    Friend WithEvents Group_Profiles As System.Windows.Forms.GroupBox
    Friend WithEvents Button_Remove_Profile As System.Windows.Forms.Button
    Friend WithEvents Button_Edit_P4 As System.Windows.Forms.Button
    Friend WithEvents Button_Edit_P3 As System.Windows.Forms.Button
    Friend WithEvents Button_Edit_P2 As System.Windows.Forms.Button
    Friend WithEvents Button_Edit_P1 As System.Windows.Forms.Button
    Friend WithEvents Label_P4 As System.Windows.Forms.Label
    Friend WithEvents Button_Browse_P4 As System.Windows.Forms.Button
    Friend WithEvents Text_P4 As System.Windows.Forms.TextBox
    Friend WithEvents Label_P3 As System.Windows.Forms.Label
    Friend WithEvents Button_Browse_P3 As System.Windows.Forms.Button
    Friend WithEvents Text_P3 As System.Windows.Forms.TextBox
    Friend WithEvents Label_P2 As System.Windows.Forms.Label
    Friend WithEvents Button_Browse_P2 As System.Windows.Forms.Button
    Friend WithEvents Text_P2 As System.Windows.Forms.TextBox
    Friend WithEvents Label_P1 As System.Windows.Forms.Label
    Friend WithEvents Button_Browse_P1 As System.Windows.Forms.Button
    Friend WithEvents Combo_Emulator As System.Windows.Forms.ComboBox
    Friend WithEvents Text_P1 As System.Windows.Forms.TextBox
    Friend WithEvents Button_Exit As System.Windows.Forms.Button
    Friend WithEvents Browse_EXE As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Browse_Profile As System.Windows.Forms.OpenFileDialog
End Class
