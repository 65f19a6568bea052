<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_CMD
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
        Me.DropDevice = New System.Windows.Forms.ComboBox()
        Me.DropAction = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPorts = New System.Windows.Forms.TextBox()
        Me.CmdPorts = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtWait = New System.Windows.Forms.TextBox()
        Me.CmdDelete = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'DropDevice
        '
        Me.DropDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropDevice.FormattingEnabled = True
        Me.DropDevice.Items.AddRange(New Object() {"Device 1", "Device 2", "Device 3", "Device 4", "Device 5", "Device 6", "Device 7", "Device 8", "Device 9", "Device 10", "Device 11", "Device 12", "Device 13", "Device 14", "Device 15", "Device 16"})
        Me.DropDevice.Location = New System.Drawing.Point(3, 4)
        Me.DropDevice.Name = "DropDevice"
        Me.DropDevice.Size = New System.Drawing.Size(90, 21)
        Me.DropDevice.TabIndex = 0
        '
        'DropAction
        '
        Me.DropAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DropAction.FormattingEnabled = True
        Me.DropAction.Items.AddRange(New Object() {"LED On", "LED Off", "All LED Off", "Wait", "Loop"})
        Me.DropAction.Location = New System.Drawing.Point(99, 4)
        Me.DropAction.Name = "DropAction"
        Me.DropAction.Size = New System.Drawing.Size(110, 21)
        Me.DropAction.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(215, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Ports:"
        '
        'txtPorts
        '
        Me.txtPorts.Location = New System.Drawing.Point(255, 5)
        Me.txtPorts.Name = "txtPorts"
        Me.txtPorts.Size = New System.Drawing.Size(250, 20)
        Me.txtPorts.TabIndex = 3
        '
        'CmdPorts
        '
        Me.CmdPorts.Location = New System.Drawing.Point(511, 3)
        Me.CmdPorts.Name = "CmdPorts"
        Me.CmdPorts.Size = New System.Drawing.Size(30, 23)
        Me.CmdPorts.TabIndex = 4
        Me.CmdPorts.Text = "..."
        Me.CmdPorts.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(547, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Wait (ms):"
        '
        'txtWait
        '
        Me.txtWait.Location = New System.Drawing.Point(607, 5)
        Me.txtWait.Name = "txtWait"
        Me.txtWait.Size = New System.Drawing.Size(60, 20)
        Me.txtWait.TabIndex = 6
        '
        'CmdDelete
        '
        Me.CmdDelete.Location = New System.Drawing.Point(673, 3)
        Me.CmdDelete.Name = "CmdDelete"
        Me.CmdDelete.Size = New System.Drawing.Size(60, 23)
        Me.CmdDelete.TabIndex = 7
        Me.CmdDelete.Text = "Delete"
        Me.CmdDelete.UseVisualStyleBackColor = True
        '
        'UC_CMD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CmdDelete)
        Me.Controls.Add(Me.txtWait)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CmdPorts)
        Me.Controls.Add(Me.txtPorts)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DropAction)
        Me.Controls.Add(Me.DropDevice)
        Me.Name = "UC_CMD"
        Me.Size = New System.Drawing.Size(740, 31)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DropDevice As System.Windows.Forms.ComboBox
    Friend WithEvents DropAction As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPorts As System.Windows.Forms.TextBox
    Friend WithEvents CmdPorts As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtWait As System.Windows.Forms.TextBox
    Friend WithEvents CmdDelete As System.Windows.Forms.Button

End Class
