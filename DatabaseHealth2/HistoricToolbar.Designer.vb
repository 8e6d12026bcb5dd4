<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HistoricToolbar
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
        Me.DimensionLabel = New System.Windows.Forms.Label()
        Me.DimensionComboBox = New System.Windows.Forms.ComboBox()
        Me.GranularityLabel = New System.Windows.Forms.Label()
        Me.GranularityComboBox = New System.Windows.Forms.ComboBox()
        Me.ZoomLabel = New System.Windows.Forms.Label()
        Me.ZoomComboBox = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'DimensionLabel
        '
        Me.DimensionLabel.AutoSize = True
        Me.DimensionLabel.Location = New System.Drawing.Point(4, 8)
        Me.DimensionLabel.Name = "DimensionLabel"
        Me.DimensionLabel.Size = New System.Drawing.Size(60, 13)
        Me.DimensionLabel.Text = "View By"
        '
        'DimensionComboBox
        '
        Me.DimensionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DimensionComboBox.Location = New System.Drawing.Point(4, 26)
        Me.DimensionComboBox.Name = "DimensionComboBox"
        Me.DimensionComboBox.Size = New System.Drawing.Size(120, 21)
        '
        'GranularityLabel
        '
        Me.GranularityLabel.AutoSize = True
        Me.GranularityLabel.Location = New System.Drawing.Point(134, 8)
        Me.GranularityLabel.Name = "GranularityLabel"
        Me.GranularityLabel.Size = New System.Drawing.Size(60, 13)
        Me.GranularityLabel.Text = "Granularity"
        '
        'GranularityComboBox
        '
        Me.GranularityComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GranularityComboBox.Location = New System.Drawing.Point(134, 26)
        Me.GranularityComboBox.Name = "GranularityComboBox"
        Me.GranularityComboBox.Size = New System.Drawing.Size(120, 21)
        '
        'ZoomLabel
        '
        Me.ZoomLabel.AutoSize = True
        Me.ZoomLabel.Location = New System.Drawing.Point(264, 8)
        Me.ZoomLabel.Name = "ZoomLabel"
        Me.ZoomLabel.Size = New System.Drawing.Size(60, 13)
        Me.ZoomLabel.Text = "Zoom"
        '
        'ZoomComboBox
        '
        Me.ZoomComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ZoomComboBox.Location = New System.Drawing.Point(264, 26)
        Me.ZoomComboBox.Name = "ZoomComboBox"
        Me.ZoomComboBox.Size = New System.Drawing.Size(120, 21)
        '
        'HistoricToolbar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ZoomComboBox)
        Me.Controls.Add(Me.ZoomLabel)
        Me.Controls.Add(Me.GranularityComboBox)
        Me.Controls.Add(Me.GranularityLabel)
        Me.Controls.Add(Me.DimensionComboBox)
        Me.Controls.Add(Me.DimensionLabel)
        Me.Name = "HistoricToolbar"
        Me.Size = New System.Drawing.Size(478, 70)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DimensionLabel As System.Windows.Forms.Label
    Friend WithEvents DimensionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents GranularityLabel As System.Windows.Forms.Label
    Friend WithEvents GranularityComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ZoomLabel As System.Windows.Forms.Label
    Friend WithEvents ZoomComboBox As System.Windows.Forms.ComboBox

End Class
