using FileSend.MyControls;
namespace FileSend.Forms
{
    partial class ManageShareScreenForm
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private MyProgressBar pbSearch;
        private MyListView lvScreens;
        private MyGroupBox gbShareScreenSetting;
        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.pbSearch = new MyProgressBar();
            this.lvScreens = new MyListView();
            this.chUID = new System.Windows.Forms.ColumnHeader();
            this.chName = new System.Windows.Forms.ColumnHeader();
            this.chIP = new System.Windows.Forms.ColumnHeader();
            this.gbShareScreenSetting = new MyGroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.nudImageSeconds = new System.Windows.Forms.NumericUpDown();
            this.rbAllUser = new System.Windows.Forms.RadioButton();
            this.rbJustFriend = new System.Windows.Forms.RadioButton();
            this.rbNone = new System.Windows.Forms.RadioButton();
            this.btnView = new MyButton();
            this.btnClose = new MyButton();
            this.btnSearch = new MyButton();
            this.tmrProgressBar = new System.Windows.Forms.Timer(this.components);
            this.lblOnlineUserCount = new System.Windows.Forms.Label();
            this.gbShareScreenSetting.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudImageSeconds)).BeginInit();
            this.SuspendLayout();
            // 
            // pbSearch
            // 
            this.pbSearch.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pbSearch.BackColor = System.Drawing.Color.White;
            this.pbSearch.Location = new System.Drawing.Point(1, 274);
            this.pbSearch.Maximum = 1000;
            this.pbSearch.Minimum = 0;
            this.pbSearch.Name = "pbSearch";
            this.pbSearch.ProgressColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
            this.pbSearch.ProgressImage = null;
            this.pbSearch.ShowLight = true;
            this.pbSearch.ShowProgressImage = false;
            this.pbSearch.ShowProgressText = false;
            this.pbSearch.Size = new System.Drawing.Size(415, 20);
            this.pbSearch.TabIndex = 0;
            this.pbSearch.Text = "pbSearch";
            this.pbSearch.Value = 0;
            this.pbSearch.Visible = false;
            // 
            // lvScreens
            // 
            this.lvScreens.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lvScreens.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lvScreens.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chUID,
            this.chName,
            this.chIP});
            this.lvScreens.FullRowSelect = true;
            this.lvScreens.Location = new System.Drawing.Point(1, 82);
            this.lvScreens.MultiSelect = false;
            this.lvScreens.Name = "lvScreens";
            this.lvScreens.Size = new System.Drawing.Size(414, 212);
            this.lvScreens.TabIndex = 1;
            this.lvScreens.UseCompatibleStateImageBehavior = false;
            this.lvScreens.View = System.Windows.Forms.View.Details;
            this.lvScreens.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lvScreens_MouseDoubleClick);
            this.lvScreens.SelectedIndexChanged += new System.EventHandler(this.lvScreens_SelectedIndexChanged);
            // 
            // chUID
            // 
            this.chUID.Text = "UID";
            this.chUID.Width = 150;
            // 
            // chName
            // 
            this.chName.Text = "用户名/备注名称";
            this.chName.Width = 120;
            // 
            // chIP
            // 
            this.chIP.Text = "IP";
            this.chIP.Width = 120;
            // 
            // gbShareScreenSetting
            // 
            this.gbShareScreenSetting.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbShareScreenSetting.BackColor = System.Drawing.Color.Transparent;
            this.gbShareScreenSetting.Controls.Add(this.label1);
            this.gbShareScreenSetting.Controls.Add(this.nudImageSeconds);
            this.gbShareScreenSetting.Controls.Add(this.rbAllUser);
            this.gbShareScreenSetting.Controls.Add(this.rbJustFriend);
            this.gbShareScreenSetting.Controls.Add(this.rbNone);
            this.gbShareScreenSetting.Location = new System.Drawing.Point(12, 31);
            this.gbShareScreenSetting.Name = "gbShareScreenSetting";
            this.gbShareScreenSetting.RoundWidth = 4;
            this.gbShareScreenSetting.Size = new System.Drawing.Size(392, 45);
            this.gbShareScreenSetting.TabIndex = 2;
            this.gbShareScreenSetting.TabStop = false;
            this.gbShareScreenSetting.Text = "屏幕共享设置";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(271, 20);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(53, 12);
            this.label1.TabIndex = 2;
            this.label1.Text = "发送间隔";
            // 
            // nudImageSeconds
            // 
            this.nudImageSeconds.Location = new System.Drawing.Point(330, 15);
            this.nudImageSeconds.Maximum = new decimal(new int[] {
            1000,
            0,
            0,
            0});
            this.nudImageSeconds.Name = "nudImageSeconds";
            this.nudImageSeconds.Size = new System.Drawing.Size(49, 21);
            this.nudImageSeconds.TabIndex = 1;
            this.nudImageSeconds.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.nudImageSeconds.Value = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudImageSeconds.ValueChanged += new System.EventHandler(this.nudImageSeconds_ValueChanged);
            // 
            // rbAllUser
            // 
            this.rbAllUser.AutoSize = true;
            this.rbAllUser.Location = new System.Drawing.Point(149, 20);
            this.rbAllUser.Name = "rbAllUser";
            this.rbAllUser.Size = new System.Drawing.Size(59, 16);
            this.rbAllUser.TabIndex = 0;
            this.rbAllUser.TabStop = true;
            this.rbAllUser.Text = "所有人";
            this.rbAllUser.UseVisualStyleBackColor = true;
            this.rbAllUser.CheckedChanged += new System.EventHandler(this.rbNone_CheckedChanged);
            // 
            // rbJustFriend
            // 
            this.rbJustFriend.AutoSize = true;
            this.rbJustFriend.Location = new System.Drawing.Point(84, 20);
            this.rbJustFriend.Name = "rbJustFriend";
            this.rbJustFriend.Size = new System.Drawing.Size(59, 16);
            this.rbJustFriend.TabIndex = 0;
            this.rbJustFriend.TabStop = true;
            this.rbJustFriend.Text = "仅好友";
            this.rbJustFriend.UseVisualStyleBackColor = true;
            this.rbJustFriend.CheckedChanged += new System.EventHandler(this.rbNone_CheckedChanged);
            // 
            // rbNone
            // 
            this.rbNone.AutoSize = true;
            this.rbNone.Location = new System.Drawing.Point(19, 20);
            this.rbNone.Name = "rbNone";
            this.rbNone.Size = new System.Drawing.Size(59, 16);
            this.rbNone.TabIndex = 0;
            this.rbNone.TabStop = true;
            this.rbNone.Text = "不共享";
            this.rbNone.UseVisualStyleBackColor = true;
            this.rbNone.CheckedChanged += new System.EventHandler(this.rbNone_CheckedChanged);
            // 
            // btnView
            // 
            this.btnView.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnView.BackColor = System.Drawing.Color.LightSkyBlue;
            this.btnView.BorderWidth = 1;
            this.btnView.Enabled = false;
            this.btnView.ImageLeftPosition = 0.1F;
            this.btnView.Location = new System.Drawing.Point(248, 300);
            this.btnView.Name = "btnView";
            this.btnView.RoundRectWidth = 2;
            this.btnView.Size = new System.Drawing.Size(75, 23);
            this.btnView.TabIndex = 3;
            this.btnView.Text = "查看(&V)";
            this.btnView.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnView.UseVisualStyleBackColor = false;
            this.btnView.Click += new System.EventHandler(this.btnView_Click);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.BackColor = System.Drawing.Color.LightSkyBlue;
            this.btnClose.BorderWidth = 1;
            this.btnClose.ImageLeftPosition = 0.1F;
            this.btnClose.Location = new System.Drawing.Point(329, 300);
            this.btnClose.Name = "btnClose";
            this.btnClose.RoundRectWidth = 2;
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 3;
            this.btnClose.Text = "关闭(&C)";
            this.btnClose.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnClose.UseVisualStyleBackColor = false;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnSearch
            // 
            this.btnSearch.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSearch.BackColor = System.Drawing.Color.LightSkyBlue;
            this.btnSearch.BorderWidth = 1;
            this.btnSearch.ImageLeftPosition = 0.1F;
            this.btnSearch.Location = new System.Drawing.Point(167, 300);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.RoundRectWidth = 2;
            this.btnSearch.Size = new System.Drawing.Size(75, 23);
            this.btnSearch.TabIndex = 3;
            this.btnSearch.Text = "刷新(&S)";
            this.btnSearch.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnSearch.UseVisualStyleBackColor = false;
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // tmrProgressBar
            // 
            this.tmrProgressBar.Interval = 10;
            this.tmrProgressBar.Tick += new System.EventHandler(this.tmrProgressBar_Tick);
            // 
            // lblOnlineUserCount
            // 
            this.lblOnlineUserCount.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblOnlineUserCount.AutoSize = true;
            this.lblOnlineUserCount.Location = new System.Drawing.Point(12, 304);
            this.lblOnlineUserCount.Name = "lblOnlineUserCount";
            this.lblOnlineUserCount.Size = new System.Drawing.Size(83, 12);
            this.lblOnlineUserCount.TabIndex = 4;
            this.lblOnlineUserCount.Text = "已连接用户数:";
            // 
            // ManageShareScreenForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.BackColor = System.Drawing.Color.LightSkyBlue;
            this.ClientLeft = 23;
            this.ClientSize = new System.Drawing.Size(416, 332);
            this.ClientTop = 205;
            this.Controls.Add(this.lblOnlineUserCount);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnSearch);
            this.Controls.Add(this.btnView);
            this.Controls.Add(this.pbSearch);
            this.Controls.Add(this.gbShareScreenSetting);
            this.Controls.Add(this.lvScreens);
            this.DoubleBuffered = true;
            this.MinimumSize = new System.Drawing.Size(335, 328);
            this.Name = "ManageShareScreenForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "共享屏幕管理";
            this.Load += new System.EventHandler(this.ManageShareScreenForm_Load);
            this.gbShareScreenSetting.ResumeLayout(false);
            this.gbShareScreenSetting.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudImageSeconds)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ColumnHeader chUID;
        private System.Windows.Forms.ColumnHeader chName;
        private MyButton btnView;
        private MyButton btnClose;
        private System.Windows.Forms.ColumnHeader chIP;
        private MyButton btnSearch;
        private System.Windows.Forms.Timer tmrProgressBar;
        private System.Windows.Forms.RadioButton rbAllUser;
        private System.Windows.Forms.RadioButton rbJustFriend;
        private System.Windows.Forms.RadioButton rbNone;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.NumericUpDown nudImageSeconds;
        private System.Windows.Forms.Label lblOnlineUserCount;
    }
}
