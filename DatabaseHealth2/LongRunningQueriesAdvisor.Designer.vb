<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LongRunningQueriesAdvisor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LongRunningQueriesAdvisor))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.QueryTextBox = New System.Windows.Forms.TextBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.TotalRunTimeLabel = New System.Windows.Forms.Label()
        Me.LongestRunTimeLabel = New System.Windows.Forms.Label()
        Me.AverageRunTimeLabel = New System.Windows.Forms.Label()
        Me.TimesRunLabel = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(676, 778)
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
        'QueryTextBox
        '
        Me.QueryTextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.QueryTextBox.Location = New System.Drawing.Point(19, 100)
        Me.QueryTextBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.QueryTextBox.Multiline = True
        Me.QueryTextBox.Name = "QueryTextBox"
        Me.QueryTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.QueryTextBox.Size = New System.Drawing.Size(874, 650)
        Me.QueryTextBox.TabIndex = 1
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(15, 801)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(437, 20)
        Me.LinkLabel1.TabIndex = 10
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://sqladvisor.example/Long-Running-Queries-Advisor"
        '
        'TotalRunTimeLabel
        '
        Me.TotalRunTimeLabel.AutoSize = True
        Me.TotalRunTimeLabel.Location = New System.Drawing.Point(40, 20)
        Me.TotalRunTimeLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TotalRunTimeLabel.Name = "TotalRunTimeLabel"
        Me.TotalRunTimeLabel.Size = New System.Drawing.Size(128, 20)
        Me.TotalRunTimeLabel.TabIndex = 11
        Me.TotalRunTimeLabel.Text = "Total Run Time:"
        '
        'LongestRunTimeLabel
        '
        Me.LongestRunTimeLabel.AutoSize = True
        Me.LongestRunTimeLabel.Location = New System.Drawing.Point(19, 55)
        Me.LongestRunTimeLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LongestRunTimeLabel.Name = "LongestRunTimeLabel"
        Me.LongestRunTimeLabel.Size = New System.Drawing.Size(151, 20)
        Me.LongestRunTimeLabel.TabIndex = 12
        Me.LongestRunTimeLabel.Text = "Longest Run Time:"
        '
        'AverageRunTimeLabel
        '
        Me.AverageRunTimeLabel.AutoSize = True
        Me.AverageRunTimeLabel.Location = New System.Drawing.Point(377, 20)
        Me.AverageRunTimeLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.AverageRunTimeLabel.Name = "AverageRunTimeLabel"
        Me.AverageRunTimeLabel.Size = New System.Drawing.Size(152, 20)
        Me.AverageRunTimeLabel.TabIndex = 13
        Me.AverageRunTimeLabel.Text = "Average Run Time:"
        '
        'TimesRunLabel
        '
        Me.TimesRunLabel.AutoSize = True
        Me.TimesRunLabel.Location = New System.Drawing.Point(433, 55)
        Me.TimesRunLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.TimesRunLabel.Name = "TimesRunLabel"
        Me.TimesRunLabel.Size = New System.Drawing.Size(95, 20)
        Me.TimesRunLabel.TabIndex = 14
        Me.TimesRunLabel.Text = "Times Run:"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(872, 2)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(39, 40)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 21
        Me.PictureBox1.TabStop = False
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 778)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(140, 20)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "More Information:"
        '
        'LongRunningQueriesAdvisor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(914, 840)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.TimesRunLabel)
        Me.Controls.Add(Me.AverageRunTimeLabel)
        Me.Controls.Add(Me.LongestRunTimeLabel)
        Me.Controls.Add(Me.TotalRunTimeLabel)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.QueryTextBox)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MinimumSize = New System.Drawing.Size(591, 589)
        Me.Name = "LongRunningQueriesAdvisor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Long Running Queries Advisor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents QueryTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents TotalRunTimeLabel As System.Windows.Forms.Label
    Friend WithEvents LongestRunTimeLabel As System.Windows.Forms.Label
    Friend WithEvents AverageRunTimeLabel As System.Windows.Forms.Label
    Friend WithEvents TimesRunLabel As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
