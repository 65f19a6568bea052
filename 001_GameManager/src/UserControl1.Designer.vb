<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserControl1
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtGame = New System.Windows.Forms.TextBox
        Me.txtDesc = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtManu = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtYear = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtType = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.cmdDelete = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.DropImport = New System.Windows.Forms.ComboBox
        Me.cmdImport = New System.Windows.Forms.Button
        Me.lblMissing = New System.Windows.Forms.Label
        Me.cmdLaunch = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.DropRating = New System.Windows.Forms.ComboBox
        Me.chkHideDMD = New System.Windows.Forms.CheckBox
        Me.chkHideBackGlass = New System.Windows.Forms.CheckBox
        Me.chkEnabled = New System.Windows.Forms.CheckBox
        Me.cmdROM = New System.Windows.Forms.Button
        Me.DropGrid = New System.Windows.Forms.ComboBox
        Me.cmdImportTable = New System.Windows.Forms.Button
        Me.cmdImportB2S = New System.Windows.Forms.Button
        Me.CmdImpRom = New System.Windows.Forms.Button
        Me.chkHideTopper = New System.Windows.Forms.CheckBox
        Me.cmdVideo = New System.Windows.Forms.Button
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(126, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Game"
        '
        'txtGame
        '
        Me.txtGame.Location = New System.Drawing.Point(205, 3)
        Me.txtGame.Name = "txtGame"
        Me.txtGame.Size = New System.Drawing.Size(299, 20)
        Me.txtGame.TabIndex = 1
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(205, 25)
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(299, 20)
        Me.txtDesc.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(126, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Description"
        '
        'txtManu
        '
        Me.txtManu.Location = New System.Drawing.Point(205, 47)
        Me.txtManu.Name = "txtManu"
        Me.txtManu.Size = New System.Drawing.Size(220, 20)
        Me.txtManu.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(126, 50)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Manufacturer"
        '
        'txtYear
        '
        Me.txtYear.Location = New System.Drawing.Point(510, 48)
        Me.txtYear.Name = "txtYear"
        Me.txtYear.Size = New System.Drawing.Size(66, 20)
        Me.txtYear.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(475, 51)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Year"
        '
        'txtType
        '
        Me.txtType.Location = New System.Drawing.Point(510, 70)
        Me.txtType.Name = "txtType"
        Me.txtType.Size = New System.Drawing.Size(66, 20)
        Me.txtType.TabIndex = 13
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(473, 73)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(31, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Type"
        '
        'cmdDelete
        '
        Me.cmdDelete.Location = New System.Drawing.Point(13, 2)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(103, 23)
        Me.cmdDelete.TabIndex = 15
        Me.cmdDelete.Text = "Delete"
        Me.cmdDelete.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(510, 1)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(66, 23)
        Me.Button1.TabIndex = 16
        Me.Button1.Text = "Select"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(13, 26)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(103, 64)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 14
        Me.PictureBox1.TabStop = False
        '
        'DropImport
        '
        Me.DropImport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropImport.FormattingEnabled = True
        Me.DropImport.Items.AddRange(New Object() {"- All Online -", "Wheel", "Playfield", "Backglass", "Instructions", "Flyer", "Audio", "Launch Audio", "DMD", "Real DMD", "Topper"})
        Me.DropImport.Location = New System.Drawing.Point(585, 2)
        Me.DropImport.Name = "DropImport"
        Me.DropImport.Size = New System.Drawing.Size(80, 21)
        Me.DropImport.TabIndex = 17
        '
        'cmdImport
        '
        Me.cmdImport.Location = New System.Drawing.Point(585, 24)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(80, 23)
        Me.cmdImport.TabIndex = 18
        Me.cmdImport.Text = "Import"
        Me.cmdImport.UseVisualStyleBackColor = True
        '
        'lblMissing
        '
        Me.lblMissing.Location = New System.Drawing.Point(582, 50)
        Me.lblMissing.Name = "lblMissing"
        Me.lblMissing.Size = New System.Drawing.Size(181, 55)
        Me.lblMissing.TabIndex = 19
        Me.lblMissing.Text = "Missing:"
        '
        'cmdLaunch
        '
        Me.cmdLaunch.Location = New System.Drawing.Point(672, 24)
        Me.cmdLaunch.Name = "cmdLaunch"
        Me.cmdLaunch.Size = New System.Drawing.Size(57, 23)
        Me.cmdLaunch.TabIndex = 20
        Me.cmdLaunch.Text = "Launch"
        Me.cmdLaunch.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(510, 24)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(66, 23)
        Me.Button2.TabIndex = 21
        Me.Button2.Text = "Select"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'DropRating
        '
        Me.DropRating.CausesValidation = False
        Me.DropRating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropRating.FormattingEnabled = True
        Me.DropRating.Items.AddRange(New Object() {"Not Rated", "1/5", "2/5", "3/5", "4/5", "5/5"})
        Me.DropRating.Location = New System.Drawing.Point(673, 2)
        Me.DropRating.Name = "DropRating"
        Me.DropRating.Size = New System.Drawing.Size(158, 21)
        Me.DropRating.TabIndex = 22
        '
        'chkHideDMD
        '
        Me.chkHideDMD.AutoSize = True
        Me.chkHideDMD.Location = New System.Drawing.Point(205, 73)
        Me.chkHideDMD.Name = "chkHideDMD"
        Me.chkHideDMD.Size = New System.Drawing.Size(76, 17)
        Me.chkHideDMD.TabIndex = 23
        Me.chkHideDMD.Text = "Hide DMD"
        Me.chkHideDMD.UseVisualStyleBackColor = True
        '
        'chkHideBackGlass
        '
        Me.chkHideBackGlass.AutoSize = True
        Me.chkHideBackGlass.Location = New System.Drawing.Point(287, 73)
        Me.chkHideBackGlass.Name = "chkHideBackGlass"
        Me.chkHideBackGlass.Size = New System.Drawing.Size(100, 17)
        Me.chkHideBackGlass.TabIndex = 24
        Me.chkHideBackGlass.Text = "Hide Backglass"
        Me.chkHideBackGlass.UseVisualStyleBackColor = True
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(129, 73)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(65, 17)
        Me.chkEnabled.TabIndex = 25
        Me.chkEnabled.Text = "Enabled"
        Me.chkEnabled.UseVisualStyleBackColor = True
        '
        'cmdROM
        '
        Me.cmdROM.Location = New System.Drawing.Point(393, 69)
        Me.cmdROM.Name = "cmdROM"
        Me.cmdROM.Size = New System.Drawing.Size(74, 22)
        Me.cmdROM.TabIndex = 26
        Me.cmdROM.Text = "ROM"
        Me.cmdROM.UseVisualStyleBackColor = True
        Me.cmdROM.Visible = False
        '
        'DropGrid
        '
        Me.DropGrid.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropGrid.FormattingEnabled = True
        Me.DropGrid.Location = New System.Drawing.Point(387, 69)
        Me.DropGrid.Name = "DropGrid"
        Me.DropGrid.Size = New System.Drawing.Size(80, 21)
        Me.DropGrid.TabIndex = 27
        Me.DropGrid.Visible = False
        '
        'cmdImportTable
        '
        Me.cmdImportTable.Location = New System.Drawing.Point(837, 0)
        Me.cmdImportTable.Name = "cmdImportTable"
        Me.cmdImportTable.Size = New System.Drawing.Size(103, 23)
        Me.cmdImportTable.TabIndex = 28
        Me.cmdImportTable.Text = "Import Table"
        Me.cmdImportTable.UseVisualStyleBackColor = True
        '
        'cmdImportB2S
        '
        Me.cmdImportB2S.Location = New System.Drawing.Point(837, 24)
        Me.cmdImportB2S.Name = "cmdImportB2S"
        Me.cmdImportB2S.Size = New System.Drawing.Size(103, 23)
        Me.cmdImportB2S.TabIndex = 29
        Me.cmdImportB2S.Text = "Import Direct B2S"
        Me.cmdImportB2S.UseVisualStyleBackColor = True
        '
        'CmdImpRom
        '
        Me.CmdImpRom.Location = New System.Drawing.Point(837, 51)
        Me.CmdImpRom.Name = "CmdImpRom"
        Me.CmdImpRom.Size = New System.Drawing.Size(103, 23)
        Me.CmdImpRom.TabIndex = 30
        Me.CmdImpRom.Text = "Import ROM"
        Me.CmdImpRom.UseVisualStyleBackColor = True
        '
        'chkHideTopper
        '
        Me.chkHideTopper.AutoSize = True
        Me.chkHideTopper.Location = New System.Drawing.Point(129, 90)
        Me.chkHideTopper.Name = "chkHideTopper"
        Me.chkHideTopper.Size = New System.Drawing.Size(85, 17)
        Me.chkHideTopper.TabIndex = 31
        Me.chkHideTopper.Text = "Hide Topper"
        Me.chkHideTopper.UseVisualStyleBackColor = True
        '
        'cmdVideo
        '
        Me.cmdVideo.Location = New System.Drawing.Point(735, 24)
        Me.cmdVideo.Name = "cmdVideo"
        Me.cmdVideo.Size = New System.Drawing.Size(96, 23)
        Me.cmdVideo.TabIndex = 32
        Me.cmdVideo.Text = "Create Videos"
        Me.cmdVideo.UseVisualStyleBackColor = True
        '
        'UserControl1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.cmdVideo)
        Me.Controls.Add(Me.chkHideTopper)
        Me.Controls.Add(Me.CmdImpRom)
        Me.Controls.Add(Me.cmdImportB2S)
        Me.Controls.Add(Me.cmdImportTable)
        Me.Controls.Add(Me.DropGrid)
        Me.Controls.Add(Me.cmdROM)
        Me.Controls.Add(Me.chkEnabled)
        Me.Controls.Add(Me.chkHideBackGlass)
        Me.Controls.Add(Me.chkHideDMD)
        Me.Controls.Add(Me.DropRating)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.cmdLaunch)
        Me.Controls.Add(Me.lblMissing)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.DropImport)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.txtType)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtYear)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtManu)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtDesc)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtGame)
        Me.Controls.Add(Me.Label1)
        Me.Name = "UserControl1"
        Me.Size = New System.Drawing.Size(944, 110)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtGame As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtManu As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtYear As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtType As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents DropImport As System.Windows.Forms.ComboBox
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents lblMissing As System.Windows.Forms.Label
    Friend WithEvents cmdLaunch As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents DropRating As System.Windows.Forms.ComboBox
    Friend WithEvents chkHideDMD As System.Windows.Forms.CheckBox
    Friend WithEvents chkHideBackGlass As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents cmdROM As System.Windows.Forms.Button
    Friend WithEvents DropGrid As System.Windows.Forms.ComboBox
    Friend WithEvents cmdImportTable As System.Windows.Forms.Button
    Friend WithEvents cmdImportB2S As System.Windows.Forms.Button
    Friend WithEvents CmdImpRom As System.Windows.Forms.Button
    Friend WithEvents chkHideTopper As System.Windows.Forms.CheckBox
    Friend WithEvents cmdVideo As System.Windows.Forms.Button

End Class
