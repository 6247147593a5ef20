using FileSend.Properties;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using FileSend.MyControls;
using FileSend.Threads;

namespace FileSend.Forms
{
	public class ShareScreenForm : MyForm
	{
		private delegate void HandleScreenNodeDelegate(ShareScreenThread.ScreenNode newSN);

		private IContainer components = null;

		private Panel pnlScreen;

		private PictureBox pbScreen;

		private MyButton btnClose;

		private MyButton btnFullScreen;

		private ContextMenuStrip cmsMain;

		private System.Windows.Forms.Timer tmrCheckStaus;

		private MainForm faForm;

		private UserNode faUserNode;

		private bool _IsFullScreen;

		private Rectangle preFormRect = new Rectangle(0, 0, 400, 300);

		private Rectangle prePanelRect;

		private DateTime LastRevImageTime = DateTime.Now;

		private Bitmap MainImage = new Bitmap(1280, 1024);

		private ToolStripMenuItem 退出全屏XToolStripMenuItem;

		public bool IsFullScreen
		{
			get
			{
				return this._IsFullScreen;
			}
			set
			{
				if (this._IsFullScreen == value)
				{
					return;
				}
				this._IsFullScreen = value;
				if (this.IsFullScreen)
				{
					this.preFormRect = new Rectangle(base.Location, base.Size);
					this.prePanelRect = new Rectangle(this.pnlScreen.Location, this.pnlScreen.Size);
					base.FormBorderStyle = FormBorderStyle.None;
					base.Location = new Point(0, 0);
					base.Size = Screen.PrimaryScreen.Bounds.Size;
					base.Region = null;
					this.pnlScreen.Location = new Point(0, 0);
					this.pnlScreen.Size = Screen.PrimaryScreen.Bounds.Size;
					foreach (Control control in base.Controls)
					{
						control.Visible = false;
					}
					this.pnlScreen.Visible = true;
					base.IsShowTopic = false;
					base.TopMost = true;
				}
				else
				{
					foreach (Control control in base.Controls)
					{
						control.Visible = true;
					}
					base.BackgroundImage = null;
					base.IsShowTopic = true;
					base.TopMost = false;
					base.FormBorderStyle = FormBorderStyle.Sizable;
					base.Location = this.preFormRect.Location;
					base.Size = this.preFormRect.Size;
					this.pnlScreen.Location = this.prePanelRect.Location;
					this.pnlScreen.Size = this.prePanelRect.Size;
				}
			}
		}

		public ShareScreenForm(MainForm fatherForm, UserNode fatherUserNode)
		{
			this.InitializeComponent();
			this.faForm = fatherForm;
			this.faUserNode = fatherUserNode;
			this.Text = this.faUserNode.ItemInListView.Text + " 的屏幕";
		}

		internal void PushScreenNode(ShareScreenThread.ScreenNode newSN)
		{
			this.HandleScreenNode(newSN);
		}

		internal void HandleScreenNode(ShareScreenThread.ScreenNode newSN)
		{
			if (base.IsHandleCreated && !base.IsDisposed)
			{
				this._HandleScreenNode(newSN);
			}
		}

		private void _HandleScreenNode(ShareScreenThread.ScreenNode newSN)
		{
			Graphics.FromImage(newSN.screenImage).Dispose();
			this.pbScreen.Image = newSN.screenImage;
			this.LastRevImageTime = DateTime.Now;
		}

		private void ShareScreenForm_FormClosing(object sender, FormClosingEventArgs e)
		{
			this.faForm.UdpSendData(SharedFunction.XmlToByte("ShareScreen|DisConnect"), this.faUserNode.IP);
		}

		private void ShareScreenForm_KeyDown(object sender, KeyEventArgs e)
		{
			switch (e.KeyCode)
			{
			case Keys.Escape:
				this.IsFullScreen = false;
				break;
			case Keys.Return:
				if (e.Alt && !e.Control && !e.Shift)
				{
					this.IsFullScreen = (!this.IsFullScreen);
				}
				break;
			}
		}

		private void btnClose_Click(object sender, EventArgs e)
		{
			base.Close();
		}

		private void btnFullScreen_Click(object sender, EventArgs e)
		{
			this.IsFullScreen = true;
		}

		private void 退出全屏XToolStripMenuItem_Click(object sender, EventArgs e)
		{
			this.IsFullScreen = false;
		}

		private void cmsMain_Opening(object sender, CancelEventArgs e)
		{
			if (!this.IsFullScreen)
			{
				e.Cancel = true;
			}
		}

		private void ShareScreenForm_Paint(object sender, PaintEventArgs e)
		{
			if (this.IsFullScreen && this.pbScreen.Image != null)
			{
				Graphics graphics = e.Graphics;
				graphics.ResetTransform();
				checked
				{
					graphics.DrawImage(this.pbScreen.Image, 0 - base.Left, 0 - base.Top);
				}
			}
		}

		private void tmrCheckStaus_Tick(object sender, EventArgs e)
		{
			if (this.pbScreen.Image != null)
			{
				this.pbScreen.Size = this.pbScreen.Image.Size;
			}
			if ((DateTime.Now - this.LastRevImageTime).TotalSeconds > 10.0)
			{
				base.Close();
			}
		}

		private void ShareScreenForm_Resize(object sender, EventArgs e)
		{
			if (base.WindowState == FormWindowState.Maximized)
			{
				base.WindowState = FormWindowState.Normal;
				this.IsFullScreen = true;
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new Container();
			this.pnlScreen = new Panel();
			this.pbScreen = new PictureBox();
			this.btnClose = new MyButton();
			this.btnFullScreen = new MyButton();
			this.cmsMain = new ContextMenuStrip(this.components);
			this.退出全屏XToolStripMenuItem = new ToolStripMenuItem();
			this.tmrCheckStaus = new System.Windows.Forms.Timer(this.components);
			this.pnlScreen.SuspendLayout();
			((ISupportInitialize)this.pbScreen).BeginInit();
			this.cmsMain.SuspendLayout();
			base.SuspendLayout();
			this.pnlScreen.Anchor = (AnchorStyles.Bottom | AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.pnlScreen.AutoScroll = true;
			this.pnlScreen.BackColor = Color.Black;
			this.pnlScreen.Controls.Add(this.pbScreen);
			this.pnlScreen.Location = new Point(1, 31);
			this.pnlScreen.Name = "pnlScreen";
			this.pnlScreen.Size = new Size(587, 430);
			this.pnlScreen.TabIndex = 1;
			this.pbScreen.Location = new Point(0, 0);
			this.pbScreen.Name = "pbScreen";
			this.pbScreen.Size = new Size(213, 166);
			this.pbScreen.TabIndex = 0;
			this.pbScreen.TabStop = false;
			this.btnClose.Anchor = (AnchorStyles.Right | AnchorStyles.Bottom);
			this.btnClose.BorderWidth = 1;
			this.btnClose.ImageLeftPosition = 0.1f;
			this.btnClose.Location = new Point(502, 467);
			this.btnClose.Name = "btnClose";
			this.btnClose.RoundRectWidth = 2;
			this.btnClose.Size = new Size(75, 23);
			this.btnClose.TabIndex = 2;
			this.btnClose.Text = "关闭(&C)";
			this.btnClose.TextAlign = StringAlignment.Center;
			this.btnClose.UseVisualStyleBackColor = true;
			this.btnClose.Click += new EventHandler(this.btnClose_Click);
			this.btnFullScreen.Anchor = (AnchorStyles.Right | AnchorStyles.Bottom);
			this.btnFullScreen.BorderWidth = 1;
			this.btnFullScreen.ImageLeftPosition = 0.1f;
			this.btnFullScreen.Location = new Point(421, 467);
			this.btnFullScreen.Name = "btnFullScreen";
			this.btnFullScreen.RoundRectWidth = 2;
			this.btnFullScreen.Size = new Size(75, 23);
			this.btnFullScreen.TabIndex = 2;
			this.btnFullScreen.Text = "全屏(&F)";
			this.btnFullScreen.TextAlign = StringAlignment.Center;
			this.btnFullScreen.UseVisualStyleBackColor = true;
			this.btnFullScreen.Click += new EventHandler(this.btnFullScreen_Click);
			this.cmsMain.Items.AddRange(new ToolStripItem[]
			{
				this.退出全屏XToolStripMenuItem
			});
			this.cmsMain.Name = "cmsMain";
			this.cmsMain.Size = new Size(141, 26);
			this.cmsMain.Opening += new CancelEventHandler(this.cmsMain_Opening);
			this.退出全屏XToolStripMenuItem.Name = "退出全屏XToolStripMenuItem";
			this.退出全屏XToolStripMenuItem.Size = new Size(140, 22);
			this.退出全屏XToolStripMenuItem.Text = "退出全屏(&X)";
			this.退出全屏XToolStripMenuItem.Click += new EventHandler(this.退出全屏XToolStripMenuItem_Click);
			this.tmrCheckStaus.Enabled = true;
			this.tmrCheckStaus.Interval = 1000;
			this.tmrCheckStaus.Tick += new EventHandler(this.tmrCheckStaus_Tick);
			base.AutoScaleDimensions = new SizeF(6f, 12f);
			this.ClientLeft = 23;
			base.ClientSize = new Size(589, 497);
			this.ClientTop = -8;
			base.ContextMenuStrip = this.cmsMain;
			base.Controls.Add(this.pnlScreen);
			base.Controls.Add(this.btnFullScreen);
			base.Controls.Add(this.btnClose);
			base.DoubleBuffered = true;
			this.IsShowBackLogo = false;
			base.KeyPreview = true;
			base.Name = "ShareScreenForm";
			base.Paint += new PaintEventHandler(this.ShareScreenForm_Paint);
			base.FormClosing += new FormClosingEventHandler(this.ShareScreenForm_FormClosing);
			base.Resize += new EventHandler(this.ShareScreenForm_Resize);
			base.KeyDown += new KeyEventHandler(this.ShareScreenForm_KeyDown);
			this.pnlScreen.ResumeLayout(false);
			((ISupportInitialize)this.pbScreen).EndInit();
			this.cmsMain.ResumeLayout(false);
			base.ResumeLayout(false);
		}
	}
}
