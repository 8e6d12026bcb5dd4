<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DuplicateIndexesAdvisor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DuplicateIndexesAdvisor))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.TableNameLabel = New System.Windows.Forms.Label()
        Me.WasteLabel = New System.Windows.Forms.Label()
        Me.NumberDupesLabel = New System.Windows.Forms.Label()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RecommendationLabel = New System.Windows.Forms.Label()
        Me.ScriptItButton = New System.Windows.Forms.Button()
        Me.DoItButton = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.EnhancedListView1 = New DatabaseHealth2.EnhancedListView()
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader15 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader16 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(789, 646)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(219, 45)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(4, 5)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 35)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(114, 5)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 35)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'TableNameLabel
        '
        Me.TableNameLabel.AutoSize = True
        Me.TableNameLabel.Location = New System.Drawing.Point(6, 23)
        Me.TableNameLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TableNameLabel.Name = "TableNameLabel"
        Me.TableNameLabel.Size = New System.Drawing.Size(55, 20)
        Me.TableNameLabel.TabIndex = 1
        Me.TableNameLabel.Text = "Table:"
        '
        'WasteLabel
        '
        Me.WasteLabel.AutoSize = True
        Me.WasteLabel.Location = New System.Drawing.Point(6, 60)
        Me.WasteLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.WasteLabel.Name = "WasteLabel"
        Me.WasteLabel.Size = New System.Drawing.Size(62, 20)
        Me.WasteLabel.TabIndex = 2
        Me.WasteLabel.Text = "Waste:"
        '
        'NumberDupesLabel
        '
        Me.NumberDupesLabel.AutoSize = True
        Me.NumberDupesLabel.Location = New System.Drawing.Point(358, 60)
        Me.NumberDupesLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.NumberDupesLabel.Name = "NumberDupesLabel"
        Me.NumberDupesLabel.Size = New System.Drawing.Size(177, 20)
        Me.NumberDupesLabel.TabIndex = 3
        Me.NumberDupesLabel.Text = "Number of Duplicates:"
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 20
        Me.ListBox1.Location = New System.Drawing.Point(6, 109)
        Me.ListBox1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(464, 144)
        Me.ListBox1.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 88)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 20)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Columns:"
        '
        'ListBox2
        '
        Me.ListBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBox2.FormattingEnabled = True
        Me.ListBox2.ItemHeight = 20
        Me.ListBox2.Location = New System.Drawing.Point(504, 109)
        Me.ListBox2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(508, 144)
        Me.ListBox2.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(504, 88)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(147, 20)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Included Columns:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(6, 666)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(538, 20)
        Me.LinkLabel1.TabIndex = 9
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "More Information  http://sqlinsight.example/Duplicate-Indexes-Advisor"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 262)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(205, 20)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Duplicate Indexes Details:"
        '
        'RecommendationLabel
        '
        Me.RecommendationLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RecommendationLabel.AutoSize = True
        Me.RecommendationLabel.Location = New System.Drawing.Point(6, 582)
        Me.RecommendationLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.RecommendationLabel.Name = "RecommendationLabel"
        Me.RecommendationLabel.Size = New System.Drawing.Size(818, 20)
        Me.RecommendationLabel.TabIndex = 12
        Me.RecommendationLabel.Text = "Recommendation:  Delete all but one of the duplicate indexes.  Preferably the one" & _
            "s that are being used less. "
        '
        'ScriptItButton
        '
        Me.ScriptItButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ScriptItButton.Location = New System.Drawing.Point(6, 618)
        Me.ScriptItButton.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ScriptItButton.Name = "ScriptItButton"
        Me.ScriptItButton.Size = New System.Drawing.Size(286, 35)
        Me.ScriptItButton.TabIndex = 13
        Me.ScriptItButton.Text = "Script It!    Drop xxxx Indexes"
        Me.ScriptItButton.UseVisualStyleBackColor = True
        '
        'DoItButton
        '
        Me.DoItButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DoItButton.Location = New System.Drawing.Point(363, 618)
        Me.DoItButton.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DoItButton.Name = "DoItButton"
        Me.DoItButton.Size = New System.Drawing.Size(286, 35)
        Me.DoItButton.TabIndex = 14
        Me.DoItButton.Text = "Do It!   Drop xxx indexes"
        Me.DoItButton.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(984, 2)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(39, 40)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 19
        Me.PictureBox1.TabStop = False
        '
        'EnhancedListView1
        '
        Me.EnhancedListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnhancedListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader10, Me.ColumnHeader11, Me.ColumnHeader12, Me.ColumnHeader13, Me.ColumnHeader14, Me.ColumnHeader15, Me.ColumnHeader16})
        Me.EnhancedListView1.FullRowSelect = True
        Me.EnhancedListView1.Location = New System.Drawing.Point(13, 288)
        Me.EnhancedListView1.Name = "EnhancedListView1"
        Me.EnhancedListView1.Size = New System.Drawing.Size(999, 282)
        Me.EnhancedListView1.TabIndex = 20
        Me.EnhancedListView1.UseCompatibleStateImageBehavior = False
        Me.EnhancedListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Index Name"
        Me.ColumnHeader9.Width = 180
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Text = "Size"
        Me.ColumnHeader10.Width = 55
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.Text = "Seeks"
        Me.ColumnHeader11.Width = 55
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.Text = "Scans"
        Me.ColumnHeader12.Width = 55
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.Text = "Lookups"
        Me.ColumnHeader13.Width = 55
        '
        'ColumnHeader14
        '
        Me.ColumnHeader14.Text = "Type"
        Me.ColumnHeader14.Width = 76
        '
        'ColumnHeader15
        '
        Me.ColumnHeader15.Text = "Unique"
        '
        'ColumnHeader16
        '
        Me.ColumnHeader16.Text = "Suggestion"
        Me.ColumnHeader16.Width = 70
        '
        'DuplicateIndexesAdvisor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(1026, 709)
        Me.Controls.Add(Me.EnhancedListView1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.DoItButton)
        Me.Controls.Add(Me.ScriptItButton)
        Me.Controls.Add(Me.RecommendationLabel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ListBox2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.NumberDupesLabel)
        Me.Controls.Add(Me.WasteLabel)
        Me.Controls.Add(Me.TableNameLabel)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1041, 590)
        Me.Name = "DuplicateIndexesAdvisor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Duplicate Indexes Advisor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents TableNameLabel As System.Windows.Forms.Label
    Friend WithEvents WasteLabel As System.Windows.Forms.Label
    Friend WithEvents NumberDupesLabel As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RecommendationLabel As System.Windows.Forms.Label
    Friend WithEvents ScriptItButton As System.Windows.Forms.Button
    Friend WithEvents DoItButton As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents EnhancedListView1 As DatabaseHealth2.EnhancedListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader14 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader15 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader16 As System.Windows.Forms.ColumnHeader
End Class
