<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.DropSystem = New System.Windows.Forms.ComboBox
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdNewList = New System.Windows.Forms.Button
        Me.cmdVideos = New System.Windows.Forms.Button
        Me.PanelList = New System.Windows.Forms.FlowLayoutPanel
        Me.PanelDownloading = New System.Windows.Forms.Panel
        Me.lblDownloading = New System.Windows.Forms.Label
        Me.PanelTop.SuspendLayout()
        Me.PanelDownloading.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.DropSystem)
        Me.PanelTop.Controls.Add(Me.cmdAdd)
        Me.PanelTop.Controls.Add(Me.cmdSave)
        Me.PanelTop.Controls.Add(Me.cmdNewList)
        Me.PanelTop.Controls.Add(Me.cmdVideos)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(984, 34)
        '
        'DropSystem
        '
        Me.DropSystem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropSystem.Location = New System.Drawing.Point(8, 6)
        Me.DropSystem.Name = "DropSystem"
        Me.DropSystem.Size = New System.Drawing.Size(220, 21)
        Me.DropSystem.TabIndex = 0
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(240, 5)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(90, 23)
        Me.cmdAdd.TabIndex = 1
        Me.cmdAdd.Text = "Add Game"
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(336, 5)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(90, 23)
        Me.cmdSave.TabIndex = 2
        Me.cmdSave.Text = "Save"
        '
        'cmdNewList
        '
        Me.cmdNewList.Location = New System.Drawing.Point(432, 5)
        Me.cmdNewList.Name = "cmdNewList"
        Me.cmdNewList.Size = New System.Drawing.Size(90, 23)
        Me.cmdNewList.TabIndex = 3
        Me.cmdNewList.Text = "New List"
        '
        'cmdVideos
        '
        Me.cmdVideos.Location = New System.Drawing.Point(528, 5)
        Me.cmdVideos.Name = "cmdVideos"
        Me.cmdVideos.Size = New System.Drawing.Size(110, 23)
        Me.cmdVideos.TabIndex = 4
        Me.cmdVideos.Text = "Create Videos"
        '
        'PanelList
        '
        Me.PanelList.AutoScroll = True
        Me.PanelList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelList.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.PanelList.WrapContents = False
        Me.PanelList.Name = "PanelList"
        Me.PanelList.TabIndex = 5
        '
        'PanelDownloading
        '
        Me.PanelDownloading.Controls.Add(Me.lblDownloading)
        Me.PanelDownloading.Name = "PanelDownloading"
        Me.PanelDownloading.Visible = False
        '
        'lblDownloading
        '
        Me.lblDownloading.AutoSize = True
        Me.lblDownloading.Location = New System.Drawing.Point(20, 20)
        Me.lblDownloading.Name = "lblDownloading"
        Me.lblDownloading.Text = "Downloading..."
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 600)
        Me.Controls.Add(Me.PanelList)
        Me.Controls.Add(Me.PanelDownloading)
        Me.Controls.Add(Me.PanelTop)
        Me.Name = "Form1"
        Me.Text = "Game Manager"
        Me.PanelTop.ResumeLayout(False)
        Me.PanelDownloading.ResumeLayout(False)
        Me.PanelDownloading.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents DropSystem As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdNewList As System.Windows.Forms.Button
    Friend WithEvents cmdVideos As System.Windows.Forms.Button
    Friend WithEvents PanelList As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PanelDownloading As System.Windows.Forms.Panel
    Friend WithEvents lblDownloading As System.Windows.Forms.Label
End Class
