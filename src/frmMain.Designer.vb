Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Splitter1 As PanelSplitter
    Friend WithEvents NameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvImageList As ImageListView
    Friend WithEvents PropertyGrid1 As ExtendedPropertyGrid
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ToolbarControl1 As System.Windows.Forms.ToolStrip
    Friend WithEvents comboBoxAdd As System.Windows.Forms.ComboBox
    Friend WithEvents tsmiReset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents imgButton As ImageButton
    Friend WithEvents txtData As System.Windows.Forms.TextBox
    Friend WithEvents ValidationErrors As System.Windows.Forms.ErrorProvider
    Friend WithEvents btnSave As ImageButton
    Friend WithEvents TempImages As System.Windows.Forms.ImageList
    Friend WithEvents ToolbarImages As System.Windows.Forms.ImageList
    Friend WithEvents FolderDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblData As System.Windows.Forms.Label
    Friend WithEvents ContextMenu2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents miExportGIF As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents miExportPNG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents lblComment2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents tsmiFeedback As System.Windows.Forms.ToolStripMenuItem

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolbarImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolbarControl1 = New System.Windows.Forms.ToolStrip
        Me.tsmiUpdate = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tsmiAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiFeedback = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtData = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.ComboBox2 = New System.Windows.Forms.ComboBox
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.lblComment2 = New System.Windows.Forms.Label
        Me.lblComment = New System.Windows.Forms.Label
        Me.txtComment = New System.Windows.Forms.TextBox
        Me.imgButton = New ImageButton()
        Me.lblData = New System.Windows.Forms.Label
        Me.lblName = New System.Windows.Forms.Label
        Me.lblType = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.comboBoxAdd = New System.Windows.Forms.ComboBox
        Me.btnSave = New ImageButton()
        Me.lvImageList = New ImageListView()
        Me.NameColumn = New System.Windows.Forms.ColumnHeader
        Me.ContextMenu2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miExportGIF = New System.Windows.Forms.ToolStripMenuItem
        Me.miExportPNG = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiReset = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog
        Me.ValidationErrors = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TempImages = New System.Windows.Forms.ImageList(Me.components)
        Me.FolderDialog = New System.Windows.Forms.FolderBrowserDialog
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.PropertyGrid1 = New ExtendedPropertyGrid
        Me.Splitter1 = New PanelSplitter
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenu2.SuspendLayout()
        CType(Me.ValidationErrors, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'toolbarImageList
        '
        Me.ToolbarImages.ImageStream = CType(resources.GetObject("toolbarImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolbarImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ToolbarImages.Images.SetKeyName(0, "")
        Me.ToolbarImages.Images.SetKeyName(1, "")
        Me.ToolbarImages.Images.SetKeyName(2, "")
        Me.ToolbarImages.Images.SetKeyName(3, "")
        Me.ToolbarImages.Images.SetKeyName(4, "")
        Me.ToolbarImages.Images.SetKeyName(5, "")
        Me.ToolbarImages.Images.SetKeyName(6, "")
        Me.ToolbarImages.Images.SetKeyName(7, "")
        Me.ToolbarImages.Images.SetKeyName(8, "")
        Me.ToolbarImages.Images.SetKeyName(9, "")
        Me.ToolbarImages.Images.SetKeyName(10, "")
        Me.ToolbarImages.Images.SetKeyName(11, "")
        Me.ToolbarImages.Images.SetKeyName(12, "")
        Me.ToolbarImages.Images.SetKeyName(13, "")
        Me.ToolbarImages.Images.SetKeyName(14, "tweak.png")
        '
        'ToolbarControl1
        '
        Me.ToolbarControl1.ImageList = Me.ToolbarImages
        Me.ToolbarControl1.Location = New System.Drawing.Point(2, 2)
        Me.ToolbarControl1.Name = "ToolbarControl1"
        Me.ToolbarControl1.Size = New System.Drawing.Size(480, 25)
        Me.ToolbarControl1.TabIndex = 0
        '
        'tsmiUpdate
        '
        Me.tsmiUpdate.Name = "tsmiUpdate"
        Me.tsmiUpdate.Size = New System.Drawing.Size(163, 22)
        Me.tsmiUpdate.Text = "WebSite"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(160, 6)
        '
        'tsmiAbout
        '
        Me.tsmiAbout.Name = "tsmiAbout"
        Me.tsmiAbout.Size = New System.Drawing.Size(163, 22)
        Me.tsmiAbout.Text = "关于"
        '
        'tsmiFeedback
        '
        Me.tsmiFeedback.Name = "tsmiFeedback"
        Me.tsmiFeedback.Size = New System.Drawing.Size(163, 22)
        Me.tsmiFeedback.Text = "发送反馈"
        '
        'OpenFileDialog1
        '
        Me.OpenDialog.DefaultExt = "resources"
        Me.OpenDialog.RestoreDirectory = True
        Me.OpenDialog.Title = "打开资源文件"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.lvImageList)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(2, 27)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(480, 116)
        Me.Panel1.TabIndex = 19
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.txtData)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.ComboBox2)
        Me.GroupBox1.Controls.Add(Me.ComboBox1)
        Me.GroupBox1.Controls.Add(Me.lblComment2)
        Me.GroupBox1.Controls.Add(Me.lblComment)
        Me.GroupBox1.Controls.Add(Me.txtComment)
        Me.GroupBox1.Controls.Add(Me.imgButton)
        Me.GroupBox1.Controls.Add(Me.lblData)
        Me.GroupBox1.Controls.Add(Me.lblName)
        Me.GroupBox1.Controls.Add(Me.lblType)
        Me.GroupBox1.Controls.Add(Me.txtName)
        Me.GroupBox1.Controls.Add(Me.comboBoxAdd)
        Me.GroupBox1.Controls.Add(Me.btnSave)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(480, 116)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "资源名称"
        '
        'txtData
        '
        Me.txtData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtData.Location = New System.Drawing.Point(74, 67)
        Me.txtData.MaxLength = 4096
        Me.txtData.Multiline = True
        Me.txtData.Name = "txtData"
        Me.txtData.Size = New System.Drawing.Size(331, 20)
        Me.txtData.TabIndex = 6
        Me.txtData.WordWrap = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(320, 90)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(85, 23)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "Translate"
        Me.Button1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTips.SetToolTip(Me.Button1, "转换数据")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(187, 95)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "->"
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(206, 91)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(110, 21)
        Me.ComboBox2.TabIndex = 10
        Me.ToolTips.SetToolTip(Me.ComboBox2, "语言")
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(74, 91)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(110, 21)
        Me.ComboBox1.TabIndex = 8
        Me.ToolTips.SetToolTip(Me.ComboBox1, "从语言")
        '
        'lblComment2
        '
        Me.lblComment2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblComment2.AutoSize = True
        Me.lblComment2.ForeColor = System.Drawing.Color.DarkRed
        Me.lblComment2.Location = New System.Drawing.Point(408, 94)
        Me.lblComment2.Name = "lblComment2"
        Me.lblComment2.Size = New System.Drawing.Size(63, 13)
        Me.lblComment2.TabIndex = 14
        Me.lblComment2.Text = "<- 为 .ResX"
        Me.lblComment2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComment.Location = New System.Drawing.Point(7, 94)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(57, 13)
        Me.lblComment.TabIndex = 3
        Me.lblComment.Text = "注释 :"
        Me.lblComment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtComment
        '
        Me.txtComment.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComment.Location = New System.Drawing.Point(74, 90)
        Me.txtComment.MaxLength = 4096
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(331, 20)
        Me.txtComment.TabIndex = 7
        Me.txtComment.WordWrap = False
        '
        'imgButton
        '
        Me.imgButton.ImageOffset = New System.Drawing.Point(0, 0)
        Me.imgButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgButton.ButtonMode = ConstantGroups.Mode.Off
        Me.imgButton.ButtonLevel = ConstantGroups.Level.Three
        Me.imgButton.ForeColor = System.Drawing.Color.Black
        Me.imgButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.imgButton.ImageIndex = 5
        Me.imgButton.ImageList = Me.ToolbarImages
        Me.imgButton.Location = New System.Drawing.Point(416, 66)
        Me.imgButton.Name = "imgButton"
        Me.imgButton.Size = New System.Drawing.Size(54, 22)
        Me.imgButton.TabIndex = 13
        Me.imgButton.Text = " ..."
        '
        'lblData
        '
        Me.lblData.AutoSize = True
        Me.lblData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblData.Location = New System.Drawing.Point(7, 71)
        Me.lblData.Name = "lblData"
        Me.lblData.Size = New System.Drawing.Size(36, 13)
        Me.lblData.TabIndex = 2
        Me.lblData.Text = "数据 :"
        Me.lblData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblName.Location = New System.Drawing.Point(7, 46)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(41, 13)
        Me.lblName.TabIndex = 1
        Me.lblName.Text = "名称 :"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblType.Location = New System.Drawing.Point(7, 21)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(37, 13)
        Me.lblType.TabIndex = 0
        Me.lblType.Text = "类型 :"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtName
        '
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.Location = New System.Drawing.Point(74, 42)
        Me.txtName.MaxLength = 128
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(331, 20)
        Me.txtName.TabIndex = 5
        Me.txtName.WordWrap = False
        '
        'comboBoxAdd
        '
        Me.comboBoxAdd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comboBoxAdd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxAdd.DropDownWidth = 168
        Me.comboBoxAdd.ItemHeight = 13
        Me.comboBoxAdd.Location = New System.Drawing.Point(74, 17)
        Me.comboBoxAdd.Name = "comboBoxAdd"
        Me.comboBoxAdd.Size = New System.Drawing.Size(331, 21)
        Me.comboBoxAdd.TabIndex = 4
        '
        'btnSave
        '
        Me.btnSave.ImageOffset = New System.Drawing.Point(0, 0)
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.ButtonMode = ConstantGroups.Mode.On
        Me.btnSave.ButtonLevel = ConstantGroups.Level.Two
        Me.btnSave.ForeColor = System.Drawing.Color.Black
        Me.btnSave.Location = New System.Drawing.Point(416, 10)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(55, 55)
        Me.btnSave.TabIndex = 12
        Me.btnSave.Text = "保存(&S)"
        '
        'lvImageList
        '
        Me.lvImageList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumn})
        Me.lvImageList.ContextMenuStrip = Me.ContextMenu2
        Me.lvImageList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvImageList.FullRowSelect = True
        Me.lvImageList.HideSelection = False
        Me.lvImageList.Location = New System.Drawing.Point(0, 0)
        Me.lvImageList.MultiSelect = False
        Me.lvImageList.Name = "lvImageList"
        Me.lvImageList.Size = New System.Drawing.Size(480, 116)
        Me.lvImageList.SmallImageList = Me.ToolbarImages
        Me.lvImageList.TabIndex = 9
        Me.lvImageList.UseCompatibleStateImageBehavior = False
        Me.lvImageList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.NameColumn.Text = "数据名称"
        Me.NameColumn.Width = 484
        '
        'ContextMenu2
        '
        Me.ContextMenu2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miExportGIF, Me.miExportPNG})
        Me.ContextMenu2.Name = "ContextMenu2"
        Me.ContextMenu2.Size = New System.Drawing.Size(149, 48)
        '
        'miExportGIF
        '
        Me.miExportGIF.Name = "miExportGIF"
        Me.miExportGIF.Size = New System.Drawing.Size(148, 22)
        Me.miExportGIF.Text = "Export to GIF"
        '
        'miExportPNG
        '
        Me.miExportPNG.Name = "miExportPNG"
        Me.miExportPNG.Size = New System.Drawing.Size(148, 22)
        Me.miExportPNG.Text = "Export to PNG"
        '
        'tsmiReset
        '
        Me.tsmiReset.Name = "tsmiReset"
        Me.tsmiReset.Size = New System.Drawing.Size(179, 22)
        Me.tsmiReset.Text = "重置窗口布局"
        '
        'SaveFileDialog1
        '
        Me.SaveDialog.DefaultExt = "resources"
        Me.SaveDialog.FilterIndex = 2
        Me.SaveDialog.RestoreDirectory = True
        Me.SaveDialog.Title = "保存资源文件"
        '
        'ErrorProvider1
        '
        Me.ValidationErrors.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.NeverBlink
        Me.ValidationErrors.ContainerControl = Me
        '
        'ImageListTemp
        '
        Me.TempImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.TempImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.TempImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(2, 542)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(480, 18)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 18
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel1.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.Raised
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 470
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.StatusBarPanel2.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.StatusBarPanel2.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.Raised
        Me.StatusBarPanel2.Name = "StatusBarPanel2"
        Me.StatusBarPanel2.Width = 10
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.AllowDrop = True
        Me.PropertyGrid1.AutoFitSplitter = True
        Me.PropertyGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGrid1.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.PropertyGrid1.Location = New System.Drawing.Point(2, 150)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.UseCustomProperties = True
        Me.PropertyGrid1.Size = New System.Drawing.Size(480, 392)
        Me.PropertyGrid1.TabIndex = 17
        '
        'Splitter1
        '
        Me.Splitter1.ControlToHide = Me.Panel1
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.UseAnimations = False
        Me.Splitter1.Location = New System.Drawing.Point(2, 143)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.ParentFormToExpand = Nothing
        Me.Splitter1.ExpandParentForm = False
        Me.Splitter1.Size = New System.Drawing.Size(480, 7)
        Me.Splitter1.TabIndex = 3
        Me.Splitter1.TabStop = False
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(484, 562)
        Me.Controls.Add(Me.PropertyGrid1)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolbarControl1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(500, 600)
        Me.Name = "frmMain"
        Me.Opacity = 0
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Resource .NET"
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ContextMenu2.ResumeLayout(False)
        CType(Me.ValidationErrors, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
        Loader.ComponentResourceLoader.load_resources(Me)

    End Sub

End Class
