<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TechDebtOverviewControl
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
        Me.components = New System.ComponentModel.Container()
        Me.AnalyzeButton = New System.Windows.Forms.Button()
        Me.ListView1 = New DatabaseHealth2.EnhancedListView()
        Me.Score = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.objectId = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GenericProgressBar = New System.Windows.Forms.ProgressBar()
        Me.TotalScoreLabel = New System.Windows.Forms.Label()
        Me.TotalDebtLabel = New System.Windows.Forms.Label()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.StopAnalyzing = New System.Windows.Forms.Button()
        Me.CurrentLabel = New System.Windows.Forms.Label()
        Me.DebtTypeListView = New DatabaseHealth2.EnhancedListView()
        Me.Rank = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DebtScore = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Debt = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DebtType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DebtObjectListView = New DatabaseHealth2.EnhancedListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.object_id = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DebtByTypeLabel = New System.Windows.Forms.Label()
        Me.DebtByObjectLabel = New System.Windows.Forms.Label()
        Me.AllTechnicalDebtLabel = New System.Windows.Forms.Label()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.AnalyzeObjectButton = New System.Windows.Forms.Button()
        Me.btnClearFilter = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'AnalyzeButton
        '
        Me.AnalyzeButton.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AnalyzeButton.Location = New System.Drawing.Point(4, 3)
        Me.AnalyzeButton.Name = "AnalyzeButton"
        Me.AnalyzeButton.Size = New System.Drawing.Size(116, 23)
        Me.AnalyzeButton.TabIndex = 0
        Me.AnalyzeButton.Text = "Analyze Database"
        Me.AnalyzeButton.UseVisualStyleBackColor = False
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Score, Me.ColumnHeader8, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.objectId})
        Me.ListView1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListView1.FullRowSelect = True
        Me.ListView1.GridLines = True
        Me.ListView1.Location = New System.Drawing.Point(4, 263)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(522, 178)
        Me.ListView1.TabIndex = 1
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'Score
        '
        Me.Score.Text = "Score"
        Me.Score.Width = 50
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Debt"
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Name"
        Me.ColumnHeader2.Width = 200
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Message"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Link"
        '
        'objectId
        '
        Me.objectId.Width = 0
        '
        'GenericProgressBar
        '
        Me.GenericProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GenericProgressBar.Location = New System.Drawing.Point(4, 32)
        Me.GenericProgressBar.Name = "GenericProgressBar"
        Me.GenericProgressBar.Size = New System.Drawing.Size(522, 29)
        Me.GenericProgressBar.TabIndex = 18
        '
        'TotalScoreLabel
        '
        Me.TotalScoreLabel.AutoSize = True
        Me.TotalScoreLabel.Location = New System.Drawing.Point(246, 0)
        Me.TotalScoreLabel.Name = "TotalScoreLabel"
        Me.TotalScoreLabel.Size = New System.Drawing.Size(65, 13)
        Me.TotalScoreLabel.TabIndex = 19
        Me.TotalScoreLabel.Text = "Total Score:"
        '
        'TotalDebtLabel
        '
        Me.TotalDebtLabel.AutoSize = True
        Me.TotalDebtLabel.Location = New System.Drawing.Point(246, 16)
        Me.TotalDebtLabel.Name = "TotalDebtLabel"
        Me.TotalDebtLabel.Size = New System.Drawing.Size(60, 13)
        Me.TotalDebtLabel.TabIndex = 20
        Me.TotalDebtLabel.Text = "Total Debt:"
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'StopAnalyzing
        '
        Me.StopAnalyzing.BackColor = System.Drawing.SystemColors.ControlLight
        Me.StopAnalyzing.Location = New System.Drawing.Point(4, 4)
        Me.StopAnalyzing.Name = "StopAnalyzing"
        Me.StopAnalyzing.Size = New System.Drawing.Size(243, 23)
        Me.StopAnalyzing.TabIndex = 21
        Me.StopAnalyzing.Text = "Stop Analysis"
        Me.StopAnalyzing.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.StopAnalyzing.UseVisualStyleBackColor = False
        '
        'CurrentLabel
        '
        Me.CurrentLabel.AutoSize = True
        Me.CurrentLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CurrentLabel.Location = New System.Drawing.Point(373, 0)
        Me.CurrentLabel.Name = "CurrentLabel"
        Me.CurrentLabel.Size = New System.Drawing.Size(81, 16)
        Me.CurrentLabel.TabIndex = 22
        Me.CurrentLabel.Text = "Analyzing:"
        '
        'DebtTypeListView
        '
        Me.DebtTypeListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Rank, Me.DebtScore, Me.Debt, Me.DebtType})
        Me.DebtTypeListView.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.DebtTypeListView.FullRowSelect = True
        Me.DebtTypeListView.GridLines = True
        Me.DebtTypeListView.Location = New System.Drawing.Point(4, 109)
        Me.DebtTypeListView.Name = "DebtTypeListView"
        Me.DebtTypeListView.Size = New System.Drawing.Size(223, 102)
        Me.DebtTypeListView.TabIndex = 24
        Me.DebtTypeListView.UseCompatibleStateImageBehavior = False
        Me.DebtTypeListView.View = System.Windows.Forms.View.Details
        '
        'Rank
        '
        Me.Rank.Text = "Rank"
        '
        'DebtScore
        '
        Me.DebtScore.Text = "Score"
        '
        'Debt
        '
        Me.Debt.Text = "Debt"
        '
        'DebtType
        '
        Me.DebtType.Text = "Type"
        '
        'DebtObjectListView
        '
        Me.DebtObjectListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader5, Me.ColumnHeader7, Me.ColumnHeader6, Me.object_id})
        Me.DebtObjectListView.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!)
        Me.DebtObjectListView.FullRowSelect = True
        Me.DebtObjectListView.GridLines = True
        Me.DebtObjectListView.Location = New System.Drawing.Point(233, 109)
        Me.DebtObjectListView.Name = "DebtObjectListView"
        Me.DebtObjectListView.Size = New System.Drawing.Size(296, 102)
        Me.DebtObjectListView.TabIndex = 25
        Me.DebtObjectListView.UseCompatibleStateImageBehavior = False
        Me.DebtObjectListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Rank"
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Score"
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Debt"
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Object"
        '
        'object_id
        '
        Me.object_id.Text = "object_id"
        Me.object_id.Width = 0
        '
        'DebtByTypeLabel
        '
        Me.DebtByTypeLabel.AutoSize = True
        Me.DebtByTypeLabel.Location = New System.Drawing.Point(4, 90)
        Me.DebtByTypeLabel.Name = "DebtByTypeLabel"
        Me.DebtByTypeLabel.Size = New System.Drawing.Size(72, 13)
        Me.DebtByTypeLabel.TabIndex = 26
        Me.DebtByTypeLabel.Text = "Debt By Type"
        '
        'DebtByObjectLabel
        '
        Me.DebtByObjectLabel.AutoSize = True
        Me.DebtByObjectLabel.Location = New System.Drawing.Point(242, 90)
        Me.DebtByObjectLabel.Name = "DebtByObjectLabel"
        Me.DebtByObjectLabel.Size = New System.Drawing.Size(79, 13)
        Me.DebtByObjectLabel.TabIndex = 27
        Me.DebtByObjectLabel.Text = "Debt By Object"
        '
        'AllTechnicalDebtLabel
        '
        Me.AllTechnicalDebtLabel.AutoSize = True
        Me.AllTechnicalDebtLabel.Location = New System.Drawing.Point(4, 247)
        Me.AllTechnicalDebtLabel.Name = "AllTechnicalDebtLabel"
        Me.AllTechnicalDebtLabel.Size = New System.Drawing.Size(94, 13)
        Me.AllTechnicalDebtLabel.TabIndex = 28
        Me.AllTechnicalDebtLabel.Text = "All Technical Debt"
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Location = New System.Drawing.Point(233, 217)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(108, 54)
        Me.WebBrowser1.TabIndex = 29
        '
        'AnalyzeObjectButton
        '
        Me.AnalyzeObjectButton.BackColor = System.Drawing.SystemColors.ControlLight
        Me.AnalyzeObjectButton.Location = New System.Drawing.Point(126, 3)
        Me.AnalyzeObjectButton.Name = "AnalyzeObjectButton"
        Me.AnalyzeObjectButton.Size = New System.Drawing.Size(121, 23)
        Me.AnalyzeObjectButton.TabIndex = 30
        Me.AnalyzeObjectButton.Text = "Analyze Single Object"
        Me.AnalyzeObjectButton.UseVisualStyleBackColor = False
        '
        'btnClearFilter
        '
        Me.btnClearFilter.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnClearFilter.Location = New System.Drawing.Point(126, 243)
        Me.btnClearFilter.Name = "btnClearFilter"
        Me.btnClearFilter.Size = New System.Drawing.Size(141, 20)
        Me.btnClearFilter.TabIndex = 31
        Me.btnClearFilter.Text = "Clear Filter and Show All"
        Me.btnClearFilter.UseVisualStyleBackColor = False
        Me.btnClearFilter.Visible = False
        '
        'btnRefresh
        '
        Me.btnRefresh.BackColor = System.Drawing.SystemColors.ControlLight
        Me.btnRefresh.Location = New System.Drawing.Point(126, 25)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(121, 20)
        Me.btnRefresh.TabIndex = 32
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = False
        Me.btnRefresh.Visible = False
        '
        'TechDebtOverviewControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.PaleGoldenrod
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnClearFilter)
        Me.Controls.Add(Me.AnalyzeObjectButton)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.AllTechnicalDebtLabel)
        Me.Controls.Add(Me.DebtByObjectLabel)
        Me.Controls.Add(Me.DebtByTypeLabel)
        Me.Controls.Add(Me.DebtObjectListView)
        Me.Controls.Add(Me.DebtTypeListView)
        Me.Controls.Add(Me.CurrentLabel)
        Me.Controls.Add(Me.TotalDebtLabel)
        Me.Controls.Add(Me.TotalScoreLabel)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.AnalyzeButton)
        Me.Controls.Add(Me.GenericProgressBar)
        Me.Controls.Add(Me.StopAnalyzing)
        Me.Name = "TechDebtOverviewControl"
        Me.Size = New System.Drawing.Size(529, 444)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AnalyzeButton As System.Windows.Forms.Button
    Friend WithEvents Score As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents GenericProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents TotalScoreLabel As System.Windows.Forms.Label
    Friend WithEvents TotalDebtLabel As System.Windows.Forms.Label
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents StopAnalyzing As System.Windows.Forms.Button
    Friend WithEvents CurrentLabel As System.Windows.Forms.Label
    Friend WithEvents Rank As System.Windows.Forms.ColumnHeader
    Friend WithEvents DebtScore As System.Windows.Forms.ColumnHeader
    Friend WithEvents DebtType As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents DebtByTypeLabel As System.Windows.Forms.Label
    Friend WithEvents DebtByObjectLabel As System.Windows.Forms.Label
    Friend WithEvents AllTechnicalDebtLabel As System.Windows.Forms.Label
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents AnalyzeObjectButton As System.Windows.Forms.Button
    Friend WithEvents Debt As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents object_id As System.Windows.Forms.ColumnHeader
    Friend WithEvents objectId As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnClearFilter As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents ListView1 As DatabaseHealth2.EnhancedListView
    Friend WithEvents DebtTypeListView As DatabaseHealth2.EnhancedListView
    Friend WithEvents DebtObjectListView As DatabaseHealth2.EnhancedListView

End Class
