<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HistoricReportingControl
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
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.Connections1 = New DatabaseHealth2.Connections()
        Me.CpuLoad1 = New DatabaseHealth2.CpuLoad()
        Me.PageLifeExpectancy1 = New DatabaseHealth2.PageLifeExpectancy()
        Me.PlanCacheHitRatio1 = New DatabaseHealth2.PlanCacheHitRatio()
        Me.WaitsQueries1 = New DatabaseHealth2.WaitsQueries()
        Me.WaitsChart1 = New DatabaseHealth2.WaitsChart()
        Me.HistoricToolbar1 = New DatabaseHealth2.HistoricToolbar()
        Me.SuspendLayout()
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 387)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(478, 18)
        Me.HScrollBar1.TabIndex = 7
        '
        'Connections1
        '
        Me.Connections1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Connections1.Location = New System.Drawing.Point(323, 233)
        Me.Connections1.Name = "Connections1"
        Me.Connections1.Size = New System.Drawing.Size(150, 150)
        Me.Connections1.TabIndex = 6
        '
        'CpuLoad1
        '
        Me.CpuLoad1.BackColor = System.Drawing.Color.SteelBlue
        Me.CpuLoad1.Location = New System.Drawing.Point(163, 233)
        Me.CpuLoad1.Name = "CpuLoad1"
        Me.CpuLoad1.Size = New System.Drawing.Size(150, 150)
        Me.CpuLoad1.TabIndex = 5
        '
        'PageLifeExpectancy1
        '
        Me.PageLifeExpectancy1.BackColor = System.Drawing.Color.Linen
        Me.PageLifeExpectancy1.Location = New System.Drawing.Point(163, 77)
        Me.PageLifeExpectancy1.Name = "PageLifeExpectancy1"
        Me.PageLifeExpectancy1.Size = New System.Drawing.Size(150, 150)
        Me.PageLifeExpectancy1.TabIndex = 4
        '
        'PlanCacheHitRatio1
        '
        Me.PlanCacheHitRatio1.BackColor = System.Drawing.Color.PaleVioletRed
        Me.PlanCacheHitRatio1.Location = New System.Drawing.Point(323, 76)
        Me.PlanCacheHitRatio1.Name = "PlanCacheHitRatio1"
        Me.PlanCacheHitRatio1.Size = New System.Drawing.Size(150, 150)
        Me.PlanCacheHitRatio1.TabIndex = 3
        '
        'WaitsQueries1
        '
        Me.WaitsQueries1.BackColor = System.Drawing.Color.DarkBlue
        Me.WaitsQueries1.Location = New System.Drawing.Point(6, 233)
        Me.WaitsQueries1.Name = "WaitsQueries1"
        Me.WaitsQueries1.Size = New System.Drawing.Size(150, 150)
        Me.WaitsQueries1.TabIndex = 2
        '
        'WaitsChart1
        '
        Me.WaitsChart1.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.WaitsChart1.Location = New System.Drawing.Point(6, 76)
        Me.WaitsChart1.Name = "WaitsChart1"
        Me.WaitsChart1.Size = New System.Drawing.Size(150, 150)
        Me.WaitsChart1.TabIndex = 1
        '
        'HistoricToolbar1
        '
        Me.HistoricToolbar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HistoricToolbar1.BackColor = System.Drawing.Color.Chartreuse
        Me.HistoricToolbar1.Location = New System.Drawing.Point(0, 0)
        Me.HistoricToolbar1.Name = "HistoricToolbar1"
        Me.HistoricToolbar1.Size = New System.Drawing.Size(478, 70)
        Me.HistoricToolbar1.TabIndex = 0
        '
        'HistoricReportingControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkSalmon
        Me.Controls.Add(Me.HScrollBar1)
        Me.Controls.Add(Me.Connections1)
        Me.Controls.Add(Me.CpuLoad1)
        Me.Controls.Add(Me.PageLifeExpectancy1)
        Me.Controls.Add(Me.PlanCacheHitRatio1)
        Me.Controls.Add(Me.WaitsQueries1)
        Me.Controls.Add(Me.WaitsChart1)
        Me.Controls.Add(Me.HistoricToolbar1)
        Me.Name = "HistoricReportingControl"
        Me.Size = New System.Drawing.Size(478, 405)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents HistoricToolbar1 As DatabaseHealth2.HistoricToolbar
    Friend WithEvents WaitsChart1 As DatabaseHealth2.WaitsChart
    Friend WithEvents WaitsQueries1 As DatabaseHealth2.WaitsQueries
    Friend WithEvents PlanCacheHitRatio1 As DatabaseHealth2.PlanCacheHitRatio
    Friend WithEvents PageLifeExpectancy1 As DatabaseHealth2.PageLifeExpectancy
    Friend WithEvents CpuLoad1 As DatabaseHealth2.CpuLoad
    Friend WithEvents Connections1 As DatabaseHealth2.Connections
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar

End Class
