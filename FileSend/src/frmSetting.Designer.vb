Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetting
    Inherits FileSend.MyForm

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tcSetting = New System.Windows.Forms.TabControl
        Me.tpCommon = New System.Windows.Forms.TabPage
        Me.gbOther = New System.Windows.Forms.GroupBox
        Me.cbIsSearchOnlineUser = New System.Windows.Forms.CheckBox
        Me.cbAutoRun = New System.Windows.Forms.CheckBox
        Me.cbTopMost = New System.Windows.Forms.CheckBox
        Me.gbWhenClickCloseButton = New System.Windows.Forms.GroupBox
        Me.rbWhenClickCloseAsk = New System.Windows.Forms.RadioButton
        Me.rbWhenClickCloseExit = New System.Windows.Forms.RadioButton
        Me.rbWhenClickCloseMinmize = New System.Windows.Forms.RadioButton
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rbOpenFileSendForm = New System.Windows.Forms.RadioButton
        Me.rbOpenChatForm = New System.Windows.Forms.RadioButton
        Me.gbUpdateSetting = New System.Windows.Forms.GroupBox
        Me.rbNoUpdate = New System.Windows.Forms.RadioButton
        Me.rbNoticeUpdate = New System.Windows.Forms.RadioButton
        Me.tpUserInfo = New System.Windows.Forms.TabPage
        Me.btnChangeHeadIcon = New FileSend.MyButton
        Me.Label6 = New System.Windows.Forms.Label
        Me.pbHeadIcon = New System.Windows.Forms.PictureBox
        Me.txtPersonalNote = New System.Windows.Forms.TextBox
        Me.txtNickName = New System.Windows.Forms.TextBox
        Me.lblOnlineTimeSpan = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.tpSendFile = New System.Windows.Forms.TabPage
        Me.nudDiskCache = New System.Windows.Forms.NumericUpDown
        Me.nudMaxTaskCount = New System.Windows.Forms.NumericUpDown
        Me.btnDirSelect = New FileSend.MyButton
        Me.txtDefaultSaveDir = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tpHotKey = New System.Windows.Forms.TabPage
        Me.gbSendMessage = New System.Windows.Forms.GroupBox
        Me.rbSendMessageEnter = New System.Windows.Forms.RadioButton
        Me.rbSendMessageCtlEnter = New System.Windows.Forms.RadioButton
        Me.gbCutScreen = New System.Windows.Forms.GroupBox
        Me.txtCutScreenHotKey = New System.Windows.Forms.TextBox
        Me.rbCutScreenUser = New System.Windows.Forms.RadioButton
        Me.rbCutScreenDefault = New System.Windows.Forms.RadioButton
        Me.Label13 = New System.Windows.Forms.Label
        Me.gbShowMainForm = New System.Windows.Forms.GroupBox
        Me.txtShowMainFormHotKey = New System.Windows.Forms.TextBox
        Me.rbShowMainFormUser = New System.Windows.Forms.RadioButton
        Me.rbShowMainformDefault = New System.Windows.Forms.RadioButton
        Me.Label12 = New System.Windows.Forms.Label
        Me.tpSkin = New System.Windows.Forms.TabPage
        Me.btnDelSkin = New FileSend.MyButton
        Me.btnAddSkin = New FileSend.MyButton
        Me.lklMoreSkin = New System.Windows.Forms.LinkLabel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.pbSkinPreview = New System.Windows.Forms.PictureBox
        Me.lblSkinAuthor = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lbSkins = New System.Windows.Forms.ListBox
        Me.tpBlackList = New System.Windows.Forms.TabPage
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.btnDelBlackList = New FileSend.MyButton
        Me.btnAddBlackList = New FileSend.MyButton
        Me.lbBlackList = New System.Windows.Forms.ListBox
        Me.btnOK = New FileSend.MyButton
        Me.btnCancel = New FileSend.MyButton
        Me.btnApply = New FileSend.MyButton
        Me.tcSetting.SuspendLayout()
        Me.tpCommon.SuspendLayout()
        Me.gbOther.SuspendLayout()
        Me.gbWhenClickCloseButton.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbUpdateSetting.SuspendLayout()
        Me.tpUserInfo.SuspendLayout()
        CType(Me.pbHeadIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSendFile.SuspendLayout()
        CType(Me.nudDiskCache, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxTaskCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpHotKey.SuspendLayout()
        Me.gbSendMessage.SuspendLayout()
        Me.gbCutScreen.SuspendLayout()
        Me.gbShowMainForm.SuspendLayout()
        Me.tpSkin.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.pbSkinPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpBlackList.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcSetting
        '
        Me.tcSetting.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tcSetting.Controls.Add(Me.tpCommon)
        Me.tcSetting.Controls.Add(Me.tpUserInfo)
        Me.tcSetting.Controls.Add(Me.tpSendFile)
        Me.tcSetting.Controls.Add(Me.tpHotKey)
        Me.tcSetting.Controls.Add(Me.tpSkin)
        Me.tcSetting.Controls.Add(Me.tpBlackList)
        Me.tcSetting.Location = New System.Drawing.Point(12, 12)
        Me.tcSetting.Name = "tcSetting"
        Me.tcSetting.SelectedIndex = 0
        Me.tcSetting.Size = New System.Drawing.Size(372, 271)
        Me.tcSetting.TabIndex = 0
        '
        'tpCommon
        '
        Me.tpCommon.Controls.Add(Me.gbOther)
        Me.tpCommon.Controls.Add(Me.gbWhenClickCloseButton)
        Me.tpCommon.Controls.Add(Me.GroupBox1)
        Me.tpCommon.Controls.Add(Me.gbUpdateSetting)
        Me.tpCommon.Location = New System.Drawing.Point(4, 21)
        Me.tpCommon.Name = "tpCommon"
        Me.tpCommon.Padding = New System.Windows.Forms.Padding(3)
        Me.tpCommon.Size = New System.Drawing.Size(364, 246)
        Me.tpCommon.TabIndex = 0
        Me.tpCommon.Text = "常规"
        Me.tpCommon.UseVisualStyleBackColor = True
        '
        'gbOther
        '
        Me.gbOther.Controls.Add(Me.cbIsSearchOnlineUser)
        Me.gbOther.Controls.Add(Me.cbAutoRun)
        Me.gbOther.Controls.Add(Me.cbTopMost)
        Me.gbOther.Location = New System.Drawing.Point(13, 158)
        Me.gbOther.Name = "gbOther"
        Me.gbOther.Size = New System.Drawing.Size(336, 77)
        Me.gbOther.TabIndex = 12
        Me.gbOther.TabStop = False
        Me.gbOther.Text = "其他"
        '
        'cbIsSearchOnlineUser
        '
        Me.cbIsSearchOnlineUser.AutoSize = True
        Me.cbIsSearchOnlineUser.Checked = True
        Me.cbIsSearchOnlineUser.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbIsSearchOnlineUser.Location = New System.Drawing.Point(184, 20)
        Me.cbIsSearchOnlineUser.Name = "cbIsSearchOnlineUser"
        Me.cbIsSearchOnlineUser.Size = New System.Drawing.Size(132, 16)
        Me.cbIsSearchOnlineUser.TabIndex = 13
        Me.cbIsSearchOnlineUser.Text = "搜索互联网上的用户"
        Me.cbIsSearchOnlineUser.UseVisualStyleBackColor = True
        '
        'cbAutoRun
        '
        Me.cbAutoRun.AutoSize = True
        Me.cbAutoRun.Location = New System.Drawing.Point(7, 42)
        Me.cbAutoRun.Name = "cbAutoRun"
        Me.cbAutoRun.Size = New System.Drawing.Size(132, 16)
        Me.cbAutoRun.TabIndex = 12
        Me.cbAutoRun.Text = "Windows 启动时运行"
        Me.cbAutoRun.UseVisualStyleBackColor = True
        '
        'cbTopMost
        '
        Me.cbTopMost.AutoSize = True
        Me.cbTopMost.Location = New System.Drawing.Point(7, 20)
        Me.cbTopMost.Name = "cbTopMost"
        Me.cbTopMost.Size = New System.Drawing.Size(84, 16)
        Me.cbTopMost.TabIndex = 11
        Me.cbTopMost.Text = "主窗体置顶"
        Me.cbTopMost.UseVisualStyleBackColor = True
        '
        'gbWhenClickCloseButton
        '
        Me.gbWhenClickCloseButton.Controls.Add(Me.rbWhenClickCloseAsk)
        Me.gbWhenClickCloseButton.Controls.Add(Me.rbWhenClickCloseExit)
        Me.gbWhenClickCloseButton.Controls.Add(Me.rbWhenClickCloseMinmize)
        Me.gbWhenClickCloseButton.Location = New System.Drawing.Point(197, 6)
        Me.gbWhenClickCloseButton.Name = "gbWhenClickCloseButton"
        Me.gbWhenClickCloseButton.Size = New System.Drawing.Size(152, 88)
        Me.gbWhenClickCloseButton.TabIndex = 10
        Me.gbWhenClickCloseButton.TabStop = False
        Me.gbWhenClickCloseButton.Text = "点击关闭主面板时"
        '
        'rbWhenClickCloseAsk
        '
        Me.rbWhenClickCloseAsk.AutoSize = True
        Me.rbWhenClickCloseAsk.Location = New System.Drawing.Point(7, 64)
        Me.rbWhenClickCloseAsk.Name = "rbWhenClickCloseAsk"
        Me.rbWhenClickCloseAsk.Size = New System.Drawing.Size(71, 16)
        Me.rbWhenClickCloseAsk.TabIndex = 0
        Me.rbWhenClickCloseAsk.Text = "询问用户"
        Me.rbWhenClickCloseAsk.UseVisualStyleBackColor = True
        '
        'rbWhenClickCloseExit
        '
        Me.rbWhenClickCloseExit.AutoSize = True
        Me.rbWhenClickCloseExit.Location = New System.Drawing.Point(7, 42)
        Me.rbWhenClickCloseExit.Name = "rbWhenClickCloseExit"
        Me.rbWhenClickCloseExit.Size = New System.Drawing.Size(71, 16)
        Me.rbWhenClickCloseExit.TabIndex = 0
        Me.rbWhenClickCloseExit.Text = "退出程序"
        Me.rbWhenClickCloseExit.UseVisualStyleBackColor = True
        '
        'rbWhenClickCloseMinmize
        '
        Me.rbWhenClickCloseMinmize.AutoSize = True
        Me.rbWhenClickCloseMinmize.Checked = True
        Me.rbWhenClickCloseMinmize.Location = New System.Drawing.Point(7, 20)
        Me.rbWhenClickCloseMinmize.Name = "rbWhenClickCloseMinmize"
        Me.rbWhenClickCloseMinmize.Size = New System.Drawing.Size(95, 16)
        Me.rbWhenClickCloseMinmize.TabIndex = 0
        Me.rbWhenClickCloseMinmize.TabStop = True
        Me.rbWhenClickCloseMinmize.Text = "最小化至托盘"
        Me.rbWhenClickCloseMinmize.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbOpenFileSendForm)
        Me.GroupBox1.Controls.Add(Me.rbOpenChatForm)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 84)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(164, 69)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "双击在线用户头像时"
        '
        'rbOpenFileSendForm
        '
        Me.rbOpenFileSendForm.AutoSize = True
        Me.rbOpenFileSendForm.Location = New System.Drawing.Point(7, 42)
        Me.rbOpenFileSendForm.Name = "rbOpenFileSendForm"
        Me.rbOpenFileSendForm.Size = New System.Drawing.Size(119, 16)
        Me.rbOpenFileSendForm.TabIndex = 0
        Me.rbOpenFileSendForm.Text = "打开发送文件界面"
        Me.rbOpenFileSendForm.UseVisualStyleBackColor = True
        '
        'rbOpenChatForm
        '
        Me.rbOpenChatForm.AutoSize = True
        Me.rbOpenChatForm.Checked = True
        Me.rbOpenChatForm.Location = New System.Drawing.Point(7, 20)
        Me.rbOpenChatForm.Name = "rbOpenChatForm"
        Me.rbOpenChatForm.Size = New System.Drawing.Size(95, 16)
        Me.rbOpenChatForm.TabIndex = 0
        Me.rbOpenChatForm.TabStop = True
        Me.rbOpenChatForm.Text = "打开聊天界面"
        Me.rbOpenChatForm.UseVisualStyleBackColor = True
        '
        'gbUpdateSetting
        '
        Me.gbUpdateSetting.Controls.Add(Me.rbNoUpdate)
        Me.gbUpdateSetting.Controls.Add(Me.rbNoticeUpdate)
        Me.gbUpdateSetting.Location = New System.Drawing.Point(13, 6)
        Me.gbUpdateSetting.Name = "gbUpdateSetting"
        Me.gbUpdateSetting.Size = New System.Drawing.Size(161, 71)
        Me.gbUpdateSetting.TabIndex = 10
        Me.gbUpdateSetting.TabStop = False
        Me.gbUpdateSetting.Text = "软件更新设置"
        '
        'rbNoUpdate
        '
        Me.rbNoUpdate.AutoSize = True
        Me.rbNoUpdate.Location = New System.Drawing.Point(7, 42)
        Me.rbNoUpdate.Name = "rbNoUpdate"
        Me.rbNoUpdate.Size = New System.Drawing.Size(83, 16)
        Me.rbNoUpdate.TabIndex = 0
        Me.rbNoUpdate.Text = "不提示更新"
        Me.rbNoUpdate.UseVisualStyleBackColor = True
        '
        'rbNoticeUpdate
        '
        Me.rbNoticeUpdate.AutoSize = True
        Me.rbNoticeUpdate.Checked = True
        Me.rbNoticeUpdate.Location = New System.Drawing.Point(7, 20)
        Me.rbNoticeUpdate.Name = "rbNoticeUpdate"
        Me.rbNoticeUpdate.Size = New System.Drawing.Size(107, 16)
        Me.rbNoticeUpdate.TabIndex = 0
        Me.rbNoticeUpdate.TabStop = True
        Me.rbNoticeUpdate.Text = "提示更新(推荐)"
        Me.rbNoticeUpdate.UseVisualStyleBackColor = True
        '
        'tpUserInfo
        '
        Me.tpUserInfo.Controls.Add(Me.btnChangeHeadIcon)
        Me.tpUserInfo.Controls.Add(Me.Label6)
        Me.tpUserInfo.Controls.Add(Me.pbHeadIcon)
        Me.tpUserInfo.Controls.Add(Me.txtPersonalNote)
        Me.tpUserInfo.Controls.Add(Me.txtNickName)
        Me.tpUserInfo.Controls.Add(Me.lblOnlineTimeSpan)
        Me.tpUserInfo.Controls.Add(Me.Label9)
        Me.tpUserInfo.Controls.Add(Me.Label5)
        Me.tpUserInfo.Controls.Add(Me.Label4)
        Me.tpUserInfo.Location = New System.Drawing.Point(4, 21)
        Me.tpUserInfo.Name = "tpUserInfo"
        Me.tpUserInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tpUserInfo.Size = New System.Drawing.Size(364, 246)
        Me.tpUserInfo.TabIndex = 1
        Me.tpUserInfo.Text = "个人设置"
        Me.tpUserInfo.UseVisualStyleBackColor = True
        '
        'btnChangeHeadIcon
        '
        Me.btnChangeHeadIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChangeHeadIcon.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnChangeHeadIcon.ButtonText = "更换头像(&H)"
        Me.btnChangeHeadIcon.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnChangeHeadIcon.Image = Nothing
        Me.btnChangeHeadIcon.ImageLeftPosition = 0.1!
        Me.btnChangeHeadIcon.Location = New System.Drawing.Point(268, 88)
        Me.btnChangeHeadIcon.Name = "btnChangeHeadIcon"
        Me.btnChangeHeadIcon.RoundRectWidth = 2
        Me.btnChangeHeadIcon.Size = New System.Drawing.Size(84, 23)
        Me.btnChangeHeadIcon.TabIndex = 5
        Me.btnChangeHeadIcon.TextAlign = System.Drawing.StringAlignment.Center
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(287, 19)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 12)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "头像"
        '
        'pbHeadIcon
        '
        Me.pbHeadIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbHeadIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbHeadIcon.Location = New System.Drawing.Point(289, 34)
        Me.pbHeadIcon.Name = "pbHeadIcon"
        Me.pbHeadIcon.Size = New System.Drawing.Size(48, 48)
        Me.pbHeadIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbHeadIcon.TabIndex = 3
        Me.pbHeadIcon.TabStop = False
        '
        'txtPersonalNote
        '
        Me.txtPersonalNote.Location = New System.Drawing.Point(66, 61)
        Me.txtPersonalNote.MaxLength = 100
        Me.txtPersonalNote.Multiline = True
        Me.txtPersonalNote.Name = "txtPersonalNote"
        Me.txtPersonalNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtPersonalNote.Size = New System.Drawing.Size(159, 96)
        Me.txtPersonalNote.TabIndex = 2
        '
        'txtNickName
        '
        Me.txtNickName.Location = New System.Drawing.Point(66, 34)
        Me.txtNickName.MaxLength = 20
        Me.txtNickName.Name = "txtNickName"
        Me.txtNickName.Size = New System.Drawing.Size(159, 21)
        Me.txtNickName.TabIndex = 2
        '
        'lblOnlineTimeSpan
        '
        Me.lblOnlineTimeSpan.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblOnlineTimeSpan.Location = New System.Drawing.Point(66, 178)
        Me.lblOnlineTimeSpan.Name = "lblOnlineTimeSpan"
        Me.lblOnlineTimeSpan.Size = New System.Drawing.Size(159, 20)
        Me.lblOnlineTimeSpan.TabIndex = 1
        Me.lblOnlineTimeSpan.Text = "<在线时长>"
        Me.lblOnlineTimeSpan.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(7, 181)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 12)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "在线时长"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 64)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(53, 12)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "个性签名"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(31, 37)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 12)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "昵称"
        '
        'tpSendFile
        '
        Me.tpSendFile.Controls.Add(Me.nudDiskCache)
        Me.tpSendFile.Controls.Add(Me.nudMaxTaskCount)
        Me.tpSendFile.Controls.Add(Me.btnDirSelect)
        Me.tpSendFile.Controls.Add(Me.txtDefaultSaveDir)
        Me.tpSendFile.Controls.Add(Me.Label8)
        Me.tpSendFile.Controls.Add(Me.Label3)
        Me.tpSendFile.Controls.Add(Me.Label7)
        Me.tpSendFile.Controls.Add(Me.Label1)
        Me.tpSendFile.Controls.Add(Me.Label2)
        Me.tpSendFile.Location = New System.Drawing.Point(4, 21)
        Me.tpSendFile.Name = "tpSendFile"
        Me.tpSendFile.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSendFile.Size = New System.Drawing.Size(364, 246)
        Me.tpSendFile.TabIndex = 3
        Me.tpSendFile.Text = "文件传输"
        Me.tpSendFile.UseVisualStyleBackColor = True
        '
        'nudDiskCache
        '
        Me.nudDiskCache.Location = New System.Drawing.Point(140, 82)
        Me.nudDiskCache.Maximum = New Decimal(New Integer() {16, 0, 0, 0})
        Me.nudDiskCache.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.nudDiskCache.Name = "nudDiskCache"
        Me.nudDiskCache.Size = New System.Drawing.Size(62, 21)
        Me.nudDiskCache.TabIndex = 17
        Me.nudDiskCache.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'nudMaxTaskCount
        '
        Me.nudMaxTaskCount.Location = New System.Drawing.Point(140, 48)
        Me.nudMaxTaskCount.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nudMaxTaskCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudMaxTaskCount.Name = "nudMaxTaskCount"
        Me.nudMaxTaskCount.Size = New System.Drawing.Size(62, 21)
        Me.nudMaxTaskCount.TabIndex = 18
        Me.nudMaxTaskCount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnDirSelect
        '
        Me.btnDirSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDirSelect.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnDirSelect.ButtonText = ""
        Me.btnDirSelect.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnDirSelect.Image = Nothing
        Me.btnDirSelect.ImageLeftPosition = 0.1!
        Me.btnDirSelect.Location = New System.Drawing.Point(333, 11)
        Me.btnDirSelect.Name = "btnDirSelect"
        Me.btnDirSelect.RoundRectWidth = 2
        Me.btnDirSelect.Size = New System.Drawing.Size(25, 23)
        Me.btnDirSelect.TabIndex = 16
        Me.btnDirSelect.TextAlign = System.Drawing.StringAlignment.Center
        '
        'txtDefaultSaveDir
        '
        Me.txtDefaultSaveDir.AllowDrop = True
        Me.txtDefaultSaveDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDefaultSaveDir.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.txtDefaultSaveDir.Location = New System.Drawing.Point(140, 13)
        Me.txtDefaultSaveDir.Name = "txtDefaultSaveDir"
        Me.txtDefaultSaveDir.ReadOnly = True
        Me.txtDefaultSaveDir.Size = New System.Drawing.Size(187, 21)
        Me.txtDefaultSaveDir.TabIndex = 15
        Me.txtDefaultSaveDir.Text = "C:\"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(206, 87)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 12)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "MB (2-16)"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(224, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 12)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "(1-20)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 87)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(77, 12)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "磁盘缓存大小"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(125, 12)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "最多同时下载的任务数"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(101, 12)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "默认文件保存路径"
        '
        'tpHotKey
        '
        Me.tpHotKey.Controls.Add(Me.gbSendMessage)
        Me.tpHotKey.Controls.Add(Me.gbCutScreen)
        Me.tpHotKey.Controls.Add(Me.gbShowMainForm)
        Me.tpHotKey.Location = New System.Drawing.Point(4, 21)
        Me.tpHotKey.Name = "tpHotKey"
        Me.tpHotKey.Padding = New System.Windows.Forms.Padding(3)
        Me.tpHotKey.Size = New System.Drawing.Size(364, 246)
        Me.tpHotKey.TabIndex = 2
        Me.tpHotKey.Text = "热键设置"
        Me.tpHotKey.UseVisualStyleBackColor = True
        '
        'gbSendMessage
        '
        Me.gbSendMessage.Controls.Add(Me.rbSendMessageEnter)
        Me.gbSendMessage.Controls.Add(Me.rbSendMessageCtlEnter)
        Me.gbSendMessage.Location = New System.Drawing.Point(16, 84)
        Me.gbSendMessage.Name = "gbSendMessage"
        Me.gbSendMessage.Size = New System.Drawing.Size(330, 72)
        Me.gbSendMessage.TabIndex = 0
        Me.gbSendMessage.TabStop = False
        Me.gbSendMessage.Text = "发送消息"
        '
        'rbSendMessageEnter
        '
        Me.rbSendMessageEnter.AutoSize = True
        Me.rbSendMessageEnter.Location = New System.Drawing.Point(39, 43)
        Me.rbSendMessageEnter.Name = "rbSendMessageEnter"
        Me.rbSendMessageEnter.Size = New System.Drawing.Size(125, 16)
        Me.rbSendMessageEnter.TabIndex = 1
        Me.rbSendMessageEnter.Text = "按Enter键发送消息"
        Me.rbSendMessageEnter.UseVisualStyleBackColor = True
        '
        'rbSendMessageCtlEnter
        '
        Me.rbSendMessageCtlEnter.AutoSize = True
        Me.rbSendMessageCtlEnter.Checked = True
        Me.rbSendMessageCtlEnter.Location = New System.Drawing.Point(39, 20)
        Me.rbSendMessageCtlEnter.Name = "rbSendMessageCtlEnter"
        Me.rbSendMessageCtlEnter.Size = New System.Drawing.Size(167, 16)
        Me.rbSendMessageCtlEnter.TabIndex = 1
        Me.rbSendMessageCtlEnter.TabStop = True
        Me.rbSendMessageCtlEnter.Text = "按Ctrl + Enter键发送消息"
        Me.rbSendMessageCtlEnter.UseVisualStyleBackColor = True
        '
        'gbCutScreen
        '
        Me.gbCutScreen.Controls.Add(Me.txtCutScreenHotKey)
        Me.gbCutScreen.Controls.Add(Me.rbCutScreenUser)
        Me.gbCutScreen.Controls.Add(Me.rbCutScreenDefault)
        Me.gbCutScreen.Controls.Add(Me.Label13)
        Me.gbCutScreen.Location = New System.Drawing.Point(16, 162)
        Me.gbCutScreen.Name = "gbCutScreen"
        Me.gbCutScreen.Size = New System.Drawing.Size(330, 72)
        Me.gbCutScreen.TabIndex = 0
        Me.gbCutScreen.TabStop = False
        Me.gbCutScreen.Text = "捕捉屏幕"
        '
        'txtCutScreenHotKey
        '
        Me.txtCutScreenHotKey.Location = New System.Drawing.Point(128, 42)
        Me.txtCutScreenHotKey.Name = "txtCutScreenHotKey"
        Me.txtCutScreenHotKey.ReadOnly = True
        Me.txtCutScreenHotKey.Size = New System.Drawing.Size(139, 21)
        Me.txtCutScreenHotKey.TabIndex = 2
        Me.txtCutScreenHotKey.Text = "无"
        '
        'rbCutScreenUser
        '
        Me.rbCutScreenUser.AutoSize = True
        Me.rbCutScreenUser.Location = New System.Drawing.Point(39, 43)
        Me.rbCutScreenUser.Name = "rbCutScreenUser"
        Me.rbCutScreenUser.Size = New System.Drawing.Size(83, 16)
        Me.rbCutScreenUser.TabIndex = 1
        Me.rbCutScreenUser.Text = "自定义热键"
        Me.rbCutScreenUser.UseVisualStyleBackColor = True
        '
        'rbCutScreenDefault
        '
        Me.rbCutScreenDefault.AutoSize = True
        Me.rbCutScreenDefault.Checked = True
        Me.rbCutScreenDefault.Location = New System.Drawing.Point(39, 20)
        Me.rbCutScreenDefault.Name = "rbCutScreenDefault"
        Me.rbCutScreenDefault.Size = New System.Drawing.Size(71, 16)
        Me.rbCutScreenDefault.TabIndex = 1
        Me.rbCutScreenDefault.TabStop = True
        Me.rbCutScreenDefault.Text = "默认热键"
        Me.rbCutScreenDefault.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(126, 22)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(89, 12)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Ctrl + Alt + S"
        '
        'gbShowMainForm
        '
        Me.gbShowMainForm.Controls.Add(Me.txtShowMainFormHotKey)
        Me.gbShowMainForm.Controls.Add(Me.rbShowMainFormUser)
        Me.gbShowMainForm.Controls.Add(Me.rbShowMainformDefault)
        Me.gbShowMainForm.Controls.Add(Me.Label12)
        Me.gbShowMainForm.Location = New System.Drawing.Point(16, 6)
        Me.gbShowMainForm.Name = "gbShowMainForm"
        Me.gbShowMainForm.Size = New System.Drawing.Size(330, 72)
        Me.gbShowMainForm.TabIndex = 0
        Me.gbShowMainForm.TabStop = False
        Me.gbShowMainForm.Text = "显示主窗体"
        '
        'txtShowMainFormHotKey
        '
        Me.txtShowMainFormHotKey.Location = New System.Drawing.Point(128, 42)
        Me.txtShowMainFormHotKey.Name = "txtShowMainFormHotKey"
        Me.txtShowMainFormHotKey.ReadOnly = True
        Me.txtShowMainFormHotKey.Size = New System.Drawing.Size(139, 21)
        Me.txtShowMainFormHotKey.TabIndex = 2
        Me.txtShowMainFormHotKey.Text = "无"
        '
        'rbShowMainFormUser
        '
        Me.rbShowMainFormUser.AutoSize = True
        Me.rbShowMainFormUser.Location = New System.Drawing.Point(39, 43)
        Me.rbShowMainFormUser.Name = "rbShowMainFormUser"
        Me.rbShowMainFormUser.Size = New System.Drawing.Size(83, 16)
        Me.rbShowMainFormUser.TabIndex = 1
        Me.rbShowMainFormUser.Text = "自定义热键"
        Me.rbShowMainFormUser.UseVisualStyleBackColor = True
        '
        'rbShowMainformDefault
        '
        Me.rbShowMainformDefault.AutoSize = True
        Me.rbShowMainformDefault.Checked = True
        Me.rbShowMainformDefault.Location = New System.Drawing.Point(39, 20)
        Me.rbShowMainformDefault.Name = "rbShowMainformDefault"
        Me.rbShowMainformDefault.Size = New System.Drawing.Size(71, 16)
        Me.rbShowMainformDefault.TabIndex = 1
        Me.rbShowMainformDefault.TabStop = True
        Me.rbShowMainformDefault.Text = "默认热键"
        Me.rbShowMainformDefault.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(126, 22)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(89, 12)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Ctrl + Alt + X"
        '
        'tpSkin
        '
        Me.tpSkin.Controls.Add(Me.btnDelSkin)
        Me.tpSkin.Controls.Add(Me.btnAddSkin)
        Me.tpSkin.Controls.Add(Me.lklMoreSkin)
        Me.tpSkin.Controls.Add(Me.GroupBox2)
        Me.tpSkin.Controls.Add(Me.lblSkinAuthor)
        Me.tpSkin.Controls.Add(Me.Label11)
        Me.tpSkin.Controls.Add(Me.Label10)
        Me.tpSkin.Controls.Add(Me.lbSkins)
        Me.tpSkin.Location = New System.Drawing.Point(4, 21)
        Me.tpSkin.Name = "tpSkin"
        Me.tpSkin.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSkin.Size = New System.Drawing.Size(364, 246)
        Me.tpSkin.TabIndex = 4
        Me.tpSkin.Text = "外观"
        Me.tpSkin.UseVisualStyleBackColor = True
        '
        'btnDelSkin
        '
        Me.btnDelSkin.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnDelSkin.ButtonText = "删除"
        Me.btnDelSkin.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnDelSkin.Enabled = False
        Me.btnDelSkin.Image = Nothing
        Me.btnDelSkin.ImageLeftPosition = 0.1!
        Me.btnDelSkin.Location = New System.Drawing.Point(65, 212)
        Me.btnDelSkin.Name = "btnDelSkin"
        Me.btnDelSkin.RoundRectWidth = 2
        Me.btnDelSkin.Size = New System.Drawing.Size(53, 23)
        Me.btnDelSkin.TabIndex = 5
        Me.btnDelSkin.TextAlign = System.Drawing.StringAlignment.Center
        '
        'btnAddSkin
        '
        Me.btnAddSkin.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnAddSkin.ButtonText = "导入"
        Me.btnAddSkin.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnAddSkin.Image = Nothing
        Me.btnAddSkin.ImageLeftPosition = 0.1!
        Me.btnAddSkin.Location = New System.Drawing.Point(6, 212)
        Me.btnAddSkin.Name = "btnAddSkin"
        Me.btnAddSkin.RoundRectWidth = 2
        Me.btnAddSkin.Size = New System.Drawing.Size(53, 23)
        Me.btnAddSkin.TabIndex = 5
        Me.btnAddSkin.TextAlign = System.Drawing.StringAlignment.Center
        '
        'lklMoreSkin
        '
        Me.lklMoreSkin.AutoSize = True
        Me.lklMoreSkin.Location = New System.Drawing.Point(94, 11)
        Me.lklMoreSkin.Name = "lklMoreSkin"
        Me.lklMoreSkin.Size = New System.Drawing.Size(29, 12)
        Me.lklMoreSkin.TabIndex = 4
        Me.lklMoreSkin.TabStop = True
        Me.lklMoreSkin.Text = "更多"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.pbSkinPreview)
        Me.GroupBox2.Location = New System.Drawing.Point(129, 11)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(229, 208)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "预览"
        '
        'pbSkinPreview
        '
        Me.pbSkinPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbSkinPreview.Location = New System.Drawing.Point(3, 17)
        Me.pbSkinPreview.Name = "pbSkinPreview"
        Me.pbSkinPreview.Size = New System.Drawing.Size(223, 188)
        Me.pbSkinPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbSkinPreview.TabIndex = 2
        Me.pbSkinPreview.TabStop = False
        '
        'lblSkinAuthor
        '
        Me.lblSkinAuthor.AutoSize = True
        Me.lblSkinAuthor.ForeColor = System.Drawing.Color.Blue
        Me.lblSkinAuthor.Location = New System.Drawing.Point(189, 222)
        Me.lblSkinAuthor.Name = "lblSkinAuthor"
        Me.lblSkinAuthor.Size = New System.Drawing.Size(65, 12)
        Me.lblSkinAuthor.TabIndex = 1
        Me.lblSkinAuthor.Text = "%皮肤作者%"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(130, 222)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(59, 12)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "皮肤作者:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 11)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 12)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "皮肤列表"
        '
        'lbSkins
        '
        Me.lbSkins.FormattingEnabled = True
        Me.lbSkins.ItemHeight = 12
        Me.lbSkins.Items.AddRange(New Object() {"Default"})
        Me.lbSkins.Location = New System.Drawing.Point(6, 26)
        Me.lbSkins.Name = "lbSkins"
        Me.lbSkins.Size = New System.Drawing.Size(117, 184)
        Me.lbSkins.TabIndex = 0
        '
        'tpBlackList
        '
        Me.tpBlackList.Controls.Add(Me.Label15)
        Me.tpBlackList.Controls.Add(Me.Label14)
        Me.tpBlackList.Controls.Add(Me.btnDelBlackList)
        Me.tpBlackList.Controls.Add(Me.btnAddBlackList)
        Me.tpBlackList.Controls.Add(Me.lbBlackList)
        Me.tpBlackList.Location = New System.Drawing.Point(4, 21)
        Me.tpBlackList.Name = "tpBlackList"
        Me.tpBlackList.Padding = New System.Windows.Forms.Padding(3)
        Me.tpBlackList.Size = New System.Drawing.Size(364, 246)
        Me.tpBlackList.TabIndex = 5
        Me.tpBlackList.Text = "黑名单"
        Me.tpBlackList.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(11, 12)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(53, 12)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "IP黑名单"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("黑体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label14.Location = New System.Drawing.Point(184, 74)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(145, 72)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "  将某用户加入黑名单后，该用户任何的网络连接尝试都会被拒绝。"
        '
        'btnDelBlackList
        '
        Me.btnDelBlackList.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnDelBlackList.ButtonText = "删除(&D)"
        Me.btnDelBlackList.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnDelBlackList.Image = Nothing
        Me.btnDelBlackList.ImageLeftPosition = 0.1!
        Me.btnDelBlackList.Location = New System.Drawing.Point(79, 217)
        Me.btnDelBlackList.Name = "btnDelBlackList"
        Me.btnDelBlackList.RoundRectWidth = 2
        Me.btnDelBlackList.Size = New System.Drawing.Size(60, 23)
        Me.btnDelBlackList.TabIndex = 1
        Me.btnDelBlackList.TextAlign = System.Drawing.StringAlignment.Center
        '
        'btnAddBlackList
        '
        Me.btnAddBlackList.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnAddBlackList.ButtonText = "添加(&A)"
        Me.btnAddBlackList.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnAddBlackList.Image = Nothing
        Me.btnAddBlackList.ImageLeftPosition = 0.1!
        Me.btnAddBlackList.Location = New System.Drawing.Point(11, 217)
        Me.btnAddBlackList.Name = "btnAddBlackList"
        Me.btnAddBlackList.RoundRectWidth = 2
        Me.btnAddBlackList.Size = New System.Drawing.Size(60, 23)
        Me.btnAddBlackList.TabIndex = 1
        Me.btnAddBlackList.TextAlign = System.Drawing.StringAlignment.Center
        '
        'lbBlackList
        '
        Me.lbBlackList.FormattingEnabled = True
        Me.lbBlackList.ItemHeight = 12
        Me.lbBlackList.Location = New System.Drawing.Point(6, 30)
        Me.lbBlackList.Name = "lbBlackList"
        Me.lbBlackList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lbBlackList.Size = New System.Drawing.Size(138, 184)
        Me.lbBlackList.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnOK.ButtonText = "确定(&O)"
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnOK.Image = Nothing
        Me.btnOK.ImageLeftPosition = 0.1!
        Me.btnOK.Location = New System.Drawing.Point(147, 289)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.RoundRectWidth = 2
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.TextAlign = System.Drawing.StringAlignment.Center
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnCancel.ButtonText = "取消(&C)"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Image = Nothing
        Me.btnCancel.ImageLeftPosition = 0.1!
        Me.btnCancel.Location = New System.Drawing.Point(228, 289)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RoundRectWidth = 2
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.TextAlign = System.Drawing.StringAlignment.Center
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnApply.ButtonText = "应用(&A)"
        Me.btnApply.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnApply.Image = Nothing
        Me.btnApply.ImageLeftPosition = 0.1!
        Me.btnApply.Location = New System.Drawing.Point(309, 289)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.RoundRectWidth = 2
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 1
        Me.btnApply.TextAlign = System.Drawing.StringAlignment.Center
        '
        'frmSetting
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(396, 321)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.tcSetting)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "选项"
        Me.Controls.SetChildIndex(Me.tcSetting, 0)
        Me.Controls.SetChildIndex(Me.btnOK, 0)
        Me.Controls.SetChildIndex(Me.btnApply, 0)
        Me.Controls.SetChildIndex(Me.btnCancel, 0)
        Me.tcSetting.ResumeLayout(False)
        Me.tpCommon.ResumeLayout(False)
        Me.gbOther.ResumeLayout(False)
        Me.gbOther.PerformLayout()
        Me.gbWhenClickCloseButton.ResumeLayout(False)
        Me.gbWhenClickCloseButton.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbUpdateSetting.ResumeLayout(False)
        Me.gbUpdateSetting.PerformLayout()
        Me.tpUserInfo.ResumeLayout(False)
        Me.tpUserInfo.PerformLayout()
        CType(Me.pbHeadIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSendFile.ResumeLayout(False)
        Me.tpSendFile.PerformLayout()
        CType(Me.nudDiskCache, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxTaskCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpHotKey.ResumeLayout(False)
        Me.gbSendMessage.ResumeLayout(False)
        Me.gbSendMessage.PerformLayout()
        Me.gbCutScreen.ResumeLayout(False)
        Me.gbCutScreen.PerformLayout()
        Me.gbShowMainForm.ResumeLayout(False)
        Me.gbShowMainForm.PerformLayout()
        Me.tpSkin.ResumeLayout(False)
        Me.tpSkin.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.pbSkinPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpBlackList.ResumeLayout(False)
        Me.tpBlackList.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcSetting As System.Windows.Forms.TabControl
    Friend WithEvents tpCommon As System.Windows.Forms.TabPage
    Friend WithEvents tpUserInfo As System.Windows.Forms.TabPage
    Friend WithEvents btnOK As FileSend.MyButton
    Friend WithEvents btnCancel As FileSend.MyButton
    Friend WithEvents txtPersonalNote As System.Windows.Forms.TextBox
    Friend WithEvents txtNickName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pbHeadIcon As System.Windows.Forms.PictureBox
    Friend WithEvents btnChangeHeadIcon As FileSend.MyButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents gbUpdateSetting As System.Windows.Forms.GroupBox
    Friend WithEvents rbNoUpdate As System.Windows.Forms.RadioButton
    Friend WithEvents rbNoticeUpdate As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbOpenFileSendForm As System.Windows.Forms.RadioButton
    Friend WithEvents rbOpenChatForm As System.Windows.Forms.RadioButton
    Friend WithEvents tpHotKey As System.Windows.Forms.TabPage
    Friend WithEvents gbCutScreen As System.Windows.Forms.GroupBox
    Friend WithEvents txtCutScreenHotKey As System.Windows.Forms.TextBox
    Friend WithEvents rbCutScreenUser As System.Windows.Forms.RadioButton
    Friend WithEvents rbCutScreenDefault As System.Windows.Forms.RadioButton
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents gbShowMainForm As System.Windows.Forms.GroupBox
    Friend WithEvents txtShowMainFormHotKey As System.Windows.Forms.TextBox
    Friend WithEvents rbShowMainFormUser As System.Windows.Forms.RadioButton
    Friend WithEvents rbShowMainformDefault As System.Windows.Forms.RadioButton
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents tpSendFile As System.Windows.Forms.TabPage
    Friend WithEvents nudDiskCache As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudMaxTaskCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnDirSelect As FileSend.MyButton
    Friend WithEvents txtDefaultSaveDir As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gbOther As System.Windows.Forms.GroupBox
    Friend WithEvents cbTopMost As System.Windows.Forms.CheckBox
    Friend WithEvents lblOnlineTimeSpan As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents gbSendMessage As System.Windows.Forms.GroupBox
    Friend WithEvents rbSendMessageEnter As System.Windows.Forms.RadioButton
    Friend WithEvents rbSendMessageCtlEnter As System.Windows.Forms.RadioButton
    Friend WithEvents gbWhenClickCloseButton As System.Windows.Forms.GroupBox
    Friend WithEvents rbWhenClickCloseExit As System.Windows.Forms.RadioButton
    Friend WithEvents rbWhenClickCloseMinmize As System.Windows.Forms.RadioButton
    Friend WithEvents rbWhenClickCloseAsk As System.Windows.Forms.RadioButton
    Friend WithEvents tpSkin As System.Windows.Forms.TabPage
    Friend WithEvents pbSkinPreview As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblSkinAuthor As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lbSkins As System.Windows.Forms.ListBox
    Friend WithEvents btnApply As FileSend.MyButton
    Friend WithEvents lklMoreSkin As System.Windows.Forms.LinkLabel
    Friend WithEvents btnAddSkin As FileSend.MyButton
    Friend WithEvents btnDelSkin As FileSend.MyButton
    Friend WithEvents cbAutoRun As System.Windows.Forms.CheckBox
    Friend WithEvents cbIsSearchOnlineUser As System.Windows.Forms.CheckBox
    Friend WithEvents tpBlackList As System.Windows.Forms.TabPage
    Friend WithEvents lbBlackList As System.Windows.Forms.ListBox
    Friend WithEvents btnAddBlackList As FileSend.MyButton
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents btnDelBlackList As FileSend.MyButton
    Friend WithEvents Label15 As System.Windows.Forms.Label
End Class
End Namespace
