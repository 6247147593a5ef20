/*
 * Shows a dialog for picking where to update the program from. The first row is a fixed entry
 * whose version column a background thread fills from the configured update URL. The rows after it
 * are online peers taken from the parent form whose software version is at least this build's.
 * Confirming a row starts a SelfUpdateThread and closes the form. Work on the background thread
 * reaches the list only through Invoke.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;


using FileSend.MyControls;
using FileSend.Threads;


namespace FileSend.Forms
{
    public class SelectUpdateServerForm : MyForm
    {
        /// <summary>
        /// Parent form; it supplies the online user table, the transfer lists and the update URL
        /// setting.
        /// </summary>
        private MainForm faForm;
        /// <summary>
        /// The fixed first row; the version-check thread writes into its third column (index 2).
        /// </summary>
        private ListViewItem MyServerLvi;

        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.Label Label1;
        internal FileSend.MyControls.MyListView lvServers;
        internal System.Windows.Forms.ColumnHeader chName;
        internal System.Windows.Forms.ColumnHeader chPort;
        internal System.Windows.Forms.ColumnHeader chVersion;
        private FileSend.MyControls.MyButton btnUpdate;
        private System.Windows.Forms.Label lblMyVersion;

        public SelectUpdateServerForm(MainForm fatherForm)
        {
            
            InitializeComponent();
            this.faForm = fatherForm;
        }

        private void SelectUpdateServerForm_Load(object sender, EventArgs e)
        {  
            lblMyVersion.Text = string.Format("当前版本：{0}", Application.ProductVersion);

            //检查服务器最新版本
            Thread checkOnlineVersionTh = new Thread(new ThreadStart(CheckOnlineVersionThread));
            // This is set before Start(), so the thread never reads a null row.
            this.MyServerLvi = this.lvServers.Items[0];
            checkOnlineVersionTh.IsBackground = true;
            checkOnlineVersionTh.Name = "检查最新版本";
            checkOnlineVersionTh.Start();
            //添加P2P服务器

            Version myVersion = new Version(Application.ProductVersion);

            foreach (UserNode currentUser in this.faForm.htOnlineUsersList.Values)
            {
                if (currentUser.SoftVersion >= myVersion)
                {
                    ListViewItem lvi = lvServers.Items.Add(string.Format("{0}({1})", currentUser.UserName, currentUser.UID));
                    lvi.SubItems.Add(currentUser.TcpPort.ToString());
                    lvi.SubItems.Add(currentUser.SoftVersion.ToString());
                    if (currentUser.SoftVersion == myVersion) { lvi.ForeColor = Color.DarkGray; }
                    // The Tag carries the UserNode so btnUpdate_Click can read the peer's endpoint
                    // later.
                    lvi.Tag = currentUser;
                }
            }
        }

        private void CheckOnlineVersionThread()
        {
            try
            {
                // Trim strips surrounding whitespace or a trailing newline that would make the
                // Version parse throw; network and parse errors both go to the catch.
                string re = SharedFunction.GetUrlData(faForm.MainSetting.UpdateServerUrl + "?Action=GetFileVersion&FileName=FileSend.exe").Trim();

                Version  OnlineVersion = new Version(re);

                ChangeListViewItemText( MyServerLvi, OnlineVersion.ToString(), 2);
                if (new Version(Application.ProductVersion) >= OnlineVersion)
                {
                    // The row turns grey when the local build is already at or above the online
                    // version.
                    this.Invoke(new MethodInvoker(delegate { MyServerLvi.ForeColor = Color.DarkGray; }));
                }

            }
            catch
            {
                try
                {
                    // The failure text goes into the version column; any further exception is
                    // swallowed so the thread ends quietly.
                    ChangeListViewItemText( MyServerLvi, "获取失败", 2);
                }
                catch
                { }
            }
        }


        private delegate void ChangeListViewItemTextDelegate(ListViewItem newLvi, string Text, int n);
        public void ChangeListViewItemText(ListViewItem newLvi, string Text, int n)
        {
            try
            {
                ChangeListViewItemTextDelegate mydelegate = new ChangeListViewItemTextDelegate(_ChangeListViewItemText);
                // Invoke blocks until the UI thread runs the delegate; if it throws, the text
                // change is dropped.
                this.Invoke(mydelegate, new object[] { newLvi, Text, n });
            }
            catch (Exception)
            { }
        }
        private void _ChangeListViewItemText(ListViewItem newLvi, string Text, int n)
        {
            try
            {
                // n is a column index: 0 is name, 1 is port, 2 is version.
                newLvi.SubItems[n].Text = Text;
            }
            catch (Exception)
            { }
        }


        private void btnUpdate_Click(object sender, EventArgs e)
        {
            if (lvServers.SelectedItems.Count == 0)
            {
                this.Close();  return;
            }

            // The user is asked only when a receive or send entry exists; Cancel returns and
            // leaves the dialog open.
            if(faForm.htRevFileList.Count + faForm.htSendFileList.Count >0)
            {
                if (MessageBox.Show("当前有文件传输任务正在进行，升级会结束小驴快运进度。确定升级？",
                    Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
                {
                    return;
                }
            }

            // The version text is normalized by a Version round-trip; text that does not parse
            // becomes null.
            string newVersion = lvServers.SelectedItems[0].SubItems[2].Text;
            try
            {
                Version SpecifyVersion = new Version(newVersion);
                newVersion = SpecifyVersion.ToString();
            }
            catch
            {
                newVersion = null;
            }


            //从指定服务器获下载
            if (lvServers.SelectedIndices[0] == 0)
            {
                SelfUpdateThread selfUpdateTh = new SelfUpdateThread(faForm);
                selfUpdateTh.Start();
            }
            else
            {
                try
                {
                    ListViewItem lvi = lvServers.SelectedItems[0];
                    UserNode selectedUser = (UserNode)lvi.Tag;
                    SelfUpdateThread selfUpdateTh = new SelfUpdateThread(faForm, selectedUser.MyIPEndPoint, newVersion);
                    selfUpdateTh.Start();
                }
                catch
                {
                    // Any failure reading the Tag or starting the thread is reported as the peer
                    // being offline, and the form stays open.
                    MessageBox.Show("此'服务器'已下线，请重新选择升级'服务器'。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
            }
            this.Close();
        }

        private void lvServers_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (lvServers.SelectedItems.Count == 0)
            {
                return;
            }
            // A double-click reuses the confirm path.
            btnUpdate_Click(sender, e);
        }

        private void lvServers_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lvServers.SelectedItems.Count == 0)
            {
                // The button is enabled only while a row is selected.
                btnUpdate.Enabled = false;return;
            }
            btnUpdate.Enabled = true;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The designer-built first row is blue, with an empty port and placeholder version text;
        /// the Load handler captures it as MyServerLvi.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.ListViewItem listViewItem1 = new System.Windows.Forms.ListViewItem(new string[] {
                "官方升级服务器",
                "",
                "获取中.."}, -1, System.Drawing.Color.Blue, System.Drawing.Color.Empty, null);
            this.Label1 = new System.Windows.Forms.Label();
            this.lvServers = new FileSend.MyControls.MyListView();
            this.chName = new System.Windows.Forms.ColumnHeader();
            this.chPort = new System.Windows.Forms.ColumnHeader();
            this.chVersion = new System.Windows.Forms.ColumnHeader();
            this.btnUpdate = new FileSend.MyControls.MyButton();
            this.lblMyVersion = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // Label1
            // 
            this.Label1.AutoSize = true;
            this.Label1.BackColor = System.Drawing.Color.Transparent;
            this.Label1.Location = new System.Drawing.Point(4, 38);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(259, 39);
            this.Label1.TabIndex = 2;
            this.Label1.Text = "请选择您信任和最新版本的服务器升级。\r\n\r\n(注:如果您已接入互联网,推荐从官方服务器升级)";
            // 
            // lvServers
            // 
            this.lvServers.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lvServers.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lvServers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chName,
            this.chPort,
            this.chVersion});
            this.lvServers.FullRowSelect = true;
            this.lvServers.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lvServers.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem1});
            this.lvServers.Location = new System.Drawing.Point(1, 82);
            this.lvServers.MultiSelect = false;
            this.lvServers.Name = "lvServers";
            this.lvServers.Size = new System.Drawing.Size(308, 205);
            this.lvServers.TabIndex = 3;
            this.lvServers.UseCompatibleStateImageBehavior = false;
            this.lvServers.View = System.Windows.Forms.View.Details;
            this.lvServers.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lvServers_MouseDoubleClick);
            this.lvServers.SelectedIndexChanged += new System.EventHandler(this.lvServers_SelectedIndexChanged);
            // 
            // chName
            // 
            this.chName.Text = "服务器名称";
            this.chName.Width = 160;
            // 
            // chPort
            // 
            this.chPort.Text = "端口号";
            // 
            // chVersion
            // 
            this.chVersion.Text = "版本号";
            // 
            // btnUpdate
            // 
            this.btnUpdate.BorderWidth = 1;
            this.btnUpdate.Enabled = false;
            this.btnUpdate.ImageLeftPosition = 0.1F;
            this.btnUpdate.Location = new System.Drawing.Point(223, 293);
            this.btnUpdate.Name = "btnUpdate";
            this.btnUpdate.RoundRectWidth = 2;
            this.btnUpdate.Size = new System.Drawing.Size(75, 25);
            this.btnUpdate.TabIndex = 4;
            this.btnUpdate.Text = "确定(&O)";
            this.btnUpdate.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnUpdate.UseVisualStyleBackColor = true;
            this.btnUpdate.Click += new System.EventHandler(this.btnUpdate_Click);
            // 
            // lblMyVersion
            // 
            this.lblMyVersion.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblMyVersion.AutoSize = true;
            this.lblMyVersion.ForeColor = System.Drawing.Color.Blue;
            this.lblMyVersion.Location = new System.Drawing.Point(12, 297);
            this.lblMyVersion.Name = "lblMyVersion";
            this.lblMyVersion.Size = new System.Drawing.Size(55, 13);
            this.lblMyVersion.TabIndex = 5;
            this.lblMyVersion.Text = "当前版本";
            // 
            // SelectUpdateServerForm
            // 
            this.AcceptButton = this.btnUpdate;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientLeft = 13;
            this.ClientSize = new System.Drawing.Size(310, 324);
            this.ClientTop = 143;
            this.Controls.Add(this.lblMyVersion);
            this.Controls.Add(this.btnUpdate);
            this.Controls.Add(this.lvServers);
            this.Controls.Add(this.Label1);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.Name = "SelectUpdateServerForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "选择升级服务器";
            this.Load += new System.EventHandler(this.SelectUpdateServerForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
