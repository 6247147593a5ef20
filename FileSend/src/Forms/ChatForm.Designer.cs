namespace FileSend.Forms
{
    partial class ChatForm
    {
        private System.ComponentModel.IContainer components = null;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ChatForm));
            this.gbChat = new FileSend.MyControls.MyGroupBox();
            this.scChat = new System.Windows.Forms.SplitContainer();
            this.scRecive = new System.Windows.Forms.SplitContainer();
            this.rtbRecive = new FileSend.MyControls.MyRichTextBox();
            this.tsFont = new System.Windows.Forms.ToolStrip();
            this.cbFontName = new System.Windows.Forms.ToolStripComboBox();
            this.cbFontSize = new System.Windows.Forms.ToolStripComboBox();
            this.btnFontBold = new System.Windows.Forms.ToolStripButton();
            this.btnFontItalic = new System.Windows.Forms.ToolStripButton();
            this.btnFontUnderline = new System.Windows.Forms.ToolStripButton();
            this.btnFontColor = new System.Windows.Forms.ToolStripButton();
            this.tsTools = new System.Windows.Forms.ToolStrip();
            this.btnFace = new System.Windows.Forms.ToolStripButton();
            this.btnFont = new System.Windows.Forms.ToolStripButton();
            this.btnShake = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.btnCutScreen = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.btnMessageHistory = new System.Windows.Forms.ToolStripSplitButton();
            this.显示消息记录ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.显示比例ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.放大Ctrl滚轮ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.缩小ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripMenuItem4 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem5 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem6 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem7 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem3 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem8 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem9 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.清屏ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.消息管理器ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.rtbSend = new FileSend.MyControls.MyRichTextBox();
            this.lklUserName = new System.Windows.Forms.LinkLabel();
            this.gbUserIcon = new FileSend.MyControls.MyGroupBox();
            this.pbUserIcon = new System.Windows.Forms.PictureBox();
            this.btnClose = new FileSend.MyControls.MyButton();
            this.btnSendKey = new FileSend.MyControls.MyButton();
            this.btnSend = new FileSend.MyControls.MyButton();
            this.gbSelfIcon = new FileSend.MyControls.MyGroupBox();
            this.pbSelfIcon = new System.Windows.Forms.PictureBox();
            this.tsMain = new FileSend.MyControls.MyToolStrip();
            this.btnVideo = new System.Windows.Forms.ToolStripButton();
            this.btnAudio = new System.Windows.Forms.ToolStripButton();
            this.btnSendFile = new System.Windows.Forms.ToolStripSplitButton();
            this.发送文件ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.发送文件夹ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.btnSendFileSweep = new System.Windows.Forms.ToolStripButton();
            this.btnShowUserIcon = new FileSend.MyControls.MyButton();
            this.ttChatForm = new System.Windows.Forms.ToolTip(this.components);
            this.cmsSendMessageKey = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.按Enter键发送消息ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.按CtrlEnter键发送消息ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ilInfo = new System.Windows.Forms.ImageList(this.components);
            this.btnMediaAccept = new FileSend.MyControls.MyButton();
            this.btnMediaRefuse = new FileSend.MyControls.MyButton();
            this.lblMedia = new System.Windows.Forms.Label();
            this.tmrWriteStatus = new System.Windows.Forms.Timer(this.components);
            this.gbFileSend = new FileSend.MyControls.MyGroupBox();
            this.scFileSend = new System.Windows.Forms.SplitContainer();
            this.scSendRevFile = new System.Windows.Forms.SplitContainer();
            this.btnRevAll = new FileSend.MyControls.MyButton();
            this.lvRevFile = new FileSend.MyControls.MyListView();
            this.chFileName = new System.Windows.Forms.ColumnHeader();
            this.chProgress = new System.Windows.Forms.ColumnHeader();
            this.chFileInfoAndSpeed = new System.Windows.Forms.ColumnHeader();
            this.chLeft = new System.Windows.Forms.ColumnHeader();
            this.cmsRevFile = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.同意AToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.拒绝CToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ilFileSend = new System.Windows.Forms.ImageList(this.components);
            this.btnSendFile_Right = new FileSend.MyControls.MyButton();
            this.lvSendFile = new FileSend.MyControls.MyListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.cmsSendFile = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.取消CToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cbSaveFolder = new FileSend.MyControls.MyComboBox();
            this.btnSelectSaveFolder = new FileSend.MyControls.MyButton();
            this.gbChat.SuspendLayout();
            this.scChat.Panel1.SuspendLayout();
            this.scChat.Panel2.SuspendLayout();
            this.scChat.SuspendLayout();
            this.scRecive.Panel1.SuspendLayout();
            this.scRecive.Panel2.SuspendLayout();
            this.scRecive.SuspendLayout();
            this.tsFont.SuspendLayout();
            this.tsTools.SuspendLayout();
            this.gbUserIcon.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbUserIcon)).BeginInit();
            this.gbSelfIcon.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbSelfIcon)).BeginInit();
            this.tsMain.SuspendLayout();
            this.cmsSendMessageKey.SuspendLayout();
            this.gbFileSend.SuspendLayout();
            this.scFileSend.Panel1.SuspendLayout();
            this.scFileSend.Panel2.SuspendLayout();
            this.scFileSend.SuspendLayout();
            this.scSendRevFile.Panel1.SuspendLayout();
            this.scSendRevFile.Panel2.SuspendLayout();
            this.scSendRevFile.SuspendLayout();
            this.cmsRevFile.SuspendLayout();
            this.cmsSendFile.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbChat
            // 
            this.gbChat.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbChat.BackColor = System.Drawing.Color.White;
            this.gbChat.Controls.Add(this.scChat);
            this.gbChat.Location = new System.Drawing.Point(3, 72);
            this.gbChat.Name = "gbChat";
            this.gbChat.RoundWidth = 4;
            this.gbChat.Size = new System.Drawing.Size(295, 368);
            this.gbChat.TabIndex = 0;
            this.gbChat.TabStop = false;
            // 
            // scChat
            // 
            this.scChat.Dock = System.Windows.Forms.DockStyle.Fill;
            this.scChat.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
            this.scChat.Location = new System.Drawing.Point(3, 17);
            this.scChat.Name = "scChat";
            this.scChat.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.scChat.Panel1.Controls.Add(this.scRecive);
            this.scChat.Panel1MinSize = 70;
            this.scChat.Panel2.Controls.Add(this.tsTools);
            this.scChat.Panel2.Controls.Add(this.rtbSend);
            this.scChat.Panel2MinSize = 50;
            this.scChat.Size = new System.Drawing.Size(289, 348);
            this.scChat.SplitterDistance = 297;
            this.scChat.SplitterWidth = 1;
            this.scChat.TabIndex = 0;
            // 
            // scRecive
            // 
            this.scRecive.Dock = System.Windows.Forms.DockStyle.Fill;
            this.scRecive.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
            this.scRecive.Location = new System.Drawing.Point(0, 0);
            this.scRecive.Name = "scRecive";
            this.scRecive.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.scRecive.Panel1.Controls.Add(this.rtbRecive);
            this.scRecive.Panel2.Controls.Add(this.tsFont);
            this.scRecive.Panel2Collapsed = true;
            this.scRecive.Size = new System.Drawing.Size(289, 297);
            this.scRecive.SplitterDistance = 181;
            this.scRecive.SplitterWidth = 1;
            this.scRecive.TabIndex = 1;
            // 
            // rtbRecive
            // 
            this.rtbRecive.BackColor = System.Drawing.Color.White;
            this.rtbRecive.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.rtbRecive.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbRecive.ImeMode = System.Windows.Forms.ImeMode.On;
            this.rtbRecive.Location = new System.Drawing.Point(0, 0);
            this.rtbRecive.Name = "rtbRecive";
            this.rtbRecive.ReadOnly = true;
            this.rtbRecive.Size = new System.Drawing.Size(289, 297);
            this.rtbRecive.TabIndex = 5;
            this.rtbRecive.Text = "";
            // 
            // tsFont
            // 
            this.tsFont.AutoSize = false;
            this.tsFont.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.tsFont.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsFont.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.cbFontName,
            this.cbFontSize,
            this.btnFontBold,
            this.btnFontItalic,
            this.btnFontUnderline,
            this.btnFontColor});
            this.tsFont.Location = new System.Drawing.Point(0, 15);
            this.tsFont.Name = "tsFont";
            this.tsFont.Size = new System.Drawing.Size(150, 27);
            this.tsFont.TabIndex = 0;
            this.tsFont.Text = "字体";
            this.tsFont.Paint += new System.Windows.Forms.PaintEventHandler(this.tsFont_Paint);
            // 
            // cbFontName
            // 
            this.cbFontName.AutoSize = false;
            this.cbFontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbFontName.Name = "cbFontName";
            this.cbFontName.Size = new System.Drawing.Size(100, 25);
            this.cbFontName.SelectedIndexChanged += new System.EventHandler(this.cbFontName_SelectedIndexChanged);
            // 
            // cbFontSize
            // 
            this.cbFontSize.AutoSize = false;
            this.cbFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbFontSize.Name = "cbFontSize";
            this.cbFontSize.Size = new System.Drawing.Size(50, 25);
            this.cbFontSize.SelectedIndexChanged += new System.EventHandler(this.cbFontSize_SelectedIndexChanged);
            // 
            // btnFontBold
            // 
            this.btnFontBold.AutoSize = false;
            this.btnFontBold.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFontBold.Image = ((System.Drawing.Image)(resources.GetObject("btnFontBold.Image")));
            this.btnFontBold.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFontBold.Name = "btnFontBold";
            this.btnFontBold.Size = new System.Drawing.Size(26, 22);
            this.btnFontBold.Text = "加粗";
            this.btnFontBold.Click += new System.EventHandler(this.btnFontBold_Click);
            // 
            // btnFontItalic
            // 
            this.btnFontItalic.AutoSize = false;
            this.btnFontItalic.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFontItalic.Image = ((System.Drawing.Image)(resources.GetObject("btnFontItalic.Image")));
            this.btnFontItalic.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFontItalic.Name = "btnFontItalic";
            this.btnFontItalic.Size = new System.Drawing.Size(26, 22);
            this.btnFontItalic.Text = "倾斜";
            this.btnFontItalic.Click += new System.EventHandler(this.btnFontItalic_Click);
            // 
            // btnFontUnderline
            // 
            this.btnFontUnderline.AutoSize = false;
            this.btnFontUnderline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFontUnderline.Image = ((System.Drawing.Image)(resources.GetObject("btnFontUnderline.Image")));
            this.btnFontUnderline.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFontUnderline.Name = "btnFontUnderline";
            this.btnFontUnderline.Size = new System.Drawing.Size(26, 22);
            this.btnFontUnderline.Text = "下划线";
            this.btnFontUnderline.Click += new System.EventHandler(this.btnFontUnderline_Click);
            // 
            // btnFontColor
            // 
            this.btnFontColor.AutoSize = false;
            this.btnFontColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFontColor.Image = ((System.Drawing.Image)(resources.GetObject("btnFontColor.Image")));
            this.btnFontColor.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFontColor.Name = "btnFontColor";
            this.btnFontColor.Size = new System.Drawing.Size(26, 22);
            this.btnFontColor.Text = "颜色";
            this.btnFontColor.Click += new System.EventHandler(this.btnFontColor_Click);
            // 
            // tsTools
            // 
            this.tsTools.BackColor = System.Drawing.Color.Transparent;
            this.tsTools.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsTools.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnFace,
            this.btnFont,
            this.btnShake,
            this.toolStripSeparator1,
            this.btnCutScreen,
            this.toolStripSeparator2,
            this.btnMessageHistory});
            this.tsTools.Location = new System.Drawing.Point(0, 0);
            this.tsTools.Name = "tsTools";
            this.tsTools.Size = new System.Drawing.Size(289, 25);
            this.tsTools.TabIndex = 1;
            this.tsTools.Text = "工具条";
            this.tsTools.Paint += new System.Windows.Forms.PaintEventHandler(this.tsTools_Paint);
            // 
            // btnFace
            // 
            this.btnFace.AutoSize = false;
            this.btnFace.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFace.Image = ((System.Drawing.Image)(resources.GetObject("btnFace.Image")));
            this.btnFace.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFace.Name = "btnFace";
            this.btnFace.Size = new System.Drawing.Size(30, 22);
            this.btnFace.Text = "表情";
            this.btnFace.Click += new System.EventHandler(this.btnFace_Click);
            // 
            // btnFont
            // 
            this.btnFont.AutoSize = false;
            this.btnFont.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFont.Image = ((System.Drawing.Image)(resources.GetObject("btnFont.Image")));
            this.btnFont.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFont.Name = "btnFont";
            this.btnFont.Size = new System.Drawing.Size(30, 22);
            this.btnFont.Text = "字体";
            this.btnFont.Click += new System.EventHandler(this.btnFont_Click);
            // 
            // btnShake
            // 
            this.btnShake.AutoSize = false;
            this.btnShake.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnShake.Image = ((System.Drawing.Image)(resources.GetObject("btnShake.Image")));
            this.btnShake.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnShake.Name = "btnShake";
            this.btnShake.Size = new System.Drawing.Size(30, 22);
            this.btnShake.Text = "窗口振动";
            this.btnShake.Click += new System.EventHandler(this.btnShake_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // btnCutScreen
            // 
            this.btnCutScreen.AutoSize = false;
            this.btnCutScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnCutScreen.Image = ((System.Drawing.Image)(resources.GetObject("btnCutScreen.Image")));
            this.btnCutScreen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnCutScreen.Name = "btnCutScreen";
            this.btnCutScreen.Size = new System.Drawing.Size(30, 22);
            this.btnCutScreen.Text = "截屏";
            this.btnCutScreen.Click += new System.EventHandler(this.btnCutScreen_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // btnMessageHistory
            // 
            this.btnMessageHistory.AutoSize = false;
            this.btnMessageHistory.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.显示消息记录ToolStripMenuItem,
            this.显示比例ToolStripMenuItem,
            this.toolStripMenuItem1,
            this.清屏ToolStripMenuItem,
            this.消息管理器ToolStripMenuItem});
            this.btnMessageHistory.Image = ((System.Drawing.Image)(resources.GetObject("btnMessageHistory.Image")));
            this.btnMessageHistory.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnMessageHistory.Name = "btnMessageHistory";
            this.btnMessageHistory.Size = new System.Drawing.Size(95, 22);
            this.btnMessageHistory.Text = "消息记录";
            this.btnMessageHistory.ButtonClick += new System.EventHandler(this.btnMessageHistory_ButtonClick);
            // 
            // 显示消息记录ToolStripMenuItem
            // 
            this.显示消息记录ToolStripMenuItem.Name = "显示消息记录ToolStripMenuItem";
            this.显示消息记录ToolStripMenuItem.Size = new System.Drawing.Size(148, 22);
            this.显示消息记录ToolStripMenuItem.Text = "显示消息记录";
            this.显示消息记录ToolStripMenuItem.Click += new System.EventHandler(this.显示消息记录ToolStripMenuItem_Click);
            // 
            // 显示比例ToolStripMenuItem
            // 
            this.显示比例ToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.放大Ctrl滚轮ToolStripMenuItem,
            this.缩小ToolStripMenuItem,
            this.toolStripMenuItem2,
            this.toolStripMenuItem4,
            this.toolStripMenuItem5,
            this.toolStripMenuItem6,
            this.toolStripMenuItem7,
            this.toolStripMenuItem3,
            this.toolStripMenuItem8,
            this.toolStripMenuItem9});
            this.显示比例ToolStripMenuItem.Name = "显示比例ToolStripMenuItem";
            this.显示比例ToolStripMenuItem.Size = new System.Drawing.Size(148, 22);
            this.显示比例ToolStripMenuItem.Text = "显示比例";
            this.显示比例ToolStripMenuItem.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.显示比例ToolStripMenuItem_DropDownItemClicked);
            this.显示比例ToolStripMenuItem.DropDownOpening += new System.EventHandler(this.显示比例ToolStripMenuItem_DropDownOpening);
            // 
            // 放大Ctrl滚轮ToolStripMenuItem
            // 
            this.放大Ctrl滚轮ToolStripMenuItem.Name = "放大Ctrl滚轮ToolStripMenuItem";
            this.放大Ctrl滚轮ToolStripMenuItem.Size = new System.Drawing.Size(157, 22);
            this.放大Ctrl滚轮ToolStripMenuItem.Text = "放大 Ctrl+滚轮";
            // 
            // 缩小ToolStripMenuItem
            // 
            this.缩小ToolStripMenuItem.Name = "缩小ToolStripMenuItem";
            this.缩小ToolStripMenuItem.Size = new System.Drawing.Size(157, 22);
            this.缩小ToolStripMenuItem.Text = "缩小";
            // 
            // toolStripMenuItem2
            // 
            this.toolStripMenuItem2.Name = "toolStripMenuItem2";
            this.toolStripMenuItem2.Size = new System.Drawing.Size(154, 6);
            // 
            // toolStripMenuItem4
            // 
            this.toolStripMenuItem4.Name = "toolStripMenuItem4";
            this.toolStripMenuItem4.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItem4.Text = "400%";
            // 
            // toolStripMenuItem5
            // 
            this.toolStripMenuItem5.Name = "toolStripMenuItem5";
            this.toolStripMenuItem5.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItem5.Text = "200%";
            // 
            // toolStripMenuItem6
            // 
            this.toolStripMenuItem6.Name = "toolStripMenuItem6";
            this.toolStripMenuItem6.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItem6.Text = "150%";
            // 
            // toolStripMenuItem7
            // 
            this.toolStripMenuItem7.Name = "toolStripMenuItem7";
            this.toolStripMenuItem7.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItem7.Text = "125%";
            // 
            // toolStripMenuItem3
            // 
            this.toolStripMenuItem3.Name = "toolStripMenuItem3";
            this.toolStripMenuItem3.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItem3.Text = "100%";
            // 
            // toolStripMenuItem8
            // 
            this.toolStripMenuItem8.Name = "toolStripMenuItem8";
            this.toolStripMenuItem8.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItem8.Text = "75%";
            // 
            // toolStripMenuItem9
            // 
            this.toolStripMenuItem9.Name = "toolStripMenuItem9";
            this.toolStripMenuItem9.Size = new System.Drawing.Size(157, 22);
            this.toolStripMenuItem9.Text = "50%";
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            this.toolStripMenuItem1.Size = new System.Drawing.Size(145, 6);
            // 
            // 清屏ToolStripMenuItem
            // 
            this.清屏ToolStripMenuItem.Name = "清屏ToolStripMenuItem";
            this.清屏ToolStripMenuItem.Size = new System.Drawing.Size(148, 22);
            this.清屏ToolStripMenuItem.Text = "清屏";
            this.清屏ToolStripMenuItem.Click += new System.EventHandler(this.清屏ToolStripMenuItem_Click);
            // 
            // 消息管理器ToolStripMenuItem
            // 
            this.消息管理器ToolStripMenuItem.Name = "消息管理器ToolStripMenuItem";
            this.消息管理器ToolStripMenuItem.Size = new System.Drawing.Size(148, 22);
            this.消息管理器ToolStripMenuItem.Text = "消息管理器";
            this.消息管理器ToolStripMenuItem.Click += new System.EventHandler(this.消息管理器ToolStripMenuItem_Click);
            // 
            // rtbSend
            // 
            this.rtbSend.AllowDrop = true;
            this.rtbSend.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rtbSend.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.rtbSend.ImeMode = System.Windows.Forms.ImeMode.On;
            this.rtbSend.Location = new System.Drawing.Point(1, 26);
            this.rtbSend.Name = "rtbSend";
            this.rtbSend.Size = new System.Drawing.Size(287, 21);
            this.rtbSend.TabIndex = 0;
            this.rtbSend.Text = "";
            this.rtbSend.KeyDown += new System.Windows.Forms.KeyEventHandler(this.rtbSend_KeyDown);
            this.rtbSend.DragDrop += new System.Windows.Forms.DragEventHandler(this.ChatForm_DragDrop);
            this.rtbSend.SelectionChanged += new System.EventHandler(this.rtbSend_SelectionChanged);
            this.rtbSend.DragEnter += new System.Windows.Forms.DragEventHandler(this.ChatForm_DragEnter);
            this.rtbSend.TextChanged += new System.EventHandler(this.rtbSend_TextChanged);
            // 
            // lklUserName
            // 
            this.lklUserName.AutoSize = true;
            this.lklUserName.BackColor = System.Drawing.Color.Transparent;
            this.lklUserName.Font = new System.Drawing.Font("微软雅黑", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lklUserName.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline;
            this.lklUserName.LinkColor = System.Drawing.Color.Black;
            this.lklUserName.Location = new System.Drawing.Point(30, 6);
            this.lklUserName.Name = "lklUserName";
            this.lklUserName.Size = new System.Drawing.Size(71, 17);
            this.lklUserName.TabIndex = 1;
            this.lklUserName.TabStop = true;
            this.lklUserName.Text = "UserName";
            this.lklUserName.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lklUserName_LinkClicked);
            // 
            // gbUserIcon
            // 
            this.gbUserIcon.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.gbUserIcon.BackColor = System.Drawing.Color.White;
            this.gbUserIcon.Controls.Add(this.pbUserIcon);
            this.gbUserIcon.Location = new System.Drawing.Point(304, 72);
            this.gbUserIcon.Name = "gbUserIcon";
            this.gbUserIcon.RoundWidth = 4;
            this.gbUserIcon.Size = new System.Drawing.Size(159, 166);
            this.gbUserIcon.TabIndex = 0;
            this.gbUserIcon.TabStop = false;
            // 
            // pbUserIcon
            // 
            this.pbUserIcon.Location = new System.Drawing.Point(4, 11);
            this.pbUserIcon.Name = "pbUserIcon";
            this.pbUserIcon.Size = new System.Drawing.Size(150, 150);
            this.pbUserIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbUserIcon.TabIndex = 0;
            this.pbUserIcon.TabStop = false;
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.BorderWidth = 1;
            this.btnClose.ImageLeftPosition = 0.1F;
            this.btnClose.Location = new System.Drawing.Point(144, 442);
            this.btnClose.Name = "btnClose";
            this.btnClose.RoundRectWidth = 2;
            this.btnClose.Size = new System.Drawing.Size(67, 23);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "关闭(&C)";
            this.btnClose.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnSendKey
            // 
            this.btnSendKey.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSendKey.BorderWidth = 1;
            this.btnSendKey.ImageLeftPosition = 0.1F;
            this.btnSendKey.Location = new System.Drawing.Point(282, 442);
            this.btnSendKey.Name = "btnSendKey";
            this.btnSendKey.RoundRectWidth = 2;
            this.btnSendKey.Size = new System.Drawing.Size(16, 23);
            this.btnSendKey.TabIndex = 3;
            this.btnSendKey.Text = "↓";
            this.btnSendKey.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnSendKey.UseVisualStyleBackColor = true;
            this.btnSendKey.Click += new System.EventHandler(this.btnSendKey_Click);
            // 
            // btnSend
            // 
            this.btnSend.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSend.BorderWidth = 1;
            this.btnSend.ImageLeftPosition = 0.1F;
            this.btnSend.Location = new System.Drawing.Point(217, 442);
            this.btnSend.Name = "btnSend";
            this.btnSend.RoundRectWidth = 2;
            this.btnSend.Size = new System.Drawing.Size(67, 23);
            this.btnSend.TabIndex = 2;
            this.btnSend.Text = "发送(&S)";
            this.btnSend.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnSend.UseVisualStyleBackColor = true;
            this.btnSend.Click += new System.EventHandler(this.btnSend_Click);
            // 
            // gbSelfIcon
            // 
            this.gbSelfIcon.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.gbSelfIcon.BackColor = System.Drawing.Color.White;
            this.gbSelfIcon.Controls.Add(this.pbSelfIcon);
            this.gbSelfIcon.Location = new System.Drawing.Point(304, 299);
            this.gbSelfIcon.Name = "gbSelfIcon";
            this.gbSelfIcon.RoundWidth = 4;
            this.gbSelfIcon.Size = new System.Drawing.Size(159, 166);
            this.gbSelfIcon.TabIndex = 0;
            this.gbSelfIcon.TabStop = false;
            // 
            // pbSelfIcon
            // 
            this.pbSelfIcon.Location = new System.Drawing.Point(4, 11);
            this.pbSelfIcon.Name = "pbSelfIcon";
            this.pbSelfIcon.Size = new System.Drawing.Size(150, 150);
            this.pbSelfIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbSelfIcon.TabIndex = 0;
            this.pbSelfIcon.TabStop = false;
            // 
            // tsMain
            // 
            this.tsMain.AutoSize = false;
            this.tsMain.BackColor = System.Drawing.Color.Transparent;
            this.tsMain.Dock = System.Windows.Forms.DockStyle.None;
            this.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnVideo,
            this.btnAudio,
            this.btnSendFile,
            this.btnSendFileSweep});
            this.tsMain.Location = new System.Drawing.Point(9, 33);
            this.tsMain.Name = "tsMain";
            this.tsMain.Size = new System.Drawing.Size(248, 40);
            this.tsMain.TabIndex = 3;
            this.tsMain.Text = "MainTool";
            // 
            // btnVideo
            // 
            this.btnVideo.AutoSize = false;
            this.btnVideo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnVideo.Image = ((System.Drawing.Image)(resources.GetObject("btnVideo.Image")));
            this.btnVideo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btnVideo.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnVideo.Name = "btnVideo";
            this.btnVideo.Size = new System.Drawing.Size(40, 40);
            this.btnVideo.Text = "开始视频会话";
            this.btnVideo.Click += new System.EventHandler(this.btnVideo_Click);
            // 
            // btnAudio
            // 
            this.btnAudio.AutoSize = false;
            this.btnAudio.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnAudio.Enabled = true;
            this.btnAudio.Image = ((System.Drawing.Image)(resources.GetObject("btnAudio.Image")));
            this.btnAudio.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btnAudio.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnAudio.Name = "btnAudio";
            this.btnAudio.Size = new System.Drawing.Size(40, 40);
            this.btnAudio.Text = "开始语音会话";
            this.btnAudio.Click += new System.EventHandler(this.btnAudio_Click);
            // 
            // btnSendFile
            // 
            this.btnSendFile.AutoSize = false;
            this.btnSendFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnSendFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.发送文件ToolStripMenuItem,
            this.发送文件夹ToolStripMenuItem});
            this.btnSendFile.Image = ((System.Drawing.Image)(resources.GetObject("btnSendFile.Image")));
            this.btnSendFile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btnSendFile.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnSendFile.Name = "btnSendFile";
            this.btnSendFile.Size = new System.Drawing.Size(60, 40);
            this.btnSendFile.Text = "发送文件";
            this.btnSendFile.ButtonClick += new System.EventHandler(this.btnSendFile_ButtonClick);
            // 
            // 发送文件ToolStripMenuItem
            // 
            this.发送文件ToolStripMenuItem.Name = "发送文件ToolStripMenuItem";
            this.发送文件ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.发送文件ToolStripMenuItem.Text = "发送文件";
            this.发送文件ToolStripMenuItem.Click += new System.EventHandler(this.发送文件ToolStripMenuItem_Click);
            // 
            // 发送文件夹ToolStripMenuItem
            // 
            this.发送文件夹ToolStripMenuItem.Name = "发送文件夹ToolStripMenuItem";
            this.发送文件夹ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.发送文件夹ToolStripMenuItem.Text = "发送文件夹";
            this.发送文件夹ToolStripMenuItem.Click += new System.EventHandler(this.发送文件夹ToolStripMenuItem_Click);
            // 
            // btnSendFileSweep
            // 
            this.btnSendFileSweep.AutoSize = false;
            this.btnSendFileSweep.Image = ((System.Drawing.Image)(resources.GetObject("btnSendFileSweep.Image")));
            this.btnSendFileSweep.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btnSendFileSweep.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnSendFileSweep.Name = "btnSendFileSweep";
            this.btnSendFileSweep.Size = new System.Drawing.Size(90, 40);
            this.btnSendFileSweep.Text = "传输显示";
            this.btnSendFileSweep.Click += new System.EventHandler(this.btnSendFileSweep_Click);
            // 
            // btnShowUserIcon
            // 
            this.btnShowUserIcon.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.btnShowUserIcon.BorderWidth = 1;
            this.btnShowUserIcon.Font = new System.Drawing.Font("宋体", 7.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.btnShowUserIcon.ImageLeftPosition = 0.1F;
            this.btnShowUserIcon.Location = new System.Drawing.Point(295, 258);
            this.btnShowUserIcon.Name = "btnShowUserIcon";
            this.btnShowUserIcon.RoundRectWidth = 2;
            this.btnShowUserIcon.Size = new System.Drawing.Size(10, 25);
            this.btnShowUserIcon.TabIndex = 4;
            this.btnShowUserIcon.Text = ">";
            this.btnShowUserIcon.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnShowUserIcon.UseVisualStyleBackColor = true;
            this.btnShowUserIcon.Click += new System.EventHandler(this.btnShowUserIcon_Click);
            // 
            // cmsSendMessageKey
            // 
            this.cmsSendMessageKey.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.按Enter键发送消息ToolStripMenuItem,
            this.按CtrlEnter键发送消息ToolStripMenuItem});
            this.cmsSendMessageKey.Name = "cmsSendMessageKey";
            this.cmsSendMessageKey.Size = new System.Drawing.Size(208, 48);
            this.cmsSendMessageKey.Opening += new System.ComponentModel.CancelEventHandler(this.cmsSendMessageKey_Opening);
            // 
            // 按Enter键发送消息ToolStripMenuItem
            // 
            this.按Enter键发送消息ToolStripMenuItem.Name = "按Enter键发送消息ToolStripMenuItem";
            this.按Enter键发送消息ToolStripMenuItem.Size = new System.Drawing.Size(207, 22);
            this.按Enter键发送消息ToolStripMenuItem.Text = "按Enter键发送消息";
            this.按Enter键发送消息ToolStripMenuItem.Click += new System.EventHandler(this.按Enter键发送消息ToolStripMenuItem_Click);
            // 
            // 按CtrlEnter键发送消息ToolStripMenuItem
            // 
            this.按CtrlEnter键发送消息ToolStripMenuItem.Name = "按CtrlEnter键发送消息ToolStripMenuItem";
            this.按CtrlEnter键发送消息ToolStripMenuItem.Size = new System.Drawing.Size(207, 22);
            this.按CtrlEnter键发送消息ToolStripMenuItem.Text = "按Ctrl+Enter键发送消息";
            this.按CtrlEnter键发送消息ToolStripMenuItem.Click += new System.EventHandler(this.按CtrlEnter键发送消息ToolStripMenuItem_Click);
            // 
            // ilInfo
            // 
            this.ilInfo.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilInfo.ImageStream")));
            this.ilInfo.TransparentColor = System.Drawing.Color.Transparent;
            this.ilInfo.Images.SetKeyName(0, "Information.bmp");
            this.ilInfo.Images.SetKeyName(1, "SeriousWarning.png");
            this.ilInfo.Images.SetKeyName(2, "Warning.bmp");
            this.ilInfo.Images.SetKeyName(3, "Blocked.png");
            this.ilInfo.Images.SetKeyName(4, "Complete_OK.png");
            this.ilInfo.Images.SetKeyName(5, "CriticalError.png");
            // 
            // btnMediaAccept
            // 
            this.btnMediaAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMediaAccept.BorderWidth = 1;
            this.btnMediaAccept.ImageLeftPosition = 0.1F;
            this.btnMediaAccept.Location = new System.Drawing.Point(313, 442);
            this.btnMediaAccept.Name = "btnMediaAccept";
            this.btnMediaAccept.RoundRectWidth = 2;
            this.btnMediaAccept.Size = new System.Drawing.Size(63, 23);
            this.btnMediaAccept.TabIndex = 5;
            this.btnMediaAccept.Text = "接受";
            this.btnMediaAccept.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnMediaAccept.UseVisualStyleBackColor = true;
            this.btnMediaAccept.Click += new System.EventHandler(this.btnMediaAccept_Click);
            // 
            // btnMediaRefuse
            // 
            this.btnMediaRefuse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMediaRefuse.BorderWidth = 1;
            this.btnMediaRefuse.ImageLeftPosition = 0.1F;
            this.btnMediaRefuse.Location = new System.Drawing.Point(382, 442);
            this.btnMediaRefuse.Name = "btnMediaRefuse";
            this.btnMediaRefuse.RoundRectWidth = 2;
            this.btnMediaRefuse.Size = new System.Drawing.Size(63, 23);
            this.btnMediaRefuse.TabIndex = 5;
            this.btnMediaRefuse.Text = "拒绝";
            this.btnMediaRefuse.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnMediaRefuse.UseVisualStyleBackColor = true;
            this.btnMediaRefuse.Click += new System.EventHandler(this.btnMediaRefuse_Click);
            // 
            // lblMedia
            // 
            this.lblMedia.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.lblMedia.AutoSize = true;
            this.lblMedia.BackColor = System.Drawing.Color.Transparent;
            this.lblMedia.Location = new System.Drawing.Point(311, 425);
            this.lblMedia.Name = "lblMedia";
            this.lblMedia.Size = new System.Drawing.Size(77, 12);
            this.lblMedia.TabIndex = 6;
            this.lblMedia.Text = "语音视频提示";
            // 
            // tmrWriteStatus
            // 
            this.tmrWriteStatus.Enabled = true;
            this.tmrWriteStatus.Interval = 1000;
            this.tmrWriteStatus.Tick += new System.EventHandler(this.tmrWriteStatus_Tick);
            // 
            // gbFileSend
            // 
            this.gbFileSend.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbFileSend.Controls.Add(this.scFileSend);
            this.gbFileSend.Location = new System.Drawing.Point(304, 72);
            this.gbFileSend.Name = "gbFileSend";
            this.gbFileSend.RoundWidth = 4;
            this.gbFileSend.Size = new System.Drawing.Size(159, 393);
            this.gbFileSend.TabIndex = 7;
            this.gbFileSend.TabStop = false;
            // 
            // scFileSend
            // 
            this.scFileSend.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.scFileSend.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
            this.scFileSend.Location = new System.Drawing.Point(0, 7);
            this.scFileSend.Name = "scFileSend";
            this.scFileSend.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.scFileSend.Panel1.Controls.Add(this.scSendRevFile);
            this.scFileSend.Panel2.Controls.Add(this.cbSaveFolder);
            this.scFileSend.Panel2.Controls.Add(this.btnSelectSaveFolder);
            this.scFileSend.Panel2MinSize = 42;
            this.scFileSend.Size = new System.Drawing.Size(158, 384);
            this.scFileSend.SplitterDistance = 341;
            this.scFileSend.SplitterWidth = 1;
            this.scFileSend.TabIndex = 3;
            // 
            // scSendRevFile
            // 
            this.scSendRevFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.scSendRevFile.Location = new System.Drawing.Point(0, 0);
            this.scSendRevFile.Name = "scSendRevFile";
            this.scSendRevFile.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.scSendRevFile.Panel1.Controls.Add(this.btnRevAll);
            this.scSendRevFile.Panel1.Controls.Add(this.lvRevFile);
            this.scSendRevFile.Panel1MinSize = 60;
            this.scSendRevFile.Panel2.Controls.Add(this.btnSendFile_Right);
            this.scSendRevFile.Panel2.Controls.Add(this.lvSendFile);
            this.scSendRevFile.Panel2MinSize = 60;
            this.scSendRevFile.Size = new System.Drawing.Size(158, 341);
            this.scSendRevFile.SplitterDistance = 171;
            this.scSendRevFile.SplitterWidth = 1;
            this.scSendRevFile.TabIndex = 0;
            // 
            // btnRevAll
            // 
            this.btnRevAll.BackColor = System.Drawing.Color.LightSkyBlue;
            this.btnRevAll.BorderWidth = 1;
            this.btnRevAll.Dock = System.Windows.Forms.DockStyle.Top;
            this.btnRevAll.ImageLeftPosition = 0.1F;
            this.btnRevAll.Location = new System.Drawing.Point(0, 0);
            this.btnRevAll.Name = "btnRevAll";
            this.btnRevAll.RoundRectWidth = 2;
            this.btnRevAll.Size = new System.Drawing.Size(158, 23);
            this.btnRevAll.TabIndex = 1;
            this.btnRevAll.Text = "接收";
            this.btnRevAll.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnRevAll.UseVisualStyleBackColor = false;
            this.btnRevAll.Click += new System.EventHandler(this.btnRevAll_Click);
            // 
            // lvRevFile
            // 
            this.lvRevFile.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lvRevFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lvRevFile.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chFileName,
            this.chProgress,
            this.chFileInfoAndSpeed,
            this.chLeft});
            this.lvRevFile.ContextMenuStrip = this.cmsRevFile;
            this.lvRevFile.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lvRevFile.FullRowSelect = true;
            this.lvRevFile.LargeImageList = this.ilFileSend;
            this.lvRevFile.Location = new System.Drawing.Point(1, 21);
            this.lvRevFile.Name = "lvRevFile";
            this.lvRevFile.Size = new System.Drawing.Size(156, 150);
            this.lvRevFile.SmallImageList = this.ilFileSend;
            this.lvRevFile.TabIndex = 0;
            this.lvRevFile.TileSize = new System.Drawing.Size(139, 52);
            this.lvRevFile.UseCompatibleStateImageBehavior = false;
            this.lvRevFile.View = System.Windows.Forms.View.Tile;
            this.lvRevFile.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lvRevFile_MouseDoubleClick);
            // 
            // chFileName
            // 
            this.chFileName.Text = "名称";
            // 
            // chProgress
            // 
            this.chProgress.Text = "s";
            // 
            // chFileInfoAndSpeed
            // 
            this.chFileInfoAndSpeed.Text = "大小与速度";
            // 
            // chLeft
            // 
            this.chLeft.Text = "剩余时间";
            // 
            // cmsRevFile
            // 
            this.cmsRevFile.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.同意AToolStripMenuItem,
            this.拒绝CToolStripMenuItem});
            this.cmsRevFile.Name = "cmsRevFile";
            this.cmsRevFile.Size = new System.Drawing.Size(117, 48);
            this.cmsRevFile.Opening += new System.ComponentModel.CancelEventHandler(this.cmsRevFile_Opening);
            // 
            // 同意AToolStripMenuItem
            // 
            this.同意AToolStripMenuItem.Name = "同意AToolStripMenuItem";
            this.同意AToolStripMenuItem.Size = new System.Drawing.Size(116, 22);
            this.同意AToolStripMenuItem.Text = "同意(&A)";
            this.同意AToolStripMenuItem.Click += new System.EventHandler(this.同意AToolStripMenuItem_Click);
            // 
            // 拒绝CToolStripMenuItem
            // 
            this.拒绝CToolStripMenuItem.Name = "拒绝CToolStripMenuItem";
            this.拒绝CToolStripMenuItem.Size = new System.Drawing.Size(116, 22);
            this.拒绝CToolStripMenuItem.Text = "拒绝(&C)";
            this.拒绝CToolStripMenuItem.Click += new System.EventHandler(this.拒绝CToolStripMenuItem_Click);
            // 
            // ilFileSend
            // 
            this.ilFileSend.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.ilFileSend.ImageSize = new System.Drawing.Size(32, 32);
            this.ilFileSend.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // btnSendFile_Right
            // 
            this.btnSendFile_Right.BackColor = System.Drawing.Color.LightSkyBlue;
            this.btnSendFile_Right.BorderWidth = 1;
            this.btnSendFile_Right.Dock = System.Windows.Forms.DockStyle.Top;
            this.btnSendFile_Right.ImageLeftPosition = 0.1F;
            this.btnSendFile_Right.Location = new System.Drawing.Point(0, 0);
            this.btnSendFile_Right.Name = "btnSendFile_Right";
            this.btnSendFile_Right.RoundRectWidth = 2;
            this.btnSendFile_Right.Size = new System.Drawing.Size(158, 23);
            this.btnSendFile_Right.TabIndex = 1;
            this.btnSendFile_Right.Text = "发送";
            this.btnSendFile_Right.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnSendFile_Right.UseVisualStyleBackColor = false;
            this.btnSendFile_Right.Click += new System.EventHandler(this.btnSendFile_Right_Click);
            // 
            // lvSendFile
            // 
            this.lvSendFile.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lvSendFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lvSendFile.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4});
            this.lvSendFile.ContextMenuStrip = this.cmsSendFile;
            this.lvSendFile.Font = new System.Drawing.Font("宋体", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lvSendFile.FullRowSelect = true;
            this.lvSendFile.LargeImageList = this.ilFileSend;
            this.lvSendFile.Location = new System.Drawing.Point(1, 21);
            this.lvSendFile.Name = "lvSendFile";
            this.lvSendFile.Size = new System.Drawing.Size(156, 148);
            this.lvSendFile.SmallImageList = this.ilFileSend;
            this.lvSendFile.TabIndex = 2;
            this.lvSendFile.TileSize = new System.Drawing.Size(139, 52);
            this.lvSendFile.UseCompatibleStateImageBehavior = false;
            this.lvSendFile.View = System.Windows.Forms.View.Tile;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "名称";
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "s";
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "大小与速度";
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "剩余时间";
            // 
            // cmsSendFile
            // 
            this.cmsSendFile.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.取消CToolStripMenuItem});
            this.cmsSendFile.Name = "cmsSendFile";
            this.cmsSendFile.Size = new System.Drawing.Size(117, 26);
            this.cmsSendFile.Opening += new System.ComponentModel.CancelEventHandler(this.cmsSendFile_Opening);
            // 
            // 取消CToolStripMenuItem
            // 
            this.取消CToolStripMenuItem.Name = "取消CToolStripMenuItem";
            this.取消CToolStripMenuItem.Size = new System.Drawing.Size(116, 22);
            this.取消CToolStripMenuItem.Text = "取消(&C)";
            this.取消CToolStripMenuItem.Click += new System.EventHandler(this.取消CToolStripMenuItem_Click);
            // 
            // cbSaveFolder
            // 
            this.cbSaveFolder.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystemDirectories;
            this.cbSaveFolder.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.cbSaveFolder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSaveFolder.FormattingEnabled = true;
            this.cbSaveFolder.Location = new System.Drawing.Point(0, 22);
            this.cbSaveFolder.Name = "cbSaveFolder";
            this.cbSaveFolder.Size = new System.Drawing.Size(158, 20);
            this.cbSaveFolder.TabIndex = 2;
            this.cbSaveFolder.SelectedIndexChanged += new System.EventHandler(this.cbSaveFolder_SelectedIndexChanged);
            // 
            // btnSelectSaveFolder
            // 
            this.btnSelectSaveFolder.BackColor = System.Drawing.Color.LightSkyBlue;
            this.btnSelectSaveFolder.BorderWidth = 1;
            this.btnSelectSaveFolder.Dock = System.Windows.Forms.DockStyle.Top;
            this.btnSelectSaveFolder.ImageLeftPosition = 0.1F;
            this.btnSelectSaveFolder.Location = new System.Drawing.Point(0, 0);
            this.btnSelectSaveFolder.Name = "btnSelectSaveFolder";
            this.btnSelectSaveFolder.RoundRectWidth = 2;
            this.btnSelectSaveFolder.Size = new System.Drawing.Size(158, 23);
            this.btnSelectSaveFolder.TabIndex = 1;
            this.btnSelectSaveFolder.Text = "接收目录";
            this.btnSelectSaveFolder.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnSelectSaveFolder.UseVisualStyleBackColor = false;
            this.btnSelectSaveFolder.Click += new System.EventHandler(this.btnSelectSaveFolder_Click);
            // 
            // ChatForm
            // 
            this.AllowDrop = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.BackColor = System.Drawing.Color.LightSkyBlue;
            this.ClientLeft = 23;
            this.ClientSize = new System.Drawing.Size(466, 477);
            this.ClientTop = -112;
            this.Controls.Add(this.gbFileSend);
            this.Controls.Add(this.gbSelfIcon);
            this.Controls.Add(this.tsMain);
            this.Controls.Add(this.btnSend);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnSendKey);
            this.Controls.Add(this.lklUserName);
            this.Controls.Add(this.gbUserIcon);
            this.Controls.Add(this.gbChat);
            this.Controls.Add(this.btnShowUserIcon);
            this.Controls.Add(this.lblMedia);
            this.Controls.Add(this.btnMediaRefuse);
            this.Controls.Add(this.btnMediaAccept);
            this.DoubleBuffered = true;
            this.IsShowCationText = false;
            this.MinimumSize = new System.Drawing.Size(456, 460);
            this.Name = "ChatForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "UserName";
            this.Load += new System.EventHandler(this.ChatForm_Load);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.ChatForm_Paint);
            this.SizeChanged += new System.EventHandler(this.ChatForm_SizeChanged);
            this.DragDrop += new System.Windows.Forms.DragEventHandler(this.ChatForm_DragDrop);
            this.DragEnter += new System.Windows.Forms.DragEventHandler(this.ChatForm_DragEnter);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ChatForm_FormClosing);
            this.LocationChanged += new System.EventHandler(this.ChatForm_LocationChanged);
            this.BackColorChanged += new System.EventHandler(this.ChatForm_BackColorChanged);
            this.gbChat.ResumeLayout(false);
            this.scChat.Panel1.ResumeLayout(false);
            this.scChat.Panel2.ResumeLayout(false);
            this.scChat.Panel2.PerformLayout();
            this.scChat.ResumeLayout(false);
            this.scRecive.Panel1.ResumeLayout(false);
            this.scRecive.Panel2.ResumeLayout(false);
            this.scRecive.ResumeLayout(false);
            this.tsFont.ResumeLayout(false);
            this.tsFont.PerformLayout();
            this.tsTools.ResumeLayout(false);
            this.tsTools.PerformLayout();
            this.gbUserIcon.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbUserIcon)).EndInit();
            this.gbSelfIcon.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbSelfIcon)).EndInit();
            this.tsMain.ResumeLayout(false);
            this.tsMain.PerformLayout();
            this.cmsSendMessageKey.ResumeLayout(false);
            this.gbFileSend.ResumeLayout(false);
            this.scFileSend.Panel1.ResumeLayout(false);
            this.scFileSend.Panel2.ResumeLayout(false);
            this.scFileSend.ResumeLayout(false);
            this.scSendRevFile.Panel1.ResumeLayout(false);
            this.scSendRevFile.Panel2.ResumeLayout(false);
            this.scSendRevFile.ResumeLayout(false);
            this.cmsRevFile.ResumeLayout(false);
            this.cmsSendFile.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private FileSend.MyControls.MyGroupBox gbChat;
        private System.Windows.Forms.LinkLabel lklUserName;
        private FileSend.MyControls.MyGroupBox gbUserIcon;
        private FileSend.MyControls.MyButton btnClose;
        private FileSend.MyControls.MyButton btnSendKey;
        private FileSend.MyControls.MyButton btnSend;
        private System.Windows.Forms.PictureBox pbUserIcon;
        private FileSend.MyControls.MyGroupBox gbSelfIcon;
        private System.Windows.Forms.PictureBox pbSelfIcon;
        private FileSend.MyControls.MyToolStrip tsMain;
        private System.Windows.Forms.ToolStripButton btnVideo;
        private System.Windows.Forms.ToolStripButton btnAudio;
        private System.Windows.Forms.SplitContainer scChat;
        private FileSend.MyControls.MyRichTextBox rtbRecive;
        internal FileSend.MyControls.MyRichTextBox rtbSend;
        private System.Windows.Forms.ToolStrip tsTools;
        internal System.Windows.Forms.ToolStripButton btnFace;
        private System.Windows.Forms.ToolStripButton btnFont;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton btnCutScreen;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripSplitButton btnMessageHistory;
        private FileSend.MyControls.MyButton btnShowUserIcon;
        private System.Windows.Forms.SplitContainer scRecive;
        private System.Windows.Forms.ToolStrip tsFont;
        private System.Windows.Forms.ToolStripComboBox cbFontName;
        private System.Windows.Forms.ToolStripComboBox cbFontSize;
        private System.Windows.Forms.ToolStripButton btnFontBold;
        private System.Windows.Forms.ToolStripButton btnFontItalic;
        private System.Windows.Forms.ToolStripButton btnFontUnderline;
        private System.Windows.Forms.ToolStripButton btnFontColor;
        private System.Windows.Forms.ToolStripMenuItem 显示消息记录ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 显示比例ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 放大Ctrl滚轮ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 缩小ToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripMenuItem2;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem4;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem5;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem6;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem7;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem3;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem8;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItem9;
        private System.Windows.Forms.ToolStripSeparator toolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem 清屏ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 消息管理器ToolStripMenuItem;
        private System.Windows.Forms.ToolTip ttChatForm;
        private System.Windows.Forms.ContextMenuStrip cmsSendMessageKey;
        private System.Windows.Forms.ToolStripMenuItem 按Enter键发送消息ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 按CtrlEnter键发送消息ToolStripMenuItem;
        private System.Windows.Forms.ImageList ilInfo;
        private FileSend.MyControls.MyButton btnMediaAccept;
        private FileSend.MyControls.MyButton btnMediaRefuse;
        private System.Windows.Forms.Label lblMedia;
        private System.Windows.Forms.Timer tmrWriteStatus;
        private System.Windows.Forms.ToolStripSplitButton btnSendFile;
        private System.Windows.Forms.ToolStripMenuItem 发送文件ToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 发送文件夹ToolStripMenuItem;
        private FileSend.MyControls.MyGroupBox gbFileSend;
        private System.Windows.Forms.ToolStripButton btnSendFileSweep;
        private FileSend.MyControls.MyButton btnSendFile_Right;
        private FileSend.MyControls.MyButton btnRevAll;
        private FileSend.MyControls.MyButton btnSelectSaveFolder;
        private System.Windows.Forms.SplitContainer scFileSend;
        private System.Windows.Forms.SplitContainer scSendRevFile;
        private System.Windows.Forms.ColumnHeader chFileName;
        private System.Windows.Forms.ColumnHeader chProgress;
        private System.Windows.Forms.ColumnHeader chFileInfoAndSpeed;
        private System.Windows.Forms.ColumnHeader chLeft;
        internal FileSend.MyControls.MyListView lvRevFile;
        internal System.Windows.Forms.ImageList ilFileSend;
        internal FileSend.MyControls.MyListView lvSendFile;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.ContextMenuStrip cmsRevFile;
        private System.Windows.Forms.ToolStripMenuItem 同意AToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem 拒绝CToolStripMenuItem;
        private System.Windows.Forms.ContextMenuStrip cmsSendFile;
        private System.Windows.Forms.ToolStripMenuItem 取消CToolStripMenuItem;
        private FileSend.MyControls.MyComboBox cbSaveFolder;
        private System.Windows.Forms.ToolStripButton btnShake;
    }
}
