/*
 * Lets the user choose who may view this machine's screen, set the screen send interval, and find
 * and open other users' shared screens. The constructor copies the current mode and interval into
 * the controls, and the radio buttons and up-down control write changes back to the main form's
 * settings and ShareScreenThread. A refresh clears the list, broadcasts an ask message over UDP
 * and runs a timer-driven progress bar. PushNode and PushConnectInfo marshal onto the UI thread
 * with Invoke, so they can be called from other threads.
 */
using System;
using System.Windows.Forms;
using FileSend.Threads;

namespace FileSend.Forms
{
    public partial class ManageShareScreenForm : FileSend.MyControls.MyForm
    {
        private delegate void AddItemToListDelegate(UserNode tmpUN);
		private delegate void PushConnectInfoDelegate(Int32 userCount, Int32 SendXNode);
        private MainForm faForm;

        public ManageShareScreenForm(MainForm fatherForm)
        {
            this.InitializeComponent();
            this.faForm = fatherForm;
            // InitializeComponent has already wired CheckedChanged, so checking a button here
            // fires rbNone_CheckedChanged, which writes the same mode back and, for any mode other
            // than None, calls ShareScreenThread.Start.
            switch (this.faForm.MainSetting.ShareScreenSetting)
            {
                case FileSendSetting.ShareScreenMode.None:
                    this.rbNone.Checked = true;
                    break;
                case FileSendSetting.ShareScreenMode.JustFriend:
                    this.rbJustFriend.Checked = true;
                    break;
                case FileSendSetting.ShareScreenMode.AllUser:
                    this.rbAllUser.Checked = true;
                    break;
                default:
                    break;
            }

            this.lvScreens.SmallImageList = faForm.ilSmallUserIcon;
            // Setting Value fires ValueChanged, which stores the same number back; a value outside
            // the control's 0 to 1000 range makes this assignment throw.
            this.nudImageSeconds.Value=ShareScreenThread.SendImageSeconds ;
			this.lblOnlineUserCount.Text =string.Format("已连接:{0} 分支数:{1}",FileSend.Threads.ShareScreenThread.GetConnectCount().ToString(),FileSend.Threads.ShareScreenThread.GetSendXNode().ToString());
        }

        /// <summary>
        /// With a 10 ms interval and steps of 5 toward a maximum of 1000, the bar fills after 200
        /// ticks, about two seconds. The equality test works because the value starts at 0 and 1000
        /// is a multiple of 5.
        /// </summary>
        private void tmrProgressBar_Tick(object sender, EventArgs e)
        {
            this.pbSearch.Visible = true;
            this.pbSearch.Value += 5;

            if (this.pbSearch.Value == this.pbSearch.Maximum)
            {
                this.tmrProgressBar.Enabled = false;
                this.btnSearch.Enabled = true;
                this.pbSearch.Visible = false;
                this.pbSearch.Value = 0;
            }
        }

        /// <summary>
        /// The list is emptied before the broadcast so that replies rebuild it, and the button
        /// stays disabled until the progress bar completes.
        /// </summary>
        private void btnSearch_Click(object sender, EventArgs e)
        {
            this.lvScreens.Items.Clear();
            this.tmrProgressBar.Enabled = true;
            this.btnSearch.Enabled = false;
            this.faForm.UdpSendData( SharedFunction.XmlToByte("ShareScreen|Ask"), System.Net.IPAddress.Broadcast);
        }

        private void btnView_Click(object sender, EventArgs e)
        {
            if (this.lvScreens.SelectedItems.Count == 0)
            {
                return;
            }

            // Tag holds the UserNode stored by _AddItemToList.
            UserNode tmpUN = (UserNode)this.lvScreens.SelectedItems[0].Tag;
            if (tmpUN.IsUserOnline())
            {
				// Opens the local viewer first, then sends the connect request straight to that
				// user's IP rather than by broadcast.
				tmpUN.ShowShareScreenForm(faForm);
				faForm.UdpSendData(SharedFunction.XmlToByte("ShareScreen|Connect"), tmpUN.IP);
            }
            else
            {
                MessageBox.Show("该用户不在线或列表已过时，请刷新列表！", "共享屏幕", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// All three radio buttons share this handler, and it runs for both the button being
        /// unchecked and the one being checked, so it reads every button's state instead of using
        /// sender. Only a mode other than None calls Start.
        /// </summary>
        private void rbNone_CheckedChanged(object sender, EventArgs e)
        {
            if (this.rbNone.Checked)
            {
                this.faForm.MainSetting.ShareScreenSetting = FileSendSetting.ShareScreenMode.None;
            }
            else if (this.rbJustFriend.Checked)
            {
                this.faForm.MainSetting.ShareScreenSetting = FileSendSetting.ShareScreenMode.JustFriend;
            }
            else if (this.rbAllUser.Checked)
            {
                this.faForm.MainSetting.ShareScreenSetting = FileSendSetting.ShareScreenMode.AllUser;
            }

            if (this.faForm.MainSetting.ShareScreenSetting != FileSendSetting.ShareScreenMode.None)
            {
                ShareScreenThread.Start();
            }
        }

        public void PushNode(UserNode tmpUN)
        {
            this.AddItemToList(tmpUN);
        }

        public void AddItemToList(UserNode tmpUN)
        {
            // Invoke blocks the calling thread until the UI thread has added the item.
            this.Invoke(new AddItemToListDelegate(this._AddItemToList), new object[] { tmpUN });
        }

        private void _AddItemToList(UserNode tmpUN)
        {
            // The item key is the UID. Users without an image get entry 1 of the main form's small
            // icon list, and users with one get the icon stored under their UID.
            ListViewItem lvi = this.lvScreens.Items.Add(tmpUN.UID, tmpUN.UID);
            if (tmpUN.UserImage == null)
            {
                lvi.ImageIndex = 1;
            }
            else
            {
                lvi.ImageKey = tmpUN.UID;
            }
            lvi.SubItems.Add(tmpUN.ItemInListView.Text);
            lvi.SubItems.Add(tmpUN.IP.ToString());
            lvi.Tag = tmpUN;
        }

        private void lvScreens_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.lvScreens.SelectedItems.Count > 0)
            {
                this.btnView.Enabled = true;
            }
            else
            {
                this.btnView.Enabled = false;
            }
        }

        private void lvScreens_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (this.lvScreens.SelectedItems.Count > 0)
            {
                this.btnView_Click(sender, e);
            }
        }

        private void ManageShareScreenForm_Load(object sender, EventArgs e)
        {
            // Opening the form starts a search right away.
            btnSearch_Click(sender, e);
        }

        private void nudImageSeconds_ValueChanged(object sender, EventArgs e)
        {
            FileSend.Threads.ShareScreenThread.SendImageSeconds = (int)this.nudImageSeconds.Value;
        }
		
		public void PushConnectInfo(Int32 userCount, Int32 SendXNode)
		{
			this.Invoke(new PushConnectInfoDelegate(this._PushConnectInfo), new object[] {userCount,SendXNode});
		}
		private void _PushConnectInfo(Int32 userCount, Int32 SendXNode)
		{
			this.lblOnlineUserCount.Text =string.Format("已连接:{0} 分支数:{1}",userCount.ToString(),SendXNode.ToString()) ;
		}
    }
}
