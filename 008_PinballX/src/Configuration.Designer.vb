<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Configuration
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Configuration))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DropEvent = New System.Windows.Forms.ComboBox()
        Me.CMDAddCMD = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.CmdTest = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 57)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(760, 428)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Event:"
        '
        'DropEvent
        '
        Me.DropEvent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropEvent.FormattingEnabled = True
        Me.DropEvent.Items.AddRange(New Object() {"Item Select", "Item Select in attract mode", "Item Launch"})
        Me.DropEvent.Location = New System.Drawing.Point(56, 12)
        Me.DropEvent.Name = "DropEvent"
        Me.DropEvent.Size = New System.Drawing.Size(271, 21)
        Me.DropEvent.TabIndex = 2
        '
        'CMDAddCMD
        '
        Me.CMDAddCMD.Location = New System.Drawing.Point(333, 10)
        Me.CMDAddCMD.Name = "CMDAddCMD"
        Me.CMDAddCMD.Size = New System.Drawing.Size(143, 23)
        Me.CMDAddCMD.TabIndex = 3
        Me.CMDAddCMD.Text = "Add Command"
        Me.CMDAddCMD.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'CmdTest
        '
        Me.CmdTest.Location = New System.Drawing.Point(482, 10)
        Me.CmdTest.Name = "CmdTest"
        Me.CmdTest.Size = New System.Drawing.Size(143, 23)
        Me.CmdTest.TabIndex = 4
        Me.CmdTest.Text = "Test"
        Me.CmdTest.UseVisualStyleBackColor = True
        '
        'Configuration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 485)
        Me.Controls.Add(Me.CmdTest)
        Me.Controls.Add(Me.CMDAddCMD)
        Me.Controls.Add(Me.DropEvent)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Configuration"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DropEvent As System.Windows.Forms.ComboBox
    Friend WithEvents CMDAddCMD As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents CmdTest As System.Windows.Forms.Button

End Class
