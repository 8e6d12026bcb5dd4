<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageCompressor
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLabel = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ColumnComboBox = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.QualityUpDown = New System.Windows.Forms.NumericUpDown()
        Me.CompressButton = New System.Windows.Forms.Button()
        Me.ResultLabel = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        CType(Me.QualityUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Table:"
        '
        'TableLabel
        '
        Me.TableLabel.AutoSize = True
        Me.TableLabel.Location = New System.Drawing.Point(130, 15)
        Me.TableLabel.Name = "TableLabel"
        Me.TableLabel.Size = New System.Drawing.Size(40, 17)
        Me.TableLabel.TabIndex = 1
        Me.TableLabel.Text = "table"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Image column:"
        '
        'ColumnComboBox
        '
        Me.ColumnComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColumnComboBox.FormattingEnabled = True
        Me.ColumnComboBox.Location = New System.Drawing.Point(130, 45)
        Me.ColumnComboBox.Name = "ColumnComboBox"
        Me.ColumnComboBox.Size = New System.Drawing.Size(250, 24)
        Me.ColumnComboBox.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 82)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 17)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "JPG quality:"
        '
        'QualityUpDown
        '
        Me.QualityUpDown.Location = New System.Drawing.Point(130, 80)
        Me.QualityUpDown.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.QualityUpDown.Name = "QualityUpDown"
        Me.QualityUpDown.Size = New System.Drawing.Size(70, 22)
        Me.QualityUpDown.TabIndex = 5
        Me.QualityUpDown.Value = New Decimal(New Integer() {75, 0, 0, 0})
        '
        'CompressButton
        '
        Me.CompressButton.Location = New System.Drawing.Point(15, 118)
        Me.CompressButton.Name = "CompressButton"
        Me.CompressButton.Size = New System.Drawing.Size(150, 30)
        Me.CompressButton.TabIndex = 6
        Me.CompressButton.Text = "Compress Images"
        Me.CompressButton.UseVisualStyleBackColor = True
        '
        'ResultLabel
        '
        Me.ResultLabel.Location = New System.Drawing.Point(12, 160)
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.Size = New System.Drawing.Size(470, 40)
        Me.ResultLabel.TabIndex = 7
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(382, 210)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 30)
        Me.OK_Button.TabIndex = 8
        Me.OK_Button.Text = "OK"
        '
        'ImageCompressor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.OK_Button
        Me.ClientSize = New System.Drawing.Size(494, 252)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.ResultLabel)
        Me.Controls.Add(Me.CompressButton)
        Me.Controls.Add(Me.QualityUpDown)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ColumnComboBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TableLabel)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ImageCompressor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Image Compressor"
        CType(Me.QualityUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TableLabel As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents QualityUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents CompressButton As System.Windows.Forms.Button
    Friend WithEvents ResultLabel As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class
