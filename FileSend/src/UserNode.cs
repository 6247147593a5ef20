/*
 * Holds one contact: fields outside the runtime region are saved to the friend list XML, while
 * XmlIgnore fields hold session state such as the peer's address, its list item and open windows.
 * Once faForm and ItemInListView are set, setting GroupName or UserImage updates the list view at
 * once. The Show methods marshal onto the UI thread through faForm.Invoke and reuse a form that
 * still exists rather than opening a second one.
 */
using System;
using System.Drawing;
using System.IO;
using System.Net;
using System.Windows.Forms;
using System.Xml.Serialization;
using FileSend.Forms;

namespace FileSend
{
    /// <summary>
    /// 联系人，好友列表以 List&lt;UserNode&gt; 的XML格式保存
    /// </summary>
    public class UserNode
    {
        #region 保存的信息
        public string UID = string.Empty;
        public string UserName = string.Empty;
        public string PersonalNote = string.Empty;
        public string RemarkName = string.Empty;

        private string _GroupName = "陌生人";
        /// <summary>
        /// 所在分组(我的好友/陌生人/黑名单/自定义分组)，修改时列表项随之移到该分组
        /// </summary>
        public string GroupName
        {
            get { return _GroupName; }
            // During XML loading faForm is null, so the value is only stored; RefrushGroup can
            // place the item after it is attached.
            set
            {
                _GroupName = value;
                if (faForm != null && ItemInListView != null)
                {
                    RefrushGroup();
                }
            }
        }

        //聊天窗口的设置
        public string ChatFontName = Control.DefaultFont.Name;
        public int ChatFontSize = 9;
        public bool ChatFontBold;
        public bool ChatFontItalic;
        public bool ChatFontUnderline;
        public byte ChatFontColorR;
        public byte ChatFontColorG;
        public byte ChatFontColorB;
        public int ChatFormLeft = -1;
        public int ChatFormTop = -1;
        public int ChatFormWidth = -1;
        public int ChatFormHeight = -1;
        public bool IsShowSideBar = true;
        public bool IsEnterSendMessage = true;
        #endregion

        #region 运行时的信息
        [XmlIgnore]
        public MainForm faForm;
        [XmlIgnore]
        public IPAddress IP;//null表示不在线
        [XmlIgnore]
        public int TcpPort;
        [XmlIgnore]
        public Version SoftVersion;
        [XmlIgnore]
        public Version OSVersion;
        [XmlIgnore]
        public string OSVersionString;
        [XmlIgnore]
        public bool IsVMRun;
        [XmlIgnore]
        public DateTime LastHeartBeatTime = DateTime.Now;
        [XmlIgnore]
        public ListViewItem ItemInListView;
        [XmlIgnore]
        public ChatForm UserChatForm;
        [XmlIgnore]
        public UserInfoForm InfoForm;
        [XmlIgnore]
        public ShareScreenForm UserShareScreenForm;

        private Image _UserImage;
        /// <summary>
        /// 头像，设置时放入列表的ImageList(不在线或黑名单时为灰色)
        /// </summary>
        [XmlIgnore]
        public Image UserImage
        {
            get { return _UserImage; }
            // Registers the image in faForm's image list under the key UID, using the grey copy
            // when the contact is offline or in 黑名单, then points the list item at that key. A null
            // value or a missing faForm only stores the field.
            set
            {
                _UserImage = value;
                if (faForm == null || value == null)
                {
                    return;
                }
                faForm.AddImageToList(UID, (IsUserOnline() && GroupName != "黑名单") ? value : UserBlackImage);
                if (ItemInListView != null)
                {
                    faForm.ChangeListViewItemImageKey(ItemInListView, UID);
                }
            }
        }

        [XmlIgnore]
        public Image UserBlackImage
        {
            // Builds a new grey copy from the current image on every read.
            get { return _UserImage == null ? null : SharedFunction.GetBlackImage(_UserImage); }
        }

        /// <summary>
        /// 头像文件名
        /// </summary>
        [XmlIgnore]
        public string UserImageFileName
        {
            // For UID abc this gives abc.png inside the friend icon folder.
            get { return Path.Combine(FileSendSetting.FriendIconFolderPath, UID + ".png"); }
        }

        /// <summary>
        /// 对方的TCP终结点，不在线时抛出异常
        /// </summary>
        [XmlIgnore]
        public IPEndPoint MyIPEndPoint
        {
            get { return new IPEndPoint(IP, TcpPort); }
        }
        #endregion

        /// <summary>
        /// XmlSerializer needs this parameterless constructor; faForm stays null until a Show
        /// method or the caller sets it.
        /// </summary>
        public UserNode()
        {
        }

        public UserNode(MainForm fatherForm)
        {
            faForm = fatherForm;
        }

        public bool IsUserOnline()
        {
            return IP != null;
        }

        #region 显示窗口
        /// <summary>
        /// 显示聊天窗口(可从任意线程调用，返回时UserChatForm已建立)
        /// </summary>
        public void ShowChatForm(MainForm fatherForm)
        {
            // faForm is assigned before Invoke because the UI-thread method reads it.
            faForm = fatherForm;
            fatherForm.Invoke(new MethodInvoker(_ShowChatForm));
        }
        private void _ShowChatForm()
        {
            if (!SharedFunction.IsFormExist(UserChatForm))
            {
                UserChatForm = new ChatForm(faForm, this);
                UserChatForm.BackColor = faForm.BackColor;
                UserChatForm.Opacity = faForm.Opacity;
            }
            UserChatForm.Show();
            // Show alone does not restore a minimized window, so the state is reset before
            // Activate.
            if (UserChatForm.WindowState == FormWindowState.Minimized)
            {
                UserChatForm.WindowState = FormWindowState.Normal;
            }
            UserChatForm.Activate();
        }

        /// <summary>
        /// 显示联系人资料
        /// </summary>
        public void ShowInfoForm(MainForm fatherForm)
        {
            faForm = fatherForm;
            fatherForm.Invoke(new MethodInvoker(_ShowInfoForm));
        }
        private void _ShowInfoForm()
        {
            if (!SharedFunction.IsFormExist(InfoForm))
            {
                UserInfoForm newForm = new UserInfoForm(faForm, this);
                newForm.BackColor = faForm.BackColor;
                newForm.Opacity = faForm.Opacity;
                // The handler clears InfoForm only if it still refers to this form, so closing an
                // older window cannot drop a newer one.
                newForm.FormClosed += delegate { if (InfoForm == newForm) InfoForm = null; };
                InfoForm = newForm;
            }
            InfoForm.Show();
            InfoForm.Activate();
        }

        /// <summary>
        /// 显示对方共享的屏幕
        /// </summary>
        public void ShowShareScreenForm(MainForm fatherForm)
        {
            faForm = fatherForm;
            fatherForm.Invoke(new MethodInvoker(_ShowShareScreenForm));
        }
        private void _ShowShareScreenForm()
        {
            if (!SharedFunction.IsFormExist(UserShareScreenForm))
            {
                UserShareScreenForm = new ShareScreenForm(faForm, this);
                UserShareScreenForm.BackColor = faForm.BackColor;
                UserShareScreenForm.Opacity = faForm.Opacity;
            }
            UserShareScreenForm.Show();
            UserShareScreenForm.Activate();
        }
        #endregion

        #region 刷新列表项
        /// <summary>
        /// 刷新列表项的名称、个性签名和头像
        /// </summary>
        public void RefrushShow()
        {
            if (ItemInListView == null)
            {
                return;
            }
            string tText = UserName;
            // The remark name replaces the user name only when that setting is on and the remark
            // is non-empty.
            if (faForm != null && faForm.MainSetting.IsShowRemarkName && !string.IsNullOrEmpty(RemarkName))
            {
                tText = RemarkName;
            }
            ItemInListView.Text = tText;
            // Guards items that have no second column.
            if (ItemInListView.SubItems.Count > 1)
            {
                ItemInListView.SubItems[1].Text = PersonalNote;
            }
            if (_UserImage != null)
            {
                // Reassigning runs the setter again, so the colour or grey image follows the
                // current online and group state.
                UserImage = _UserImage;
            }
            else
            {
                // Without a custom image, the item falls back to index 1 when online and 0 when
                // offline.
                ItemInListView.ImageIndex = IsUserOnline() ? 1 : 0;
            }
        }

        /// <summary>
        /// 把列表项放入所在的分组
        /// </summary>
        public void RefrushGroup()
        {
            if (ItemInListView != null && faForm != null)
            {
                // The group is looked up by its key, so GroupName has to match a group key in
                // lvUsers.
                ItemInListView.Group = faForm.lvUsers.Groups[GroupName];
            }
        }
        #endregion
    }
}
