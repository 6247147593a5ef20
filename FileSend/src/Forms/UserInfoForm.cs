/*
 * Shows one dialog in two modes: with no contact it edits the local user's nickname, signature and
 * head image, and with a contact it shows that contact's details read-only. The load handler picks
 * the mode from whether a contact was passed, hides or locks controls, then fills the fields
 * through RefrushUserInfo, which other threads may also call. A new head image, from a file dialog
 * or dropped on the picture box, is only held in NewHeadImage until OK. OK writes name, signature
 * and image into the main form's settings and starts broadcasts to online contacts; closing the
 * editable dialog clears the main form's InfoForm reference.
 */
#region

using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using FileSend.MyControls;

#endregion

namespace FileSend.Forms
{
    /// <summary>
    /// 个人设置与联系人资料
    /// </summary>
    public class UserInfoForm : MyForm
    {
        /// <summary>
        /// Main form whose settings, labels, head picture and broadcast methods this dialog reads
        /// and updates; both constructors set it.
        /// </summary>
        private MainForm faForm;
        /// <summary>
        /// Contact being viewed; null means the dialog edits the local user, and every mode check
        /// in this class tests this field.
        /// </summary>
        private UserNode faUserNode;
        /// <summary>
        /// Image picked in this session and not yet saved; it stays null until a file loads, and
        /// RefrushUserInfo prefers it over the saved image so a refresh does not drop the unsaved
        /// choice.
        /// </summary>
        private Image NewHeadImage;

        /// <summary>
        /// Lets RefrushUserInfo re-run itself on the UI thread through Invoke.
        /// </summary>
        delegate void RefrushUserInfoDelegate();

        private System.ComponentModel.IContainer components = null;
        private MyGroupBox gbHead;
        private PictureBox pbHead;
        private MyButton btnChangeHead;
        private Label lblDropTip;
        private Label lblUserName;
        private TextBox txtUserName;
        private Label lblPersonalNote;
        private TextBox txtPersonalNote;
        private Label lblUID;
        private TextBox txtUID;
        private Label lblOSVersion;
        private TextBox txtOSVersion;
        private Label lblSoftVersion;
        private TextBox txtSoftVersion;
        private Label lblRemarkName;
        private TextBox txtRemarkName;
        private Label lblGroupName;
        private TextBox txtGroupName;
        private Label lblIP;
        private TextBox txtIP;
        private MyButton btnOK;
        private MyButton btnCancel;

        #region 构造函数
        /// <summary>
        /// 个人设置：修改自己的昵称、个性签名和头像
        /// </summary>
        /// <param name="fatherForm">主窗体</param>
        public UserInfoForm(MainForm fatherForm)
        {
            InitializeComponent();
            // No contact is stored, so the load handler treats this instance as the own-profile
            // editor.
            faForm = fatherForm;
        }

        /// <summary>
        /// 查看联系人的资料（只读）
        /// </summary>
        /// <param name="fatherForm">主窗体</param>
        /// <param name="fatherUserNode">联系人</param>
        public UserInfoForm(MainForm fatherForm, UserNode fatherUserNode)
        {
            InitializeComponent();
            faForm = fatherForm;
            // A non-null contact switches the load handler into the read-only details layout.
            faUserNode = fatherUserNode;
        }
        #endregion

        #region 析构函数
        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.gbHead = new FileSend.MyControls.MyGroupBox();
            this.pbHead = new System.Windows.Forms.PictureBox();
            this.btnChangeHead = new FileSend.MyControls.MyButton();
            this.lblDropTip = new System.Windows.Forms.Label();
            this.lblUserName = new System.Windows.Forms.Label();
            this.txtUserName = new System.Windows.Forms.TextBox();
            this.lblPersonalNote = new System.Windows.Forms.Label();
            this.txtPersonalNote = new System.Windows.Forms.TextBox();
            this.lblUID = new System.Windows.Forms.Label();
            this.txtUID = new System.Windows.Forms.TextBox();
            this.lblOSVersion = new System.Windows.Forms.Label();
            this.txtOSVersion = new System.Windows.Forms.TextBox();
            this.lblSoftVersion = new System.Windows.Forms.Label();
            this.txtSoftVersion = new System.Windows.Forms.TextBox();
            this.lblRemarkName = new System.Windows.Forms.Label();
            this.txtRemarkName = new System.Windows.Forms.TextBox();
            this.lblGroupName = new System.Windows.Forms.Label();
            this.txtGroupName = new System.Windows.Forms.TextBox();
            this.lblIP = new System.Windows.Forms.Label();
            this.txtIP = new System.Windows.Forms.TextBox();
            this.btnOK = new FileSend.MyControls.MyButton();
            this.btnCancel = new FileSend.MyControls.MyButton();
            this.gbHead.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbHead)).BeginInit();
            this.SuspendLayout();
            // 
            // gbHead
            // 
            this.gbHead.BackColor = System.Drawing.Color.Transparent;
            this.gbHead.Controls.Add(this.pbHead);
            this.gbHead.Location = new System.Drawing.Point(12, 34);
            this.gbHead.Name = "gbHead";
            this.gbHead.RoundWidth = 6;
            this.gbHead.Size = new System.Drawing.Size(108, 114);
            this.gbHead.TabIndex = 0;
            this.gbHead.TabStop = false;
            this.gbHead.Text = "头像";
            // 
            // pbHead
            // 
            this.pbHead.AllowDrop = true;
            this.pbHead.BackColor = System.Drawing.Color.White;
            this.pbHead.Location = new System.Drawing.Point(6, 14);
            this.pbHead.Name = "pbHead";
            this.pbHead.Size = new System.Drawing.Size(96, 96);
            this.pbHead.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pbHead.TabIndex = 0;
            this.pbHead.TabStop = false;
            this.pbHead.DragDrop += new System.Windows.Forms.DragEventHandler(this.pbHead_DragDrop);
            this.pbHead.DragEnter += new System.Windows.Forms.DragEventHandler(this.pbHead_DragEnter);
            // 
            // btnChangeHead
            // 
            this.btnChangeHead.BorderWidth = 1;
            this.btnChangeHead.ImageLeftPosition = 0.1F;
            this.btnChangeHead.Location = new System.Drawing.Point(12, 154);
            this.btnChangeHead.Name = "btnChangeHead";
            this.btnChangeHead.RoundRectWidth = 2;
            this.btnChangeHead.Size = new System.Drawing.Size(108, 23);
            this.btnChangeHead.TabIndex = 1;
            this.btnChangeHead.Text = "更换头像(&H)";
            this.btnChangeHead.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnChangeHead.UseVisualStyleBackColor = true;
            this.btnChangeHead.Click += new System.EventHandler(this.btnChangeHead_Click);
            // 
            // lblDropTip
            // 
            this.lblDropTip.BackColor = System.Drawing.Color.Transparent;
            this.lblDropTip.ForeColor = System.Drawing.Color.DimGray;
            this.lblDropTip.Location = new System.Drawing.Point(12, 182);
            this.lblDropTip.Name = "lblDropTip";
            this.lblDropTip.Size = new System.Drawing.Size(108, 16);
            this.lblDropTip.TabIndex = 2;
            this.lblDropTip.Text = "可拖入图片作头像";
            this.lblDropTip.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lblUserName
            // 
            this.lblUserName.AutoSize = true;
            this.lblUserName.BackColor = System.Drawing.Color.Transparent;
            this.lblUserName.Location = new System.Drawing.Point(130, 41);
            this.lblUserName.Name = "lblUserName";
            this.lblUserName.Size = new System.Drawing.Size(35, 12);
            this.lblUserName.TabIndex = 3;
            this.lblUserName.Text = "昵称:";
            // 
            // txtUserName
            // 
            this.txtUserName.Location = new System.Drawing.Point(196, 37);
            this.txtUserName.Name = "txtUserName";
            this.txtUserName.Size = new System.Drawing.Size(150, 21);
            this.txtUserName.TabIndex = 4;
            // 
            // lblPersonalNote
            // 
            this.lblPersonalNote.AutoSize = true;
            this.lblPersonalNote.BackColor = System.Drawing.Color.Transparent;
            this.lblPersonalNote.Location = new System.Drawing.Point(130, 67);
            this.lblPersonalNote.Name = "lblPersonalNote";
            this.lblPersonalNote.Size = new System.Drawing.Size(59, 12);
            this.lblPersonalNote.TabIndex = 5;
            this.lblPersonalNote.Text = "个性签名:";
            // 
            // txtPersonalNote
            // 
            this.txtPersonalNote.Location = new System.Drawing.Point(196, 63);
            this.txtPersonalNote.Name = "txtPersonalNote";
            this.txtPersonalNote.Size = new System.Drawing.Size(150, 21);
            this.txtPersonalNote.TabIndex = 6;
            // 
            // lblUID
            // 
            this.lblUID.AutoSize = true;
            this.lblUID.BackColor = System.Drawing.Color.Transparent;
            this.lblUID.Location = new System.Drawing.Point(130, 93);
            this.lblUID.Name = "lblUID";
            this.lblUID.Size = new System.Drawing.Size(47, 12);
            this.lblUID.TabIndex = 7;
            this.lblUID.Text = "用户ID:";
            // 
            // txtUID
            // 
            this.txtUID.Location = new System.Drawing.Point(196, 89);
            this.txtUID.Name = "txtUID";
            this.txtUID.ReadOnly = true;
            this.txtUID.Size = new System.Drawing.Size(150, 21);
            this.txtUID.TabIndex = 8;
            // 
            // lblOSVersion
            // 
            this.lblOSVersion.AutoSize = true;
            this.lblOSVersion.BackColor = System.Drawing.Color.Transparent;
            this.lblOSVersion.Location = new System.Drawing.Point(130, 119);
            this.lblOSVersion.Name = "lblOSVersion";
            this.lblOSVersion.Size = new System.Drawing.Size(59, 12);
            this.lblOSVersion.TabIndex = 9;
            this.lblOSVersion.Text = "操作系统:";
            // 
            // txtOSVersion
            // 
            this.txtOSVersion.Location = new System.Drawing.Point(196, 115);
            this.txtOSVersion.Name = "txtOSVersion";
            this.txtOSVersion.ReadOnly = true;
            this.txtOSVersion.Size = new System.Drawing.Size(150, 21);
            this.txtOSVersion.TabIndex = 10;
            // 
            // lblSoftVersion
            // 
            this.lblSoftVersion.AutoSize = true;
            this.lblSoftVersion.BackColor = System.Drawing.Color.Transparent;
            this.lblSoftVersion.Location = new System.Drawing.Point(130, 145);
            this.lblSoftVersion.Name = "lblSoftVersion";
            this.lblSoftVersion.Size = new System.Drawing.Size(59, 12);
            this.lblSoftVersion.TabIndex = 11;
            this.lblSoftVersion.Text = "软件版本:";
            // 
            // txtSoftVersion
            // 
            this.txtSoftVersion.Location = new System.Drawing.Point(196, 141);
            this.txtSoftVersion.Name = "txtSoftVersion";
            this.txtSoftVersion.ReadOnly = true;
            this.txtSoftVersion.Size = new System.Drawing.Size(150, 21);
            this.txtSoftVersion.TabIndex = 12;
            // 
            // lblRemarkName
            // 
            this.lblRemarkName.AutoSize = true;
            this.lblRemarkName.BackColor = System.Drawing.Color.Transparent;
            this.lblRemarkName.Location = new System.Drawing.Point(130, 171);
            this.lblRemarkName.Name = "lblRemarkName";
            this.lblRemarkName.Size = new System.Drawing.Size(59, 12);
            this.lblRemarkName.TabIndex = 13;
            this.lblRemarkName.Text = "备注姓名:";
            // 
            // txtRemarkName
            // 
            this.txtRemarkName.Location = new System.Drawing.Point(196, 167);
            this.txtRemarkName.Name = "txtRemarkName";
            this.txtRemarkName.ReadOnly = true;
            this.txtRemarkName.Size = new System.Drawing.Size(150, 21);
            this.txtRemarkName.TabIndex = 14;
            // 
            // lblGroupName
            // 
            this.lblGroupName.AutoSize = true;
            this.lblGroupName.BackColor = System.Drawing.Color.Transparent;
            this.lblGroupName.Location = new System.Drawing.Point(130, 197);
            this.lblGroupName.Name = "lblGroupName";
            this.lblGroupName.Size = new System.Drawing.Size(35, 12);
            this.lblGroupName.TabIndex = 15;
            this.lblGroupName.Text = "分组:";
            // 
            // txtGroupName
            // 
            this.txtGroupName.Location = new System.Drawing.Point(196, 193);
            this.txtGroupName.Name = "txtGroupName";
            this.txtGroupName.ReadOnly = true;
            this.txtGroupName.Size = new System.Drawing.Size(150, 21);
            this.txtGroupName.TabIndex = 16;
            // 
            // lblIP
            // 
            this.lblIP.AutoSize = true;
            this.lblIP.BackColor = System.Drawing.Color.Transparent;
            this.lblIP.Location = new System.Drawing.Point(130, 223);
            this.lblIP.Name = "lblIP";
            this.lblIP.Size = new System.Drawing.Size(47, 12);
            this.lblIP.TabIndex = 17;
            this.lblIP.Text = "IP地址:";
            // 
            // txtIP
            // 
            this.txtIP.Location = new System.Drawing.Point(196, 219);
            this.txtIP.Name = "txtIP";
            this.txtIP.ReadOnly = true;
            this.txtIP.Size = new System.Drawing.Size(150, 21);
            this.txtIP.TabIndex = 18;
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.BorderWidth = 1;
            this.btnOK.ImageLeftPosition = 0.1F;
            this.btnOK.Location = new System.Drawing.Point(202, 252);
            this.btnOK.Name = "btnOK";
            this.btnOK.RoundRectWidth = 2;
            this.btnOK.Size = new System.Drawing.Size(69, 23);
            this.btnOK.TabIndex = 19;
            this.btnOK.Text = "确定";
            this.btnOK.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.BorderWidth = 1;
            this.btnCancel.ImageLeftPosition = 0.1F;
            this.btnCancel.Location = new System.Drawing.Point(277, 252);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.RoundRectWidth = 2;
            this.btnCancel.Size = new System.Drawing.Size(69, 23);
            this.btnCancel.TabIndex = 20;
            this.btnCancel.Text = "取消";
            this.btnCancel.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // UserInfoForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(358, 286);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.txtIP);
            this.Controls.Add(this.lblIP);
            this.Controls.Add(this.txtGroupName);
            this.Controls.Add(this.lblGroupName);
            this.Controls.Add(this.txtRemarkName);
            this.Controls.Add(this.lblRemarkName);
            this.Controls.Add(this.txtSoftVersion);
            this.Controls.Add(this.lblSoftVersion);
            this.Controls.Add(this.txtOSVersion);
            this.Controls.Add(this.lblOSVersion);
            this.Controls.Add(this.txtUID);
            this.Controls.Add(this.lblUID);
            this.Controls.Add(this.txtPersonalNote);
            this.Controls.Add(this.lblPersonalNote);
            this.Controls.Add(this.txtUserName);
            this.Controls.Add(this.lblUserName);
            this.Controls.Add(this.lblDropTip);
            this.Controls.Add(this.btnChangeHead);
            this.Controls.Add(this.gbHead);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.Name = "UserInfoForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "个人设置";
            this.Load += new System.EventHandler(this.UserInfoForm_Load);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.UserInfoForm_FormClosed);
            this.gbHead.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbHead)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        #region 事件方法
        /// <summary>
        /// 窗体载入时：个人设置可编辑，联系人资料只读
        /// </summary>
        private void UserInfoForm_Load(object sender, EventArgs e)
        {
            // With the designer positions, txtIP.Bottom is 219 + 21 = 240 and
            // txtSoftVersion.Bottom is 141 + 21 = 162, so the three hidden rows take 78 pixels off
            // the form height.
            if (faUserNode == null)
            {
                //个人设置没有备注姓名、分组和IP三行，窗口相应缩短
                int h = txtIP.Bottom - txtSoftVersion.Bottom;
                lblRemarkName.Visible = txtRemarkName.Visible = false;
                lblGroupName.Visible = txtGroupName.Visible = false;
                lblIP.Visible = txtIP.Visible = false;
                this.Height -= h;
            }
            else
            {
                // Viewing a contact: editing, image drop and OK are switched off, so the only way
                // out is the renamed cancel button, which also takes focus.
                txtUserName.ReadOnly = true;
                txtPersonalNote.ReadOnly = true;
                btnChangeHead.Visible = false;
                lblDropTip.Visible = false;
                pbHead.AllowDrop = false;
                btnOK.Visible = false;
                btnCancel.Text = "关闭";
                this.ActiveControl = btnCancel;
            }
            // Runs after the layout choice so the fields are filled for the chosen mode.
            RefrushUserInfo();
        }

        /// <summary>
        /// 刷新显示的资料，可在其它线程中调用
        /// </summary>
        public void RefrushUserInfo()
        {
            // Called from a worker thread, the method re-enters itself on the UI thread and
            // returns; Invoke blocks the caller until that run has finished.
            if (this.InvokeRequired)
            {
                this.Invoke(new RefrushUserInfoDelegate(RefrushUserInfo));
                return;
            }
            if (faUserNode == null)
            {
                // A fresh UserInfoNode is built only to read this machine's OS string, VM flag and
                // software version.
                UserInfoNode selfInfo = new UserInfoNode();
                txtUserName.Text = faForm.MainSetting.Name;
                txtPersonalNote.Text = faForm.MainSetting.PersonalNote;
                txtUID.Text = faForm.MainSetting.UID;
                txtOSVersion.Text = GetOSString(selfInfo.OSVersionString, selfInfo.IsVMRun);
                txtSoftVersion.Text = selfInfo.SoftVersion;
                // An unsaved image picked in this dialog wins over the saved one, so a refresh
                // while editing keeps the preview.
                pbHead.Image = (NewHeadImage != null) ? NewHeadImage : faForm.MainSetting.UserImage;
            }
            else
            {
                // The title names the contact, replacing the designer's own-settings title.
                this.Text = string.Format("{0} 的资料", faUserNode.UserName);
                txtUserName.Text = faUserNode.UserName;
                txtPersonalNote.Text = faUserNode.PersonalNote;
                txtUID.Text = faUserNode.UID;
                txtOSVersion.Text = GetOSString(faUserNode.OSVersionString, faUserNode.IsVMRun);
                // A contact's SoftVersion may be null; it is shown as empty text.
                txtSoftVersion.Text = (faUserNode.SoftVersion == null) ? string.Empty : faUserNode.SoftVersion.ToString();
                txtRemarkName.Text = faUserNode.RemarkName;
                txtGroupName.Text = faUserNode.GroupName;
                // An offline contact shows a fixed offline text instead of an address, and its
                // UserBlackImage instead of its normal head image.
                txtIP.Text = faUserNode.IsUserOnline() ? faUserNode.IP.ToString() : "离线";
                pbHead.Image = faUserNode.IsUserOnline() ? faUserNode.UserImage : faUserNode.UserBlackImage;
            }
            this.Invalidate();
        }

        private static string GetOSString(string OSVersionString, bool IsVMRun)
        {
            // Appends a virtual-machine marker to the OS text when the flag is set; otherwise the
            // text passes through unchanged.
            return IsVMRun ? OSVersionString + " (虚拟机)" : OSVersionString;
        }

        /// <summary>
        /// 选择图片文件作为新头像
        /// </summary>
        private void btnChangeHead_Click(object sender, EventArgs e)
        {
            OpenFileDialog ofd = new OpenFileDialog();
            ofd.Filter = "JPEG图像(*.JPG)|*.jpg|Windows 位图(*.BMP)|*.bmp|GIF 图像(*.GIF)|*.gif|ICON 图标文件(*.ICO)|*.ico|PNG 图像(*.PNG)|*.png|TIFF 图像(*.TIF)|*.tif|所有图像文件(*.JPG;*.BMP;*.GIF;*.ICO;*.PNG;*.TIF)|*.jpg;*.bmp;*.gif;*.ico;*.png;*.tif";
            // FilterIndex is 1-based, so 7 preselects the last entry, the combined filter for all
            // six image types.
            ofd.FilterIndex = 7;
            if (ofd.ShowDialog() == DialogResult.OK)
            {
                LoadHeadImage(ofd.FileName);
            }
        }

        /// <summary>
        /// 拖动图片文件到头像
        /// </summary>
        private void pbHead_DragEnter(object sender, DragEventArgs e)
        {
            // Effect starts at None and the main form's handler decides; it accepts only a single
            // file with one of six image extensions, so any other non-file data keeps the None set
            // here.
            e.Effect = DragDropEffects.None;
            faForm.pbUserHead_DragEnter(sender, e);
        }

        /// <summary>
        /// 将拖入的图片设为新头像
        /// </summary>
        private void pbHead_DragDrop(object sender, DragEventArgs e)
        {
            // Only the first dropped path is used; DragEnter has already limited drops to exactly
            // one image file.
            LoadHeadImage(((string[])e.Data.GetData(DataFormats.FileDrop, false))[0]);
        }

        /// <summary>
        /// 读入图片，调整为头像大小后显示，确定时才保存
        /// </summary>
        private void LoadHeadImage(string FileName)
        {
            try
            {
                // The file-backed image is released at the end of the using block; the new Bitmap
                // built from it is what GetFixImage receives.
                using (Image srcImage = Image.FromFile(FileName))
                {
                    NewHeadImage = SharedFunction.GetFixImage(new Bitmap(srcImage));
                }
                // Only the preview changes here; settings are written in btnOK_Click.
                pbHead.Image = NewHeadImage;
            }
            catch (Exception)
            {
                // Any failure in loading or fitting lands here and leaves NewHeadImage unchanged.
                MessageBox.Show(string.Format("文件 {0} 不是有效的图像文件!", FileName), "文件内容不匹配", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// 保存个人设置，更新主窗体并通知在线的联系人
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            // The nickname is trimmed first, so an entry of only spaces counts as empty.
            string UserName = txtUserName.Text.Trim();
            if (UserName == string.Empty)
            {
                MessageBox.Show("用户昵称不能为空,请重新输入!", "请输入", MessageBoxButtons.OK, MessageBoxIcon.Information);
                txtUserName.Focus();
                return;
            }
            // A false result from SharedFunction.IsUserNameLegal is reported to the user as a
            // nickname that is too long.
            if (!SharedFunction.IsUserNameLegal(UserName))
            {
                MessageBox.Show("用户昵称过长,请重新输入!", "请输入", MessageBoxButtons.OK, MessageBoxIcon.Information);
                txtUserName.Focus();
                return;
            }

            FileSendSetting MainSetting = faForm.MainSetting;
            // Name and signature are stored, shown on the main form and broadcast only if one of
            // them changed, so OK with no edits sends nothing.
            if (MainSetting.Name != UserName || MainSetting.PersonalNote != txtPersonalNote.Text)
            {
                MainSetting.Name = UserName;
                MainSetting.PersonalNote = txtPersonalNote.Text;
                faForm.lblUserName.Text = UserName;
                faForm.lblPersonalNote.Text = txtPersonalNote.Text;
                faForm.BroadcastSelfInfo();
            }
            // The head image is handled separately and only when a new one was loaded; the main
            // form's picture box gets a clone, so it and the settings hold different Image
            // objects.
            if (NewHeadImage != null)
            {
                MainSetting.UserImage = NewHeadImage;
                faForm.pbUserHead.Image = (Image)NewHeadImage.Clone();
                faForm.BroadcastSelfHeadIcon();
            }
            this.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// 关闭个人设置后允许再次打开
        /// </summary>
        private void UserInfoForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Only the own-profile instance is tracked in MainForm.InfoForm; clearing it lets the
            // settings menu open a new dialog, while contact views leave the field alone.
            if (faUserNode == null)
            {
                faForm.InfoForm = null;
            }
        }
        #endregion
    }
}
