Namespace FileSend
Partial Class frmChat
    Inherits FileSend.MyForm

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChat))
        Me.cmsSendText = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.剪切ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.复制CToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.粘贴PToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tsSendSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.另存为SendToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsRevText = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.复制CToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.全选AToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tsRevSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.另存为RevToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tcChat = New System.Windows.Forms.TabControl
        Me.tpChat = New System.Windows.Forms.TabPage
        Me.Label4 = New System.Windows.Forms.Label
        Me.nsSpeed = New FileSend.MyNetSpeed
        Me.lblPersonalNote = New System.Windows.Forms.Label
        Me.gbOther = New System.Windows.Forms.GroupBox
        Me.tcOther = New System.Windows.Forms.TabControl
        Me.tpHeadIcon = New System.Windows.Forms.TabPage
        Me.pbOpUser = New System.Windows.Forms.PictureBox
        Me.lblSelfUser = New System.Windows.Forms.Label
        Me.pbSelfUser = New System.Windows.Forms.PictureBox
        Me.lblOpUser = New System.Windows.Forms.Label
        Me.gbChat = New System.Windows.Forms.GroupBox
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.rtbRecive = New System.Windows.Forms.RichTextBox
        Me.tsTextStyle = New System.Windows.Forms.ToolStrip
        Me.cbFontName = New System.Windows.Forms.ToolStripComboBox
        Me.cbFontSize = New System.Windows.Forms.ToolStripComboBox
        Me.btnFontColor = New System.Windows.Forms.ToolStripButton
        Me.btnBold = New System.Windows.Forms.ToolStripButton
        Me.btnItalic = New System.Windows.Forms.ToolStripButton
        Me.btnUnderline = New System.Windows.Forms.ToolStripButton
        Me.btnFace = New System.Windows.Forms.ToolStripButton
        Me.btnFormShake = New System.Windows.Forms.ToolStripButton
        Me.btnPrintScreen = New System.Windows.Forms.ToolStripButton
        Me.btnRemoteHelp = New System.Windows.Forms.ToolStripButton
        Me.rtbSend = New System.Windows.Forms.RichTextBox
        Me.btnClose = New FileSend.MyButton
        Me.btnSendKey = New FileSend.MyButton
        Me.btnSend = New FileSend.MyButton
        Me.tpSendFile = New System.Windows.Forms.TabPage
        Me.lvSendFiles = New FileSend.MyListView
        Me.chFileName = New System.Windows.Forms.ColumnHeader
        Me.chFileSize = New System.Windows.Forms.ColumnHeader
        Me.chState = New System.Windows.Forms.ColumnHeader
        Me.chPercent = New System.Windows.Forms.ColumnHeader
        Me.chSpeed = New System.Windows.Forms.ColumnHeader
        Me.chLeftTime = New System.Windows.Forms.ColumnHeader
        Me.ilFileLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ilFileSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.tsMainSend = New System.Windows.Forms.ToolStrip
        Me.tsddBtnLookSend = New System.Windows.Forms.ToolStripDropDownButton
        Me.大图标LToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.小图标SToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.详细信息DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.列表ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.平铺TToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tsddBtnSend = New System.Windows.Forms.ToolStripDropDownButton
        Me.文件ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.文件夹ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.btnClearSend = New System.Windows.Forms.ToolStripButton
        Me.tsControlSend = New System.Windows.Forms.ToolStrip
        Me.btnPlaySend = New System.Windows.Forms.ToolStripButton
        Me.btnPauseSend = New System.Windows.Forms.ToolStripButton
        Me.btnStopSend = New System.Windows.Forms.ToolStripButton
        Me.tpRevFile = New System.Windows.Forms.TabPage
        Me.tsMainRev = New System.Windows.Forms.ToolStrip
        Me.tsddBtnLookRev = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem
        Me.btnAcceptAll = New System.Windows.Forms.ToolStripButton
        Me.btnRefuseAll = New System.Windows.Forms.ToolStripButton
        Me.btnClearRev = New System.Windows.Forms.ToolStripButton
        Me.btnOpenSavePath = New System.Windows.Forms.ToolStripButton
        Me.lvRevFiles = New FileSend.MyListView
        Me.ColumnHeader11 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader12 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader13 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader14 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader15 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader16 = New System.Windows.Forms.ColumnHeader
        Me.cbSaveDir = New System.Windows.Forms.ComboBox
        Me.btnDirSelect = New FileSend.MyButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.tsControlRev = New System.Windows.Forms.ToolStrip
        Me.btnPlayRev = New System.Windows.Forms.ToolStripButton
        Me.btnPauseRev = New System.Windows.Forms.ToolStripButton
        Me.btnStopRev = New System.Windows.Forms.ToolStripButton
        Me.tpResult = New System.Windows.Forms.TabPage
        Me.lvResult = New System.Windows.Forms.ListView
        Me.chMessage = New System.Windows.Forms.ColumnHeader
        Me.ilInfo = New System.Windows.Forms.ImageList(Me.components)
        Me.tsResult = New System.Windows.Forms.ToolStrip
        Me.btnClearResult = New System.Windows.Forms.ToolStripButton
        Me.btnSaveResult = New System.Windows.Forms.ToolStripButton
        Me.lblRemoteIPAddress = New System.Windows.Forms.Label
        Me.lblPort = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tmrWriteStatus = New System.Windows.Forms.Timer(Me.components)
        Me.ttInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader10 = New System.Windows.Forms.ColumnHeader
        Me.cmsSendStyle = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.按Enter键发送消息ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.按CtrlEnter键发送消息ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsSendText.SuspendLayout()
        Me.cmsRevText.SuspendLayout()
        Me.tcChat.SuspendLayout()
        Me.tpChat.SuspendLayout()
        Me.gbOther.SuspendLayout()
        Me.tcOther.SuspendLayout()
        Me.tpHeadIcon.SuspendLayout()
        CType(Me.pbOpUser, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbSelfUser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbChat.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.tsTextStyle.SuspendLayout()
        Me.tpSendFile.SuspendLayout()
        Me.tsMainSend.SuspendLayout()
        Me.tsControlSend.SuspendLayout()
        Me.tpRevFile.SuspendLayout()
        Me.tsMainRev.SuspendLayout()
        Me.tsControlRev.SuspendLayout()
        Me.tpResult.SuspendLayout()
        Me.tsResult.SuspendLayout()
        Me.cmsSendStyle.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmsSendText
        '
        Me.cmsSendText.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.剪切ToolStripMenuItem, Me.复制CToolStripMenuItem, Me.粘贴PToolStripMenuItem, Me.tsSendSeparator, Me.另存为SendToolStripMenuItem})
        Me.cmsSendText.Name = "cmsText"
        Me.cmsSendText.Size = New System.Drawing.Size(125, 98)
        '
        '剪切ToolStripMenuItem
        '
        Me.剪切ToolStripMenuItem.Name = "剪切ToolStripMenuItem"
        Me.剪切ToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.剪切ToolStripMenuItem.Text = "剪切(&T)"
        '
        '复制CToolStripMenuItem
        '
        Me.复制CToolStripMenuItem.Name = "复制CToolStripMenuItem"
        Me.复制CToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.复制CToolStripMenuItem.Text = "复制(&C)"
        '
        '粘贴PToolStripMenuItem
        '
        Me.粘贴PToolStripMenuItem.Name = "粘贴PToolStripMenuItem"
        Me.粘贴PToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.粘贴PToolStripMenuItem.Text = "粘贴(&P)"
        '
        'tsSendSeparator
        '
        Me.tsSendSeparator.Name = "tsSendSeparator"
        Me.tsSendSeparator.Size = New System.Drawing.Size(121, 6)
        '
        '另存为SendToolStripMenuItem
        '
        Me.另存为SendToolStripMenuItem.Name = "另存为SendToolStripMenuItem"
        Me.另存为SendToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.另存为SendToolStripMenuItem.Text = "另存为..."
        '
        'cmsRevText
        '
        Me.cmsRevText.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.复制CToolStripMenuItem1, Me.全选AToolStripMenuItem, Me.tsRevSeparator, Me.另存为RevToolStripMenuItem})
        Me.cmsRevText.Name = "cmsRevText"
        Me.cmsRevText.Size = New System.Drawing.Size(125, 76)
        '
        '复制CToolStripMenuItem1
        '
        Me.复制CToolStripMenuItem1.Name = "复制CToolStripMenuItem1"
        Me.复制CToolStripMenuItem1.Size = New System.Drawing.Size(124, 22)
        Me.复制CToolStripMenuItem1.Text = "复制(&C)"
        '
        '全选AToolStripMenuItem
        '
        Me.全选AToolStripMenuItem.Name = "全选AToolStripMenuItem"
        Me.全选AToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.全选AToolStripMenuItem.Text = "全选(&A)"
        '
        'tsRevSeparator
        '
        Me.tsRevSeparator.Name = "tsRevSeparator"
        Me.tsRevSeparator.Size = New System.Drawing.Size(121, 6)
        '
        '另存为RevToolStripMenuItem
        '
        Me.另存为RevToolStripMenuItem.Name = "另存为RevToolStripMenuItem"
        Me.另存为RevToolStripMenuItem.Size = New System.Drawing.Size(124, 22)
        Me.另存为RevToolStripMenuItem.Text = "另存为..."
        '
        'tcChat
        '
        Me.tcChat.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcChat.Controls.Add(Me.tpChat)
        Me.tcChat.Controls.Add(Me.tpSendFile)
        Me.tcChat.Controls.Add(Me.tpRevFile)
        Me.tcChat.Controls.Add(Me.tpResult)
        Me.tcChat.Location = New System.Drawing.Point(3, 4)
        Me.tcChat.Name = "tcChat"
        Me.tcChat.SelectedIndex = 0
        Me.tcChat.Size = New System.Drawing.Size(492, 421)
        Me.tcChat.TabIndex = 2
        '
        'tpChat
        '
        Me.tpChat.Controls.Add(Me.Label4)
        Me.tpChat.Controls.Add(Me.nsSpeed)
        Me.tpChat.Controls.Add(Me.lblPersonalNote)
        Me.tpChat.Controls.Add(Me.gbOther)
        Me.tpChat.Controls.Add(Me.gbChat)
        Me.tpChat.Controls.Add(Me.btnClose)
        Me.tpChat.Controls.Add(Me.btnSendKey)
        Me.tpChat.Controls.Add(Me.btnSend)
        Me.tpChat.Location = New System.Drawing.Point(4, 21)
        Me.tpChat.Name = "tpChat"
        Me.tpChat.Padding = New System.Windows.Forms.Padding(3)
        Me.tpChat.Size = New System.Drawing.Size(484, 396)
        Me.tpChat.TabIndex = 0
        Me.tpChat.Text = "聊天"
        Me.tpChat.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 377)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 12)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "网络质量"
        '
        'nsSpeed
        '
        Me.nsSpeed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.nsSpeed.EmptyColor = System.Drawing.Color.Red
        Me.nsSpeed.FullColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.nsSpeed.Location = New System.Drawing.Point(65, 376)
        Me.nsSpeed.MaxValue = 5
        Me.nsSpeed.Name = "nsSpeed"
        Me.nsSpeed.Size = New System.Drawing.Size(30, 13)
        Me.nsSpeed.TabIndex = 4
        Me.ttInfo.SetToolTip(Me.nsSpeed, "测试中")
        Me.nsSpeed.Value = 0
        '
        'lblPersonalNote
        '
        Me.lblPersonalNote.AutoSize = True
        Me.lblPersonalNote.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblPersonalNote.ForeColor = System.Drawing.Color.Teal
        Me.lblPersonalNote.Location = New System.Drawing.Point(2, 5)
        Me.lblPersonalNote.Name = "lblPersonalNote"
        Me.lblPersonalNote.Size = New System.Drawing.Size(65, 12)
        Me.lblPersonalNote.TabIndex = 14
        Me.lblPersonalNote.Text = "<个性签名>"
        '
        'gbOther
        '
        Me.gbOther.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbOther.BackColor = System.Drawing.SystemColors.Control
        Me.gbOther.Controls.Add(Me.tcOther)
        Me.gbOther.Location = New System.Drawing.Point(342, 17)
        Me.gbOther.Name = "gbOther"
        Me.gbOther.Size = New System.Drawing.Size(140, 378)
        Me.gbOther.TabIndex = 10
        Me.gbOther.TabStop = False
        '
        'tcOther
        '
        Me.tcOther.Controls.Add(Me.tpHeadIcon)
        Me.tcOther.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcOther.Location = New System.Drawing.Point(3, 17)
        Me.tcOther.Name = "tcOther"
        Me.tcOther.SelectedIndex = 0
        Me.tcOther.Size = New System.Drawing.Size(134, 358)
        Me.tcOther.TabIndex = 4
        '
        'tpHeadIcon
        '
        Me.tpHeadIcon.Controls.Add(Me.pbOpUser)
        Me.tpHeadIcon.Controls.Add(Me.lblSelfUser)
        Me.tpHeadIcon.Controls.Add(Me.pbSelfUser)
        Me.tpHeadIcon.Controls.Add(Me.lblOpUser)
        Me.tpHeadIcon.Location = New System.Drawing.Point(4, 21)
        Me.tpHeadIcon.Name = "tpHeadIcon"
        Me.tpHeadIcon.Padding = New System.Windows.Forms.Padding(3)
        Me.tpHeadIcon.Size = New System.Drawing.Size(126, 333)
        Me.tpHeadIcon.TabIndex = 0
        Me.tpHeadIcon.Text = "个人形象"
        Me.tpHeadIcon.UseVisualStyleBackColor = True
        '
        'pbOpUser
        '
        Me.pbOpUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbOpUser.Location = New System.Drawing.Point(15, 24)
        Me.pbOpUser.Name = "pbOpUser"
        Me.pbOpUser.Size = New System.Drawing.Size(96, 96)
        Me.pbOpUser.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbOpUser.TabIndex = 0
        Me.pbOpUser.TabStop = False
        '
        'lblSelfUser
        '
        Me.lblSelfUser.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblSelfUser.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblSelfUser.Location = New System.Drawing.Point(4, 277)
        Me.lblSelfUser.Name = "lblSelfUser"
        Me.lblSelfUser.Size = New System.Drawing.Size(122, 23)
        Me.lblSelfUser.TabIndex = 3
        Me.lblSelfUser.Text = "SelfUser"
        Me.lblSelfUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbSelfUser
        '
        Me.pbSelfUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbSelfUser.Location = New System.Drawing.Point(15, 178)
        Me.pbSelfUser.Name = "pbSelfUser"
        Me.pbSelfUser.Size = New System.Drawing.Size(96, 96)
        Me.pbSelfUser.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbSelfUser.TabIndex = 1
        Me.pbSelfUser.TabStop = False
        '
        'lblOpUser
        '
        Me.lblOpUser.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblOpUser.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblOpUser.Location = New System.Drawing.Point(4, 123)
        Me.lblOpUser.Name = "lblOpUser"
        Me.lblOpUser.Size = New System.Drawing.Size(119, 23)
        Me.lblOpUser.TabIndex = 2
        Me.lblOpUser.Text = "OpUser"
        Me.lblOpUser.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'gbChat
        '
        Me.gbChat.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Top) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbChat.BackColor = System.Drawing.Color.White
        Me.gbChat.Controls.Add(Me.SplitContainer1)
        Me.gbChat.Location = New System.Drawing.Point(4, 17)
        Me.gbChat.Name = "gbChat"
        Me.gbChat.Size = New System.Drawing.Size(334, 349)
        Me.gbChat.TabIndex = 9
        Me.gbChat.TabStop = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Top) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 10)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.rtbRecive)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.tsTextStyle)
        Me.SplitContainer1.Panel2.Controls.Add(Me.rtbSend)
        Me.SplitContainer1.Panel2MinSize = 50
        Me.SplitContainer1.Size = New System.Drawing.Size(328, 336)
        Me.SplitContainer1.SplitterDistance = 216
        Me.SplitContainer1.TabIndex = 7
        '
        'rtbRecive
        '
        Me.rtbRecive.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbRecive.ContextMenuStrip = Me.cmsRevText
        Me.rtbRecive.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbRecive.HideSelection = False
        Me.rtbRecive.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.rtbRecive.Location = New System.Drawing.Point(0, 0)
        Me.rtbRecive.Name = "rtbRecive"
        Me.rtbRecive.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbRecive.Size = New System.Drawing.Size(328, 216)
        Me.rtbRecive.TabIndex = 5
        Me.rtbRecive.Text = ""
        '
        'tsTextStyle
        '
        Me.tsTextStyle.AutoSize = False
        Me.tsTextStyle.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsTextStyle.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cbFontName, Me.cbFontSize, Me.btnFontColor, Me.btnBold, Me.btnItalic, Me.btnUnderline, Me.btnFace, Me.btnFormShake, Me.btnPrintScreen, Me.btnRemoteHelp})
        Me.tsTextStyle.Location = New System.Drawing.Point(0, 0)
        Me.tsTextStyle.Name = "tsTextStyle"
        Me.tsTextStyle.Size = New System.Drawing.Size(328, 27)
        Me.tsTextStyle.TabIndex = 13
        Me.tsTextStyle.Text = "文字样式设置"
        '
        'cbFontName
        '
        Me.cbFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFontName.Name = "cbFontName"
        Me.cbFontName.Size = New System.Drawing.Size(85, 27)
        '
        'cbFontSize
        '
        Me.cbFontSize.AutoSize = False
        Me.cbFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFontSize.Name = "cbFontSize"
        Me.cbFontSize.Size = New System.Drawing.Size(40, 20)
        '
        'btnFontColor
        '
        Me.btnFontColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFontColor.Image = CType(resources.GetObject("btnFontColor.Image"), System.Drawing.Image)
        Me.btnFontColor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFontColor.Name = "btnFontColor"
        Me.btnFontColor.Size = New System.Drawing.Size(23, 24)
        Me.btnFontColor.Text = "颜色"
        '
        'btnBold
        '
        Me.btnBold.CheckOnClick = True
        Me.btnBold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBold.Image = CType(resources.GetObject("btnBold.Image"), System.Drawing.Image)
        Me.btnBold.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBold.Name = "btnBold"
        Me.btnBold.Size = New System.Drawing.Size(23, 24)
        Me.btnBold.Text = "粗体"
        '
        'btnItalic
        '
        Me.btnItalic.CheckOnClick = True
        Me.btnItalic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnItalic.Image = CType(resources.GetObject("btnItalic.Image"), System.Drawing.Image)
        Me.btnItalic.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnItalic.Name = "btnItalic"
        Me.btnItalic.Size = New System.Drawing.Size(23, 24)
        Me.btnItalic.Text = "斜体"
        '
        'btnUnderline
        '
        Me.btnUnderline.CheckOnClick = True
        Me.btnUnderline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUnderline.Image = CType(resources.GetObject("btnUnderline.Image"), System.Drawing.Image)
        Me.btnUnderline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUnderline.Name = "btnUnderline"
        Me.btnUnderline.Size = New System.Drawing.Size(23, 24)
        Me.btnUnderline.Text = "下划线"
        '
        'btnFace
        '
        Me.btnFace.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFace.Image = CType(resources.GetObject("btnFace.Image"), System.Drawing.Image)
        Me.btnFace.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFace.Name = "btnFace"
        Me.btnFace.Size = New System.Drawing.Size(23, 24)
        Me.btnFace.Text = "表情"
        '
        'btnFormShake
        '
        Me.btnFormShake.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFormShake.Image = CType(resources.GetObject("btnFormShake.Image"), System.Drawing.Image)
        Me.btnFormShake.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFormShake.Name = "btnFormShake"
        Me.btnFormShake.Size = New System.Drawing.Size(23, 24)
        Me.btnFormShake.Text = "窗口抖动"
        '
        'btnPrintScreen
        '
        Me.btnPrintScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPrintScreen.Image = CType(resources.GetObject("btnPrintScreen.Image"), System.Drawing.Image)
        Me.btnPrintScreen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrintScreen.Name = "btnPrintScreen"
        Me.btnPrintScreen.Size = New System.Drawing.Size(23, 24)
        Me.btnPrintScreen.Text = "截屏"
        '
        'btnRemoteHelp
        '
        Me.btnRemoteHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRemoteHelp.Image = CType(resources.GetObject("btnRemoteHelp.Image"), System.Drawing.Image)
        Me.btnRemoteHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRemoteHelp.Name = "btnRemoteHelp"
        Me.btnRemoteHelp.Size = New System.Drawing.Size(23, 24)
        Me.btnRemoteHelp.Text = "远程协助"
        Me.btnRemoteHelp.Visible = False
        '
        'rtbSend
        '
        Me.rtbSend.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Top) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbSend.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbSend.ContextMenuStrip = Me.cmsSendText
        Me.rtbSend.DetectUrls = False
        Me.rtbSend.HideSelection = False
        Me.rtbSend.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.rtbSend.Location = New System.Drawing.Point(0, 30)
        Me.rtbSend.Name = "rtbSend"
        Me.rtbSend.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.rtbSend.Size = New System.Drawing.Size(328, 92)
        Me.rtbSend.TabIndex = 6
        Me.rtbSend.Text = ""
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnClose.ButtonText = "关闭(&C)"
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnClose.Image = Nothing
        Me.btnClose.ImageLeftPosition = 0.1!
        Me.btnClose.Location = New System.Drawing.Point(169, 372)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.RoundRectWidth = 2
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 12
        Me.btnClose.TextAlign = System.Drawing.StringAlignment.Center
        '
        'btnSendKey
        '
        Me.btnSendKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSendKey.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnSendKey.ButtonText = "↓"
        Me.btnSendKey.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnSendKey.Image = Nothing
        Me.btnSendKey.ImageLeftPosition = 0.1!
        Me.btnSendKey.Location = New System.Drawing.Point(325, 372)
        Me.btnSendKey.Name = "btnSendKey"
        Me.btnSendKey.RoundRectWidth = 2
        Me.btnSendKey.Size = New System.Drawing.Size(15, 23)
        Me.btnSendKey.TabIndex = 11
        Me.btnSendKey.TextAlign = System.Drawing.StringAlignment.Center
        '
        'btnSend
        '
        Me.btnSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSend.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnSend.ButtonText = "发送(&S)"
        Me.btnSend.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnSend.Image = Nothing
        Me.btnSend.ImageLeftPosition = 0.1!
        Me.btnSend.Location = New System.Drawing.Point(251, 372)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.RoundRectWidth = 2
        Me.btnSend.Size = New System.Drawing.Size(75, 23)
        Me.btnSend.TabIndex = 11
        Me.btnSend.TextAlign = System.Drawing.StringAlignment.Center
        '
        'tpSendFile
        '
        Me.tpSendFile.Controls.Add(Me.lvSendFiles)
        Me.tpSendFile.Controls.Add(Me.tsMainSend)
        Me.tpSendFile.Controls.Add(Me.tsControlSend)
        Me.tpSendFile.Location = New System.Drawing.Point(4, 21)
        Me.tpSendFile.Name = "tpSendFile"
        Me.tpSendFile.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSendFile.Size = New System.Drawing.Size(484, 396)
        Me.tpSendFile.TabIndex = 1
        Me.tpSendFile.Text = "发送文件"
        Me.tpSendFile.UseVisualStyleBackColor = True
        '
        'lvSendFiles
        '
        Me.lvSendFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvSendFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chFileName, Me.chFileSize, Me.chState, Me.chPercent, Me.chSpeed, Me.chLeftTime})
        Me.lvSendFiles.FullRowSelect = True
        Me.lvSendFiles.GridLines = True
        Me.lvSendFiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvSendFiles.LargeImageList = Me.ilFileLarge
        Me.lvSendFiles.Location = New System.Drawing.Point(6, 33)
        Me.lvSendFiles.Name = "lvSendFiles"
        Me.lvSendFiles.Size = New System.Drawing.Size(471, 357)
        Me.lvSendFiles.SmallImageList = Me.ilFileSmall
        Me.lvSendFiles.TabIndex = 44
        Me.lvSendFiles.UseCompatibleStateImageBehavior = False
        Me.lvSendFiles.View = System.Windows.Forms.View.Details
        '
        'chFileName
        '
        Me.chFileName.Text = "文件(夹)名"
        Me.chFileName.Width = 107
        '
        'chFileSize
        '
        Me.chFileSize.Text = "大小"
        Me.chFileSize.Width = 70
        '
        'chState
        '
        Me.chState.Text = "状态"
        '
        'chPercent
        '
        Me.chPercent.Text = "进度"
        '
        'chSpeed
        '
        Me.chSpeed.Text = "速度"
        Me.chSpeed.Width = 90
        '
        'chLeftTime
        '
        Me.chLeftTime.Text = "剩余时间"
        Me.chLeftTime.Width = 63
        '
        'ilFileLarge
        '
        Me.ilFileLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilFileLarge.ImageSize = New System.Drawing.Size(64, 64)
        Me.ilFileLarge.TransparentColor = System.Drawing.Color.Transparent
        '
        'ilFileSmall
        '
        Me.ilFileSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilFileSmall.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilFileSmall.TransparentColor = System.Drawing.Color.Transparent
        '
        'tsMainSend
        '
        Me.tsMainSend.BackColor = System.Drawing.Color.Transparent
        Me.tsMainSend.Dock = System.Windows.Forms.DockStyle.None
        Me.tsMainSend.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMainSend.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsddBtnLookSend, Me.tsddBtnSend, Me.btnClearSend})
        Me.tsMainSend.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tsMainSend.Location = New System.Drawing.Point(80, 10)
        Me.tsMainSend.Name = "tsMainSend"
        Me.tsMainSend.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMainSend.Size = New System.Drawing.Size(223, 25)
        Me.tsMainSend.TabIndex = 42
        Me.tsMainSend.Text = "tsOperate"
        '
        'tsddBtnLookSend
        '
        Me.tsddBtnLookSend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsddBtnLookSend.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.大图标LToolStripMenuItem, Me.小图标SToolStripMenuItem, Me.详细信息DToolStripMenuItem, Me.列表ToolStripMenuItem, Me.平铺TToolStripMenuItem})
        Me.tsddBtnLookSend.Image = CType(resources.GetObject("tsddBtnLookSend.Image"), System.Drawing.Image)
        Me.tsddBtnLookSend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddBtnLookSend.Name = "tsddBtnLookSend"
        Me.tsddBtnLookSend.Size = New System.Drawing.Size(29, 22)
        Me.tsddBtnLookSend.Text = "查看"
        '
        '大图标LToolStripMenuItem
        '
        Me.大图标LToolStripMenuItem.Name = "大图标LToolStripMenuItem"
        Me.大图标LToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.大图标LToolStripMenuItem.Text = "大图标(&A)"
        '
        '小图标SToolStripMenuItem
        '
        Me.小图标SToolStripMenuItem.Name = "小图标SToolStripMenuItem"
        Me.小图标SToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.小图标SToolStripMenuItem.Text = "小图标(&S)"
        '
        '详细信息DToolStripMenuItem
        '
        Me.详细信息DToolStripMenuItem.Name = "详细信息DToolStripMenuItem"
        Me.详细信息DToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.详细信息DToolStripMenuItem.Text = "详细信息(&D)"
        '
        '列表ToolStripMenuItem
        '
        Me.列表ToolStripMenuItem.Name = "列表ToolStripMenuItem"
        Me.列表ToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.列表ToolStripMenuItem.Text = "列表(&L)"
        '
        '平铺TToolStripMenuItem
        '
        Me.平铺TToolStripMenuItem.Name = "平铺TToolStripMenuItem"
        Me.平铺TToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.平铺TToolStripMenuItem.Text = "平铺(&T)"
        '
        'tsddBtnSend
        '
        Me.tsddBtnSend.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.文件ToolStripMenuItem, Me.文件夹ToolStripMenuItem})
        Me.tsddBtnSend.Image = CType(resources.GetObject("tsddBtnSend.Image"), System.Drawing.Image)
        Me.tsddBtnSend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddBtnSend.Name = "tsddBtnSend"
        Me.tsddBtnSend.Size = New System.Drawing.Size(76, 22)
        Me.tsddBtnSend.Text = "发送(&S)"
        '
        '文件ToolStripMenuItem
        '
        Me.文件ToolStripMenuItem.Image = CType(resources.GetObject("文件ToolStripMenuItem.Image"), System.Drawing.Image)
        Me.文件ToolStripMenuItem.Name = "文件ToolStripMenuItem"
        Me.文件ToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.文件ToolStripMenuItem.Text = "发送文件(&F)"
        '
        '文件夹ToolStripMenuItem
        '
        Me.文件夹ToolStripMenuItem.Image = CType(resources.GetObject("文件夹ToolStripMenuItem.Image"), System.Drawing.Image)
        Me.文件夹ToolStripMenuItem.Name = "文件夹ToolStripMenuItem"
        Me.文件夹ToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
        Me.文件夹ToolStripMenuItem.Text = "发送文件夹(&D)"
        '
        'btnClearSend
        '
        Me.btnClearSend.Image = CType(resources.GetObject("btnClearSend.Image"), System.Drawing.Image)
        Me.btnClearSend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClearSend.Name = "btnClearSend"
        Me.btnClearSend.Size = New System.Drawing.Size(115, 22)
        Me.btnClearSend.Text = "清空错误/完成项"
        '
        'tsControlSend
        '
        Me.tsControlSend.BackColor = System.Drawing.Color.Transparent
        Me.tsControlSend.Dock = System.Windows.Forms.DockStyle.None
        Me.tsControlSend.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsControlSend.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPlaySend, Me.btnPauseSend, Me.btnStopSend})
        Me.tsControlSend.Location = New System.Drawing.Point(6, 10)
        Me.tsControlSend.Name = "tsControlSend"
        Me.tsControlSend.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsControlSend.Size = New System.Drawing.Size(72, 25)
        Me.tsControlSend.TabIndex = 43
        Me.tsControlSend.Text = "控制工具栏"
        '
        'btnPlaySend
        '
        Me.btnPlaySend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPlaySend.Enabled = False
        Me.btnPlaySend.Image = CType(resources.GetObject("btnPlaySend.Image"), System.Drawing.Image)
        Me.btnPlaySend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPlaySend.Name = "btnPlaySend"
        Me.btnPlaySend.Size = New System.Drawing.Size(23, 22)
        Me.btnPlaySend.Text = "开始/继续"
        '
        'btnPauseSend
        '
        Me.btnPauseSend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPauseSend.Enabled = False
        Me.btnPauseSend.Image = CType(resources.GetObject("btnPauseSend.Image"), System.Drawing.Image)
        Me.btnPauseSend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPauseSend.Name = "btnPauseSend"
        Me.btnPauseSend.Size = New System.Drawing.Size(23, 22)
        Me.btnPauseSend.Text = "暂停"
        '
        'btnStopSend
        '
        Me.btnStopSend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStopSend.Enabled = False
        Me.btnStopSend.Image = CType(resources.GetObject("btnStopSend.Image"), System.Drawing.Image)
        Me.btnStopSend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStopSend.Name = "btnStopSend"
        Me.btnStopSend.Size = New System.Drawing.Size(23, 22)
        Me.btnStopSend.Text = "停止/取消"
        '
        'tpRevFile
        '
        Me.tpRevFile.Controls.Add(Me.tsMainRev)
        Me.tpRevFile.Controls.Add(Me.lvRevFiles)
        Me.tpRevFile.Controls.Add(Me.cbSaveDir)
        Me.tpRevFile.Controls.Add(Me.btnDirSelect)
        Me.tpRevFile.Controls.Add(Me.Label3)
        Me.tpRevFile.Controls.Add(Me.tsControlRev)
        Me.tpRevFile.Location = New System.Drawing.Point(4, 21)
        Me.tpRevFile.Name = "tpRevFile"
        Me.tpRevFile.Padding = New System.Windows.Forms.Padding(3)
        Me.tpRevFile.Size = New System.Drawing.Size(484, 396)
        Me.tpRevFile.TabIndex = 2
        Me.tpRevFile.Text = "接收文件"
        Me.tpRevFile.UseVisualStyleBackColor = True
        '
        'tsMainRev
        '
        Me.tsMainRev.BackColor = System.Drawing.Color.Transparent
        Me.tsMainRev.Dock = System.Windows.Forms.DockStyle.None
        Me.tsMainRev.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMainRev.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsddBtnLookRev, Me.btnAcceptAll, Me.btnRefuseAll, Me.btnClearRev, Me.btnOpenSavePath})
        Me.tsMainRev.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tsMainRev.Location = New System.Drawing.Point(80, 38)
        Me.tsMainRev.Name = "tsMainRev"
        Me.tsMainRev.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMainRev.Size = New System.Drawing.Size(402, 25)
        Me.tsMainRev.TabIndex = 47
        Me.tsMainRev.Text = "tsOperate"
        '
        'tsddBtnLookRev
        '
        Me.tsddBtnLookRev.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsddBtnLookRev.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem5})
        Me.tsddBtnLookRev.Image = CType(resources.GetObject("tsddBtnLookRev.Image"), System.Drawing.Image)
        Me.tsddBtnLookRev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddBtnLookRev.Name = "tsddBtnLookRev"
        Me.tsddBtnLookRev.Size = New System.Drawing.Size(29, 22)
        Me.tsddBtnLookRev.Text = "查看"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(136, 22)
        Me.ToolStripMenuItem1.Text = "大图标(&A)"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(136, 22)
        Me.ToolStripMenuItem2.Text = "小图标(&S)"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(136, 22)
        Me.ToolStripMenuItem3.Text = "详细信息(&D)"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(136, 22)
        Me.ToolStripMenuItem4.Text = "列表(&L)"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(136, 22)
        Me.ToolStripMenuItem5.Text = "平铺(&T)"
        '
        'btnAcceptAll
        '
        Me.btnAcceptAll.Image = CType(resources.GetObject("btnAcceptAll.Image"), System.Drawing.Image)
        Me.btnAcceptAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAcceptAll.Name = "btnAcceptAll"
        Me.btnAcceptAll.Size = New System.Drawing.Size(91, 22)
        Me.btnAcceptAll.Text = "全部接收(&A)"
        '
        'btnRefuseAll
        '
        Me.btnRefuseAll.Image = CType(resources.GetObject("btnRefuseAll.Image"), System.Drawing.Image)
        Me.btnRefuseAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefuseAll.Name = "btnRefuseAll"
        Me.btnRefuseAll.Size = New System.Drawing.Size(91, 22)
        Me.btnRefuseAll.Text = "全部拒绝(&R)"
        '
        'btnClearRev
        '
        Me.btnClearRev.Image = CType(resources.GetObject("btnClearRev.Image"), System.Drawing.Image)
        Me.btnClearRev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClearRev.Name = "btnClearRev"
        Me.btnClearRev.Size = New System.Drawing.Size(115, 22)
        Me.btnClearRev.Text = "清空错误/完成项"
        '
        'btnOpenSavePath
        '
        Me.btnOpenSavePath.Image = CType(resources.GetObject("btnOpenSavePath.Image"), System.Drawing.Image)
        Me.btnOpenSavePath.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOpenSavePath.Name = "btnOpenSavePath"
        Me.btnOpenSavePath.Size = New System.Drawing.Size(73, 22)
        Me.btnOpenSavePath.Text = "打开目录"
        '
        'lvRevFiles
        '
        Me.lvRevFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvRevFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader11, Me.ColumnHeader12, Me.ColumnHeader13, Me.ColumnHeader14, Me.ColumnHeader15, Me.ColumnHeader16})
        Me.lvRevFiles.FullRowSelect = True
        Me.lvRevFiles.GridLines = True
        Me.lvRevFiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvRevFiles.LargeImageList = Me.ilFileLarge
        Me.lvRevFiles.Location = New System.Drawing.Point(6, 61)
        Me.lvRevFiles.Name = "lvRevFiles"
        Me.lvRevFiles.Size = New System.Drawing.Size(471, 329)
        Me.lvRevFiles.SmallImageList = Me.ilFileSmall
        Me.lvRevFiles.TabIndex = 49
        Me.lvRevFiles.UseCompatibleStateImageBehavior = False
        Me.lvRevFiles.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.Text = "文件(夹)名"
        Me.ColumnHeader11.Width = 107
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.Text = "大小"
        Me.ColumnHeader12.Width = 70
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.Text = "状态"
        '
        'ColumnHeader14
        '
        Me.ColumnHeader14.Text = "进度"
        '
        'ColumnHeader15
        '
        Me.ColumnHeader15.Text = "速度"
        Me.ColumnHeader15.Width = 90
        '
        'ColumnHeader16
        '
        Me.ColumnHeader16.Text = "剩余时间"
        Me.ColumnHeader16.Width = 63
        '
        'cbSaveDir
        '
        Me.cbSaveDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSaveDir.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cbSaveDir.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystemDirectories
        Me.cbSaveDir.FormattingEnabled = True
        Me.cbSaveDir.Items.AddRange(New Object() {"<清空历史记录>"})
        Me.cbSaveDir.Location = New System.Drawing.Point(67, 15)
        Me.cbSaveDir.Name = "cbSaveDir"
        Me.cbSaveDir.Size = New System.Drawing.Size(377, 20)
        Me.cbSaveDir.TabIndex = 45
        '
        'btnDirSelect
        '
        Me.btnDirSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDirSelect.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnDirSelect.ButtonText = ""
        Me.btnDirSelect.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnDirSelect.Image = Nothing
        Me.btnDirSelect.ImageLeftPosition = 0.2!
        Me.btnDirSelect.Location = New System.Drawing.Point(450, 13)
        Me.btnDirSelect.Name = "btnDirSelect"
        Me.btnDirSelect.RoundRectWidth = 2
        Me.btnDirSelect.Size = New System.Drawing.Size(25, 23)
        Me.btnDirSelect.TabIndex = 44
        Me.btnDirSelect.TextAlign = System.Drawing.StringAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 18)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 12)
        Me.Label3.TabIndex = 43
        Me.Label3.Text = "保存路径"
        '
        'tsControlRev
        '
        Me.tsControlRev.BackColor = System.Drawing.Color.Transparent
        Me.tsControlRev.Dock = System.Windows.Forms.DockStyle.None
        Me.tsControlRev.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsControlRev.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPlayRev, Me.btnPauseRev, Me.btnStopRev})
        Me.tsControlRev.Location = New System.Drawing.Point(6, 38)
        Me.tsControlRev.Name = "tsControlRev"
        Me.tsControlRev.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsControlRev.Size = New System.Drawing.Size(72, 25)
        Me.tsControlRev.TabIndex = 48
        Me.tsControlRev.Text = "控制工具栏"
        '
        'btnPlayRev
        '
        Me.btnPlayRev.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPlayRev.Enabled = False
        Me.btnPlayRev.Image = CType(resources.GetObject("btnPlayRev.Image"), System.Drawing.Image)
        Me.btnPlayRev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPlayRev.Name = "btnPlayRev"
        Me.btnPlayRev.Size = New System.Drawing.Size(23, 22)
        Me.btnPlayRev.Text = "开始/继续"
        '
        'btnPauseRev
        '
        Me.btnPauseRev.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPauseRev.Enabled = False
        Me.btnPauseRev.Image = CType(resources.GetObject("btnPauseRev.Image"), System.Drawing.Image)
        Me.btnPauseRev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPauseRev.Name = "btnPauseRev"
        Me.btnPauseRev.Size = New System.Drawing.Size(23, 22)
        Me.btnPauseRev.Text = "暂停"
        '
        'btnStopRev
        '
        Me.btnStopRev.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStopRev.Enabled = False
        Me.btnStopRev.Image = CType(resources.GetObject("btnStopRev.Image"), System.Drawing.Image)
        Me.btnStopRev.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStopRev.Name = "btnStopRev"
        Me.btnStopRev.Size = New System.Drawing.Size(23, 22)
        Me.btnStopRev.Text = "停止/取消"
        '
        'tpResult
        '
        Me.tpResult.Controls.Add(Me.lvResult)
        Me.tpResult.Controls.Add(Me.tsResult)
        Me.tpResult.Location = New System.Drawing.Point(4, 21)
        Me.tpResult.Name = "tpResult"
        Me.tpResult.Padding = New System.Windows.Forms.Padding(3)
        Me.tpResult.Size = New System.Drawing.Size(484, 396)
        Me.tpResult.TabIndex = 3
        Me.tpResult.Text = "日志"
        Me.tpResult.UseVisualStyleBackColor = True
        '
        'lvResult
        '
        Me.lvResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvResult.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chMessage})
        Me.lvResult.FullRowSelect = True
        Me.lvResult.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvResult.Location = New System.Drawing.Point(6, 38)
        Me.lvResult.Name = "lvResult"
        Me.lvResult.Size = New System.Drawing.Size(472, 352)
        Me.lvResult.SmallImageList = Me.ilInfo
        Me.lvResult.TabIndex = 42
        Me.lvResult.UseCompatibleStateImageBehavior = False
        Me.lvResult.View = System.Windows.Forms.View.Details
        '
        'chMessage
        '
        Me.chMessage.Width = 380
        '
        'ilInfo
        '
        Me.ilInfo.ImageStream = CType(resources.GetObject("ilInfo.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilInfo.TransparentColor = System.Drawing.Color.Transparent
        Me.ilInfo.Images.SetKeyName(0, "Error")
        Me.ilInfo.Images.SetKeyName(1, "Info")
        Me.ilInfo.Images.SetKeyName(2, "Warning")
        '
        'tsResult
        '
        Me.tsResult.BackColor = System.Drawing.Color.Transparent
        Me.tsResult.Dock = System.Windows.Forms.DockStyle.None
        Me.tsResult.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsResult.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnClearResult, Me.btnSaveResult})
        Me.tsResult.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tsResult.Location = New System.Drawing.Point(7, 15)
        Me.tsResult.Name = "tsResult"
        Me.tsResult.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsResult.Size = New System.Drawing.Size(149, 25)
        Me.tsResult.TabIndex = 48
        Me.tsResult.Text = "tsOperate"
        '
        'btnClearResult
        '
        Me.btnClearResult.Image = CType(resources.GetObject("btnClearResult.Image"), System.Drawing.Image)
        Me.btnClearResult.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClearResult.Name = "btnClearResult"
        Me.btnClearResult.Size = New System.Drawing.Size(73, 22)
        Me.btnClearResult.Text = "清空日志"
        '
        'btnSaveResult
        '
        Me.btnSaveResult.Image = CType(resources.GetObject("btnSaveResult.Image"), System.Drawing.Image)
        Me.btnSaveResult.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveResult.Name = "btnSaveResult"
        Me.btnSaveResult.Size = New System.Drawing.Size(73, 22)
        Me.btnSaveResult.Text = "保存日志"
        '
        'lblRemoteIPAddress
        '
        Me.lblRemoteIPAddress.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRemoteIPAddress.AutoSize = True
        Me.lblRemoteIPAddress.Location = New System.Drawing.Point(310, 5)
        Me.lblRemoteIPAddress.Name = "lblRemoteIPAddress"
        Me.lblRemoteIPAddress.Size = New System.Drawing.Size(53, 12)
        Me.lblRemoteIPAddress.TabIndex = 3
        Me.lblRemoteIPAddress.Text = "<IP地址>"
        '
        'lblPort
        '
        Me.lblPort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(437, 5)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(41, 12)
        Me.lblPort.TabIndex = 3
        Me.lblPort.Text = "<端口>"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(289, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(23, 12)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "IP:"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(404, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 12)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "端口:"
        '
        'tmrWriteStatus
        '
        Me.tmrWriteStatus.Enabled = True
        Me.tmrWriteStatus.Interval = 1000
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "文件(夹)名"
        Me.ColumnHeader6.Width = 140
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "大小"
        Me.ColumnHeader7.Width = 70
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "状态"
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "进度"
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Text = "速度"
        Me.ColumnHeader10.Width = 90
        '
        'cmsSendStyle
        '
        Me.cmsSendStyle.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.按Enter键发送消息ToolStripMenuItem, Me.按CtrlEnter键发送消息ToolStripMenuItem})
        Me.cmsSendStyle.Name = "cmsSendStyle"
        Me.cmsSendStyle.Size = New System.Drawing.Size(203, 48)
        '
        '按Enter键发送消息ToolStripMenuItem
        '
        Me.按Enter键发送消息ToolStripMenuItem.Name = "按Enter键发送消息ToolStripMenuItem"
        Me.按Enter键发送消息ToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.按Enter键发送消息ToolStripMenuItem.Text = "按Enter键发送消息"
        '
        '按CtrlEnter键发送消息ToolStripMenuItem
        '
        Me.按CtrlEnter键发送消息ToolStripMenuItem.Name = "按CtrlEnter键发送消息ToolStripMenuItem"
        Me.按CtrlEnter键发送消息ToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.按CtrlEnter键发送消息ToolStripMenuItem.Text = "按Ctrl+Enter键发送消息"
        '
        'frmChat
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightBlue
        Me.ClientSize = New System.Drawing.Size(496, 429)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.lblRemoteIPAddress)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tcChat)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimumSize = New System.Drawing.Size(458, 350)
        Me.Name = "frmChat"
        Me.Text = "frmChat"
        Me.Controls.SetChildIndex(Me.tcChat, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.lblRemoteIPAddress, 0)
        Me.Controls.SetChildIndex(Me.lblPort, 0)
        Me.cmsSendText.ResumeLayout(False)
        Me.cmsRevText.ResumeLayout(False)
        Me.tcChat.ResumeLayout(False)
        Me.tpChat.ResumeLayout(False)
        Me.tpChat.PerformLayout()
        Me.gbOther.ResumeLayout(False)
        Me.tcOther.ResumeLayout(False)
        Me.tpHeadIcon.ResumeLayout(False)
        CType(Me.pbOpUser, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbSelfUser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbChat.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.tsTextStyle.ResumeLayout(False)
        Me.tsTextStyle.PerformLayout()
        Me.tpSendFile.ResumeLayout(False)
        Me.tpSendFile.PerformLayout()
        Me.tsMainSend.ResumeLayout(False)
        Me.tsMainSend.PerformLayout()
        Me.tsControlSend.ResumeLayout(False)
        Me.tsControlSend.PerformLayout()
        Me.tpRevFile.ResumeLayout(False)
        Me.tpRevFile.PerformLayout()
        Me.tsMainRev.ResumeLayout(False)
        Me.tsMainRev.PerformLayout()
        Me.tsControlRev.ResumeLayout(False)
        Me.tsControlRev.PerformLayout()
        Me.tpResult.ResumeLayout(False)
        Me.tpResult.PerformLayout()
        Me.tsResult.ResumeLayout(False)
        Me.tsResult.PerformLayout()
        Me.cmsSendStyle.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


End Class
End Namespace
