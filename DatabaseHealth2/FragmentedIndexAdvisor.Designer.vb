<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FragmentedIndexAdvisor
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FragmentedIndexAdvisor))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.IndexName = New System.Windows.Forms.Label()
        Me.tableName = New System.Windows.Forms.Label()
        Me.fragPercent = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.indexSize = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.AdviceBox = New System.Windows.Forms.RichTextBox()
        Me.ServerEditionLabel = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.EnterpriseOptions = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.RebuildOnlineScript = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ReorganizeScript = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.OnlineRebuildNow = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Reorganize = New System.Windows.Forms.Button()
        Me.StandardDefragmentationOptions = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.RebuildOfflineScript = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.OfflineRebuild = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ReorganizeStandard = New System.Windows.Forms.Button()
        Me.ActionGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EnterpriseOptions.SuspendLayout()
        Me.StandardDefragmentationOptions.SuspendLayout()
        Me.ActionGroupBox.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(918, 606)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(219, 45)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(5, 5)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 35)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(115, 5)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 35)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(146, 20)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Index:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(146, 63)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Table:"
        '
        'IndexName
        '
        Me.IndexName.AutoSize = True
        Me.IndexName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.IndexName.Location = New System.Drawing.Point(230, 20)
        Me.IndexName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.IndexName.Name = "IndexName"
        Me.IndexName.Size = New System.Drawing.Size(97, 20)
        Me.IndexName.TabIndex = 3
        Me.IndexName.Text = "indexName"
        '
        'tableName
        '
        Me.tableName.AutoSize = True
        Me.tableName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tableName.Location = New System.Drawing.Point(230, 63)
        Me.tableName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.tableName.Name = "tableName"
        Me.tableName.Size = New System.Drawing.Size(86, 20)
        Me.tableName.TabIndex = 4
        Me.tableName.Text = "tableName"
        '
        'fragPercent
        '
        Me.fragPercent.AutoSize = True
        Me.fragPercent.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fragPercent.Location = New System.Drawing.Point(230, 106)
        Me.fragPercent.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.fragPercent.Name = "fragPercent"
        Me.fragPercent.Size = New System.Drawing.Size(92, 20)
        Me.fragPercent.TabIndex = 6
        Me.fragPercent.Text = "fragPercent"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(48, 106)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(117, 20)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Fragmentation:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(484, 106)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 20)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Index Size:"
        '
        'indexSize
        '
        Me.indexSize.AutoSize = True
        Me.indexSize.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.indexSize.Location = New System.Drawing.Point(638, 106)
        Me.indexSize.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.indexSize.Name = "indexSize"
        Me.indexSize.Size = New System.Drawing.Size(40, 20)
        Me.indexSize.TabIndex = 8
        Me.indexSize.Text = "Size"
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(1113, 3)
        Me.PictureBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(39, 40)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 20
        Me.PictureBox1.TabStop = False
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 611)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(134, 20)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "More Information:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(16, 635)
        Me.LinkLabel1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(386, 20)
        Me.LinkLabel1.TabIndex = 21
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "http://docs.example/Fragmented-Index-Advisor"
        '
        'AdviceBox
        '
        Me.AdviceBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AdviceBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AdviceBox.Location = New System.Drawing.Point(21, 425)
        Me.AdviceBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.AdviceBox.Name = "AdviceBox"
        Me.AdviceBox.Size = New System.Drawing.Size(1114, 162)
        Me.AdviceBox.TabIndex = 23
        Me.AdviceBox.Text = ""
        '
        'ServerEditionLabel
        '
        Me.ServerEditionLabel.AutoSize = True
        Me.ServerEditionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServerEditionLabel.Location = New System.Drawing.Point(230, 151)
        Me.ServerEditionLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.ServerEditionLabel.Name = "ServerEditionLabel"
        Me.ServerEditionLabel.Size = New System.Drawing.Size(143, 20)
        Me.ServerEditionLabel.TabIndex = 25
        Me.ServerEditionLabel.Text = "ServerEditionLabel"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(8, 151)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(148, 20)
        Me.Label7.TabIndex = 24
        Me.Label7.Text = "SQL Server Edition:"
        '
        'EnterpriseOptions
        '
        Me.EnterpriseOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EnterpriseOptions.Controls.Add(Me.Label11)
        Me.EnterpriseOptions.Controls.Add(Me.RebuildOnlineScript)
        Me.EnterpriseOptions.Controls.Add(Me.Label12)
        Me.EnterpriseOptions.Controls.Add(Me.ReorganizeScript)
        Me.EnterpriseOptions.Controls.Add(Me.Label9)
        Me.EnterpriseOptions.Controls.Add(Me.OnlineRebuildNow)
        Me.EnterpriseOptions.Controls.Add(Me.Label6)
        Me.EnterpriseOptions.Controls.Add(Me.Reorganize)
        Me.EnterpriseOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EnterpriseOptions.Location = New System.Drawing.Point(22, 203)
        Me.EnterpriseOptions.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.EnterpriseOptions.Name = "EnterpriseOptions"
        Me.EnterpriseOptions.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.EnterpriseOptions.Size = New System.Drawing.Size(602, 212)
        Me.EnterpriseOptions.TabIndex = 26
        Me.EnterpriseOptions.TabStop = False
        Me.EnterpriseOptions.Text = "Enterprise Edition Defragmentation Options"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(264, 168)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(52, 15)
        Me.Label11.TabIndex = 7
        Me.Label11.Text = "Label11"
        '
        'RebuildOnlineScript
        '
        Me.RebuildOnlineScript.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RebuildOnlineScript.Location = New System.Drawing.Point(10, 166)
        Me.RebuildOnlineScript.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RebuildOnlineScript.Name = "RebuildOnlineScript"
        Me.RebuildOnlineScript.Size = New System.Drawing.Size(244, 35)
        Me.RebuildOnlineScript.TabIndex = 6
        Me.RebuildOnlineScript.Text = "ONLINE REBUILD Script"
        Me.RebuildOnlineScript.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(264, 128)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(52, 15)
        Me.Label12.TabIndex = 5
        Me.Label12.Text = "Label12"
        '
        'ReorganizeScript
        '
        Me.ReorganizeScript.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReorganizeScript.Location = New System.Drawing.Point(10, 126)
        Me.ReorganizeScript.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ReorganizeScript.Name = "ReorganizeScript"
        Me.ReorganizeScript.Size = New System.Drawing.Size(243, 35)
        Me.ReorganizeScript.TabIndex = 4
        Me.ReorganizeScript.Text = "REORGANIZE Script"
        Me.ReorganizeScript.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(262, 88)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(45, 15)
        Me.Label9.TabIndex = 3
        Me.Label9.Text = "Label9"
        '
        'OnlineRebuildNow
        '
        Me.OnlineRebuildNow.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OnlineRebuildNow.Location = New System.Drawing.Point(9, 86)
        Me.OnlineRebuildNow.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.OnlineRebuildNow.Name = "OnlineRebuildNow"
        Me.OnlineRebuildNow.Size = New System.Drawing.Size(244, 35)
        Me.OnlineRebuildNow.TabIndex = 2
        Me.OnlineRebuildNow.Text = "ONLINE REBUILD Now"
        Me.OnlineRebuildNow.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(262, 48)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 15)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Label6"
        '
        'Reorganize
        '
        Me.Reorganize.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Reorganize.Location = New System.Drawing.Point(9, 46)
        Me.Reorganize.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Reorganize.Name = "Reorganize"
        Me.Reorganize.Size = New System.Drawing.Size(243, 35)
        Me.Reorganize.TabIndex = 0
        Me.Reorganize.Text = "REORGANIZE Now"
        Me.Reorganize.UseVisualStyleBackColor = True
        '
        'StandardDefragmentationOptions
        '
        Me.StandardDefragmentationOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StandardDefragmentationOptions.Controls.Add(Me.Label13)
        Me.StandardDefragmentationOptions.Controls.Add(Me.RebuildOfflineScript)
        Me.StandardDefragmentationOptions.Controls.Add(Me.Label14)
        Me.StandardDefragmentationOptions.Controls.Add(Me.Button5)
        Me.StandardDefragmentationOptions.Controls.Add(Me.Label10)
        Me.StandardDefragmentationOptions.Controls.Add(Me.OfflineRebuild)
        Me.StandardDefragmentationOptions.Controls.Add(Me.Label8)
        Me.StandardDefragmentationOptions.Controls.Add(Me.ReorganizeStandard)
        Me.StandardDefragmentationOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StandardDefragmentationOptions.Location = New System.Drawing.Point(530, 203)
        Me.StandardDefragmentationOptions.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.StandardDefragmentationOptions.Name = "StandardDefragmentationOptions"
        Me.StandardDefragmentationOptions.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.StandardDefragmentationOptions.Size = New System.Drawing.Size(591, 212)
        Me.StandardDefragmentationOptions.TabIndex = 27
        Me.StandardDefragmentationOptions.TabStop = False
        Me.StandardDefragmentationOptions.Text = "Standard Edition Defragmentation Options"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(268, 165)
        Me.Label13.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(52, 15)
        Me.Label13.TabIndex = 8
        Me.Label13.Text = "Label13"
        '
        'RebuildOfflineScript
        '
        Me.RebuildOfflineScript.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RebuildOfflineScript.Location = New System.Drawing.Point(18, 163)
        Me.RebuildOfflineScript.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RebuildOfflineScript.Name = "RebuildOfflineScript"
        Me.RebuildOfflineScript.Size = New System.Drawing.Size(244, 35)
        Me.RebuildOfflineScript.TabIndex = 7
        Me.RebuildOfflineScript.Text = "REBUILD Script (Offline)"
        Me.RebuildOfflineScript.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(268, 125)
        Me.Label14.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(42, 15)
        Me.Label14.TabIndex = 6
        Me.Label14.Text = "?????"
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(18, 123)
        Me.Button5.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(244, 35)
        Me.Button5.TabIndex = 5
        Me.Button5.Text = "REORGANIZE Script"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(268, 88)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(52, 15)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "Label10"
        '
        'OfflineRebuild
        '
        Me.OfflineRebuild.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OfflineRebuild.Location = New System.Drawing.Point(18, 86)
        Me.OfflineRebuild.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.OfflineRebuild.Name = "OfflineRebuild"
        Me.OfflineRebuild.Size = New System.Drawing.Size(244, 35)
        Me.OfflineRebuild.TabIndex = 3
        Me.OfflineRebuild.Text = "REBUILD Now (Offline)"
        Me.OfflineRebuild.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(268, 48)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(42, 15)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "?????"
        '
        'ReorganizeStandard
        '
        Me.ReorganizeStandard.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReorganizeStandard.Location = New System.Drawing.Point(18, 46)
        Me.ReorganizeStandard.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ReorganizeStandard.Name = "ReorganizeStandard"
        Me.ReorganizeStandard.Size = New System.Drawing.Size(244, 35)
        Me.ReorganizeStandard.TabIndex = 1
        Me.ReorganizeStandard.Text = "REORGANIZE Now"
        Me.ReorganizeStandard.UseVisualStyleBackColor = True
        '
        'ActionGroupBox
        '
        Me.ActionGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ActionGroupBox.Controls.Add(Me.Label15)
        Me.ActionGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ActionGroupBox.Location = New System.Drawing.Point(852, 106)
        Me.ActionGroupBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ActionGroupBox.Name = "ActionGroupBox"
        Me.ActionGroupBox.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ActionGroupBox.Size = New System.Drawing.Size(300, 154)
        Me.ActionGroupBox.TabIndex = 28
        Me.ActionGroupBox.TabStop = False
        Me.ActionGroupBox.Text = "ActionGroupBox"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(10, 40)
        Me.Label15.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(56, 16)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "Label15"
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        '
        'BackgroundWorker2
        '
        Me.BackgroundWorker2.WorkerReportsProgress = True
        Me.BackgroundWorker2.WorkerSupportsCancellation = True
        '
        'BackgroundWorker3
        '
        Me.BackgroundWorker3.WorkerReportsProgress = True
        Me.BackgroundWorker3.WorkerSupportsCancellation = True
        '
        'FragmentedIndexAdvisor
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(1155, 669)
        Me.Controls.Add(Me.ActionGroupBox)
        Me.Controls.Add(Me.StandardDefragmentationOptions)
        Me.Controls.Add(Me.EnterpriseOptions)
        Me.Controls.Add(Me.ServerEditionLabel)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.AdviceBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.indexSize)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.fragPercent)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tableName)
        Me.Controls.Add(Me.IndexName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MinimizeBox = False
        Me.Name = "FragmentedIndexAdvisor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Fragmented Index Advisor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EnterpriseOptions.ResumeLayout(False)
        Me.EnterpriseOptions.PerformLayout()
        Me.StandardDefragmentationOptions.ResumeLayout(False)
        Me.StandardDefragmentationOptions.PerformLayout()
        Me.ActionGroupBox.ResumeLayout(False)
        Me.ActionGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents IndexName As System.Windows.Forms.Label
    Friend WithEvents tableName As System.Windows.Forms.Label
    Friend WithEvents fragPercent As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents indexSize As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents AdviceBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ServerEditionLabel As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents EnterpriseOptions As System.Windows.Forms.GroupBox
    Friend WithEvents StandardDefragmentationOptions As System.Windows.Forms.GroupBox
    Friend WithEvents OnlineRebuildNow As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Reorganize As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ReorganizeStandard As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents OfflineRebuild As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents RebuildOnlineScript As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ReorganizeScript As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents RebuildOfflineScript As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ActionGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker3 As System.ComponentModel.BackgroundWorker

End Class
