<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RealtimeConfigurationForInstance
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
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
        Me.PhysicalCPULabel = New System.Windows.Forms.Label()
        Me.LogicalCPULabel = New System.Windows.Forms.Label()
        Me.StartTimeLabel = New System.Windows.Forms.Label()
        Me.InstallDateLabel = New System.Windows.Forms.Label()
        Me.vmTypeLabel = New System.Windows.Forms.Label()
        Me.ServerNameLabel = New System.Windows.Forms.Label()
        Me.ServerAndOSLabel = New System.Windows.Forms.Label()
        Me.SqlVersion = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'PhysicalCPULabel
        '
        Me.PhysicalCPULabel.AutoSize = True
        Me.PhysicalCPULabel.ForeColor = System.Drawing.Color.Black
        Me.PhysicalCPULabel.Location = New System.Drawing.Point(285, 5)
        Me.PhysicalCPULabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PhysicalCPULabel.Name = "PhysicalCPULabel"
        Me.PhysicalCPULabel.Size = New System.Drawing.Size(103, 17)
        Me.PhysicalCPULabel.TabIndex = 0
        Me.PhysicalCPULabel.Text = "Physical CPUs:"
        '
        'LogicalCPULabel
        '
        Me.LogicalCPULabel.AutoSize = True
        Me.LogicalCPULabel.ForeColor = System.Drawing.Color.Black
        Me.LogicalCPULabel.Location = New System.Drawing.Point(285, 27)
        Me.LogicalCPULabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LogicalCPULabel.Name = "LogicalCPULabel"
        Me.LogicalCPULabel.Size = New System.Drawing.Size(96, 17)
        Me.LogicalCPULabel.TabIndex = 1
        Me.LogicalCPULabel.Text = "Logical CPUs:"
        '
        'StartTimeLabel
        '
        Me.StartTimeLabel.AutoSize = True
        Me.StartTimeLabel.ForeColor = System.Drawing.Color.Black
        Me.StartTimeLabel.Location = New System.Drawing.Point(503, 5)
        Me.StartTimeLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.StartTimeLabel.Name = "StartTimeLabel"
        Me.StartTimeLabel.Size = New System.Drawing.Size(155, 17)
        Me.StartTimeLabel.TabIndex = 2
        Me.StartTimeLabel.Text = "SQL Server Start Time:"
        '
        'InstallDateLabel
        '
        Me.InstallDateLabel.AutoSize = True
        Me.InstallDateLabel.ForeColor = System.Drawing.Color.Black
        Me.InstallDateLabel.Location = New System.Drawing.Point(503, 27)
        Me.InstallDateLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.InstallDateLabel.Name = "InstallDateLabel"
        Me.InstallDateLabel.Size = New System.Drawing.Size(160, 17)
        Me.InstallDateLabel.TabIndex = 3
        Me.InstallDateLabel.Text = "SQL Server Install Date:"
        '
        'vmTypeLabel
        '
        Me.vmTypeLabel.AutoSize = True
        Me.vmTypeLabel.ForeColor = System.Drawing.Color.Black
        Me.vmTypeLabel.Location = New System.Drawing.Point(5, 50)
        Me.vmTypeLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.vmTypeLabel.Name = "vmTypeLabel"
        Me.vmTypeLabel.Size = New System.Drawing.Size(68, 17)
        Me.vmTypeLabel.TabIndex = 4
        Me.vmTypeLabel.Text = "VM Type:"
        '
        'ServerNameLabel
        '
        Me.ServerNameLabel.AutoSize = True
        Me.ServerNameLabel.ForeColor = System.Drawing.Color.Black
        Me.ServerNameLabel.Location = New System.Drawing.Point(5, 27)
        Me.ServerNameLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ServerNameLabel.Name = "ServerNameLabel"
        Me.ServerNameLabel.Size = New System.Drawing.Size(95, 17)
        Me.ServerNameLabel.TabIndex = 5
        Me.ServerNameLabel.Text = "Server Name:"
        '
        'ServerAndOSLabel
        '
        Me.ServerAndOSLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ServerAndOSLabel.AutoSize = True
        Me.ServerAndOSLabel.ForeColor = System.Drawing.Color.Black
        Me.ServerAndOSLabel.Location = New System.Drawing.Point(4, 71)
        Me.ServerAndOSLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ServerAndOSLabel.Name = "ServerAndOSLabel"
        Me.ServerAndOSLabel.Size = New System.Drawing.Size(106, 17)
        Me.ServerAndOSLabel.TabIndex = 6
        Me.ServerAndOSLabel.Text = "Server and OS:"
        '
        'SqlVersion
        '
        Me.SqlVersion.AutoSize = True
        Me.SqlVersion.ForeColor = System.Drawing.Color.Black
        Me.SqlVersion.Location = New System.Drawing.Point(285, 50)
        Me.SqlVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.SqlVersion.Name = "SqlVersion"
        Me.SqlVersion.Size = New System.Drawing.Size(92, 17)
        Me.SqlVersion.TabIndex = 7
        Me.SqlVersion.Text = "SQL Version:"
        '
        'RealtimeConfigurationForInstance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.SqlVersion)
        Me.Controls.Add(Me.ServerAndOSLabel)
        Me.Controls.Add(Me.ServerNameLabel)
        Me.Controls.Add(Me.vmTypeLabel)
        Me.Controls.Add(Me.InstallDateLabel)
        Me.Controls.Add(Me.StartTimeLabel)
        Me.Controls.Add(Me.LogicalCPULabel)
        Me.Controls.Add(Me.PhysicalCPULabel)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "RealtimeConfigurationForInstance"
        Me.Size = New System.Drawing.Size(835, 96)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PhysicalCPULabel As System.Windows.Forms.Label
    Friend WithEvents LogicalCPULabel As System.Windows.Forms.Label
    Friend WithEvents StartTimeLabel As System.Windows.Forms.Label
    Friend WithEvents InstallDateLabel As System.Windows.Forms.Label
    Friend WithEvents vmTypeLabel As System.Windows.Forms.Label
    Friend WithEvents ServerNameLabel As System.Windows.Forms.Label
    Friend WithEvents ServerAndOSLabel As System.Windows.Forms.Label
    Friend WithEvents SqlVersion As System.Windows.Forms.Label

End Class
