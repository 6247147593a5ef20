/*
 * Runs the main window of a LAN messenger: it keeps the contact list, discovers peers over UDP on
 * a fixed port, and carries chat, file, image, screen, audio and video traffic over TCP.
 * InitMainForm reads settings and the friend file, opens the chat-history database, binds the UDP
 * listener, per-address UDP senders and a TCP listener on a random port, then starts listener and
 * heartbeat threads. A UDP Online, SureIP and Respond exchange queues a peer in htWaitSureInfoList
 * until its details arrive over TCP and move it into htOnlineUsersList and the list view. Worker
 * threads touch the UI only through Invoke wrappers.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Data.OleDb;
using System.Text;
using System.Windows.Forms;
using System.Diagnostics;
using System.Threading;
using System.Xml.Serialization;
using System.Net;
using System.Net.Sockets;
using FileSend.MyControls;
using FileSend.Threads;

using FileSend.Forms;


namespace FileSend
{
    public class MainForm : MyForm
    {

        #region 变量

        /// <summary>
        /// Loaded in InitMainForm; handlers that can run earlier, such as the back-colour handler
        /// called from the constructor, check it for null.
        /// </summary>
        public FileSendSetting MainSetting;

        /// <summary>
        /// Frame drawn behind the head picture in MainForm_Paint; rebuilt from
        /// BlackHeadIconBackImage and the form colour whenever BackColor changes.
        /// </summary>
        public Image HeadIconBackImage;

        [NonSerialized]
        public string MyPublicIP = string.Empty;

        /// <summary>
        /// One UDP client per local IPv4 address, each bound to a random port; every outgoing
        /// datagram goes through all of them, and the list is locked while rebuilt or used.
        /// </summary>
        [NonSerialized]
        public List<UdpClient> UDPSender = new List<UdpClient>();
        /// <summary>
        /// Bound to a random port at start-up; its port travels in every SelfIPInfo and in the
        /// HeadIcon commands so peers know where to connect.
        /// </summary>
        [NonSerialized]
        public TcpListener TCPListener;
        /// <summary>
        /// Bound to AppUdpPort; if binding fails at start-up the process exits.
        /// </summary>
        [NonSerialized]
        public UdpClient UDPListener;
        /// <summary>
        /// True while the UDP thread is blocked in Receive; start-up waits for it before the first
        /// broadcast, and the heartbeat restarts listening when it is false after removing users.
        /// </summary>
        [NonSerialized]
        public bool IsUdpListening;

        /// <summary>
        /// All keyed by UID: htWaitSureInfoList holds SelfIPInfo from Respond messages until the
        /// peer's details arrive over TCP, htOnlineUsersList the UserNode of each peer now online,
        /// htFriendList the saved contacts, blacklisted ones included.
        /// </summary>
        public Hashtable
            htWaitSureInfoList = new Hashtable(),
            htOnlineUsersList = new Hashtable(),
            htFriendList = new Hashtable(),
            htSendFileList = new Hashtable(),
            htRevFileList = new Hashtable();

        /// <summary>
        /// Own-profile dialog; the dialog sets this back to null when it closes, and the menu
        /// handler opens a new one only while it is null.
        /// </summary>
        public UserInfoForm InfoForm;

        /// <summary>
        /// Single history window, created on demand by ShowHistoryForm.
        /// </summary>
        public HistoryForm frmHistory;

        /// <summary>
        /// Left null when the database cannot be opened; WriteToHistory locks on this connection
        /// and reuses the single command object for all its statements.
        /// </summary>
        public OleDbConnection cnnChatHistory;
        public OleDbCommand cmdChatHistory;


        /// <summary>
        /// Fixed UDP port every peer listens on; every datagram this program sends is addressed to
        /// it.
        /// </summary>
        private const int AppUdpPort = 13144;

        /// <summary>
        /// Uncoloured template for the head frame; tinted copies go into HeadIconBackImage.
        /// </summary>
        public Bitmap BlackHeadIconBackImage = SharedFunction.GetBitmapResource("HeadIconBackNoColor");

        #endregion /*变量*/


        #region 委托事件

        /// <summary>
        /// These delegates let worker threads run list and image-list changes on the UI thread
        /// through Invoke.
        /// </summary>
        delegate void AddItemToListDelegate(UserInfoNode remoteUserInfo);
        delegate void RemoveItemFromListDelegate(UserNode tmpUN);
        delegate void ShowOnlineUserDelegate(bool IsShowAllOnlineUser);

        delegate void AddImageToListDelegate(string key, Image srcImage);
        delegate void ChangeListViewItemImageKeyDelegate(ListViewItem newLvi, string ImageKey);
        delegate bool UserListContainsKeyDelegate(string Key);
        delegate void RemoveListViewItemDelegate(ListViewItem newLvi);


        #endregion /*委托事件*/


        #region 界面初始设置

        /// <summary>
        /// 初始化本程序
        /// </summary>
        public MainForm()
        {
            InitializeComponent();

            // On Windows the window stays out of the taskbar; the tray icon's double-click and
            // menu bring it back.
            if (SharedFunction.IsRunOnWindows())
            {
                this.ShowInTaskbar = false;
            }

            // Called directly so the tinted head frame exists before the first paint; MainSetting
            // is still null here, so no colour is stored yet.
            MainForm_BackColorChanged(null, null);
        }

        /// <summary>
        /// 载入程序窗口
        /// </summary>
        private void MainForm_Load(object sender, EventArgs e)
        {
            InitMainForm();
            // Drop is enabled on the head picture so images can be dragged onto it; InitMainForm
            // sets the same flag.
            pbUserHead.AllowDrop = true;
        }


        /// <summary>
        /// 初始化主界面
        /// </summary>
        private void InitMainForm()
        {
            // Loads the shared default skin only when no topic image is loaded yet.
            if (MyForm.topicImage == null)
            {
                MyForm.LoadDefaultSkin();
            }

            HeadIconBackImage = SharedFunction.GetBitmapResource("HeadIconBackNoColor");

            //读取原先自己外壳复制的文件并删除
            string[] CommandArgs = Environment.GetCommandLineArgs();

            // A "-DEL path" argument pair, matched case-insensitively, starts a thread that
            // deletes that file; any other first argument, or a missing path, is ignored.
            if (CommandArgs.Length > 1)
            {
                switch (CommandArgs[1].ToUpper())
                {
                    case "-DEL":
                        if (CommandArgs.Length == 3)
                        {
                            DelFileThread dFT = new DelFileThread(CommandArgs[2]);
                            dFT.Start();
                        }
                        break;
                }
            }

            new FileSendProgressForm(this);

            //建立聊天消息的配置文件夹
            if (!Directory.Exists(FileSendSetting.SettingFolderPath))
            {
                Directory.CreateDirectory(FileSendSetting.SettingFolderPath);
            }
            // The database file is unpacked from resources only when missing, then opened below.
            CrateHistoryDatabase();
            try
            {
                OpenHistoryDatabase();
            }
            catch (OleDbException err)
            {
                // For this one error code the history file is deleted, recreated from the resource
                // and opened again; if that fails, or for any other error, cnnChatHistory is left
                // null and start-up continues.
                switch (err.ErrorCode)
                {
                    case -2147467259:
                        File.Delete(FileSendSetting.ChatHistoryFileName);
                        try
                        {
                            CrateHistoryDatabase();
                            OpenHistoryDatabase();
                        }
                        catch
                        {
                            cnnChatHistory = null;
                        }
                        break;
                    default:
                        cnnChatHistory = null;
                        break;
                }
            }
            catch
            {
                cnnChatHistory = null;
            }


            //建立聊天图片的配置文件夹
            if (!Directory.Exists(FileSendSetting.ChatPictureFolderPath))
            {
                Directory.CreateDirectory(FileSendSetting.ChatPictureFolderPath);
            }

            // Shapes the window region before saved size and position are applied; SizeChanged
            // reshapes it later.
            SetNewRegion();

            pbUserHead.AllowDrop = true;

            lblUserName.Text = string.Empty;
            lvUsers.Width = this.ClientSize.Width - 2;

            // Settings are read only after the database and folders are prepared; handlers that
            // fired before this point saw MainSetting as null.
            MainSetting = FileSendSetting.ReadSetting();
            // The update check reads UpdateServerUrl, so it starts only after settings are loaded,
            // and runs in the background so a slow server does not hold up start-up.
            Thread UpdateThread = new Thread(new ThreadStart(CheckUpdateThread));
            UpdateThread.IsBackground = true;
            UpdateThread.Name = "检查更新线程";
            UpdateThread.Start();
            Image UserImage = MainSetting.UserImage;
            // Fallback order for the head image: saved image, then the shared default, then image
            // 0 of the large icon list; whichever is used is written back into the settings.
            if (UserImage == null)
            {
                UserImage = SharedFunction.GetDefaultUserHead();
                if (UserImage == null)
                {
                    UserImage = this.ilLargeUserIcon.Images[0];
                }
                MainSetting.UserImage = UserImage;
            }
            if (UserImage != null)
            {
                // The picture box gets a clone, so it does not share its Image object with
                // MainSetting.
                pbUserHead.Image = (Image)UserImage.Clone();
            }

            lvUsers.View=MainSetting.UserListView;
            // Groups from the settings are added after the three designer groups, using each name
            // as both key and header.
            foreach (string GroupName in MainSetting.Groups)
            {
                lvUsers.Groups.Add(GroupName, GroupName);
            }
            lblUserName.Text = MainSetting.Name;
            lblPersonalNote.Text = MainSetting.PersonalNote;
            MyForm.BackLogo = MainSetting.BackLogo;
            MyForm.AllBackColor = MainSetting.GetBackColor();
            Point newFormPoint = new Point(MainSetting.Left, MainSetting.Top);
            Size newFormSize = new Size(MainSetting.Width, MainSetting.Height);
            // Manual start position is needed for the saved location to take effect over the
            // designer's centre-screen setting.
            this.StartPosition = FormStartPosition.Manual;
            this.Location = newFormPoint;
            this.Size = newFormSize;

            // Friends are loaded before any listener starts, so the first peers that answer are
            // matched against htFriendList instead of being added as strangers.
            this.ReadFriendInfo();


            // The screen-share thread is initialised every time but started only when the setting
            // allows sharing.
            ShareScreenThread.InitThread(this);

            if (MainSetting.ShareScreenSetting != FileSendSetting.ShareScreenMode.None)
            {
                ShareScreenThread.Start();
            }

            try
            {
                // Binding the fixed port fails if another process holds it; the user is told, the
                // tray icon is hidden and the process exits.
                UDPListener = new UdpClient(AppUdpPort);
            }
            catch
            {
                MessageBox.Show(string.Format("UDP端口{0}已被其他程序占用或已经有小驴快运正在运行。", AppUdpPort), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                NotifyIcon.Visible = false;
                System.Environment.Exit(0);
            }
            // Senders are bound after the listener, one per local IPv4 address.
            InitUDPSender();

            // The TCP listener must exist before any SendToPeople call, since each message reads
            // its port.
            StartTcpListen();

            this.SetLayout();

            // Waits in 10 ms steps until the UDP thread has entered Receive, so replies to the
            // Online broadcast below are not missed.
            StartUdpListen();
            while (!IsUdpListening)
            {
                Thread.Sleep(10);
            }
            // First Online broadcast; peers answer it with SureIP.
            SendToBroadcast(SelfIPInfo.UDPType.Online);
            // Heartbeat keeps broadcasting and expires silent users; it is a background thread, so
            // it does not keep the process alive.
            Thread oHeart = new Thread(new ThreadStart(this.HeartBeatThread));
            oHeart.Name = "UDP心跳线程";
            oHeart.IsBackground = true;
            oHeart.Start();
        }

        /// <summary>
        /// Extracts the bundled database from resources only when the file does not exist; any
        /// extraction error is shown and the process exits.
        /// </summary>
        private void CrateHistoryDatabase()
        {
            //建立聊天消息数据库
            if (!File.Exists(FileSendSetting.ChatHistoryFileName))
            {
                try
                {
                    SharedFunction.ReleaseResourceFile("History_mdb", FileSendSetting.ChatHistoryFileName);
                }
                catch (Exception er)
                {
                    MessageBox.Show("创建聊天消息数据库出错，原因：" + er.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    Environment.Exit(0);
                }
            }
        }

        /// <summary>
        /// Opens the history file through the Jet 4.0 OLE DB provider and creates the one command
        /// object that WriteToHistory reuses; exceptions pass to the caller, which decides whether
        /// to rebuild the file.
        /// </summary>
        private void OpenHistoryDatabase()
        {
            string ConstrStr = string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}'", FileSendSetting.ChatHistoryFileName);
            cnnChatHistory = new OleDbConnection(ConstrStr);
            cnnChatHistory.Open();
            this.cmdChatHistory = cnnChatHistory.CreateCommand();
        }


        /// <summary>
        /// Rebuilds the head frame by passing the grey template, the current back colour and 70 to
        /// SharedFunction.ChangeImageToColorImage.
        /// </summary>
        private void ReBuildHeadIconBackImage()
        {
            HeadIconBackImage = SharedFunction.ChangeImageToColorImage(BlackHeadIconBackImage, this.BackColor, 70);
        }
        
        /// <summary>
        /// Keeps the head frame and the stored colour in step with BackColor; the colour is saved
        /// as hue, saturation and brightness, and only once settings exist.
        /// </summary>
        private void MainForm_BackColorChanged(object sender, EventArgs e)
        {
            ReBuildHeadIconBackImage();

            int H, S, B;
            SharedFunction.RGB2HSB(this.BackColor, out H, out S, out B);

            if (MainSetting != null)
            {
                MainSetting.ColorH = H;
                MainSetting.ColorS = S;
                MainSetting.ColorB = B;
            }
        }

        /// <summary>
        /// 绘制窗口
        /// </summary>
        private void MainForm_Paint(object sender, PaintEventArgs e)
        {
            Graphics myGraphics = e.Graphics;
            myGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            // Centres the frame over the head picture: with the 48-pixel picture at (12, 39) and,
            // say, a 60-pixel frame, the frame starts at (12 + (48 - 60) / 2, 39 + (48 - 60) / 2)
            // = (6, 33).
            Rectangle HeadIconSrc = new Rectangle((pbUserHead.Width - HeadIconBackImage.Width) / 2 + pbUserHead.Left,
                                              (pbUserHead.Height - HeadIconBackImage.Height) / 2 + pbUserHead.Top,
                                              HeadIconBackImage.Width, HeadIconBackImage.Height);
            myGraphics.DrawImage(HeadIconBackImage, HeadIconSrc);

            // In the normal window state a quarter arc from 90 to 180 degrees is drawn in the
            // lower-left corner of a square as wide as the start button, in a colour from
            // GetDeeperColor with factor 0.5.
            if (this.WindowState == FormWindowState.Normal)
            {
                int ButtonWidth = StartButton.Width;
                Rectangle ButtonArcRectangle = new Rectangle(0, this.ClientSize.Height - ButtonWidth - 1,
                                             ButtonWidth, ButtonWidth);
                Pen p = new Pen(SharedFunction.GetDeeperColor(this.BackColor, 0.5f), 1.6f);
                myGraphics.DrawArc(p, ButtonArcRectangle, 90, 90);
            }

        }

        /// <summary>
        /// 更改窗口大小
        /// </summary>
        private void MainForm_SizeChanged(object sender, EventArgs e)
        {
            // The region depends on the height, so it is rebuilt on every size change; minimising
            // hides the window, leaving only the tray icon.
            SetNewRegion();
            if (this.WindowState == FormWindowState.Minimized)
            {
                this.Hide();
            }
            if (MainSetting != null)
            {
                // Size is stored only in the normal state, so a minimised or maximised size is
                // never saved.
                if (this.WindowState == FormWindowState.Normal)
                {
                    MainSetting.Width = this.Width;
                    MainSetting.Height = this.Height;
                }
            }
        }

        /// <summary>
        /// 移动窗口
        /// </summary>
        private void MainForm_LocationChanged(object sender, EventArgs e)
        {
            if (MainSetting != null)
            {
                // Position is stored only in the normal state, for the same reason as the size.
                if (this.WindowState == FormWindowState.Normal)
                {
                    MainSetting.Left = this.Left;
                    MainSetting.Top = this.Top;
                }
            }
        }

        /// <summary>
        /// 修改窗体范围
        /// </summary>
        private void SetNewRegion()
        {
            // Builds the window shape from the base rounded rectangle, cuts a square of half the
            // button width out of the lower-left corner inside the border, then adds a circle as
            // large as the start button there. Example: with button width 47, border width s and
            // form height H, the cut square is 23 pixels wide at (s, H - s - 23), and the circle
            // spans s to s + 46 horizontally and H - s - 46 to H - s + 1 vertically.
            int ButtonWidth = StartButton.Width;
            Rectangle ExcludeRect = new Rectangle(sideWidth, this.Height - sideWidth - ButtonWidth / 2,
                                             ButtonWidth / 2, ButtonWidth / 2);
            Region nRegion = base.GetRoundRectWnd();
            nRegion.Exclude(ExcludeRect);
            nRegion.Union(SharedFunction.CreateRoundRectRgn(sideWidth, this.Height - sideWidth - ButtonWidth + 1,
                                    sideWidth + ButtonWidth - 1, this.Height - sideWidth + 1,
                                    ButtonWidth, ButtonWidth));
            this.Region = nRegion;
        }

        #endregion /*界面初始设置*/
        

        #region 检测远程服务器版本

        /// <summary>
        /// 检查更新线程
        /// </summary>
        private void CheckUpdateThread()
        {
            // Fetches a version string from UpdateServerUrl plus a fixed path and, when it is
            // higher than this build's ProductVersion, shows a tray balloon with a 1000 ms
            // timeout; network and parse errors are swallowed.
            try
            {
                string VersionUrl = MainSetting.UpdateServerUrl + "FileSend/Version.txt";
                string WebVersion = SharedFunction.GetUrlData(VersionUrl).Trim();
                Version oWebVersion = new Version(WebVersion);
                if (oWebVersion > new Version(Application.ProductVersion))
                {
                    NotifyIcon.ShowBalloonTip(1000, "更新提示",
                            string.Format("小驴快运服务器上有更新版本{0}，请更新。", WebVersion), ToolTipIcon.Info);
                }
            }
            catch
            {
            }
        }

        private void btnFormColor_Click(object sender, EventArgs e)
        {
            // A new colour window opens on every click; it gets this form to act on.
            FileSend.Forms.ColorForm myForm = new FileSend.Forms.ColorForm(this);
            myForm.Show();
        }
        
        #endregion /*检测远程服务器版本*/

        #region 与程序退出相关的事件
        /// <summary>
        /// 窗口正在关闭
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The history connection is closed first, then every open form is hidden while
            // settings and the friend list are written; each save failure is reported in a message
            // box.
            if (cnnChatHistory != null)
            {
                cnnChatHistory.Close();
            }
            NotifyIcon.Visible = false;
            FormCollection allForm = Application.OpenForms;
            foreach (Form tmpF in allForm)
            {
                tmpF.Hide();
            }
            if (MainSetting.SaveSetting() == false)
            {
                MessageBox.Show("配置文件写入失败.");
            }
            if (SaveFriendInfo() == false)
            {
                MessageBox.Show("好友信息文件写入失败.");
            }
        }

        private void MainForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            NotifyIcon.Visible = false;
            // Offline lets peers drop this user at once instead of waiting for their 20-second
            // heartbeat timeout.
            SendToBroadcast(SelfIPInfo.UDPType.Offline);
            Process P = Process.GetCurrentProcess();
            // Killing the process ends all threads, background or not, as well as the message
            // loop.
            P.Kill();
        }
        #endregion /*与程序退出相关的事件*/

        #region 托盘菜单，快捷菜单事件

        /// <summary>
        /// 弹出右键菜单被关闭后的事件
        /// </summary>
        private void cmsMain_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            // Restores the two items that StartButton_Click hides before it opens the menu.
            打开主面板ToolStripMenuItem.Visible = true;
            toolStripMenuItem1.Visible = true;
        }

        private void cmsUserList_Opening(object sender, CancelEventArgs e)
        {
            // Every item is made visible first, then one set is hidden: with no selection only the
            // list-wide view options remain, with a selection only the per-contact actions remain.
            cmsUserList.SuspendLayout();
            foreach (ToolStripItem tsi in cmsUserList.Items)
            {
                tsi.Visible = true;
            }
            if (lvUsers.SelectedItems.Count == 0)
            {
                发送即时消息ToolStripMenuItem.Visible = false;
                发送文件资料ToolStripMenuItem.Visible = false;
                tmsSp1.Visible = false;
                移动联系人至ToolStripMenuItem.Visible = false;
                移至黑名单ToolStripMenuItem.Visible = false;
                删除好友ToolStripMenuItem.Visible = false;
                修改备注姓名ToolStripMenuItem.Visible = false;
                tmsSp2.Visible = false;
                消息记录ToolStripMenuItem.Visible = false;
                查看资料ToolStripMenuItem.Visible = false;
                tmsSp3.Visible = false;

                // Clears every check mark, then checks the one matching the current view; a view
                // other than the three listed leaves none checked.
                foreach (ToolStripItem tsi in 头像显示ToolStripMenuItem.DropDownItems)
                {
                    if (tsi is ToolStripMenuItem)
                    {
                        ((ToolStripMenuItem)tsi).Checked = false;
                    }
                }
                switch (lvUsers.View)
                {
                    case View.Tile:
                        平铺ToolStripMenuItem.Checked = true;
                        break;
                    case View.LargeIcon:
                        大头像ToolStripMenuItem.Checked = true;
                        break;
                    case View.SmallIcon:
                        小头像ToolStripMenuItem.Checked = true;
                        break;
                }

                foreach (ToolStripItem tsi in 名称显示ToolStripMenuItem.DropDownItems)
                {
                    if (tsi is ToolStripMenuItem)
                    {
                        ((ToolStripMenuItem)tsi).Checked = false;
                    }
                }
                // Exactly one of the two name modes is checked, taken from the setting.
                if (MainSetting.IsShowRemarkName == true)
                {
                    显示备注姓名ToolStripMenuItem.Checked = true;
                }
                else
                {
                    显示昵称ToolStripMenuItem.Checked = true;
                }

                显示陌生人分组ToolStripMenuItem.Checked = MainSetting.IsShowStrangerGroup;
                显示黑名单分组ToolStripMenuItem.Checked = MainSetting.IsShowBlacklistGroup;

                // The item's text names the opposite of the current mode, because clicking it
                // flips IsShowAllOnlineUser.
                if (MainSetting.IsShowAllOnlineUser == true)
                {
                    显示在线联系人ToolStripMenuItem.Text = "显示在线联系人";
                }
                else
                {
                    显示在线联系人ToolStripMenuItem.Text = "显示全部联系人";
                }
                
            }
            else
            {
                tmsSp3.Visible = false;
                头像显示ToolStripMenuItem.Visible = false;
                名称显示ToolStripMenuItem.Visible = false;
                tmsSp4.Visible = false;
                显示在线联系人ToolStripMenuItem.Visible = false;
                tmsSp5.Visible = false;
                显示陌生人分组ToolStripMenuItem.Visible = false;
                显示黑名单分组ToolStripMenuItem.Visible = false;
                分组管理ToolStripMenuItem.Visible = false;

                // The move-to submenu is rebuilt on each opening from the list's groups, skipping
                // the contact's current group and the stranger and blacklist groups; if nothing is
                // left a disabled placeholder appears.
                移动联系人至ToolStripMenuItem.DropDownItems.Clear();
                foreach (ListViewGroup LvG in lvUsers.Groups)
                {
                    if (lvUsers.SelectedItems[0].Group == null || LvG.Name != lvUsers.SelectedItems[0].Group.Name)
                    {
                        switch (LvG.Name)
                        {
                            case "陌生人":
                            case "黑名单":
                                continue;
                            default:
                                 移动联系人至ToolStripMenuItem.DropDownItems.Add(LvG.Name);
                                 break;
                        }
                    }
                }
                if (移动联系人至ToolStripMenuItem.DropDownItems.Count == 0)
                {
                    ToolStripItem tsTmp;
                    tsTmp = 移动联系人至ToolStripMenuItem.DropDownItems.Add("请添加好友分组");
                    tsTmp.Enabled = false;
                }
                // Text and state depend on the contact's group: a blacklisted contact gets the
                // remove-from-group text, a stranger gets it disabled, any other group gets the
                // delete-friend text.
                删除好友ToolStripMenuItem.Enabled = true;
                删除好友ToolStripMenuItem.Text = "从该组删除";
                switch (((UserNode)lvUsers.SelectedItems[0].Tag).GroupName)
                {
                    case "黑名单":
                        break;
                    case "陌生人":
                        删除好友ToolStripMenuItem.Enabled = false;
                        break;
                    default:
                        删除好友ToolStripMenuItem.Text = "删除好友";
                        break;
                }
            }
            cmsUserList.ResumeLayout();
        }

        private void 头像显示ToolStripMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // Clicked items are identified by comparing GetHashCode with each known item; an
            // unmatched click leaves the view unchanged, and the current view is still written to
            // settings.
            int nTag = e.ClickedItem.GetHashCode();
            if (平铺ToolStripMenuItem.GetHashCode() == nTag)
            {
                lvUsers.View = View.Tile;
            }
            else if (大头像ToolStripMenuItem.GetHashCode() == nTag)
            {
                lvUsers.View = View.LargeIcon;
            }
            else if (小头像ToolStripMenuItem.GetHashCode() == nTag)
            {
                lvUsers.View = View.SmallIcon;
            }
            MainSetting.UserListView = lvUsers.View;
        }

        private void 名称显示ToolStripMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // An unmatched click keeps the mode; the item texts below are rewritten either way.
            int nTag = e.ClickedItem.GetHashCode();
            if (显示备注姓名ToolStripMenuItem.GetHashCode() == nTag)
            {
                MainSetting.IsShowRemarkName = true;
            }
            else if (显示昵称ToolStripMenuItem.GetHashCode() == nTag)
            {
                MainSetting.IsShowRemarkName = false;
            }
            foreach (ListViewItem nLvi in lvUsers.Items)
            {
                UserNode tmpUN = (UserNode)nLvi.Tag;
                string tText=tmpUN.UserName;
                // With remark names on, a non-empty remark name replaces the nickname; otherwise
                // the nickname is shown.
                if (MainSetting.IsShowRemarkName)
                {
                    if (tmpUN.RemarkName != string.Empty)
                    {
                        tText = tmpUN.RemarkName;
                    }
                }
                nLvi.Text = tText;

            }
        }

        private void 分组管理ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Reuses the single group-management window while it exists, restoring and activating
            // it; otherwise a new one takes this form's colour and opacity.
            if (!SharedFunction.IsFormExist(frmGroup))
            {
                frmGroup = new FileSend.Forms.GroupsManageForm(this);
                frmGroup.BackColor = this.BackColor;
                frmGroup.Opacity = this.Opacity;
                frmGroup.Show();
            }
            else
            {
                frmGroup.WindowState = FormWindowState.Normal;
                frmGroup.Activate();
            }
        }

        /// <summary>
        /// 更改好友分组
        /// </summary>
        private void 移动联系人至ToolStripMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            // The clicked submenu text is the group name, used as the key into lvUsers.Groups.
            string tmpSelect=e.ClickedItem.Text;
            ListViewGroup newLG = lvUsers.Groups[tmpSelect];
            if (newLG != null)
            {
                lvUsers.SelectedItems[0].Group = newLG;
                UserNode tmpUN = (UserNode)lvUsers.SelectedItems[0].Tag;
                // When the contact was blacklisted, an Online broadcast is sent before its group
                // name changes.
                if (tmpUN.GroupName == "黑名单")
                {
                    this.SendToBroadcast(SelfIPInfo.UDPType.Online);
                }
                tmpUN.GroupName = newLG.Name;
                // Moving into the stranger or blacklist group applies that group's show setting;
                // any other group adds the contact to htFriendList if missing, so it is saved as a
                // friend.
                switch (newLG.Name)
                {
                    case "陌生人":
                        ShowGroup("陌生人", MainSetting.IsShowStrangerGroup);
                        return;
                    case "黑名单":
                        ShowGroup("黑名单", MainSetting.IsShowBlacklistGroup);
                        return;
                    default:
                        if (htFriendList.ContainsKey(tmpUN.UID) == false)
                        {
                           htFriendList.Add(tmpUN.UID, tmpUN);
                        }
                        return;
                }

            }
            else
            {
                // Reached when the name matches no group key, for example the disabled placeholder
                // text.
                MessageBox.Show(string.Format("未找到名称为 <{0}> 的分组。", string.Format(tmpSelect)), "移动好友分组出错");
            }
        }

        /// <summary>
        /// 移动好友到黑名单
        /// </summary>
        private void 移至黑名单ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ListViewItem nLvi = lvUsers.SelectedItems[0];
            UserNode tmpUN = (UserNode)nLvi.Tag;
            // Blacklisting keeps the contact in htFriendList so the block is saved with the friend
            // file; UDP from a blacklisted UID is dropped in HandleNewUdpConnectThread.
            if (htFriendList.ContainsKey(tmpUN.UID) == false)
            {
                htFriendList.Add(tmpUN.UID, tmpUN);
            }
            tmpUN.GroupName = "黑名单";
            // Address and TCP port are cleared, so GetUserNode no longer matches traffic from this
            // contact's address.
            tmpUN.IP = null;
            tmpUN.TcpPort = 0;
            // Assigns UserImage to itself so its setter runs again with the current image.
            tmpUN.UserImage = tmpUN.UserImage;
            ShowGroup("黑名单", MainSetting.IsShowBlacklistGroup);

        }

        /// <summary>
        /// 删除好友
        /// </summary>
        private void 删除好友ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Only contacts in htFriendList can be deleted: strangers never, blacklisted contacts
            // without asking, other friends after an OK/Cancel prompt.
            ListViewItem nLvi = lvUsers.SelectedItems[0];
            UserNode tmpUN = (UserNode)nLvi.Tag;
            if (htFriendList.ContainsKey(tmpUN.UID))
            {

                bool DeleteTag = false;
                switch (tmpUN.GroupName)
                {
                    case "陌生人":
                        break;
                    case "黑名单":
                        DeleteTag = true;
                        break;
                    default:
                        if (MessageBox.Show(string.Format("确定删除以下联系人?{0}{0}{1}<{2}>"
                                        , Environment.NewLine, nLvi.Text, tmpUN.UID), "删除联系人"
                                        , MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) == DialogResult.OK)
                        {
                            DeleteTag = true;
                        }
                        break;
                }
                if (DeleteTag)
                {
                    // Removal from htFriendList keeps the contact out of the saved friend file;
                    // its stored head image file is deleted as well, ignoring errors.
                    htFriendList.Remove(tmpUN.UID);
                    #region 删除相应的头像文件
                    try
                    {
                        string HeadIconImageFilename = tmpUN.UserImageFileName;
                        if (File.Exists(HeadIconImageFilename))
                        {
                            File.Delete(HeadIconImageFilename);
                        }
                    }
                    catch (Exception)
                    {
                    }
                    #endregion /*删除相应的头像文件*/
                    // A contact still online stays in the list as a stranger; an offline one loses
                    // its list item.
                    if (tmpUN.IsUserOnline() == true)
                    {
                        tmpUN.GroupName = "陌生人";
                        ShowGroup("陌生人", MainSetting.IsShowStrangerGroup);
                    }
                    else
                    {
                        nLvi.Remove();
                        nLvi = null;
                    }
                }
            }
        }

        /// <summary>
        /// 发送即时消息
        /// </summary>
        private void 发送即时消息ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Opens or reuses the chat form and hides its file box; the file command below does
            // the same with the box shown.
            ListViewItem nLvi = lvUsers.SelectedItems[0];
            UserNode tmpUN = (UserNode)nLvi.Tag;
            tmpUN.ShowChatForm(this);
            tmpUN.UserChatForm.ShowSendFileGroupBox(false);
        }

        /// <summary>
        /// 发送文件资料
        /// </summary>
        private void 发送文件资料ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ListViewItem nLvi = lvUsers.SelectedItems[0];
            UserNode tmpUN = (UserNode)nLvi.Tag;
            tmpUN.ShowChatForm(this);
            tmpUN.UserChatForm.ShowSendFileGroupBox(true);
        }

        /// <summary>
        /// 查看资料
        /// </summary>
        private void 查看资料ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ListViewItem nLvi = lvUsers.SelectedItems[0];
            UserNode tmpUN = (UserNode)nLvi.Tag;
            // The contact's own method opens its read-only details dialog.
            tmpUN.ShowInfoForm(this);
        }

        /// <summary>
        /// 查看消息记录
        /// </summary>
        private void 消息记录ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // ShowHistoryForm runs first and creates frmHistory when needed, so SelectUser always
            // has a window.
            ShowHistoryForm();
            frmHistory.SelectUser((UserNode)lvUsers.SelectedItems[0].Tag);
        }

        /// <summary>
        /// 修改备注姓名
        /// </summary>
        private void 修改备注姓名ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            UserNode tmpUN = (UserNode)(lvUsers.SelectedItems[0].Tag);
            // InputBox returns null on cancel; an empty string clears the remark name, and with
            // remark names on the list then shows the nickname.
            string str = SharedFunction.InputBox("修改备注姓名", "请输入备注姓名:", tmpUN.RemarkName);
            if (str != null)
            {
                tmpUN.RemarkName = str;
                if (this.MainSetting.IsShowRemarkName)
                {
                    if (str != string.Empty)
                    {
                        tmpUN.ItemInListView.Text = str;
                    }
                    else
                    {
                        tmpUN.ItemInListView.Text = tmpUN.UserName;
                    }
                }
            }
        }

        private void StartButton_Click(object sender, EventArgs e)
        {
            打开主面板ToolStripMenuItem.Visible = false;
            toolStripMenuItem1.Visible = false;
            // The menu opens above the start button: its top is the button's screen position moved
            // up by the menu height.
            Point nPoint = this.PointToScreen(StartButton.Location);
            nPoint.Y -= cmsMain.Height;
            cmsMain.Show(nPoint);
        }

        private void 打开主面板ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Shows, restores from minimised and activates the window, then runs the mouse-enter
            // behaviour.
            this.Show();
            if (this.WindowState == FormWindowState.Minimized)
            {
                this.WindowState = FormWindowState.Normal;
            }
            this.Activate();
            WhenMouseEnter();
        }

        private void 个人设置ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Opens at most one own-profile dialog; the dialog nulls InfoForm when it closes.
            // pbUserHead_Click does the same with an IsFormExist check instead.
            if (InfoForm == null)
            {
                UserInfoForm newForm = new UserInfoForm(this);
                newForm.BackColor = this.BackColor;
                newForm.Opacity = this.Opacity;
                newForm.Show();
                InfoForm = newForm;
            }
            else
            {
                InfoForm.Activate();
            }
        }

        private void 在线升级ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The update-server window is created once and reused while it exists, and is restored
            // each time.
            if (!SharedFunction.IsFormExist(newSelectServerForm))
            {
                newSelectServerForm = new SelectUpdateServerForm(this);
                newSelectServerForm.BackColor = this.BackColor;
                newSelectServerForm.Opacity = this.Opacity;
            }
            newSelectServerForm.WindowState = FormWindowState.Normal;
            newSelectServerForm.Show();
        }

        private void 退出ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void 设置ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            
        }

        private void 作者博客ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Opens the page through the shell on Windows and through xdg-open elsewhere.
            if (SharedFunction.IsRunOnWindows())
            {
                Process.Start("http://blog.example/blog");
            }
            else
            {
                Process.Start("xdg-open", "http://blog.example/blog");
            }
        }

        private void 关于ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The about window is created once and reused while it exists.
            if (!SharedFunction.IsFormExist(frmAbout))
            {
                frmAbout = new AboutForm();
                frmAbout.BackColor = this.BackColor;
                frmAbout.Opacity = this.Opacity;
            }
            frmAbout.Show();
            frmAbout.Activate();
        }
        private void NotifyIcon_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            打开主面板ToolStripMenuItem_Click(null, null);
        }

        private void lvUsers_MouseDown(object sender, MouseEventArgs e)
        {
            // A right click deselects the current item before the list menu is shown at the
            // cursor.
            if (e.Button == MouseButtons.Right)
            {

                if (lvUsers.SelectedItems.Count > 0)
                {
                    lvUsers.SelectedItems[0].Selected = false;
                }
                cmsUserList.Show(Control.MousePosition);
            }
        }

        private void lvUsers_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            // Double-click on a selected contact opens the chat form like the send-message menu
            // item.
            if (lvUsers.SelectedItems.Count > 0)
            {
                发送即时消息ToolStripMenuItem_Click(sender, e);
            }
        }

        /// <summary>
        /// 点击头像打开个人设置
        /// </summary>
        private void pbUserHead_Click(object sender, EventArgs e)
        {
            // Unlike the menu handler, this checks IsFormExist, so a disposed dialog is replaced
            // even if InfoForm was not cleared.
            if (!SharedFunction.IsFormExist(InfoForm))
            {
                UserInfoForm newForm = new UserInfoForm(this);
                newForm.BackColor = this.BackColor;
                newForm.Opacity = this.Opacity;
                newForm.Show();
                InfoForm = newForm;
            }
            else
            {
                InfoForm.Activate();
            }
        }

        private void 显示陌生人分组ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The new value is the inverse of the item's current check mark; the mark is set again
            // from settings the next time the menu opens.
            MainSetting.IsShowStrangerGroup = !显示陌生人分组ToolStripMenuItem.Checked;
            ShowGroup("陌生人", MainSetting.IsShowStrangerGroup);
        }

        private void 显示黑名单分组ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            MainSetting.IsShowBlacklistGroup = !显示黑名单分组ToolStripMenuItem.Checked;
            ShowGroup("黑名单", MainSetting.IsShowBlacklistGroup);
        }

        private void 显示在线联系人ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Flips between all friends and online friends only, then reapplies the list.
            MainSetting.IsShowAllOnlineUser = !MainSetting.IsShowAllOnlineUser;
            ShowOnlineUser(MainSetting.IsShowAllOnlineUser);
        }

        /// <summary>
        /// 拖动图片文件到头像
        /// </summary>
        internal void pbUserHead_DragEnter(object sender, DragEventArgs e)
        {
            // Accepts a drop only for exactly one file with one of six image extensions, compared
            // after upper-casing; other file drops get None and non-file data leaves Effect
            // untouched. UserInfoForm reuses this check.
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
            {
                string[] DropFiles = (string[])e.Data.GetData(DataFormats.FileDrop, false);
                if (DropFiles.Length == 1)
                {
                    switch (Path.GetExtension(DropFiles[0]).ToUpper())
                    {
                        case ".JPG":
                        case ".BMP":
                        case ".GIF":
                        case ".ICO":
                        case ".PNG":
                        case ".TIF":
                            e.Effect = DragDropEffects.Copy;
                            return;
                    }
                }
                e.Effect = DragDropEffects.None;
            }
        }

        /// <summary>
        /// 将拖入的图片设为头像
        /// </summary>
        private void pbUserHead_DragDrop(object sender, DragEventArgs e)
        {
            // The dropped image goes through GetFixImage and is applied only when its hash differs
            // from the current image's hash by more than 100: hashes 5200 and 5250 differ by 50,
            // so that image is ignored. Any failure, including a hash that does not parse as an
            // int, is swallowed.
            string DropFileName = ((string[])e.Data.GetData(DataFormats.FileDrop, false))[0];
            try
            {
                FileStream oFS = new FileStream(DropFileName, FileMode.Open);
                Image NewHeadImage = new Bitmap(oFS);
                oFS.Close();
                NewHeadImage = SharedFunction.GetFixImage(NewHeadImage);
                if (NewHeadImage != null
                    && Math.Abs(int.Parse(SharedFunction.GetImageHash(MainSetting.UserImage)) - int.Parse(SharedFunction.GetImageHash(NewHeadImage))) > 100)
                {
                    // Settings, picture box and all online peers get the new image.
                    MainSetting.UserImage = NewHeadImage;
                    pbUserHead.Image = NewHeadImage;
                    BroadcastSelfHeadIcon();
                }
            }
            catch
            {
            }
        }

        private void btnShareScreen_Click(object sender, EventArgs e)
        {
            // The share-screen window is single-instance; an existing one is restored and
            // activated.
            if (!SharedFunction.IsFormExist(frmMangeShareScreen))
            {
                frmMangeShareScreen = new ManageShareScreenForm(this);
                frmMangeShareScreen.BackColor = this.BackColor;
                frmMangeShareScreen.Opacity = this.Opacity;
                frmMangeShareScreen.Show();
            }
            else
            {
                frmMangeShareScreen.WindowState = FormWindowState.Normal;
                frmMangeShareScreen.Activate();
            }
        }

        private void btnChatHistory_Click(object sender, EventArgs e)
        {
            ShowHistoryForm();
        }

        /// <summary>
        /// 手动添加IP
        /// </summary>
        private void btnAddIP_Click(object sender, EventArgs e)
        {
            // The entered text is read from InputResult[0] after the dialog returns.
            string[] InputResult = new string[1];
            InputBoxForm newInputForm = new InputBoxForm("手动添加IP", "适用于处于不同网段的对等网络环境。", "", InputResult);
            newInputForm.BackColor = this.BackColor;
            if (newInputForm.ShowDialog() == DialogResult.Cancel)
            {
                return;
            }
            IPAddress newIP = null;
            if (!IPAddress.TryParse(InputResult[0], out newIP))
            {
                MessageBox.Show("请输入正确的IP地址！", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // A valid address gets the same Online message that is otherwise broadcast, so a peer
            // outside the broadcast range can still start the handshake.
            SendToPeople(SelfIPInfo.UDPType.Online, newIP);
        }
        #endregion /*托盘菜单，快捷菜单事件*/

        #region 文件传输发送接收相关
        /*******接收文件相关代码*******/
        
        /// <summary>
        /// 时刻监听
        /// </summary>
        private void StartTcpListen()
        {
            // Retries with a new random port every 10 ms until one binds, then starts the accept
            // thread; there is no retry limit.
            while (true)
            {
                try
                {
                    TCPListener = new TcpListener(IPAddress.Any, SharedFunction.GetRandomPort());
                    TCPListener.Start();
                    Thread ProcessListenerThread = new Thread(new ThreadStart(ListenTcpThread));
                    ProcessListenerThread.Name = "TCP监听线程.";
                    ProcessListenerThread.IsBackground = true;
                    ProcessListenerThread.Start();
                }
                catch
                {
                    Thread.Sleep(10);
                    continue;
                }
                break;
            }
        }

        /// <summary>
        /// 侦听UDP消息
        /// </summary>
        private void StartUdpListen()
        {
            // The UDP thread is a background thread and can be started again by the heartbeat when
            // listening has stopped.
            Thread oProcessListenerThread = new Thread(new ThreadStart(ListenUdpThread));
            oProcessListenerThread.Name = "UDP监听线程";
            oProcessListenerThread.IsBackground = true;
            oProcessListenerThread.Start();
        }

        /// <summary>
        /// Rebuilds the sender list: for each IPv4 address of this host a client bound to that
        /// address and a random port, retrying every 10 ms with a new port if binding fails; other
        /// address families are skipped.
        /// </summary>
        private void InitUDPSender()
        {
            UDPSender.Clear();
            // An empty host name makes Dns.GetHostAddresses return this machine's own addresses.
            IPAddress[] addresslist = Dns.GetHostAddresses("");
            foreach (IPAddress ip in addresslist)
            {
                while (true)
                {
                    try
                    {
                        if (ip.AddressFamily == AddressFamily.InterNetwork)
                        {
                            UDPSender.Add(new UdpClient(new IPEndPoint(ip, SharedFunction.GetRandomPort())));
                        }
                    }
                    catch (Exception)
                    {
                        Thread.Sleep(10);
                        continue;
                    }
                    break;
                }
            }
        }

        #region 处理TCP相关事件

        /// <summary>
        /// Accepts connections forever and hands each to the thread pool, so a slow transfer does
        /// not block further accepts; accept errors are ignored and the loop goes on.
        /// </summary>
        private void ListenTcpThread()
        {
            while (true)
            {
                try
                {
                    TcpClient ConnTcpServer = TCPListener.AcceptTcpClient();
                    ThreadPool.QueueUserWorkItem(new WaitCallback(HandleNewTcpConnectThread), ConnTcpServer);
                    int minworkthreads = 0;
                    int mincompletionportthreads = 0;
                    ThreadPool.GetMaxThreads(out minworkthreads, out mincompletionportthreads);
                    ThreadPool.GetMinThreads(out minworkthreads, out mincompletionportthreads);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Reads one serialized object from the connection and dispatches on its type. The sender
        /// is matched to an online user by remote IP; for media and screen data the UID inside the
        /// object is used, with the stored IP required to match. Any exception ends the handler
        /// silently.
        /// </summary>
        private void HandleNewTcpConnectThread(object obj)
        {
            try
            {
                TcpClient ConnTcpServer = (TcpClient)obj;
                IPEndPoint IPEPRemote = (IPEndPoint)ConnTcpServer.Client.RemoteEndPoint;
                IPAddress IPOfConn = IPEPRemote.Address;
                int PortOfConn = IPEPRemote.Port;
                NetworkStream oStream0 = ConnTcpServer.GetStream();
                // A null object means nothing usable was read, and handling ends.
                object RestObj = SharedFunction.TcpRevObject(oStream0);
                if (RestObj == null)
                {
                    return;
                }
                // Null for an address that belongs to no online user; branches that need a sender
                // check this.
                UserNode tmpUN = this.GetUserNode(IPOfConn);
                if (RestObj is UserInfoNode)
                {
                    UserInfoNode AddUINRevive = (UserInfoNode)RestObj;
                    // User details complete the discovery handshake in _AddItemToList, which runs
                    // on the UI thread.
                    AddItemToList(AddUINRevive);
                }
                else if (RestObj is ChatForm.VideoData)
                {//视频帧数据
                    ChatForm.VideoData videoData = (ChatForm.VideoData)RestObj;
                    if (htOnlineUsersList.ContainsKey(videoData.UID))
                    {
                        tmpUN = (UserNode)htOnlineUsersList[videoData.UID];
                        // Frames are delivered only when the connection's address equals the
                        // address stored for that UID and a chat form is open.
                        if (IPOfConn.Equals(tmpUN.IP) && SharedFunction.IsFormExist(tmpUN.UserChatForm))
                        {
                            tmpUN.UserChatForm.PushVideo(videoData);
                        }
                    }
                }
                else if (RestObj is ChatForm.AudioData)
                {//音频帧数据
                    ChatForm.AudioData audioData = (ChatForm.AudioData)RestObj;
                    if (htOnlineUsersList.ContainsKey(audioData.UID))
                    {
                        tmpUN = (UserNode)htOnlineUsersList[audioData.UID];
                        if (IPOfConn.Equals(tmpUN.IP) && SharedFunction.IsFormExist(tmpUN.UserChatForm))
                        {
                            tmpUN.UserChatForm.PushAudio(audioData);
                        }
                    }
                }
                else if (RestObj is ShareScreenThread.ScreenNode)
                {
                    ShareScreenThread.ScreenNode sNode = (ShareScreenThread.ScreenNode)RestObj;
                    if (this.htOnlineUsersList.ContainsKey(sNode.SourceUID))
                    {
                        // Screen data is relayed: RebuildGroup fills htGroup with endpoint keys
                        // and endpoint lists, and each key endpoint is sent the node carrying its
                        // own list as remoteEPGroup before the frame is shown locally.
                        Hashtable htGroup = new Hashtable();
                        ShareScreenThread.RebuildGroup(htGroup, sNode.remoteEPGroup, sNode.SendXNode);
                        foreach (IPEndPoint ep in htGroup.Keys)
                        {
                            List<IPEndPoint> eplist = (List<IPEndPoint>)htGroup[ep];
                            sNode.remoteEPGroup = eplist;
                            SharedFunction.TcpSendObject(sNode, ep);
                        }
                        tmpUN = (UserNode)this.htOnlineUsersList[sNode.SourceUID];
                        // The frame is shown only if this user's share window has a handle and is
                        // not disposed.
                        if (tmpUN.UserShareScreenForm != null
                            && tmpUN.UserShareScreenForm.IsHandleCreated
                            && !tmpUN.UserShareScreenForm.IsDisposed)
                        {
                             tmpUN.UserShareScreenForm.PushScreenNode(sNode);
                        }
                    }
                }
                else if (RestObj is MessageNode)
                {
                    MessageNode nMN = (MessageNode)RestObj;
                    // Chat messages from an unknown address are dropped; otherwise the chat form
                    // is opened if needed before the message is pushed.
                    if (tmpUN != null)
                    {
                        if (!SharedFunction.IsFormExist(tmpUN.UserChatForm))
                        {
                            tmpUN.ShowChatForm(this);
                        }
                        tmpUN.UserChatForm.PushMessageNode(nMN);
                    }
                }
                else if (RestObj is string)
                {
                    string COMMAND = (string)RestObj;
                    // Text commands are '|'-separated. HeadIcon|port asks for this user's head
                    // image to be sent to the caller's address at that TCP port.
                    if (COMMAND.StartsWith("HeadIcon|"))
                    {//发送头像到远端主机
                        string[] CommandParts = COMMAND.Split('|');
                        if (CommandParts.Length < 2)
                        {
                            return;
                        }
                        int Port = 0;
                        bool st=int.TryParse(CommandParts[1],out Port);
                        if (st)
                        {
                            SendSelfHeadIcon(new IPEndPoint(IPOfConn, Port));
                        }
                    }
                    else if (COMMAND.StartsWith("HeadIconHash|"))
                    {//发送头像校验值比较
                        string[] CommandParts = COMMAND.Split('|');
                        if (CommandParts.Length < 3)
                        {
                            return;
                        }
                        int Port = 0;
                        bool st = int.TryParse(CommandParts[1], out Port);
                        if(st==false){
                            return ;
                         }
                        try
                        {
                            string remoteHash = CommandParts[2];
                            string selfHash = SharedFunction.GetImageHash(MainSetting.UserImage);
                            if (Math.Abs(int.Parse(remoteHash) - int.Parse(selfHash)) > 100)
                            {
                                SendSelfHeadIcon(new IPEndPoint(IPOfConn, Port));
                            }
                        }
                        catch (Exception)
                        {
                        }
                    }
                    else if (COMMAND.StartsWith("ChatImages|"))
                    {//聊天图片命令
                        // ChatImages|Get|name|name... is answered with ChatImages|name|base64|...
                        // for each picture found locally; any other second part carries incoming
                        // pictures for the chat form. Both need a known sender with an open chat
                        // form.
                        string[] CommandParts = COMMAND.Split('|');
                        if (CommandParts.Length < 2)
                        {
                            return;
                        }
                        if (tmpUN == null)
                        {
                            return;
                        }
                        if (!SharedFunction.IsFormExist(tmpUN.UserChatForm))
                        {
                            return;
                        }

                        switch (CommandParts[1])
                        {
                            case "Get":
                                StringBuilder RestPic = new StringBuilder();
                                RestPic.Append("ChatImages|");
                                // The index starts at 2 to skip the command word and the Get verb.
                                for (int i = 2; i <= CommandParts.Length - 1; i++)
                                {
                                    string picName = CommandParts[i];
                                    string str64 = SharedFunction.OpenChatPicture(picName);
                                    // Pictures for which OpenChatPicture returns an empty string
                                    // are left out of the reply.
                                    if (str64.Length > 0)
                                    {
                                        RestPic.Append(picName);
                                        RestPic.Append("|");
                                        RestPic.Append(str64);
                                        RestPic.Append("|");
                                    }
                                }
                                // The reply goes to the contact's stored endpoint, not back over
                                // this connection.
                                SharedFunction.TcpSendString(tmpUN.MyIPEndPoint, RestPic.ToString());
                                break;
                            default:
                                tmpUN.UserChatForm.PushChatImages(CommandParts);
                                break;
                        }
                    }
                    else
                    {
                        if (tmpUN == null)
                        {
                            return;
                        }
                        // Remaining strings are matched whole; anything that is not one of the
                        // keywords is decoded as a base64 head image.
                        switch (COMMAND)
                        {
                            case "Shake":
                                if (SharedFunction.IsFormExist(tmpUN.UserChatForm))
                                {
                                    tmpUN.UserChatForm.ShakeSelf();
                                    tmpUN.UserChatForm.InsertSystemMessage("对方向您发送了一个窗口振动", ChatForm.InfoIcon.Information);
                                }
                                break;
                            case "Writing":
                                if (SharedFunction.IsFormExist(tmpUN.UserChatForm))
                                {
                                    // Only the time of the last typing notice is recorded here.
                                    tmpUN.UserChatForm.LastRevWriteStatusTime = DateTime.Now;
                                }
                                break;
                            // FileSend is followed on the same stream by a second object: a
                            // FileNode or FolderNode opens the chat form and hands it the stream
                            // for the transfer, and a control string goes to an open chat form.
                            case "FileSend":
                                if (tmpUN == null)
                                {
                                    return;
                                }
                                Object RestObj1 = SharedFunction.TcpRevObject(oStream0);
                                if (RestObj1 == null)
                                {
                                    return;
                                }
                                if (RestObj1 is FileNode)
                                {
                                    tmpUN.ShowChatForm(this);
                                    tmpUN.UserChatForm.PushFileNode((FileNode)RestObj1, oStream0);
                                }
                                else if (RestObj1 is FolderNode)
                                {
                                    tmpUN.ShowChatForm(this);
                                    tmpUN.UserChatForm.PushFolderNode((FolderNode)RestObj1, oStream0);
                                }
                                else if (RestObj1 is string && SharedFunction.IsFormExist(tmpUN.UserChatForm))
                                {
                                    tmpUN.UserChatForm.PushControlString((string)RestObj1, oStream0);
                                }
                                break;
                            case "Update":
                                // The open stream is handed to a SelfUpdateThread, which reads
                                // from it.
                                SelfUpdateThread oSUT = new SelfUpdateThread(oStream0);
                                oSUT.Start();
                                break;
                            default:
                                // A string that decodes to an image becomes the sender's head
                                // image after GetFixImage, and an open details dialog for that
                                // contact is refreshed.
                                Image RevHeadImage = (Image)SharedFunction.FromBase64String(COMMAND);
                                if (RevHeadImage != null)
                                {
                                    tmpUN.UserImage = SharedFunction.GetFixImage(RevHeadImage);
                                    if (tmpUN.InfoForm != null)
                                    {
                                        tmpUN.InfoForm.RefrushUserInfo();
                                    }
                                }
                                break;
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion /*处理TCP相关事件*/

        /// <summary>
        /// Linear search of online users by IP under the list lock; returns the first match or
        /// null, so two users at one address resolve to whichever is found first.
        /// </summary>
        private UserNode GetUserNode(IPAddress remoteIP)
        {
            lock (htOnlineUsersList)
            {
                foreach (UserNode tmpUN in htOnlineUsersList.Values)
                {
                    if (remoteIP.Equals(tmpUN.IP))
                    {
                        return tmpUN;
                    }
                }
            }
            return null;
        }

        #region 处理UDP相关事件

        /// <summary>
        /// Receives datagrams on the fixed port forever and handles each inline on this thread,
        /// pausing 10 ms between them; IsUdpListening is true only while Receive is blocked.
        /// </summary>
        private void ListenUdpThread()
        {
            UDPListener.EnableBroadcast = true;
            UDPListener.MulticastLoopback = true;
            IPHostEntry IPEntry = Dns.GetHostEntry(Dns.GetHostName());
            IPEndPoint iep = new IPEndPoint(IPEntry.AddressList[0], AppUdpPort);
            while (true)
            {
                try
                {
                    IPEndPoint point = new IPEndPoint(IPAddress.Broadcast, 0);
                    IsUdpListening = true;
                    byte[] retVal = UDPListener.Receive(ref point);
                    IsUdpListening = false;
                    // Datagrams from one of this host's own addresses are skipped unless
                    // IsShowSelf is set.
                    if (SharedFunction.IsSelfIP(point.Address))
                    {//自己的正常的UDP
                        if (MainSetting.IsShowSelf == false)
                        {
                            continue;
                        }
                    }
                    Object[] oParam = { retVal, point };
                    HandleNewUdpConnectThread(oParam);
                    Thread.Sleep(10);
                }
                catch (Exception)
                {
                    // After an error the flag stays false until the next Receive call.
                    IsUdpListening = false;
                }
            }
        }

        /// <summary>
        /// Each datagram is either XML for a SelfIPInfo or an XML string command. SelfIPInfo drives
        /// discovery: Online is answered with SureIP and refreshes a known user's heartbeat and
        /// port; SureIP is answered with Respond carrying our TCP port; Respond queues the sender;
        /// Offline removes the user; HeartBeat refreshes it or restarts discovery.
        /// </summary>
        private void HandleNewUdpConnectThread(object obj)
        {
            Object[] oParam = (Object[])obj;
            byte[] retVal = (byte[])oParam[0];
            IPEndPoint point = (IPEndPoint)oParam[1];
            Object rtnObj;
            if (SharedFunction.XmlTryParse(retVal, typeof(SelfIPInfo), true, out rtnObj))
            {
                SelfIPInfo rtnIPInfo = (SelfIPInfo)rtnObj;
                if (rtnIPInfo == null)
                {
                    MessageBox.Show("rtnIPInfo is null.");
                    return;
                }
                // Anything from a UID in the blacklist group is ignored.
                if (this.htFriendList.ContainsKey(rtnIPInfo.UID)
                    && ((UserNode)this.htFriendList[rtnIPInfo.UID]).GroupName == "黑名单")
                {
                    return;
                }
                switch (rtnIPInfo.Type)
                {
                    case SelfIPInfo.UDPType.Online:
                        SendToPeople(SelfIPInfo.UDPType.SureIP, point.Address);
                        lock (htOnlineUsersList)
                        {
                            if (htOnlineUsersList.ContainsKey(rtnIPInfo.UID))
                            {
                                UserNode tmpUN = (UserNode)htOnlineUsersList[rtnIPInfo.UID];
                                tmpUN.LastHeartBeatTime = DateTime.Now;
                                // A peer that restarted on a new random TCP port is updated here.
                                if (tmpUN.TcpPort != rtnIPInfo.TcpPort)
                                {
                                    tmpUN.TcpPort = rtnIPInfo.TcpPort;
                                }
                            }
                        }
                        break;
                    case SelfIPInfo.UDPType.SureIP:
                        // The Respond carries the address the SureIP came from in its IP field,
                        // and our TCP listener port.
                        SelfIPInfo mySelf = new SelfIPInfo();
                        mySelf.UID = MainSetting.UID;
                        mySelf.Type = SelfIPInfo.UDPType.Respond;
                        mySelf.IP = point.Address.ToString();
                        mySelf.TcpPort = ((IPEndPoint)TCPListener.LocalEndpoint).Port;
                        SendToPeople(mySelf, point.Address);
                        // A SureIP goes back when the sender is an offline friend or not yet
                        // online here, so this side also gets a Respond and starts the TCP step.
                        bool needRespo = false;
                        if (htFriendList.ContainsKey(rtnIPInfo.UID)
                            && !((UserNode)htFriendList[rtnIPInfo.UID]).IsUserOnline())
                        {
                            needRespo = true;
                        }
                        if (!htOnlineUsersList.ContainsKey(rtnIPInfo.UID))
                        {
                            needRespo = true;
                        }
                        if (needRespo)
                        {
                            SendToPeople(SelfIPInfo.UDPType.SureIP, point.Address);
                            Thread.Sleep(10);
                        }
                        break;
                    case SelfIPInfo.UDPType.Respond:
                        // The IP field is overwritten with the datagram's source address before
                        // the info is queued.
                        rtnIPInfo.IP = point.Address.ToString();
                        AddItemToWaitSureList(rtnIPInfo);
                        break;
                    case SelfIPInfo.UDPType.Offline:
                        if (htOnlineUsersList.ContainsKey(rtnIPInfo.UID))
                        {
                            UserNode tmpUN=(UserNode)htOnlineUsersList[rtnIPInfo.UID];
                            if (SharedFunction.IsFormExist(tmpUN.UserChatForm))
                            {
                                tmpUN.UserChatForm.InsertSystemMessage(string.Format("{0}({1})下线",
                                            tmpUN.ItemInListView.Text, tmpUN.UID), ChatForm.InfoIcon.Warning);
                            }
                             // The chat form, if open, gets a notice first, then the user is
                             // removed through the UI thread.
                             RemoveItemFromList(tmpUN);
                        }
                        break;
                    case SelfIPInfo.UDPType.HeartBeat:
                        if (htOnlineUsersList.ContainsKey(rtnIPInfo.UID))
                        {
                            UserNode tmpUN = (UserNode)htOnlineUsersList[rtnIPInfo.UID];
                            tmpUN.LastHeartBeatTime = DateTime.Now;
                        }
                        else
                        {
                            // A heartbeat from an unknown UID is answered with a unicast Online,
                            // restarting discovery with that peer.
                            SendToPeople(SelfIPInfo.UDPType.Online, point.Address);
                        }
                        break;
                    default:
                        MessageBox.Show("No match");
                        break;
                }
            }
            else if (SharedFunction.XmlTryParse(retVal, typeof(string), true, out rtnObj))
            {//带屏幕共享的UDP数据
                string COMMAND = (string)rtnObj;
                // String datagrams carry ShareScreen, Video and Audio commands of the form
                // name|verb; they are acted on only when the source address belongs to an online
                // user.
                if (COMMAND.StartsWith("ShareScreen|"))
                {
                    string[] CommandParts = COMMAND.Split('|');
                    if (CommandParts.Length < 2)
                    {
                        return;
                    }
                    UserNode tmpUN = GetUserNode(point.Address);
                    if (tmpUN == null)
                    {
                        return;
                    }
                    switch (CommandParts[1])
                    {
                        // Ask is answered with Yes only when the setting allows it: JustFriend
                        // requires the asker in htFriendList, AllUser allows anyone, other modes
                        // send no reply.
                        case "Ask":
                            bool IsAllow = false;
                            switch (this.MainSetting.ShareScreenSetting)
                            {
                                case FileSendSetting.ShareScreenMode.JustFriend:
                                    if (this.htFriendList.ContainsKey(tmpUN.UID))
                                    {
                                        IsAllow = true;
                                    }
                                    break;
                                case FileSendSetting.ShareScreenMode.AllUser:
                                    IsAllow = true;
                                    break;
                            }
                            if (IsAllow)
                            {
                                UdpSendData(SharedFunction.XmlToByte("ShareScreen|Yes")
                                            , tmpUN.IP);
                            }
                            break;
                        case "Yes":
                            // A Yes is passed on only while the share-management window exists.
                            if (SharedFunction.IsFormExist(this.frmMangeShareScreen))
                            {
                                frmMangeShareScreen.PushNode(tmpUN);
                            }
                            break;
                        case "Connect":
                            // Connect and DisConnect add or remove the sender as a receiver of
                            // this user's screen.
                            ShareScreenThread.AddUser(tmpUN);
                            break;
                        case "DisConnect":
                            ShareScreenThread.RemoveUser(tmpUN);
                            break;
                    }
                }
                else if (COMMAND.StartsWith("Video|"))
                {
                    string[] CommandParts = COMMAND.Split('|');
                    if (CommandParts.Length < 2)
                    {
                        return;
                    }
                    UserNode tmpUN = GetUserNode(point.Address);
                    if (tmpUN == null)
                    {
                        return;
                    }
                    switch (CommandParts[1])
                    {
                        // Connect opens the chat form if needed before starting; DisConnect acts
                        // only on an existing chat form. Audio below follows the same rule.
                        case "Connect":
                            tmpUN.ShowChatForm(this);
                            tmpUN.UserChatForm.PushVideo(true);
                            break;
                        case "DisConnect":
                            if (SharedFunction.IsFormExist(tmpUN.UserChatForm))
                            {
                                tmpUN.UserChatForm.PushVideo(false);
                            }
                            break;
                    }
                }
                else if (COMMAND.StartsWith("Audio|"))
                {
                    string[] CommandParts = COMMAND.Split('|');
                    if (CommandParts.Length < 2)
                    {
                        return;
                    }
                    UserNode tmpUN = GetUserNode(point.Address);
                    if (tmpUN == null)
                    {
                        return;
                    }
                    switch (CommandParts[1])
                    {
                        case "Connect":
                            tmpUN.ShowChatForm(this);
                            tmpUN.UserChatForm.PushAudio(true);
                            break;
                        case "DisConnect":
                            if (SharedFunction.IsFormExist(tmpUN.UserChatForm))
                            {
                                tmpUN.UserChatForm.PushAudio(false);
                            }
                            break;
                    }
                }
            }
        }
        #endregion/*处理UDP相关事件*/

        #region 心跳线程
        /// <summary>
        /// 心跳线程
        /// </summary>
        private void HeartBeatThread()
        {
            // Broadcasts Online every 5 seconds. At most every 10 seconds, starting from t=0 at
            // t=10, 20, 30, it also unicasts HeartBeat to each online user and collects those
            // silent for 20 seconds or more, removes them, restarts UDP listening if it stopped
            // and broadcasts Online again.
            DateTime lastSendTime = DateTime.Now;
            List<UserNode> tmpDelList = new List<UserNode>();
            while (true)
            {
                SendToBroadcast(SelfIPInfo.UDPType.Online);
                Thread.Sleep(5000);
                TimeSpan ts = DateTime.Now - lastSendTime;
                if (ts.TotalSeconds < 10)
                {
                    continue;
                }
                lock (htOnlineUsersList)
                {
                    foreach (UserNode tmpUN in htOnlineUsersList.Values)
                    {
                        SendToPeople(SelfIPInfo.UDPType.HeartBeat, tmpUN.IP);
                        if ((DateTime.Now - tmpUN.LastHeartBeatTime).TotalSeconds >= 20)
                        {
                            tmpDelList.Add(tmpUN);
                        }
                    }
                }
                // Removal happens after the lock is released: RemoveItemFromList blocks on Invoke
                // until the UI thread runs _RemoveItemFromList, which takes the same lock.
                foreach (UserNode tmpUN in tmpDelList)
                {
                    if(SharedFunction.IsFormExist(tmpUN.UserChatForm)){
                        tmpUN.UserChatForm.InsertSystemMessage(string.Format("{0}({1})超时下线",
                                            tmpUN.ItemInListView.Text, tmpUN.UID), ChatForm.InfoIcon.Warning);
                    }
                    RemoveItemFromList(tmpUN);
                }
                if (tmpDelList.Count > 0)
                {
                    if (!IsUdpListening)
                    {
                        StartUdpListen();
                    }
                    SendToBroadcast(SelfIPInfo.UDPType.Online);
                }
                tmpDelList.Clear();
                // Resetting the time here makes the next check wait another 10 seconds.
                lastSendTime = DateTime.Now;
            }
        }
        #endregion 心跳线程


        /// <summary>
        /// 初始化界面布局
        /// </summary>
        private void SetLayout()
        {
            // Lays out the controls for the side width and title height.
            SharedFunction.SetLayout(this, sideWidth, MyForm.topicHeight);
        }

        #region 数据发送相关事件
        /*****数据发送相关事件******/

        /// <summary>
        /// 广播数据
        /// </summary>
        private void SendToBroadcast(SelfIPInfo.UDPType msgType)
        {
            // Broadcasts go to the limited broadcast address on the fixed port through every
            // sender.
            SendToPeople(msgType, IPAddress.Broadcast);
        }

        /// <summary>
        /// Builds a SelfIPInfo with our UID, the type and our TCP listener port; it needs
        /// TCPListener to be started.
        /// </summary>
        private void SendToPeople(SelfIPInfo.UDPType msgType, IPAddress toSendIPAddress)
        {
            SelfIPInfo mySelf = new SelfIPInfo();
            mySelf.UID = MainSetting.UID;
            mySelf.Type = msgType;
            mySelf.TcpPort = ((IPEndPoint)TCPListener.LocalEndpoint).Port;
            UdpSendData(mySelf.ToByte(), toSendIPAddress);
        }
        private void SendToPeople(SelfIPInfo selfInfo, IPAddress toSendIPAddress)
        {
            UdpSendData(selfInfo.ToByte(), toSendIPAddress);
        }

        /// <summary>
        /// A null address is ignored. The sender list is refreshed, then the datagram goes out
        /// through each sender; one that throws is removed without advancing the index. Example:
        /// with three senders where the second fails, it is removed, count drops to 2, and the
        /// third, now at index 1, is tried next.
        /// </summary>
        internal void UdpSendData(byte[] toSendByte, IPAddress toSendIPAddress)
        {
            if (toSendIPAddress == null)
            {
                return;
            }
            IPEndPoint remoteEP = new IPEndPoint(toSendIPAddress, AppUdpPort);
            RefrushNetwork();
            lock (UDPSender)
            {
                int i = 0;
                int count = UDPSender.Count;
                while (i <= count - 1)
                {
                    try
                    {
                        if (UDPSender[i] != null)
                        {
                            UDPSender[i].Send(toSendByte, toSendByte.Length, remoteEP);
                        }
                        i++;
                    }
                    catch (Exception)
                    {
                        if (UDPSender.Count > i)
                        {
                            UDPSender.RemoveAt(i);
                        }
                        count--;
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds the senders when the number of local IPv4 addresses differs from the sender
        /// count, or when the host has exactly one address and the first sender is not bound to it;
        /// an empty sender list makes that check throw, which also forces a rebuild. It runs before
        /// every UDP send.
        /// </summary>
        private void RefrushNetwork()
        {
            lock (UDPSender)
            {
                var addresslist = Dns.GetHostAddresses("");
                bool needRefrush=false;
                try{
                    needRefrush = addresslist.Length == 1 && (!((IPEndPoint)UDPSender[0].Client.LocalEndPoint).Address.Equals(addresslist[0]));
                }
                catch{
                    needRefrush= true;
                }

                int count = 0;
                foreach (IPAddress ip in addresslist)
                {
                    if (ip.AddressFamily == AddressFamily.InterNetwork)
                    {
                        count++;
                    }
                }
                if (UDPSender.Count != count || needRefrush)
                {
                    InitUDPSender();
                }
            }
        }

        /// <summary>
        /// Sends our UID, nickname and signature over TCP on a background thread; the object
        /// overload only unpacks the endpoint.
        /// </summary>
        private void SendSelfInfo(IPEndPoint remoteEP)
        {
            Thread nThrd = new Thread(new ParameterizedThreadStart(this.SendSelfInfoThread));
            nThrd.IsBackground = true;
            nThrd.Name = "SendSelfInfoThread";
            nThrd.Start(remoteEP);
        }
        private void SendSelfInfoThread(Object obj)
        {
            IPEndPoint remoteEP = (IPEndPoint)obj;
            SendSelfInfoThread(remoteEP);
        }
        private void SendSelfInfoThread(IPEndPoint remoteEP)
        {
            // A new UserInfoNode carries this machine's OS and version fields, as in UserInfoForm;
            // UID, name and signature come from settings.
            UserInfoNode myUI = new UserInfoNode();
            myUI.UID = MainSetting.UID;
            myUI.UserName = MainSetting.Name;
            myUI.PersonalNote = MainSetting.PersonalNote;
            SharedFunction.TcpSendObject(myUI, remoteEP);
        }

        /// <summary>
        /// Runs on a background thread so the calling dialog does not wait for the TCP sends.
        /// </summary>
        internal void BroadcastSelfInfo()
        {
            Thread nThrd = new Thread(new ThreadStart(this.BroadcastSelfInfoThread));
            nThrd.IsBackground = true;
            nThrd.Name = "BroadcastSelfInfoThread";
            nThrd.Start();
        }
        /// <summary>
        /// The online list is copied under the lock and sent to outside it, so slow TCP sends do
        /// not hold the lock; failures for single users are skipped.
        /// </summary>
        private void BroadcastSelfInfoThread()
        {
            ArrayList onlineUsers;
            lock (htOnlineUsersList)
            {
                onlineUsers = new ArrayList(htOnlineUsersList.Values);
            }
            foreach (UserNode tmpUN in onlineUsers)
            {
                try
                {
                    IPEndPoint remoteEP = new IPEndPoint(tmpUN.IP, tmpUN.TcpPort);
                    SendSelfInfoThread(remoteEP);
                }
                catch (Exception)
                {
                }
            }
        }

        private void SendSelfHeadIcon(IPEndPoint remoteEP)
        {
            Thread nThrd = new Thread(new ParameterizedThreadStart(SendSelfHeadIconThread));
            nThrd.IsBackground = true;
            nThrd.Name = "SendSelfHeadIconThread";
            nThrd.Start(remoteEP);
        }

        private void SendSelfHeadIconThread(Object obj)
        {
            IPEndPoint remoteEP = (IPEndPoint)obj;
            SendSelfHeadIconThread(remoteEP);
        }
        /// <summary>
        /// Encodes a bitmap copy of the current head image as base64 and sends it with
        /// TcpSendObject and 1000 as its last argument, while holding a lock on that image object;
        /// errors are ignored.
        /// </summary>
        private void SendSelfHeadIconThread(IPEndPoint remoteEP)
        {
            try
            {
                lock (MainSetting.UserImage)
                {
                    SharedFunction.TcpSendObject(SharedFunction.ToBase64String(new Bitmap(MainSetting.UserImage)), remoteEP, 1000);
                }
            }
            catch (Exception)
            {
            }
        }

        internal void BroadcastSelfHeadIcon()
        {
            Thread nThrd = new Thread(new ThreadStart(BroadcastSelfHeadIconThread));
            nThrd.IsBackground = true;
            nThrd.Name = "BroadcastSelfHeadIconThread";
            nThrd.Start();
        }
        /// <summary>
        /// Same pattern as BroadcastSelfInfoThread: copy under the lock, then send the head image
        /// to each user one after another.
        /// </summary>
        private void BroadcastSelfHeadIconThread()
        {
            ArrayList onlineUsers;
            lock (htOnlineUsersList)
            {
                onlineUsers = new ArrayList(htOnlineUsersList.Values);
            }
            foreach (UserNode tmpUN in onlineUsers)
            {
                try
                {
                    IPEndPoint remoteEP = new IPEndPoint(tmpUN.IP, tmpUN.TcpPort);
                    SendSelfHeadIconThread(remoteEP);
                }
                catch (Exception)
                {
                }
            }
        }

        #endregion

        #endregion

        /*********历史记录相关******/
        public void ShowHistoryForm()
        {
            // Single history window, created on first use and activated afterwards.
            if (!SharedFunction.IsFormExist(frmHistory))
            {
                frmHistory = new HistoryForm(this);
                frmHistory.BackColor = this.BackColor;
                frmHistory.Opacity = this.Opacity;
                frmHistory.Show();
            }
            else
            {
                frmHistory.Activate();
            }
        }

        /*****************联系人分组相关*****************/
        /// <summary>
        /// 显示指定分组(供内部调用)
        /// </summary>
        private void ShowGroup(string GroupName, bool IsShow)
        {
            // Scans both online users and friends, so a user in both tables is visited twice; the
            // Contains check keeps it from being added twice. Showing adds missing items with
            // their group, hiding removes them.
            ICollection[] allCollection = { htOnlineUsersList.Values, htFriendList.Values };

            foreach (ICollection nNewCollection in allCollection)
            {
                foreach (UserNode tmpUN in nNewCollection)
                {
                    if (tmpUN.GroupName == GroupName)
                    {
                        if (IsShow)
                        {
                            if (!lvUsers.Items.Contains(tmpUN.ItemInListView))
                            {
                                lvUsers.Items.Add(tmpUN.ItemInListView);
                                tmpUN.ItemInListView.Group = lvUsers.Groups[tmpUN.GroupName];
                            }
                        }
                        else
                        {
                            lvUsers.Items.Remove(tmpUN.ItemInListView);
                        }
                    }
                }
            }
        }

        #region 与主界面中联系人列表相关内容
        //显示上线的用户
        public void ShowOnlineUser(bool IsShowAllOnlineUser)
        {
            // Runs _ShowOnlineUser on the UI thread; does nothing before the window handle exists
            // or after disposal.
            if (this.IsHandleCreated && !this.IsDisposed) 
            {
                ShowOnlineUserDelegate nDelegate = new ShowOnlineUserDelegate(_ShowOnlineUser);
                this.Invoke(nDelegate, IsShowAllOnlineUser);
            }
        }
        private void _ShowOnlineUser(bool IsShowAllOnlineUser)
        {
            // Only friends are considered: all are shown in all-contacts mode, otherwise online
            // friends are added and offline ones removed. RefrushGroup runs only for newly added
            // items.
            foreach (UserNode tmpUN in htFriendList.Values)
            {//只显示在线的用户
                if (IsShowAllOnlineUser)
                {
                    if (!lvUsers.Items.Contains(tmpUN.ItemInListView))
                    {
                        lvUsers.Items.Add(tmpUN.ItemInListView);
                        tmpUN.RefrushGroup();
                    }
                }
                else
                {
                    if (tmpUN.IsUserOnline())
                    {
                        if (!lvUsers.Items.Contains(tmpUN.ItemInListView))
                        {
                            lvUsers.Items.Add(tmpUN.ItemInListView);
                            tmpUN.RefrushGroup();
                        }
                    }
                    else
                    {
                        if (lvUsers.Items.Contains(tmpUN.ItemInListView))
                        {
                            lvUsers.Items.Remove(tmpUN.ItemInListView);
                        }
                    }
                }
            }
        }

        #region 添加，移除列表中的项
        /// <summary>
        /// 添加已经发现了的好友
        /// </summary>
        /// <param name="remoteUserInfo">添加的远程用户</param>
        public void AddItemToList(UserInfoNode remoteUserInfo)
        {
            // Invoke blocks the calling TCP thread until the UI thread has handled the details.
            AddItemToListDelegate nDelegate = new AddItemToListDelegate(_AddItemToList);
            object[] Param = { remoteUserInfo };
            this.Invoke(nDelegate, Param);
        }
        /// <summary>
        /// Completes discovery for a UID. With a waiting Respond, the entry is consumed and the
        /// user is either created as a new stranger with its own list item, or an existing friend
        /// or online node gets the new address, port and versions. Without one, only an
        /// already-online user's name, signature and versions are updated, which is how later
        /// profile broadcasts arrive.
        /// </summary>
        private void _AddItemToList(UserInfoNode remoteUserInfo)
        {
            string UID = remoteUserInfo.UID;
            lock (htOnlineUsersList)
            {
                if (htWaitSureInfoList.ContainsKey(UID))
                {
                    SelfIPInfo WaitSureInfo = (SelfIPInfo)htWaitSureInfoList[UID];
                    htWaitSureInfoList.Remove(UID);

                    UserNode newUN = null;
                    bool IsOnlineTag = false;
                    // Records whether this call brings the user online, for the chat-form notice
                    // below.
                    if (!htOnlineUsersList.ContainsKey(UID))
                    {
                        IsOnlineTag = true;
                    }
                    if (!htOnlineUsersList.ContainsKey(UID) && !htFriendList.ContainsKey(UID))
                    {//发现群组中原来没有该好友,则新增加项
                        // The item's key is the UID and its image index is 1; two sub-items hold
                        // the signature and a blank column.
                        ListViewItem newLvi = lvUsers.Items.Add(UID, remoteUserInfo.UserName, 1);
                        newLvi.SubItems.Add(remoteUserInfo.PersonalNote, Color.DarkGray, Color.Transparent, this.Font);
                        newLvi.SubItems.Add(" ");
                        newUN = new UserNode(this);
                        newUN.UID = remoteUserInfo.UID;
                        newUN.UserName = remoteUserInfo.UserName;
                        newUN.PersonalNote = remoteUserInfo.PersonalNote;
                        newUN.RemarkName = "";//新加的不设置备注名称
                        newUN.GroupName = "陌生人";//新加的一定是没有添加好友时
                        newUN.IP = IPAddress.Parse(WaitSureInfo.IP);
                        newUN.TcpPort = WaitSureInfo.TcpPort;
                        newUN.OSVersion = remoteUserInfo.OSVersion;
                        newUN.OSVersionString = remoteUserInfo.OSVersionString;
                        newUN.SoftVersion = new Version(remoteUserInfo.SoftVersion);
                        newUN.LastHeartBeatTime = DateTime.Now;
                        newUN.IsVMRun = remoteUserInfo.IsVMRun;
                        newUN.ItemInListView = newLvi;
                        newLvi.Tag = newUN;
                        newLvi.Group = this.lvUsers.Groups[newUN.GroupName];
                        // A failing Add removes the list item just created.
                        try
                        {
                            htOnlineUsersList.Add(newUN.UID, newUN);

                        }
                        catch
                        {
                            lvUsers.Items.Remove(newLvi);
                        }
                    }
                    else
                    {
                        // The friend node takes precedence over the online node when both exist.
                        newUN = (UserNode)(htFriendList[UID] ?? htOnlineUsersList[UID]);
                        if (newUN != null)
                        {
                            newUN.UserName = remoteUserInfo.UserName;
                            newUN.PersonalNote = remoteUserInfo.PersonalNote;
                            newUN.IP = IPAddress.Parse(WaitSureInfo.IP);
                            newUN.TcpPort = WaitSureInfo.TcpPort;
                            newUN.OSVersion = remoteUserInfo.OSVersion;
                            newUN.OSVersionString = remoteUserInfo.OSVersionString;
                            newUN.SoftVersion = new Version(remoteUserInfo.SoftVersion);
                            newUN.LastHeartBeatTime = DateTime.Now;
                            newUN.IsVMRun = remoteUserInfo.IsVMRun;
                            if (!htOnlineUsersList.ContainsKey(newUN.UID))
                            {
                                htOnlineUsersList.Add(newUN.UID, newUN);
                                #region 如果联系人图片丢失，重新获取联系人头像
                                // When the node first goes online, an item still on image 0 is
                                // switched to image 1; otherwise a HeadIconHash command with our
                                // port and the stored image's hash asks the peer to resend its
                                // image if it differs.
                                if (newUN.ItemInListView.ImageIndex == 0)
                                {
                                    newUN.ItemInListView.ImageIndex = 1;
                                }
                                else
                                {
                                    SharedFunction.TcpThreadSendObj(string.Format("HeadIconHash|{0}|{1}", ((IPEndPoint)TCPListener.LocalEndpoint).Port.ToString(),
                                            SharedFunction.GetImageHash(newUN.UserImage)), new IPEndPoint(newUN.IP, newUN.TcpPort));
                                }
                                #endregion /*如果联系人图片丢失，重新获取联系人头像*/
                            }
                            // Assigns UserImage to itself so its setter runs again with the
                            // current image.
                            newUN.UserImage = newUN.UserImage;
                            if (newUN.InfoForm != null)
                            {
                                newUN.InfoForm.RefrushUserInfo();
                            }
                            // Reapplies the visibility mode, since a friend that just came online
                            // may now need to be listed.
                            ShowOnlineUser(MainSetting.IsShowAllOnlineUser);
                        }
                    }
                    if (newUN != null)
                    {
                        if (newUN.IsUserOnline())
                        {
                            // The online notice appears only on the call that brought the user
                            // online and only in an open chat form.
                            if (IsOnlineTag && SharedFunction.IsFormExist(newUN.UserChatForm))
                            {
                                newUN.UserChatForm.InsertSystemMessage(string.Format("{0}({1})上线",
                                            newUN.ItemInListView.Text, newUN.UID), ChatForm.InfoIcon.Information);
                            }
                            // With no head image at all, a HeadIcon request asks the peer to push
                            // its image to our TCP port.
                            if (newUN.UserImage == null)
                            {
                                SharedFunction.TcpSendString(new IPEndPoint(newUN.IP, newUN.TcpPort),
                                                string.Format("HeadIcon|{0}", ((IPEndPoint)TCPListener.LocalEndpoint).Port.ToString()));
                            }
                        }
                        newUN.RefrushShow();
                    }
                }
                else
                {
                    // Without a waiting Respond, details for a user who is not online are dropped.
                    UserNode tmpUN = (UserNode)htOnlineUsersList[UID];
                    if (tmpUN == null)
                    {//防止在线列表中没有该项
                        return;
                    }
                    tmpUN.UserName = remoteUserInfo.UserName;
                    tmpUN.PersonalNote = remoteUserInfo.PersonalNote;
                    tmpUN.RefrushShow();
                    tmpUN.OSVersion = remoteUserInfo.OSVersion;
                    tmpUN.OSVersionString = remoteUserInfo.OSVersionString;
                    tmpUN.SoftVersion = new Version(remoteUserInfo.SoftVersion);
                    if (tmpUN.InfoForm != null)
                    {
                        tmpUN.InfoForm.RefrushUserInfo();
                    }
                }
            }
        }

        /// <summary>
        /// Adds a saved friend's item at start-up; an unknown group name falls back to the first
        /// designer group, and the visibility mode is applied at the end.
        /// </summary>
        public void AddItemToList(UserNode tmpUN)
        {
            string UID = tmpUN.UID;
            ListViewItem oItem = lvUsers.Items.Add(UID, tmpUN.UserName);
            // Without a stored image the item uses image index 0; otherwise its UID is the key
            // into the image lists.
            if (tmpUN.UserImage == null)
            {
                oItem.ImageIndex = 0;
            }
            else
            {
                oItem.ImageKey = tmpUN.UID;
            }
            oItem.SubItems.Add(tmpUN.PersonalNote, Color.DarkGray, Color.Transparent, this.Font);
            oItem.SubItems.Add(" ", Color.DarkGray, Color.Transparent, this.Font);
            ListViewGroup oGroup = lvUsers.Groups[tmpUN.GroupName];
            if (oGroup == null)
            {
                tmpUN.GroupName = "我的好友";
                oGroup = lvUsers.Groups["我的好友"];
            }
            oItem.Group = oGroup;
            oItem.Tag = tmpUN;
            tmpUN.ItemInListView = oItem;
            tmpUN.RefrushShow();
            this.ShowOnlineUser(this.MainSetting.IsShowAllOnlineUser);
        }

        /// <summary>
        /// 远程好友断线时执行
        /// </summary>
        /// <param name="tmpUN">移除那个项</param>
        public void RemoveItemFromList(UserNode tmpUN)
        {
            // Any exception from Invoke is ignored, so callers on worker threads do not fail here.
            try
            {
                RemoveItemFromListDelegate nDelegate = new RemoveItemFromListDelegate(_RemoveItemFromList);
                object[] Param = { tmpUN };
                this.Invoke(nDelegate, Param);

            }
            catch (Exception )
            {
            }
        }
        /// <summary>
        /// Marks the user offline: removes it from the online table, clears address and port, swaps
        /// its image-list entry for the black image, drops the list item of a stranger, refreshes
        /// an open details dialog, removes it from screen sharing and reapplies the visibility
        /// mode.
        /// </summary>
        private void _RemoveItemFromList(UserNode tmpUN)
        {
            lock (htOnlineUsersList)
            {
                htOnlineUsersList.Remove(tmpUN.UID);
            }
            tmpUN.IP = null;
            tmpUN.TcpPort = 0;
            this.AddImageToList(tmpUN.UID, tmpUN.UserBlackImage);
            try
            {
                if (tmpUN.GroupName == "陌生人")
                {
                    RemoveListViewItem(tmpUN.ItemInListView);
                    tmpUN.ItemInListView = null;
                }
            }
            catch (Exception )
            {
            }
            if (tmpUN.InfoForm != null)
            {
                tmpUN.InfoForm.RefrushUserInfo();
            }
            // The user is also dropped as a receiver of this user's shared screen.
            Threads.ShareScreenThread.RemoveUser(tmpUN);
            ShowOnlineUser(this.MainSetting.IsShowAllOnlineUser);
        }

        /// <summary>
        /// 将未验证完的详细信息添加到列表
        /// </summary>
        private void AddItemToWaitSureList(SelfIPInfo remoteInfo)
        {
            // Only the first Respond for a UID queues it and sends our details; repeats are
            // ignored until _AddItemToList removes the entry.
            bool needSend = false;
            if (!htWaitSureInfoList.ContainsKey(remoteInfo.UID))
            {
                htWaitSureInfoList.Add(remoteInfo.UID, remoteInfo);
                needSend = true;
            }
            IPEndPoint remoteEP = new IPEndPoint(IPAddress.Parse(remoteInfo.IP), remoteInfo.TcpPort);
            if (needSend)
            {
                this.SendSelfInfo(remoteEP);
            }
        }
        #endregion /*添加，移除列表中的项*/

        #region 操作ImageList相关
        #region 添加图片到ImageList

        /// <summary>
        /// Replaces any entry with the same key in both image lists, so the key always maps to the
        /// latest image; errors are ignored.
        /// </summary>
        private void _AddImageToList(string key, Image srcImage)
        {
            try{
                if (ilLargeUserIcon.Images.ContainsKey(key))
                {
                    ilLargeUserIcon.Images.RemoveByKey(key);
                }
                if (ilSmallUserIcon.Images.ContainsKey(key))
                {
                    ilSmallUserIcon.Images.RemoveByKey(key);
                }
                ilLargeUserIcon.Images.Add(key, srcImage);
                ilSmallUserIcon.Images.Add(key, srcImage);
            }catch(Exception){

            }
        }
        /// <summary>
        /// 添加图片到ImageList
        /// </summary>
        /// <param name="key">图片key</param>
        /// <param name="srcImage">原始图片</param>
        public void AddImageToList(string key, Image srcImage)
        {
            try
            {
                AddImageToListDelegate nDelegate = new AddImageToListDelegate(_AddImageToList);
                object[] Param = { key, srcImage };
                this.Invoke(nDelegate, Param);
            }
            catch (Exception)
            {
            }
        }
        
        #endregion /*添加图片到ImageList*/
        /// <summary>
        /// Sets an item's image key on the UI thread, blocking the caller until done.
        /// </summary>
        public void ChangeListViewItemImageKey(ListViewItem newLvi, string ImageKey)
        {
            ChangeListViewItemImageKeyDelegate nDelegate = new ChangeListViewItemImageKeyDelegate(_ChangeListViewItemImageKey);
            object[] Param = { newLvi, ImageKey };
            this.Invoke(nDelegate, Param);
        }
        private void _ChangeListViewItemImageKey(ListViewItem newLvi, string ImageKey)
        {
            newLvi.ImageKey = ImageKey;
        }

        /// <summary>
        /// Removes a list item on the UI thread, blocking the caller until done.
        /// </summary>
        public void RemoveListViewItem(ListViewItem newLvi)
        {
            RemoveListViewItemDelegate nDelegate = new RemoveListViewItemDelegate(_RemoveListViewItem);
            object[] Param = { newLvi };
            this.Invoke(nDelegate, Param);
        }
        private void _RemoveListViewItem(ListViewItem newLvi)
        {
            newLvi.Remove();

        }
        #endregion /*操作ImageList相关*/
        #endregion


        #region 读写聊天UserInfo信息

        #region 存储 与 加载 UserInfo

        /// <summary>
        /// 读取保存的好友列表信息
        /// </summary>
        private void ReadFriendInfo()
        {
            // Reads the XML friend list, attaches each node to this form, loads its saved head
            // image file if present, and adds each new UID to htFriendList and the list view; a
            // duplicate UID keeps the first. A missing file or failed parse leaves the list empty.
            if (File.Exists(FileSendSetting.FriendListFileName))
            {
                FileStream oFS = new FileStream(FileSendSetting.FriendListFileName, FileMode.Open);
                StreamReader oSR = new StreamReader(oFS, Encoding.Default);
                string list = oSR.ReadToEnd();
                oSR.Close();
                Object rtnObj;
                if (SharedFunction.XmlTryParse(list, typeof(List<UserNode>), false, out rtnObj)
                    && ((List<UserNode>)rtnObj) != null)
                {
                    List<UserNode> htListAfterInit = (List<UserNode>)rtnObj;
                    for (int i = 0; i <= htListAfterInit.Count - 1; i++)
                    {
                        UserNode tmpUN = htListAfterInit[i];
                        tmpUN.faForm = this;
                        #region 读入头像
                        string ImageFileName = tmpUN.UserImageFileName;
                        if (File.Exists(ImageFileName))
                        {
                            FileStream oFS_1 = new FileStream(ImageFileName, FileMode.Open);
                            Image TmpImg = SharedFunction.GetFixImage(new Bitmap(oFS_1));
                            oFS_1.Close();
                            if (TmpImg != null)
                            {
                                tmpUN.UserImage = TmpImg;
                            }
                        }
                        #endregion /*读入头像*/
                        if (htFriendList.ContainsKey(tmpUN.UID) == false)
                        {
                            htFriendList.Add(tmpUN.UID, tmpUN);
                            AddItemToList(tmpUN);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// 保存用户列表信息
        /// </summary>
        /// <returns>返回是否成功</returns>
        private bool SaveFriendInfo()
        {
            try
            {
                if (!Directory.Exists(FileSendSetting.SettingFolderPath))
                {
                    Directory.CreateDirectory(FileSendSetting.SettingFolderPath);
                }
                if (!Directory.Exists(FileSendSetting.FriendIconFolderPath))
                {
                    Directory.CreateDirectory(FileSendSetting.FriendIconFolderPath);
                }
                // OpenOrCreate followed by SetLength(0) drops any earlier content before the new
                // list is written.
                FileStream oFS = new FileStream(FileSendSetting.FriendListFileName, FileMode.OpenOrCreate);
                oFS.SetLength(0);
                TextWriter oTW = new StreamWriter(oFS, System.Text.Encoding.Default);
                List<UserNode> htListForSave = new List<UserNode>();
                // Each friend's head image is saved as PNG to its UserImageFileName; failures for
                // single images are ignored.
                foreach (UserNode tmpUN in htFriendList.Values)
                {
                    htListForSave.Add(tmpUN);
                    //保存头像
                    if (tmpUN.UserImage != null)
                    {
                        try
                        {
                            string ImageFileName = tmpUN.UserImageFileName;
                            tmpUN.UserImage.Save(ImageFileName, System.Drawing.Imaging.ImageFormat.Png);
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
                XmlSerializer oXS = new XmlSerializer(typeof(List<UserNode>));
                // The whole friend table is written as one XML list, the format ReadFriendInfo
                // parses.
                oXS.Serialize(oTW, htListForSave);
                oTW.Close();
                // Any failure returns false, which FormClosing reports.
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        #endregion /*保存 与 加载 UserInfo*/

        #endregion/*读写聊天UserInfo信息*/

        #region 写消息历史记录
        private bool _UserListContainsKey(string Key)
        {
            return lvUsers.Items.ContainsKey(Key);
        }
        /// <summary>
        /// Checks the list by key, which is the UID, on the UI thread, and returns the result to
        /// the calling thread.
        /// </summary>
        public bool UserListContainsKey(string Key)
        {
            UserListContainsKeyDelegate nDelegate = new UserListContainsKeyDelegate(_UserListContainsKey);
            object[] Param = { Key };
            return (bool)this.Invoke(nDelegate, Param);
        }
        /// <summary>
        /// Stores the message with the current time in ticks, its font name and size and its ARGB
        /// colour.
        /// </summary>
        public bool WriteToHistory(UserNode tmpUN, MessageNode newMN, bool IsRemote)
        {
            return WriteToHistory(tmpUN.UID, tmpUN.UserName, DateTime.Now.Ticks, newMN.msgContent,
                    newMN.msgFont.Name,newMN.msgFont.Size , newMN.msgColor.ToArgb(), IsRemote);
        }
        /// <summary>
        /// Waits until the connection is open, then under a lock on the connection adds the user
        /// row if missing and inserts the message unless a row with the same UID, direction and
        /// time string already exists, returning false for that duplicate. OLE DB parameters are
        /// positional, so their order must match the ? placeholders and the table's column order.
        /// </summary>
        public bool WriteToHistory(string UID, string UserName, long newDateTime,
                string Content,  string foneName,float fontSize , int color, bool IsRemote)
        {
            while (cnnChatHistory.State != ConnectionState.Open)
            {
                Thread.Sleep(100);
            }
            string strSQL;
            int nodeCount;
            lock(this.cnnChatHistory)
            {
                strSQL = "SELECT COUNT(*) FROM Users WHERE UID=?";
                cmdChatHistory.CommandText = strSQL;
                cmdChatHistory.Parameters.Clear();
                cmdChatHistory.Parameters.AddWithValue("@UID", UID ?? string.Empty);
                nodeCount = (int)(cmdChatHistory.ExecuteScalar());
                if (nodeCount == 0)
                {
                    strSQL = "INSERT INTO Users VALUES(?,?)";
                    cmdChatHistory.CommandText = strSQL;
                    cmdChatHistory.Parameters.Clear();
                    cmdChatHistory.Parameters.AddWithValue("@UID", UID ?? string.Empty);
                    cmdChatHistory.Parameters.AddWithValue("@UserName", UserName.Replace(@"'", @"'"));
                    cmdChatHistory.ExecuteNonQuery();
                }

                strSQL = "SELECT COUNT(*) FROM ChatHistory WHERE UID=? AND Type=? AND Time=?";
                cmdChatHistory.CommandText = strSQL;
                cmdChatHistory.Parameters.Clear();
                cmdChatHistory.Parameters.AddWithValue("@UID", UID ?? string.Empty);
                cmdChatHistory.Parameters.AddWithValue("@Type", IsRemote);
                cmdChatHistory.Parameters.AddWithValue("@Time", newDateTime.ToString());
                nodeCount = (int)(cmdChatHistory.ExecuteScalar());
                if (nodeCount != 0)
                {
                    cmdChatHistory.Parameters.Clear();
                    return false;
                }
                strSQL = "INSERT INTO ChatHistory VALUES(?,?,?,?,?,?,?)";
                cmdChatHistory.CommandText = strSQL;
                cmdChatHistory.Parameters.Clear();
                cmdChatHistory.Parameters.AddWithValue("@UID", UID ?? string.Empty);
                cmdChatHistory.Parameters.AddWithValue("@Type", IsRemote);
                cmdChatHistory.Parameters.AddWithValue("@Time", newDateTime.ToString());
                cmdChatHistory.Parameters.AddWithValue("@Content", Content.Replace(@"'", @"'"));
                cmdChatHistory.Parameters.AddWithValue("@FontName", foneName ?? string.Empty);
                cmdChatHistory.Parameters.AddWithValue("@FontSize", fontSize);
                cmdChatHistory.Parameters.AddWithValue("@Color", color);
                cmdChatHistory.ExecuteNonQuery();
                cmdChatHistory.Parameters.Clear();
            }
            return true;
        }

        #endregion /*写消息历史记录*/



        #region 组件设计器生成的代码
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// 窗体设计器生成的代码
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.ListViewGroup listViewGroup1 = new System.Windows.Forms.ListViewGroup("我的好友", System.Windows.Forms.HorizontalAlignment.Left);
            System.Windows.Forms.ListViewGroup listViewGroup2 = new System.Windows.Forms.ListViewGroup("陌生人", System.Windows.Forms.HorizontalAlignment.Left);
            System.Windows.Forms.ListViewGroup listViewGroup3 = new System.Windows.Forms.ListViewGroup("黑名单", System.Windows.Forms.HorizontalAlignment.Left);
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.lvUsers = new FileSend.MyControls.MyListView();
            this.chName = new System.Windows.Forms.ColumnHeader();
            this.chPersonalNote = new System.Windows.Forms.ColumnHeader();
            this.chNull = new System.Windows.Forms.ColumnHeader();
            this.cmsUserList = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.发送即时消息ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.发送文件资料ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tmsSp1 = new System.Windows.Forms.ToolStripSeparator();
            this.移动联系人至ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.移至黑名单ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.删除好友ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.修改备注姓名ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tmsSp2 = new System.Windows.Forms.ToolStripSeparator();
            this.消息记录ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.查看资料ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tmsSp3 = new System.Windows.Forms.ToolStripSeparator();
            this.头像显示ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.平铺ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.大头像ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.小头像ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.名称显示ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.显示备注姓名ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.显示昵称ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tmsSp4 = new System.Windows.Forms.ToolStripSeparator();
            this.显示在线联系人ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tmsSp5 = new System.Windows.Forms.ToolStripSeparator();
            this.显示陌生人分组ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.显示黑名单分组ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.分组管理ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.ilLargeUserIcon = new System.Windows.Forms.ImageList(this.components);
            this.ilSmallUserIcon = new System.Windows.Forms.ImageList(this.components);
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.tabPage4 = new System.Windows.Forms.TabPage();
            this.pbUserHead = new System.Windows.Forms.PictureBox();
            this.lblUserName = new System.Windows.Forms.Label();
            this.lblPersonalNote = new System.Windows.Forms.Label();
            this.btnFormColor = new System.Windows.Forms.ToolStripButton();
            this.tsFormColor = new FileSend.MyControls.MyToolStrip();
            this.cmsMain = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.打开主面板ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.在线升级ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem3 = new System.Windows.Forms.ToolStripSeparator();
            this.个人设置ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.设置ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.帮助ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.作者博客ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.关于ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem2 = new System.Windows.Forms.ToolStripSeparator();
            this.退出ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.StartButton = new FileSend.MyControls.MyStartButton();
            this.NotifyIcon = new System.Windows.Forms.NotifyIcon(this.components);
            this.myToolStrip1 = new FileSend.MyControls.MyToolStrip();
            this.btnShareScreen = new System.Windows.Forms.ToolStripButton();
            this.btnSystemSetting = new System.Windows.Forms.ToolStripButton();
            this.btnChatHistory = new System.Windows.Forms.ToolStripButton();
            this.mySeparator1 = new FileSend.MyControls.MySeparator();
            this.btnAddIP = new System.Windows.Forms.ToolStripButton();
            this.cmsUserList.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbUserHead)).BeginInit();
            this.tsFormColor.SuspendLayout();
            this.cmsMain.SuspendLayout();
            this.myToolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // lvUsers
            // 
            this.lvUsers.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right));
            this.lvUsers.BackColor = System.Drawing.Color.White;
            this.lvUsers.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lvUsers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chName,
            this.chPersonalNote,
            this.chNull});
            this.lvUsers.ContextMenuStrip = this.cmsUserList;
            this.lvUsers.FullRowSelect = true;
            listViewGroup1.Header = "我的好友";
            listViewGroup1.Name = "我的好友";
            listViewGroup2.Header = "陌生人";
            listViewGroup2.Name = "陌生人";
            listViewGroup3.Header = "黑名单";
            listViewGroup3.Name = "黑名单";
            this.lvUsers.Groups.AddRange(new System.Windows.Forms.ListViewGroup[] {
            listViewGroup1,
            listViewGroup2,
            listViewGroup3});
            this.lvUsers.HideSelection = false;
            this.lvUsers.LargeImageList = this.ilLargeUserIcon;
            this.lvUsers.Location = new System.Drawing.Point(1, 104);
            this.lvUsers.MultiSelect = false;
            this.lvUsers.Name = "lvUsers";
            this.lvUsers.Size = new System.Drawing.Size(235, 395);
            this.lvUsers.SmallImageList = this.ilSmallUserIcon;
            this.lvUsers.TabIndex = 13;
            this.lvUsers.Text = "myListView1";
            this.lvUsers.TileSize = new System.Drawing.Size(218, 52);
            this.lvUsers.UseCompatibleStateImageBehavior = false;
            this.lvUsers.View = System.Windows.Forms.View.Tile;
            this.lvUsers.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lvUsers_MouseDoubleClick);
            this.lvUsers.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lvUsers_MouseDown);
            // 
            // chNull
            // 
            this.chNull.Width = 0;
            // 
            // cmsUserList
            // 
            this.cmsUserList.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.发送即时消息ToolStripMenuItem,
            this.发送文件资料ToolStripMenuItem,
            this.tmsSp1,
            this.移动联系人至ToolStripMenuItem,
            this.移至黑名单ToolStripMenuItem,
            this.删除好友ToolStripMenuItem,
            this.修改备注姓名ToolStripMenuItem,
            this.tmsSp2,
            this.消息记录ToolStripMenuItem,
            this.查看资料ToolStripMenuItem,
            this.tmsSp3,
            this.头像显示ToolStripMenuItem,
            this.名称显示ToolStripMenuItem,
            this.tmsSp4,
            this.显示在线联系人ToolStripMenuItem,
            this.tmsSp5,
            this.显示陌生人分组ToolStripMenuItem,
            this.显示黑名单分组ToolStripMenuItem,
            this.分组管理ToolStripMenuItem});
            this.cmsUserList.Name = "cmsUserList";
            this.cmsUserList.Size = new System.Drawing.Size(161, 342);
            this.cmsUserList.Opening += new System.ComponentModel.CancelEventHandler(this.cmsUserList_Opening);
            // 
            // 发送即时消息ToolStripMenuItem
            // 
            this.发送即时消息ToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control;
            this.发送即时消息ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("发送即时消息ToolStripMenuItem.Image")));
            this.发送即时消息ToolStripMenuItem.Name = "发送即时消息ToolStripMenuItem";
            this.发送即时消息ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.发送即时消息ToolStripMenuItem.Text = "发送即时消息";
            this.发送即时消息ToolStripMenuItem.Click += new System.EventHandler(this.发送即时消息ToolStripMenuItem_Click);
            // 
            // 发送文件资料ToolStripMenuItem
            // 
            this.发送文件资料ToolStripMenuItem.Name = "发送文件资料ToolStripMenuItem";
            this.发送文件资料ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.发送文件资料ToolStripMenuItem.Text = "发送文件资料";
            this.发送文件资料ToolStripMenuItem.Click += new System.EventHandler(this.发送文件资料ToolStripMenuItem_Click);
            // 
            // tmsSp1
            // 
            this.tmsSp1.Name = "tmsSp1";
            this.tmsSp1.Size = new System.Drawing.Size(157, 6);
            // 
            // 移动联系人至ToolStripMenuItem
            // 
            this.移动联系人至ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("移动联系人至ToolStripMenuItem.Image")));
            this.移动联系人至ToolStripMenuItem.Name = "移动联系人至ToolStripMenuItem";
            this.移动联系人至ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.移动联系人至ToolStripMenuItem.Text = "移动联系人至";
            this.移动联系人至ToolStripMenuItem.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.移动联系人至ToolStripMenuItem_DropDownItemClicked);
            // 
            // 移至黑名单ToolStripMenuItem
            // 
            this.移至黑名单ToolStripMenuItem.Name = "移至黑名单ToolStripMenuItem";
            this.移至黑名单ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.移至黑名单ToolStripMenuItem.Text = "移至黑名单";
            this.移至黑名单ToolStripMenuItem.Click += new System.EventHandler(this.移至黑名单ToolStripMenuItem_Click);
            // 
            // 删除好友ToolStripMenuItem
            // 
            this.删除好友ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("删除好友ToolStripMenuItem.Image")));
            this.删除好友ToolStripMenuItem.Name = "删除好友ToolStripMenuItem";
            this.删除好友ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.删除好友ToolStripMenuItem.Text = "删除好友";
            this.删除好友ToolStripMenuItem.Click += new System.EventHandler(this.删除好友ToolStripMenuItem_Click);
            // 
            // 修改备注姓名ToolStripMenuItem
            // 
            this.修改备注姓名ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("修改备注姓名ToolStripMenuItem.Image")));
            this.修改备注姓名ToolStripMenuItem.Name = "修改备注姓名ToolStripMenuItem";
            this.修改备注姓名ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.修改备注姓名ToolStripMenuItem.Text = "修改备注姓名";
            this.修改备注姓名ToolStripMenuItem.Click += new System.EventHandler(this.修改备注姓名ToolStripMenuItem_Click);
            // 
            // tmsSp2
            // 
            this.tmsSp2.Name = "tmsSp2";
            this.tmsSp2.Size = new System.Drawing.Size(157, 6);
            // 
            // 消息记录ToolStripMenuItem
            // 
            this.消息记录ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("消息记录ToolStripMenuItem.Image")));
            this.消息记录ToolStripMenuItem.Name = "消息记录ToolStripMenuItem";
            this.消息记录ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.消息记录ToolStripMenuItem.Text = "消息记录";
            this.消息记录ToolStripMenuItem.Click += new System.EventHandler(this.消息记录ToolStripMenuItem_Click);
            // 
            // 查看资料ToolStripMenuItem
            // 
            this.查看资料ToolStripMenuItem.Name = "查看资料ToolStripMenuItem";
            this.查看资料ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.查看资料ToolStripMenuItem.Text = "查看资料";
            this.查看资料ToolStripMenuItem.Click += new System.EventHandler(this.查看资料ToolStripMenuItem_Click);
            // 
            // tmsSp3
            // 
            this.tmsSp3.Name = "tmsSp3";
            this.tmsSp3.Size = new System.Drawing.Size(157, 6);
            // 
            // 头像显示ToolStripMenuItem
            // 
            this.头像显示ToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.平铺ToolStripMenuItem,
            this.大头像ToolStripMenuItem,
            this.小头像ToolStripMenuItem});
            this.头像显示ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("头像显示ToolStripMenuItem.Image")));
            this.头像显示ToolStripMenuItem.Name = "头像显示ToolStripMenuItem";
            this.头像显示ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.头像显示ToolStripMenuItem.Text = "头像显示";
            this.头像显示ToolStripMenuItem.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.头像显示ToolStripMenuItem_DropDownItemClicked);
            // 
            // 平铺ToolStripMenuItem
            // 
            this.平铺ToolStripMenuItem.Name = "平铺ToolStripMenuItem";
            this.平铺ToolStripMenuItem.Size = new System.Drawing.Size(112, 22);
            this.平铺ToolStripMenuItem.Text = "平铺";
            // 
            // 大头像ToolStripMenuItem
            // 
            this.大头像ToolStripMenuItem.Name = "大头像ToolStripMenuItem";
            this.大头像ToolStripMenuItem.Size = new System.Drawing.Size(112, 22);
            this.大头像ToolStripMenuItem.Text = "大头像";
            // 
            // 小头像ToolStripMenuItem
            // 
            this.小头像ToolStripMenuItem.Name = "小头像ToolStripMenuItem";
            this.小头像ToolStripMenuItem.Size = new System.Drawing.Size(112, 22);
            this.小头像ToolStripMenuItem.Text = "小头像";
            // 
            // 名称显示ToolStripMenuItem
            // 
            this.名称显示ToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.显示备注姓名ToolStripMenuItem,
            this.显示昵称ToolStripMenuItem});
            this.名称显示ToolStripMenuItem.Name = "名称显示ToolStripMenuItem";
            this.名称显示ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.名称显示ToolStripMenuItem.Text = "名称显示";
            this.名称显示ToolStripMenuItem.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.名称显示ToolStripMenuItem_DropDownItemClicked);
            // 
            // 显示备注姓名ToolStripMenuItem
            // 
            this.显示备注姓名ToolStripMenuItem.Name = "显示备注姓名ToolStripMenuItem";
            this.显示备注姓名ToolStripMenuItem.Size = new System.Drawing.Size(148, 22);
            this.显示备注姓名ToolStripMenuItem.Text = "显示备注姓名";
            // 
            // 显示昵称ToolStripMenuItem
            // 
            this.显示昵称ToolStripMenuItem.Name = "显示昵称ToolStripMenuItem";
            this.显示昵称ToolStripMenuItem.Size = new System.Drawing.Size(148, 22);
            this.显示昵称ToolStripMenuItem.Text = "显示昵称";
            // 
            // tmsSp4
            // 
            this.tmsSp4.Name = "tmsSp4";
            this.tmsSp4.Size = new System.Drawing.Size(157, 6);
            // 
            // 显示在线联系人ToolStripMenuItem
            // 
            this.显示在线联系人ToolStripMenuItem.Name = "显示在线联系人ToolStripMenuItem";
            this.显示在线联系人ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.显示在线联系人ToolStripMenuItem.Text = "显示在线联系人";
            this.显示在线联系人ToolStripMenuItem.Click += new System.EventHandler(this.显示在线联系人ToolStripMenuItem_Click);
            // 
            // tmsSp5
            // 
            this.tmsSp5.Name = "tmsSp5";
            this.tmsSp5.Size = new System.Drawing.Size(157, 6);
            // 
            // 显示陌生人分组ToolStripMenuItem
            // 
            this.显示陌生人分组ToolStripMenuItem.Name = "显示陌生人分组ToolStripMenuItem";
            this.显示陌生人分组ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.显示陌生人分组ToolStripMenuItem.Text = "显示陌生人分组";
            this.显示陌生人分组ToolStripMenuItem.Click += new System.EventHandler(this.显示陌生人分组ToolStripMenuItem_Click);
            // 
            // 显示黑名单分组ToolStripMenuItem
            // 
            this.显示黑名单分组ToolStripMenuItem.Name = "显示黑名单分组ToolStripMenuItem";
            this.显示黑名单分组ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.显示黑名单分组ToolStripMenuItem.Text = "显示黑名单分组";
            this.显示黑名单分组ToolStripMenuItem.Click += new System.EventHandler(this.显示黑名单分组ToolStripMenuItem_Click);
            // 
            // 分组管理ToolStripMenuItem
            // 
            this.分组管理ToolStripMenuItem.Name = "分组管理ToolStripMenuItem";
            this.分组管理ToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.分组管理ToolStripMenuItem.Text = "分组管理";
            this.分组管理ToolStripMenuItem.Click += new System.EventHandler(this.分组管理ToolStripMenuItem_Click);
            // 
            // ilLargeUserIcon
            // 
            this.ilLargeUserIcon.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilLargeUserIcon.ImageStream")));
            this.ilLargeUserIcon.TransparentColor = System.Drawing.Color.Transparent;
            this.ilLargeUserIcon.Images.SetKeyName(0, "user_Black(48).png");
            this.ilLargeUserIcon.Images.SetKeyName(1, "user(48).png");
            // 
            // ilSmallUserIcon
            // 
            this.ilSmallUserIcon.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilSmallUserIcon.ImageStream")));
            this.ilSmallUserIcon.TransparentColor = System.Drawing.Color.Transparent;
            this.ilSmallUserIcon.Images.SetKeyName(0, "user_Black(20).png");
            this.ilSmallUserIcon.Images.SetKeyName(1, "user(20).png");
            // 
            // tabPage3
            // 
            this.tabPage3.BackColor = System.Drawing.Color.White;
            this.tabPage3.Location = new System.Drawing.Point(4, 19);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage3.Size = new System.Drawing.Size(165, 108);
            this.tabPage3.TabIndex = 0;
            this.tabPage3.Text = "tabPage3";
            // 
            // tabPage4
            // 
            this.tabPage4.BackColor = System.Drawing.Color.White;
            this.tabPage4.Location = new System.Drawing.Point(4, 19);
            this.tabPage4.Name = "tabPage4";
            this.tabPage4.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage4.Size = new System.Drawing.Size(165, 108);
            this.tabPage4.TabIndex = 1;
            this.tabPage4.Text = "tabPage4";
            // 
            // pbUserHead
            // 
            this.pbUserHead.Cursor = System.Windows.Forms.Cursors.Hand;
            this.pbUserHead.Location = new System.Drawing.Point(12, 39);
            this.pbUserHead.Name = "pbUserHead";
            this.pbUserHead.Size = new System.Drawing.Size(48, 48);
            this.pbUserHead.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbUserHead.TabIndex = 14;
            this.pbUserHead.TabStop = false;
            this.pbUserHead.Click += new System.EventHandler(this.pbUserHead_Click);
            this.pbUserHead.DragDrop += new System.Windows.Forms.DragEventHandler(this.pbUserHead_DragDrop);
            this.pbUserHead.DragEnter += new System.Windows.Forms.DragEventHandler(this.pbUserHead_DragEnter);
            // 
            // lblUserName
            // 
            this.lblUserName.AutoSize = true;
            this.lblUserName.BackColor = System.Drawing.Color.Transparent;
            this.lblUserName.Font = new System.Drawing.Font("微软雅黑", 10.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblUserName.Location = new System.Drawing.Point(75, 39);
            this.lblUserName.Name = "lblUserName";
            this.lblUserName.Size = new System.Drawing.Size(83, 19);
            this.lblUserName.TabIndex = 15;
            this.lblUserName.Text = "UserName";
            // 
            // lblPersonalNote
            // 
            this.lblPersonalNote.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblPersonalNote.AutoEllipsis = true;
            this.lblPersonalNote.AutoSize = true;
            this.lblPersonalNote.BackColor = System.Drawing.Color.Transparent;
            this.lblPersonalNote.Font = new System.Drawing.Font("微软雅黑", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
            this.lblPersonalNote.Location = new System.Drawing.Point(76, 61);
            this.lblPersonalNote.Name = "lblPersonalNote";
            this.lblPersonalNote.Size = new System.Drawing.Size(87, 17);
            this.lblPersonalNote.TabIndex = 16;
            this.lblPersonalNote.Text = "PersonalNote";
            // 
            // btnFormColor
            // 
            this.btnFormColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnFormColor.Image = ((System.Drawing.Image)(resources.GetObject("btnFormColor.Image")));
            this.btnFormColor.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFormColor.Name = "btnFormColor";
            this.btnFormColor.Size = new System.Drawing.Size(23, 22);
            this.btnFormColor.Text = "更改外观";
            this.btnFormColor.Click += new System.EventHandler(this.btnFormColor_Click);
            // 
            // tsFormColor
            // 
            this.tsFormColor.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.tsFormColor.BackColor = System.Drawing.Color.Transparent;
            this.tsFormColor.Dock = System.Windows.Forms.DockStyle.None;
            this.tsFormColor.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsFormColor.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnFormColor});
            this.tsFormColor.Location = new System.Drawing.Point(212, 78);
            this.tsFormColor.Name = "tsFormColor";
            this.tsFormColor.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
            this.tsFormColor.Size = new System.Drawing.Size(26, 25);
            this.tsFormColor.TabIndex = 18;
            this.tsFormColor.Text = "myToolStrip1";
            // 
            // cmsMain
            // 
            this.cmsMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.打开主面板ToolStripMenuItem,
            this.toolStripMenuItem1,
            this.在线升级ToolStripMenuItem,
            this.toolStripMenuItem3,
            this.个人设置ToolStripMenuItem,
            this.设置ToolStripMenuItem,
            this.帮助ToolStripMenuItem,
            this.toolStripMenuItem2,
            this.退出ToolStripMenuItem});
            this.cmsMain.Name = "cmsMain";
            this.cmsMain.Size = new System.Drawing.Size(137, 154);
            this.cmsMain.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.cmsMain_Closed);
            // 
            // 打开主面板ToolStripMenuItem
            // 
            this.打开主面板ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("打开主面板ToolStripMenuItem.Image")));
            this.打开主面板ToolStripMenuItem.Name = "打开主面板ToolStripMenuItem";
            this.打开主面板ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.打开主面板ToolStripMenuItem.Text = "打开主面板";
            this.打开主面板ToolStripMenuItem.Click += new System.EventHandler(this.打开主面板ToolStripMenuItem_Click);
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            this.toolStripMenuItem1.Size = new System.Drawing.Size(133, 6);
            // 
            // 在线升级ToolStripMenuItem
            // 
            this.在线升级ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("在线升级ToolStripMenuItem.Image")));
            this.在线升级ToolStripMenuItem.Name = "在线升级ToolStripMenuItem";
            this.在线升级ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.在线升级ToolStripMenuItem.Text = "在线升级";
            this.在线升级ToolStripMenuItem.Click += new System.EventHandler(this.在线升级ToolStripMenuItem_Click);
            // 
            // toolStripMenuItem3
            // 
            this.toolStripMenuItem3.Name = "toolStripMenuItem3";
            this.toolStripMenuItem3.Size = new System.Drawing.Size(133, 6);
            // 
            // 个人设置ToolStripMenuItem
            // 
            this.个人设置ToolStripMenuItem.Name = "个人设置ToolStripMenuItem";
            this.个人设置ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.个人设置ToolStripMenuItem.Text = "个人设置";
            this.个人设置ToolStripMenuItem.Click += new System.EventHandler(this.个人设置ToolStripMenuItem_Click);
            // 
            // 设置ToolStripMenuItem
            // 
            this.设置ToolStripMenuItem.Enabled = false;
            this.设置ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("设置ToolStripMenuItem.Image")));
            this.设置ToolStripMenuItem.Name = "设置ToolStripMenuItem";
            this.设置ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.设置ToolStripMenuItem.Text = "系统设置";
            this.设置ToolStripMenuItem.Click += new System.EventHandler(this.设置ToolStripMenuItem_Click);
            // 
            // 帮助ToolStripMenuItem
            // 
            this.帮助ToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.作者博客ToolStripMenuItem,
            this.关于ToolStripMenuItem});
            this.帮助ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("帮助ToolStripMenuItem.Image")));
            this.帮助ToolStripMenuItem.Name = "帮助ToolStripMenuItem";
            this.帮助ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.帮助ToolStripMenuItem.Text = "帮助";
            // 
            // 作者博客ToolStripMenuItem
            // 
            this.作者博客ToolStripMenuItem.Name = "作者博客ToolStripMenuItem";
            this.作者博客ToolStripMenuItem.Size = new System.Drawing.Size(148, 22);
            this.作者博客ToolStripMenuItem.Text = "访问作者博客";
            this.作者博客ToolStripMenuItem.Click += new System.EventHandler(this.作者博客ToolStripMenuItem_Click);
            // 
            // 关于ToolStripMenuItem
            // 
            this.关于ToolStripMenuItem.Name = "关于ToolStripMenuItem";
            this.关于ToolStripMenuItem.Size = new System.Drawing.Size(148, 22);
            this.关于ToolStripMenuItem.Text = "关于小驴快运";
            this.关于ToolStripMenuItem.Click += new System.EventHandler(this.关于ToolStripMenuItem_Click);
            // 
            // toolStripMenuItem2
            // 
            this.toolStripMenuItem2.Name = "toolStripMenuItem2";
            this.toolStripMenuItem2.Size = new System.Drawing.Size(133, 6);
            // 
            // 退出ToolStripMenuItem
            // 
            this.退出ToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("退出ToolStripMenuItem.Image")));
            this.退出ToolStripMenuItem.Name = "退出ToolStripMenuItem";
            this.退出ToolStripMenuItem.Size = new System.Drawing.Size(136, 22);
            this.退出ToolStripMenuItem.Text = "退出";
            this.退出ToolStripMenuItem.Click += new System.EventHandler(this.退出ToolStripMenuItem_Click);
            // 
            // StartButton
            // 
            this.StartButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.StartButton.BackColor = System.Drawing.Color.LightSkyBlue;
            this.StartButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("StartButton.BackgroundImage")));
            this.StartButton.Image = ((System.Drawing.Image)(resources.GetObject("StartButton.Image")));
            this.StartButton.Location = new System.Drawing.Point(4, 505);
            this.StartButton.Name = "StartButton";
            this.StartButton.Size = new System.Drawing.Size(47, 47);
            this.StartButton.TabIndex = 19;
            this.StartButton.Text = "菜单";
            this.StartButton.UseVisualStyleBackColor = false;
            this.StartButton.Click += new System.EventHandler(this.StartButton_Click);
            // 
            // NotifyIcon
            // 
            this.NotifyIcon.ContextMenuStrip = this.cmsMain;
            this.NotifyIcon.Icon = ((System.Drawing.Icon)(resources.GetObject("NotifyIcon.Icon")));
            this.NotifyIcon.Text = "小驴快运 3.0";
            this.NotifyIcon.Visible = true;
            this.NotifyIcon.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.NotifyIcon_MouseDoubleClick);
            // 
            // myToolStrip1
            // 
            this.myToolStrip1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.myToolStrip1.AutoSize = false;
            this.myToolStrip1.BackColor = System.Drawing.Color.Transparent;
            this.myToolStrip1.Dock = System.Windows.Forms.DockStyle.None;
            this.myToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.myToolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnShareScreen,
            this.btnSystemSetting,
            this.btnChatHistory,
            this.btnAddIP});
            this.myToolStrip1.Location = new System.Drawing.Point(54, 530);
            this.myToolStrip1.Name = "myToolStrip1";
            this.myToolStrip1.Size = new System.Drawing.Size(131, 23);
            this.myToolStrip1.TabIndex = 24;
            this.myToolStrip1.Text = "myToolStrip1";
            // 
            // btnShareScreen
            // 
            this.btnShareScreen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnShareScreen.Image = ((System.Drawing.Image)(resources.GetObject("btnShareScreen.Image")));
            this.btnShareScreen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnShareScreen.Name = "btnShareScreen";
            this.btnShareScreen.Size = new System.Drawing.Size(23, 20);
            this.btnShareScreen.Text = "共享屏幕";
            this.btnShareScreen.Click += new System.EventHandler(this.btnShareScreen_Click);
            // 
            // btnSystemSetting
            // 
            this.btnSystemSetting.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnSystemSetting.Enabled = false;
            this.btnSystemSetting.Image = ((System.Drawing.Image)(resources.GetObject("btnSystemSetting.Image")));
            this.btnSystemSetting.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnSystemSetting.Name = "btnSystemSetting";
            this.btnSystemSetting.Size = new System.Drawing.Size(23, 20);
            this.btnSystemSetting.Text = "系统设置";
            // 
            // btnChatHistory
            // 
            this.btnChatHistory.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnChatHistory.Image = ((System.Drawing.Image)(resources.GetObject("btnChatHistory.Image")));
            this.btnChatHistory.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnChatHistory.Name = "btnChatHistory";
            this.btnChatHistory.Size = new System.Drawing.Size(23, 20);
            this.btnChatHistory.Text = "消息记录";
            this.btnChatHistory.Click += new System.EventHandler(this.btnChatHistory_Click);
            // 
            // mySeparator1
            // 
            this.mySeparator1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mySeparator1.BackColor = System.Drawing.Color.LightSkyBlue;
            this.mySeparator1.Enabled = false;
            this.mySeparator1.Location = new System.Drawing.Point(47, 522);
            this.mySeparator1.Name = "mySeparator1";
            this.mySeparator1.Size = new System.Drawing.Size(192, 3);
            this.mySeparator1.TabIndex = 26;
            this.mySeparator1.Text = "mySeparator1";
            // 
            // btnAddIP
            // 
            this.btnAddIP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnAddIP.Image = ((System.Drawing.Image)(resources.GetObject("btnAddIP.Image")));
            this.btnAddIP.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnAddIP.Name = "btnAddIP";
            this.btnAddIP.Size = new System.Drawing.Size(23, 20);
            this.btnAddIP.Text = "手动添加IP";
            this.btnAddIP.Click += new System.EventHandler(this.btnAddIP_Click);
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.LightSkyBlue;
            this.ClientLeft = 19;
            this.ClientSize = new System.Drawing.Size(242, 553);
            this.ClientTop = -280;
            this.Controls.Add(this.myToolStrip1);
            this.Controls.Add(this.StartButton);
            this.Controls.Add(this.mySeparator1);
            this.Controls.Add(this.pbUserHead);
            this.Controls.Add(this.lvUsers);
            this.Controls.Add(this.lblUserName);
            this.Controls.Add(this.lblPersonalNote);
            this.Controls.Add(this.tsFormColor);
            this.DoubleBuffered = true;
            this.IsCanHiden = true;
            this.MinimumSize = new System.Drawing.Size(250, 350);
            this.Name = "MainForm";
            this.ShowIcon = false;
            this.ShowWindowsBorder = true;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "小驴快运 3.0 Beta";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.MainForm_Paint);
            this.SizeChanged += new System.EventHandler(this.MainForm_SizeChanged);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.MainForm_FormClosed);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.LocationChanged += new System.EventHandler(this.MainForm_LocationChanged);
            this.BackColorChanged += new System.EventHandler(this.MainForm_BackColorChanged);
            this.cmsUserList.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbUserHead)).EndInit();
            this.tsFormColor.ResumeLayout(false);
            this.tsFormColor.PerformLayout();
            this.cmsMain.ResumeLayout(false);
            this.myToolStrip1.ResumeLayout(false);
            this.myToolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion/*组件设计器生成的代码*/

        private System.ComponentModel.IContainer components;
        private ImageList ilLargeUserIcon;
        private ColumnHeader chName;
        private ColumnHeader chPersonalNote;
        private TabPage tabPage3;
        private TabPage tabPage4;
        private ColumnHeader chNull;
        private ToolStripButton btnFormColor;
        /// <summary>
        /// Share-screen management window; UDP Yes replies are forwarded to it while it exists.
        /// </summary>
        internal ManageShareScreenForm frmMangeShareScreen;
        internal MyToolStrip tsFormColor;
        private ContextMenuStrip cmsUserList;
        private ToolStripMenuItem 发送即时消息ToolStripMenuItem;
        private ToolStripMenuItem 发送文件资料ToolStripMenuItem;
        private ToolStripSeparator tmsSp1;
        private ToolStripMenuItem 移动联系人至ToolStripMenuItem;
        private ToolStripMenuItem 移至黑名单ToolStripMenuItem;
        private ToolStripMenuItem 删除好友ToolStripMenuItem;
        private ToolStripMenuItem 修改备注姓名ToolStripMenuItem; 
        private ToolStripSeparator tmsSp2; 
        private ToolStripMenuItem 消息记录ToolStripMenuItem;
        private ToolStripSeparator tmsSp3;
        private ToolStripMenuItem 头像显示ToolStripMenuItem;
        private ToolStripMenuItem 平铺ToolStripMenuItem;
        private ToolStripMenuItem 大头像ToolStripMenuItem;
        private ToolStripMenuItem 小头像ToolStripMenuItem; 
        private ToolStripMenuItem 名称显示ToolStripMenuItem;
        private ToolStripMenuItem 显示备注姓名ToolStripMenuItem;
        private ToolStripMenuItem 显示昵称ToolStripMenuItem;
        private ToolStripSeparator tmsSp4;
        private ToolStripMenuItem 显示在线联系人ToolStripMenuItem;
        private ToolStripSeparator tmsSp5;
        private ToolStripMenuItem 显示陌生人分组ToolStripMenuItem;
        private ToolStripMenuItem 显示黑名单分组ToolStripMenuItem;
        private ToolStripMenuItem 分组管理ToolStripMenuItem;
        private ContextMenuStrip cmsMain;
        private ToolStripMenuItem 打开主面板ToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem1;
        private ToolStripMenuItem 在线升级ToolStripMenuItem;
        private ToolStripMenuItem 帮助ToolStripMenuItem;
        private ToolStripMenuItem 作者博客ToolStripMenuItem;
        private ToolStripMenuItem 关于ToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem2;
        private ToolStripMenuItem 退出ToolStripMenuItem;
        private ToolStripSeparator toolStripMenuItem3;
        private ToolStripMenuItem 设置ToolStripMenuItem;
        private MyStartButton StartButton;
        private NotifyIcon NotifyIcon;
        private ToolStripMenuItem 查看资料ToolStripMenuItem;
        /// <summary>
        /// Internal so UserInfoForm can update the head picture and the name and signature labels.
        /// </summary>
        internal PictureBox pbUserHead;
        internal Label lblUserName;
        internal Label lblPersonalNote;
        /// <summary>
        /// Internal so other forms can reach the contact list.
        /// </summary>
        internal MyListView lvUsers;
        internal ImageList ilSmallUserIcon;
        private ToolStripMenuItem 个人设置ToolStripMenuItem;
        private MyToolStrip myToolStrip1;
        private ToolStripButton btnShareScreen;
        private ToolStripButton btnChatHistory;
        private ToolStripButton btnSystemSetting;
        private MySeparator mySeparator1;
        private ToolStripButton btnAddIP;

        /// <summary>
        /// Single-instance windows, recreated when IsFormExist reports them gone.
        /// </summary>
        private SelectUpdateServerForm newSelectServerForm;
        private FileSend.Forms.GroupsManageForm frmGroup;

        private FileSend.Forms.AboutForm frmAbout;
    }
}
