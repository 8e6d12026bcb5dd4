<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeepScanDialog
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.RunDeepScanButton = New System.Windows.Forms.Button()
        Me.ProcessingProgressBar = New System.Windows.Forms.ProgressBar()
        Me.ProcessingLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(575, 75)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(195, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(101, 4)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(89, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Close"
        '
        'RunDeepScanButton
        '
        Me.RunDeepScanButton.Location = New System.Drawing.Point(12, 77)
        Me.RunDeepScanButton.Name = "RunDeepScanButton"
        Me.RunDeepScanButton.Size = New System.Drawing.Size(188, 32)
        Me.RunDeepScanButton.TabIndex = 1
        Me.RunDeepScanButton.Text = "Run Deep Scan"
        Me.RunDeepScanButton.UseVisualStyleBackColor = True
        '
        'ProcessingProgressBar
        '
        Me.ProcessingProgressBar.Location = New System.Drawing.Point(14, 29)
        Me.ProcessingProgressBar.Name = "ProcessingProgressBar"
        Me.ProcessingProgressBar.Size = New System.Drawing.Size(757, 39)
        Me.ProcessingProgressBar.TabIndex = 2
        '
        'ProcessingLabel
        '
        Me.ProcessingLabel.AutoSize = True
        Me.ProcessingLabel.Location = New System.Drawing.Point(335, 9)
        Me.ProcessingLabel.Name = "ProcessingLabel"
        Me.ProcessingLabel.Size = New System.Drawing.Size(78, 17)
        Me.ProcessingLabel.TabIndex = 3
        Me.ProcessingLabel.Text = "Processing"
        '
        'DeepScanDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(786, 126)
        Me.Controls.Add(Me.ProcessingLabel)
        Me.Controls.Add(Me.ProcessingProgressBar)
        Me.Controls.Add(Me.RunDeepScanButton)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeepScanDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Deep Scan"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents RunDeepScanButton As System.Windows.Forms.Button
    Friend WithEvents ProcessingProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents ProcessingLabel As System.Windows.Forms.Label
End Class
