/*
 * Shows the chat history kept in the parent MainForm's OleDb database. Contacts from the friend
 * list, the online list and the Users table are built into a two-level tree of group nodes and
 * contact nodes. Selecting a contact counts its ChatHistory rows, fills the page combo box and
 * shows one page in the rich text box. The paging buttons, the combo box and the Go button all end
 * in DisplayPage, which re-queries with an offset and a row count. Search, delete and export use
 * faForm's shared command, while import opens its own temporary connection; import and export
 * shrink the window into a progress strip between StartUseProgressBar and EndUseProgressBar.
 */
using System;
using System.IO;
using System.Collections;
using System.Windows.Forms;
using System.Data;
using System.Drawing;
using System.ComponentModel;
using System.Data.OleDb;
using System.Reflection;
using FileSend.MyControls;

namespace FileSend.Forms
{	
	/// <summary>
	/// Message manager window: contacts are grouped in a tree, and the selected contact's messages
	/// are shown in pages of ChatPageSize. All queries go through the parent form's shared command,
	/// so each use clears its Parameters afterwards.
	/// </summary>
	public class HistoryForm : MyForm
	{
		/// <summary>
		/// Rows per page. The page count in tvUsers_AfterSelect and the Fill offset in DisplayPage
		/// both use it, so changing it keeps the two in step.
		/// </summary>
		private const int ChatPageSize = 30;
		/// <summary>
		/// The owning MainForm, set once in the constructor. It supplies the connection and shared
		/// command, the friend and online lists, the small icons and the user's own settings.
		/// </summary>
		private MainForm faForm;
		/// <summary>
		/// Maps UID to that contact's tree node. It is filled only in AddNodesToGroup, and its keys
		/// are checked before adding anyone from the Users table.
		/// </summary>
		private Hashtable userList = new Hashtable();
		/// <summary>
		/// Window geometry saved by StartUseProgressBar and put back by EndUseProgressBar. The
		/// values only mean something between those two calls.
		/// </summary>
		private Point frmLocation;
		private Size frmSize;
		private Size minSize;

		/// <summary>
		/// The tree is not filled here. HistoryForm_Load does that through InitHistoryForm, after
		/// faForm has been set.
		/// </summary>
		public HistoryForm(MainForm fatherFrom)
		{
			InitializeComponent();
			faForm = fatherFrom;
		}

		/// <summary>
		/// Set by the first OnLoad. Later calls skip base.OnLoad, so HistoryForm_Load and its tree
		/// rebuild do not run a second time.
		/// </summary>
		private bool loadRaised;
		/// <summary>
		/// Load runs once, as on Windows. Mono raises it again when ShowInTaskbar recreates the handle
		/// (StartUseProgressBar), where the strip-sized form makes SplitterDistance throw and ends the
		/// message loop.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			if(loadRaised)
			{
				return;
			}
			loadRaised = true;
			base.OnLoad(e);
		}

		#region Containers and Components
		/// <summary>
		/// Owns the context menu and the image list that are created with it, and is disposed in
		/// Dispose.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.TreeView tvUsers;
		private System.Windows.Forms.ImageList ilUsers;
		private FileSend.MyControls.MyRichTextBox rtbChatHistory;
		private FileSend.MyControls.MyGroupBox gbUsers;
		private FileSend.MyControls.MyGroupBox gbChatHistory;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private FileSend.MyControls.MyButton btnGo;
		private System.Windows.Forms.ComboBox cbPages;
		private System.Windows.Forms.SplitContainer scChatHistory;
		private System.Windows.Forms.Label lblPages;
		private FileSend.MyControls.MyButton btnEnd;
		private FileSend.MyControls.MyButton btnNext;
		private FileSend.MyControls.MyButton btnPre;
		private FileSend.MyControls.MyButton btnFirst;
		private System.Windows.Forms.Label lblCurrentPage;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		private FileSend.MyControls.MyToolStrip myToolStrip1;
		private System.Windows.Forms.ToolStripSplitButton btnGuideAndExport;
		private System.Windows.Forms.ToolStripButton btnDelete;
		private System.Windows.Forms.ToolStripButton btnRefrush;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripLabel toolStripLabel1;
		private System.Windows.Forms.ToolStripComboBox cbSearchUser;
		private System.Windows.Forms.ToolStripLabel toolStripLabel2;
		private System.Windows.Forms.ToolStripTextBox txtSearchContent;
		private System.Windows.Forms.ToolStripButton btnSearch;
		private System.Windows.Forms.ToolStripMenuItem 导入消息记录ToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem 备份消息记录ToolStripMenuItem;
		private FileSend.MyControls.MyProgressBar pbGuide;
		private System.Windows.Forms.ContextMenuStrip cmsHistory;
		private System.Windows.Forms.ToolStripMenuItem 导出消息记录ToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem 删除消息记录ToolStripMenuItem;

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Besides the layout, the event wiring here connects the handlers below. For example, a
		/// change of cbPages selection reaches btnGo_Click through cbPages_SelectedIndexChanged.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(HistoryForm));
			this.tvUsers = new System.Windows.Forms.TreeView();
			this.cmsHistory = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.导出消息记录ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.删除消息记录ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.ilUsers = new System.Windows.Forms.ImageList(this.components);
			this.rtbChatHistory = new FileSend.MyControls.MyRichTextBox();
			this.gbUsers = new FileSend.MyControls.MyGroupBox();
			this.gbChatHistory = new FileSend.MyControls.MyGroupBox();
			this.scChatHistory = new System.Windows.Forms.SplitContainer();
			this.btnEnd = new FileSend.MyControls.MyButton();
			this.btnNext = new FileSend.MyControls.MyButton();
			this.btnPre = new FileSend.MyControls.MyButton();
			this.btnFirst = new FileSend.MyControls.MyButton();
			this.btnGo = new FileSend.MyControls.MyButton();
			this.lblCurrentPage = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.lblPages = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.cbPages = new System.Windows.Forms.ComboBox();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.myToolStrip1 = new FileSend.MyControls.MyToolStrip();
			this.btnGuideAndExport = new System.Windows.Forms.ToolStripSplitButton();
			this.导入消息记录ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.备份消息记录ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.btnDelete = new System.Windows.Forms.ToolStripButton();
			this.btnRefrush = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
			this.cbSearchUser = new System.Windows.Forms.ToolStripComboBox();
			this.toolStripLabel2 = new System.Windows.Forms.ToolStripLabel();
			this.txtSearchContent = new System.Windows.Forms.ToolStripTextBox();
			this.btnSearch = new System.Windows.Forms.ToolStripButton();
			this.pbGuide = new FileSend.MyControls.MyProgressBar();
			this.cmsHistory.SuspendLayout();
			this.gbUsers.SuspendLayout();
			this.gbChatHistory.SuspendLayout();
			this.scChatHistory.Panel1.SuspendLayout();
			this.scChatHistory.Panel2.SuspendLayout();
			this.scChatHistory.SuspendLayout();
			this.myToolStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// tvUsers
			// 
			this.tvUsers.ContextMenuStrip = this.cmsHistory;
			this.tvUsers.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tvUsers.HideSelection = false;
			this.tvUsers.ImageIndex = 0;
			this.tvUsers.ImageList = this.ilUsers;
			this.tvUsers.ItemHeight = 20;
			this.tvUsers.Location = new System.Drawing.Point(3, 16);
			this.tvUsers.Name = "tvUsers";
			this.tvUsers.SelectedImageIndex = 0;
			this.tvUsers.Size = new System.Drawing.Size(180, 407);
			this.tvUsers.TabIndex = 0;
			this.tvUsers.MouseClick += new System.Windows.Forms.MouseEventHandler(this.tvUsers_MouseClick);
			this.tvUsers.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvUsers_AfterSelect);
			// 
			// cmsHistory
			// 
			this.cmsHistory.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.导出消息记录ToolStripMenuItem,
            this.删除消息记录ToolStripMenuItem});
			this.cmsHistory.Name = "cmsHistory";
			this.cmsHistory.Size = new System.Drawing.Size(147, 48);
			this.cmsHistory.Opening += new System.ComponentModel.CancelEventHandler(this.cmsHistory_Opening);
			// 
			// 导出消息记录ToolStripMenuItem
			// 
			this.导出消息记录ToolStripMenuItem.Name = "导出消息记录ToolStripMenuItem";
			this.导出消息记录ToolStripMenuItem.Size = new System.Drawing.Size(146, 22);
			this.导出消息记录ToolStripMenuItem.Text = "导出消息记录";
			this.导出消息记录ToolStripMenuItem.Click += new System.EventHandler(this.导出消息记录ToolStripMenuItem_Click);
			// 
			// 删除消息记录ToolStripMenuItem
			// 
			this.删除消息记录ToolStripMenuItem.Name = "删除消息记录ToolStripMenuItem";
			this.删除消息记录ToolStripMenuItem.Size = new System.Drawing.Size(146, 22);
			this.删除消息记录ToolStripMenuItem.Text = "删除消息记录";
			this.删除消息记录ToolStripMenuItem.Click += new System.EventHandler(this.删除消息记录ToolStripMenuItem_Click);
			// 
			// ilUsers
			// 
			this.ilUsers.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilUsers.ImageStream")));
			this.ilUsers.TransparentColor = System.Drawing.Color.Transparent;
			this.ilUsers.Images.SetKeyName(0, "History.png");
			this.ilUsers.Images.SetKeyName(1, "NoHead");
			// 
			// rtbChatHistory
			// 
			this.rtbChatHistory.BackColor = System.Drawing.Color.White;
			this.rtbChatHistory.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.rtbChatHistory.Dock = System.Windows.Forms.DockStyle.Fill;
			this.rtbChatHistory.Location = new System.Drawing.Point(0, 0);
			this.rtbChatHistory.Name = "rtbChatHistory";
			this.rtbChatHistory.ReadOnly = true;
			this.rtbChatHistory.Size = new System.Drawing.Size(554, 381);
			this.rtbChatHistory.TabIndex = 1;
			this.rtbChatHistory.Text = "";
			// 
			// gbUsers
			// 
			this.gbUsers.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left))));
			this.gbUsers.Controls.Add(this.tvUsers);
			this.gbUsers.Location = new System.Drawing.Point(3, 88);
			this.gbUsers.Name = "gbUsers";
			this.gbUsers.RoundWidth = 4;
			this.gbUsers.Size = new System.Drawing.Size(186, 426);
			this.gbUsers.TabIndex = 2;
			this.gbUsers.TabStop = false;
			this.gbUsers.Text = "消息分组";
			// 
			// gbChatHistory
			// 
			this.gbChatHistory.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.gbChatHistory.Controls.Add(this.scChatHistory);
			this.gbChatHistory.Location = new System.Drawing.Point(195, 88);
			this.gbChatHistory.Name = "gbChatHistory";
			this.gbChatHistory.RoundWidth = 4;
			this.gbChatHistory.Size = new System.Drawing.Size(560, 426);
			this.gbChatHistory.TabIndex = 2;
			this.gbChatHistory.TabStop = false;
			this.gbChatHistory.Text = "聊天记录";
			// 
			// scChatHistory
			// 
			this.scChatHistory.Dock = System.Windows.Forms.DockStyle.Fill;
			this.scChatHistory.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
			this.scChatHistory.Location = new System.Drawing.Point(3, 16);
			this.scChatHistory.Name = "scChatHistory";
			this.scChatHistory.Orientation = System.Windows.Forms.Orientation.Horizontal;
			this.scChatHistory.Panel2MinSize = 23;
			// 
			// scChatHistory.Panel1
			// 
			this.scChatHistory.Panel1.Controls.Add(this.rtbChatHistory);
			// 
			// scChatHistory.Panel2
			// 
			this.scChatHistory.Panel2.Controls.Add(this.btnEnd);
			this.scChatHistory.Panel2.Controls.Add(this.btnNext);
			this.scChatHistory.Panel2.Controls.Add(this.btnPre);
			this.scChatHistory.Panel2.Controls.Add(this.btnFirst);
			this.scChatHistory.Panel2.Controls.Add(this.btnGo);
			this.scChatHistory.Panel2.Controls.Add(this.lblCurrentPage);
			this.scChatHistory.Panel2.Controls.Add(this.label3);
			this.scChatHistory.Panel2.Controls.Add(this.lblPages);
			this.scChatHistory.Panel2.Controls.Add(this.label1);
			this.scChatHistory.Panel2.Controls.Add(this.label2);
			this.scChatHistory.Panel2.Controls.Add(this.cbPages);
			this.scChatHistory.Panel2.Paint += new System.Windows.Forms.PaintEventHandler(this.scChatHistory_Panel2_Paint);
			this.scChatHistory.Size = new System.Drawing.Size(554, 407);
			this.scChatHistory.SplitterDistance = 381;
			this.scChatHistory.SplitterWidth = 1;
			this.scChatHistory.TabIndex = 3;
			// 
			// btnEnd
			// 
			this.btnEnd.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnEnd.BorderWidth = 1;
			this.btnEnd.Font = new System.Drawing.Font("Aharoni", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(177)));
			this.btnEnd.ImageLeftPosition = 0.1F;
			this.btnEnd.Location = new System.Drawing.Point(360, 4);
			this.btnEnd.Name = "btnEnd";
			this.btnEnd.RoundRectWidth = 2;
			this.btnEnd.Size = new System.Drawing.Size(22, 20);
			this.btnEnd.TabIndex = 3;
			this.btnEnd.Text = ">|";
			this.btnEnd.TextAlign = System.Drawing.StringAlignment.Center;
			this.btnEnd.UseVisualStyleBackColor = true;
			this.btnEnd.Click += new System.EventHandler(this.btnEnd_Click);
			// 
			// btnNext
			// 
			this.btnNext.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnNext.BorderWidth = 1;
			this.btnNext.Font = new System.Drawing.Font("Aharoni", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(177)));
			this.btnNext.ImageLeftPosition = 0.1F;
			this.btnNext.Location = new System.Drawing.Point(332, 4);
			this.btnNext.Name = "btnNext";
			this.btnNext.RoundRectWidth = 2;
			this.btnNext.Size = new System.Drawing.Size(22, 20);
			this.btnNext.TabIndex = 3;
			this.btnNext.Text = ">";
			this.btnNext.TextAlign = System.Drawing.StringAlignment.Center;
			this.btnNext.UseVisualStyleBackColor = true;
			this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
			// 
			// btnPre
			// 
			this.btnPre.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnPre.BorderWidth = 1;
			this.btnPre.Font = new System.Drawing.Font("Aharoni", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(177)));
			this.btnPre.ImageLeftPosition = 0.1F;
			this.btnPre.Location = new System.Drawing.Point(272, 4);
			this.btnPre.Name = "btnPre";
			this.btnPre.RoundRectWidth = 2;
			this.btnPre.Size = new System.Drawing.Size(22, 20);
			this.btnPre.TabIndex = 3;
			this.btnPre.Text = "<";
			this.btnPre.TextAlign = System.Drawing.StringAlignment.Center;
			this.btnPre.UseVisualStyleBackColor = true;
			this.btnPre.Click += new System.EventHandler(this.btnPre_Click);
			// 
			// btnFirst
			// 
			this.btnFirst.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnFirst.BorderWidth = 1;
			this.btnFirst.Font = new System.Drawing.Font("Aharoni", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(177)));
			this.btnFirst.ImageLeftPosition = 0.1F;
			this.btnFirst.Location = new System.Drawing.Point(244, 4);
			this.btnFirst.Name = "btnFirst";
			this.btnFirst.RoundRectWidth = 2;
			this.btnFirst.Size = new System.Drawing.Size(22, 20);
			this.btnFirst.TabIndex = 3;
			this.btnFirst.Text = "|<";
			this.btnFirst.TextAlign = System.Drawing.StringAlignment.Center;
			this.btnFirst.UseVisualStyleBackColor = true;
			this.btnFirst.Click += new System.EventHandler(this.btnFirst_Click);
			// 
			// btnGo
			// 
			this.btnGo.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.btnGo.BorderWidth = 1;
			this.btnGo.Image = ((System.Drawing.Image)(resources.GetObject("btnGo.Image")));
			this.btnGo.ImageLeftPosition = 1F;
			this.btnGo.Location = new System.Drawing.Point(523, 4);
			this.btnGo.Name = "btnGo";
			this.btnGo.RoundRectWidth = 2;
			this.btnGo.Size = new System.Drawing.Size(17, 18);
			this.btnGo.TabIndex = 2;
			this.btnGo.TextAlign = System.Drawing.StringAlignment.Center;
			this.btnGo.UseVisualStyleBackColor = true;
			this.btnGo.Click += new System.EventHandler(this.btnGo_Click);
			this.btnGo.MouseDown += new System.Windows.Forms.MouseEventHandler(this.btnGo_MouseDown);
			this.btnGo.MouseUp += new System.Windows.Forms.MouseEventHandler(this.btnGo_MouseUp);
			// 
			// lblCurrentPage
			// 
			this.lblCurrentPage.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.lblCurrentPage.AutoSize = true;
			this.lblCurrentPage.BackColor = System.Drawing.Color.Transparent;
			this.lblCurrentPage.Location = new System.Drawing.Point(309, 7);
			this.lblCurrentPage.Name = "lblCurrentPage";
			this.lblCurrentPage.Size = new System.Drawing.Size(13, 13);
			this.lblCurrentPage.TabIndex = 0;
			this.lblCurrentPage.Text = "0";
			// 
			// label3
			// 
			this.label3.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.label3.AutoSize = true;
			this.label3.BackColor = System.Drawing.Color.Transparent;
			this.label3.Location = new System.Drawing.Point(3, 6);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(34, 13);
			this.label3.TabIndex = 0;
			this.label3.Text = "当前:";
			// 
			// lblPages
			// 
			this.lblPages.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblPages.AutoSize = true;
			this.lblPages.BackColor = System.Drawing.Color.Transparent;
			this.lblPages.Location = new System.Drawing.Point(40, 6);
			this.lblPages.Name = "lblPages";
			this.lblPages.Size = new System.Drawing.Size(24, 13);
			this.lblPages.TabIndex = 0;
			this.lblPages.Text = "0/0";
			// 
			// label1
			// 
			this.label1.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.label1.AutoSize = true;
			this.label1.BackColor = System.Drawing.Color.Transparent;
			this.label1.Location = new System.Drawing.Point(399, 6);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(31, 13);
			this.label1.TabIndex = 0;
			this.label1.Text = "转到";
			// 
			// label2
			// 
			this.label2.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.label2.AutoSize = true;
			this.label2.BackColor = System.Drawing.Color.Transparent;
			this.label2.Location = new System.Drawing.Point(500, 6);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(19, 13);
			this.label2.TabIndex = 0;
			this.label2.Text = "页";
			// 
			// cbPages
			// 
			this.cbPages.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.cbPages.FormattingEnabled = true;
			this.cbPages.Location = new System.Drawing.Point(434, 3);
			this.cbPages.Name = "cbPages";
			this.cbPages.Size = new System.Drawing.Size(60, 21);
			this.cbPages.TabIndex = 1;
			this.cbPages.SelectedIndexChanged += new System.EventHandler(this.cbPages_SelectedIndexChanged);
			this.cbPages.KeyDown += new System.Windows.Forms.KeyEventHandler(this.cbPages_KeyDown);
			// 
			// tabPage1
			// 
			this.tabPage1.Location = new System.Drawing.Point(4, 19);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
			this.tabPage1.Size = new System.Drawing.Size(192, 77);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "tabPage1";
			this.tabPage1.UseVisualStyleBackColor = true;
			// 
			// tabPage2
			// 
			this.tabPage2.Location = new System.Drawing.Point(4, 19);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
			this.tabPage2.Size = new System.Drawing.Size(192, 77);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = "tabPage2";
			this.tabPage2.UseVisualStyleBackColor = true;
			// 
			// myToolStrip1
			// 
			this.myToolStrip1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.myToolStrip1.AutoSize = false;
			this.myToolStrip1.BackColor = System.Drawing.Color.Transparent;
			this.myToolStrip1.Dock = System.Windows.Forms.DockStyle.None;
			this.myToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.myToolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnGuideAndExport,
            this.btnDelete,
            this.btnRefrush,
            this.toolStripSeparator1,
            this.toolStripLabel1,
            this.cbSearchUser,
            this.toolStripLabel2,
            this.txtSearchContent,
            this.btnSearch});
			this.myToolStrip1.Location = new System.Drawing.Point(3, 35);
			this.myToolStrip1.Name = "myToolStrip1";
			this.myToolStrip1.Size = new System.Drawing.Size(752, 50);
			this.myToolStrip1.TabIndex = 3;
			this.myToolStrip1.Text = "myToolStrip1";
			// 
			// btnGuideAndExport
			// 
			this.btnGuideAndExport.AutoSize = false;
			this.btnGuideAndExport.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.导入消息记录ToolStripMenuItem,
            this.备份消息记录ToolStripMenuItem});
			this.btnGuideAndExport.Image = ((System.Drawing.Image)(resources.GetObject("btnGuideAndExport.Image")));
			this.btnGuideAndExport.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.btnGuideAndExport.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnGuideAndExport.Name = "btnGuideAndExport";
			this.btnGuideAndExport.Size = new System.Drawing.Size(120, 30);
			this.btnGuideAndExport.Text = "导入和备份";
			this.btnGuideAndExport.ButtonClick += new System.EventHandler(this.btnGuideAndExport_ButtonClick);
			// 
			// 导入消息记录ToolStripMenuItem
			// 
			this.导入消息记录ToolStripMenuItem.Name = "导入消息记录ToolStripMenuItem";
			this.导入消息记录ToolStripMenuItem.Size = new System.Drawing.Size(146, 22);
			this.导入消息记录ToolStripMenuItem.Text = "导入消息记录";
			this.导入消息记录ToolStripMenuItem.Click += new System.EventHandler(this.导入消息记录ToolStripMenuItem_Click);
			// 
			// 备份消息记录ToolStripMenuItem
			// 
			this.备份消息记录ToolStripMenuItem.Name = "备份消息记录ToolStripMenuItem";
			this.备份消息记录ToolStripMenuItem.Size = new System.Drawing.Size(146, 22);
			this.备份消息记录ToolStripMenuItem.Text = "备份消息记录";
			this.备份消息记录ToolStripMenuItem.Click += new System.EventHandler(this.备份消息记录ToolStripMenuItem_Click);
			// 
			// btnDelete
			// 
			this.btnDelete.AutoSize = false;
			this.btnDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnDelete.Image")));
			this.btnDelete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.btnDelete.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnDelete.Name = "btnDelete";
			this.btnDelete.Size = new System.Drawing.Size(30, 30);
			this.btnDelete.Text = "删除";
			this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
			// 
			// btnRefrush
			// 
			this.btnRefrush.AutoSize = false;
			this.btnRefrush.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnRefrush.Image = ((System.Drawing.Image)(resources.GetObject("btnRefrush.Image")));
			this.btnRefrush.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.btnRefrush.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnRefrush.Name = "btnRefrush";
			this.btnRefrush.Size = new System.Drawing.Size(30, 30);
			this.btnRefrush.Text = "刷新";
			this.btnRefrush.Click += new System.EventHandler(this.btnRefrush_Click);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 50);
			// 
			// toolStripLabel1
			// 
			this.toolStripLabel1.Name = "toolStripLabel1";
			this.toolStripLabel1.Size = new System.Drawing.Size(55, 47);
			this.toolStripLabel1.Text = "查找范围";
			// 
			// cbSearchUser
			// 
			this.cbSearchUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbSearchUser.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cbSearchUser.Items.AddRange(new object[] {
            "全部"});
			this.cbSearchUser.Name = "cbSearchUser";
			this.cbSearchUser.Size = new System.Drawing.Size(121, 50);
			// 
			// toolStripLabel2
			// 
			this.toolStripLabel2.Name = "toolStripLabel2";
			this.toolStripLabel2.Size = new System.Drawing.Size(55, 47);
			this.toolStripLabel2.Text = "查找内容";
			// 
			// txtSearchContent
			// 
			this.txtSearchContent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.txtSearchContent.Name = "txtSearchContent";
			this.txtSearchContent.Size = new System.Drawing.Size(100, 50);
			this.txtSearchContent.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtSearchContent_KeyDown);
			// 
			// btnSearch
			// 
			this.btnSearch.AutoSize = false;
			this.btnSearch.Image = ((System.Drawing.Image)(resources.GetObject("btnSearch.Image")));
			this.btnSearch.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.btnSearch.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnSearch.Name = "btnSearch";
			this.btnSearch.Size = new System.Drawing.Size(80, 25);
			this.btnSearch.Text = "立即查找";
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			// 
			// pbGuide
			// 
			this.pbGuide.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.pbGuide.BackColor = System.Drawing.Color.White;
			this.pbGuide.Location = new System.Drawing.Point(151, 2);
			this.pbGuide.Maximum = 1000;
			this.pbGuide.Minimum = 0;
			this.pbGuide.Name = "pbGuide";
			this.pbGuide.ProgressColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
			this.pbGuide.ProgressImage = null;
			this.pbGuide.ShowLight = true;
			this.pbGuide.ShowProgressImage = false;
			this.pbGuide.ShowProgressText = true;
			this.pbGuide.Size = new System.Drawing.Size(84, 15);
			this.pbGuide.TabIndex = 4;
			this.pbGuide.Text = "导入消息记录中...";
			this.pbGuide.Value = 50;
			this.pbGuide.Visible = false;
			// 
			// HistoryForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.ClientLeft = 23;
			this.ClientSize = new System.Drawing.Size(760, 527);
			this.ClientTop = -16;
			this.Controls.Add(this.pbGuide);
			this.Controls.Add(this.myToolStrip1);
			this.Controls.Add(this.gbChatHistory);
			this.Controls.Add(this.gbUsers);
			this.DoubleBuffered = true;
			this.ImeMode = System.Windows.Forms.ImeMode.On;
			this.MinimumSize = new System.Drawing.Size(600, 430);
			this.Name = "HistoryForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "消息管理器";
			this.Load += new System.EventHandler(this.HistoryForm_Load);
			this.cmsHistory.ResumeLayout(false);
			this.gbUsers.ResumeLayout(false);
			this.gbChatHistory.ResumeLayout(false);
			this.scChatHistory.Panel1.ResumeLayout(false);
			this.scChatHistory.Panel2.ResumeLayout(false);
			this.scChatHistory.Panel2.PerformLayout();
			this.scChatHistory.ResumeLayout(false);
			this.myToolStrip1.ResumeLayout(false);
			this.myToolStrip1.PerformLayout();
			this.ResumeLayout(false);

		}
		
		#endregion

		#region Basic Public
		/// <summary>
		/// Builds the tree and the search list, then sizes the pager panel.
		/// </summary>
		private void HistoryForm_Load(object sender, EventArgs e)
		{
			InitHistoryForm();
			btnGo.Focus();
			// Keeps the pager panel at 27 pixels. FixedPanel.Panel2 then holds that height when
			// the form is resized.
			scChatHistory.SplitterDistance = scChatHistory.Height - 27;
		}

		/// <summary>
		/// Rebuilds the tree, userList and cbSearchUser from scratch. btnRefrush_Click relies on
		/// this to reload after deletes, and keeps its own note of the selection to restore
		/// afterwards. Friend groups are added first, then 陌生人, then 黑名单, unless a friend group
		/// already has one of those names.
		/// </summary>
		private void InitHistoryForm()
		{
			// Without a connection no query below can run, so the form closes before it shows.
			if(faForm.cnnChatHistory == null)
			{
				this.Hide();
				Close();
				MessageBox.Show("由于无法连接到消息记录数据库，消息记录将无法保存和查看。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}

			// The pager stays hidden until a contact node is selected.
			scChatHistory.Panel2Collapsed = true;

			// These three are cleared together because AddNodesToGroup adds to all three at once.
			tvUsers.Nodes.Clear();
			userList.Clear();
			cbSearchUser.Items.Clear();
			// Index 0 is the all-contacts entry that btnSearch_Click tests for.
			cbSearchUser.Items.Add("全部");
			cbSearchUser.SelectedIndex = 0;

			// Hashtable.Add in AddNodesToGroup throws on a repeated UID. Here that error is shown
			// per user and the loop goes on.
			foreach(UserNode tmpUN in faForm.htFriendList.Values)
			{
				try
				{
					AddNodesToGroup(tmpUN);
				}
				catch(Exception er)
				{
					MessageBox.Show(er.Message);
				}
			}

			TreeNode tmpTN;

			// The "陌生人" node collects online non-friends and every UID in the Users table not
			// already placed. This only runs when no friend carries that group name.
			if(!tvUsers.Nodes.ContainsKey("陌生人"))
			{
				tvUsers.Nodes.Add("陌生人","陌生人", 0);
				tmpTN = tvUsers.Nodes["陌生人"];

				// Each of these users goes into the group named by its own GroupName, through the
				// UserNode overload.
				foreach(UserNode tmpUN in faForm.htOnlineUsersList.Values)
				{
					if(!faForm.htFriendList.ContainsKey(tmpUN.UID))
					{
						AddNodesToGroup(tmpUN);
					}
				}
								
				// Column 0 of each Users row is read as the UID and column 1 as the display name.
				faForm.cmdChatHistory.CommandText = "SELECT * FROM Users";
				OleDbDataAdapter adapter = new OleDbDataAdapter(faForm.cmdChatHistory);
				DataSet ds = new DataSet();
				adapter.Fill(ds);

				DataTable oldTable = ds.Tables[0];

				for(int i = 0; i <= oldTable.Rows.Count - 1; i++)
				{
					DataRow oldRow = oldTable.Rows[i];

					string UID = (string)oldRow[0];
					// Users already placed as friends or online users are skipped, so each UID
					// gets one node. Nodes added here have no Tag, so DisplayPage falls back to
					// the name cut from the node text.
					if(!userList.ContainsKey(UID))
					{
						string UserName = (string)oldRow[1];
						AddNodesToGroup(UID, UserName, tmpTN.Name);
					}
				}
			}
			// 黑名单 is added as an empty group only if no friend's GroupName has already created it.
			if(!tvUsers.Nodes.ContainsKey("黑名单"))
			{
				tvUsers.Nodes.Add("黑名单", "黑名单", 0);
			}
		}

		/// <summary>
		/// Used for friends and online users. It takes the list-view item text as the display name
		/// and stores the UserNode in Tag, so DisplayPage can read the current name.
		/// </summary>
		private void AddNodesToGroup(UserNode tmpUN)
		{
			TreeNode newTN = AddNodesToGroup(tmpUN.UID, tmpUN.ItemInListView.Text, tmpUN.GroupName);
			newTN.Tag = tmpUN;
		}

		/// <summary>
		/// Each group node keeps its bare group name as its key, so lookups by GroupName still work
		/// after its Text becomes "Name(count)". For example, three children give "Name(3)".
		/// </summary>
		private TreeNode AddNodesToGroup(string UID, string UserName, string GroupName)
		{
			// Creates the group node on first use, keyed and titled by GroupName, with image 0.
			if(!tvUsers.Nodes.ContainsKey(GroupName))
			{
				tvUsers.Nodes.Add(GroupName, GroupName, 0);
			}
						
			// The image key is the UID. Users without a small icon get the "NoHead" key set in the
			// designer.
			Image tmpImage = faForm.ilSmallUserIcon.Images[UID];
			String imageKey = UID;
			
			if(tmpImage == null)
			{
				imageKey = "NoHead";
			}
			else
			{
				// The icon is copied into this form's own ImageList under the UID key, because
				// tree nodes take their images from tvUsers.ImageList.
				ilUsers.Images.Add(UID, tmpImage);
			}
			TreeNode groupTN = tvUsers.Nodes[GroupName];
			// Contact text is "UserName(UID)". Other code strips or slices that suffix by fixed
			// lengths, so this format must not change.
			groupTN.Nodes.Add(UID, string.Format("{0}({1})",UserName,UID), imageKey, imageKey);

			groupTN.Text = string.Format("{0}({1})", groupTN.Name, groupTN.Nodes.Count.ToString());

			TreeNode userTN = groupTN.Nodes[UID];
			// Hashtable.Add throws on a UID that is already present. By then the tree node has
			// been added but the search entry has not.
			userList.Add(UID, userTN);
			// The search entry uses the same Name(UID) form, which btnSearch_Click slices back to
			// a 16-character UID.
			cbSearchUser.Items.Add(string.Format("{0}({1})", UserName, UID));

			return userTN;
		}

		/// <summary>
		/// The import handler also calls this directly with event args it builds itself, which is
		/// why a null node is handled.
		/// </summary>
		private void tvUsers_AfterSelect(object sender, TreeViewEventArgs e)
		{
			rtbChatHistory.Clear();

			if(e.Node == null)
			{
				return;
			}

			// Only contact nodes have a parent. Selecting a group node collapses the pager
			// instead.
			if(e.Node.Parent != null)
			{
				gbChatHistory.Text = string.Format("与{0}的消息记录", e.Node.Text);
				// The count comes first, so the page list exists before DisplayPage checks
				// pageIndex against cbPages.Items.Count.
				faForm.cmdChatHistory.CommandText = "SELECT COUNT(*) FROM ChatHistory WHERE UID=?";
				faForm.cmdChatHistory.Parameters.Clear();
				faForm.cmdChatHistory.Parameters.AddWithValue("@UID", e.Node.Name);
				int recordNumber = (int)faForm.cmdChatHistory.ExecuteScalar();
				faForm.cmdChatHistory.Parameters.Clear();
				// Pages are rounded up. For example, 61 records give 61/30 = 2 and 2*30 != 61, so
				// 3 pages.
				int pages = recordNumber/ChatPageSize;

				if((pages*ChatPageSize) != recordNumber)
				{
					pages++;
				}
				// The items and the typed text are both cleared, so a page number left from the
				// previous contact does not reach btnGo_Click.
				cbPages.Items.Clear();
				cbPages.Text = string.Empty;
				for(int i = 1; i <= pages; i++)
				{
					cbPages.Items.Add(i);
				}
				
				if(pages > 0)
				{
					// Setting SelectedItem raises SelectedIndexChanged, which also runs
					// btnGo_Click for the first page.
					cbPages.SelectedItem = cbPages.Items[0];
					DisplayPage(e.Node, 1);
				}
				else
				{
					// With no records the labels read 0/0 and the pager is still shown, but it has
					// no pages to move to.
					lblPages.Text = "0/0";
					lblCurrentPage.Text = "0";
				}

				scChatHistory.Panel2Collapsed = false;
			}
			else
			{
				gbChatHistory.Text = "聊天记录";
				scChatHistory.Panel2Collapsed = true;
			}

			// Repaints the group box area so that its changed caption is drawn.
			Invalidate(gbChatHistory.Bounds);			
		}

		private void tvUsers_MouseClick(object sender, MouseEventArgs e)
		{
			// A right click selects the node under the cursor, so the context menu and delete act
			// on it. If no node is there, the selection is cleared.
			if(e.Button == MouseButtons.Right)
			{
				TreeNode nodeAt = tvUsers.GetNodeAt(e.Location);
				tvUsers.SelectedNode = nodeAt;
			}
		}

		/// <summary>
		/// Shows one page of a contact's messages. It updates the labels and the enabled state of
		/// Previous and Next, then fetches only that page's rows. newTN must be a contact node
		/// whose text has the Name(UID) form.
		/// </summary>
		private void DisplayPage(TreeNode newTN, int pageIndex)
		{
			// Out-of-range requests are ignored. That makes Previous on page 1, Next on the last
			// page, and page numbers of 0 or below into no-ops.
			if(pageIndex < 1 || pageIndex > cbPages.Items.Count)
			{
				return;
			}

			rtbChatHistory.Clear();

			lblCurrentPage.Text = pageIndex.ToString();
			lblPages.Text = string.Format("{0}/{1}", pageIndex.ToString(), cbPages.Items.Count.ToString());

			// Previous is disabled on page 1 and Next on the last page. With 3 pages, page 2 gives
			// 1<1 false and 3>3 false, so both stay enabled.
			if((pageIndex - 1) < 1)
			{
				btnPre.Enabled = false;
			}
			else
			{
				btnPre.Enabled = true;
			}

			if((pageIndex + 1) > cbPages.Items.Count)
			{
				btnNext.Enabled = false;
			}
			else
			{
				btnNext.Enabled = true;
			}

			// This strips the 18-character "(UID)" suffix, which assumes a 16-character UID. The
			// UserNode name replaces it when the node has one.
			string remoteName = newTN.Text.Substring(0, newTN.Text.Length - 18);
			UserNode tmpUN = (UserNode)newTN.Tag;
			if(tmpUN != null)
			{
				remoteName = tmpUN.ItemInListView.Text;
			}

			// Newest first, so page 1 holds the latest messages.
			faForm.cmdChatHistory.CommandText = "SELECT * FROM ChatHistory WHERE UID=? ORDER BY Time DESC";
			faForm.cmdChatHistory.Parameters.Clear();
			faForm.cmdChatHistory.Parameters.AddWithValue("@UID", newTN.Name);
			OleDbDataAdapter adapter = new OleDbDataAdapter(faForm.cmdChatHistory);
			DataSet ds = new DataSet();
			// Rows come newest first. Page 3 starts at row (3-1)*30 = 60 and takes at most 30
			// rows.
			adapter.Fill(ds, (pageIndex - 1)*ChatPageSize, ChatPageSize, "newTable");
			faForm.cmdChatHistory.Parameters.Clear();
			DataTable newTable = ds.Tables["newTable"];
			// The display name is passed along, so the other party's lines use it directly.
			DisplayDataTable(newTable, remoteName);
		}
				
		/// <summary>
		/// Used for search results, which can mix contacts, so no remote name is passed.
		/// </summary>
		private void DisplayDataTable(DataTable newTable)
		{
			DisplayDataTable(newTable, null, null);
		}

		private void DisplayDataTable(DataTable newTable, String remoteName)
		{
			DisplayDataTable(newTable, remoteName, null);
		}

		/// <summary>
		/// With no writer, the rows go to the rich text box. With a writer, they are written as
		/// indented text and the progress bar advances.
		/// </summary>
		private void DisplayDataTable(DataTable newTable, String remoteName, StreamWriter writer)
		{
			if(writer == null)
			{
				SharedFunction.DisplayDataTableToRtb(rtbChatHistory, newTable, faForm.MainSetting.Name, remoteName, true);
				return;
			}

			// The year-1000 start date differs from the first row's date, so a date header is
			// written before the first message.
			DateTime dtPrev = new DateTime(1000, 1, 1);

			// rows is read once. i counts from the oldest row, which the progress value below
			// relies on.
			for(int i = 0, rows = newTable.Rows.Count; i <= rows-1; i++)
			{
				// The table is ordered newest first, so reading it backwards writes the file
				// oldest first.
				DataRow tmpRow = newTable.Rows[newTable.Rows.Count - i -1];

				// Column 2 holds DateTime ticks stored as a string.
				long ticks = long.Parse((string)tmpRow[2]);
				DateTime tmpDT = new DateTime(ticks);

				// Only the date parts are compared, so a header is written each time the day
				// changes between consecutive rows.
				if(tmpDT.Date != dtPrev.Date)
				{
					InsertText(string.Empty, 0, writer);
					InsertText(string.Format("日期:{0}", tmpDT.ToShortDateString()), 10, writer);
					InsertText("_____________________________________________________", 0, writer);
					dtPrev = tmpDT;
				}

				// When column 1 is true, the line is labelled with the other party's name.
				// Otherwise it uses the user's own name.
				if((bool)tmpRow[1])
				{
					string userName = string.Empty;
					if(remoteName == null)
					{
						// Without a remote name, the sender is looked up in userList by the row's
						// UID in column 0, and the same 18-character suffix is cut off.
						string s = ((TreeNode)userList[tmpRow[0]]).Text;
						userName = s.Substring(0, s.Length - 18);
					}
					else
					{
						userName = remoteName;
					}

					InsertText(string.Format("{0} {1}", userName, tmpDT.ToLongTimeString()), 0, writer);
					InsertText((string)tmpRow[3], 12, writer);
				}
				else
				{
					InsertText(string.Format("{0} {1}", faForm.MainSetting.Name, tmpDT.ToLongTimeString()), 0, writer);
					InsertText((string)tmpRow[3], 12, writer);
				}

				if(writer != null)
				{
					// The bar's Maximum is 1000. For example, row 15 of 60 gives 250. DoEvents
					// lets it repaint during the loop.
					pbGuide.Value = Convert.ToInt32((i+1) * 1000f / rows);
					Application.DoEvents();
				}
			}
		}

		/// <summary>
		/// Writes one entry, possibly several lines, to writer with a leading indent. writer must
		/// not be null.
		/// </summary>
		public void InsertText(string msgStr, int txtIndent, StreamWriter writer)
		{
			string tmpSpace = string.Empty;
			// This gives one space per 4 indent units, using integer division: 12 gives 3 spaces
			// and 10 gives 2.
			for(int i = 0; i <= txtIndent/4 - 1; i++)
			{
				tmpSpace += " ";
			}
			writer.Write(tmpSpace);
			// Continuation lines of a multi-line message keep the same indent.
			writer.WriteLine(msgStr.Replace("\n", Environment.NewLine + tmpSpace));
		}

		/// <summary>
		/// Selecting the node raises AfterSelect, which loads the contact's first page.
		/// </summary>
		public void SelectUser(UserNode tmpUN)
		{
			SelectUser(tmpUN.UID, tmpUN.GroupName);
		}

		/// <summary>
		/// If GroupName has no node, the first lookup returns null and the second one throws.
		/// </summary>
		public void SelectUser(string UID, string GroupName)
		{
			tvUsers.SelectedNode = tvUsers.Nodes[GroupName].Nodes[UID];
		}
				
		#endregion

		#region GUI Evt
		/// <summary>
		/// Shared by the Go button, Enter in cbPages and selection changes. A page number of 0 or
		/// below passes these checks and is then ignored by DisplayPage.
		/// </summary>
		private void btnGo_Click(object sender, EventArgs e)
		{
			int pageNum = 0;
			// The text may be typed by hand, so it is parsed rather than taken from SelectedItem.
			if(int.TryParse(cbPages.Text, out pageNum) == false)
			{
				MessageBox.Show("请输入正确的页数!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			if(pageNum > cbPages.Items.Count)
			{
				MessageBox.Show("页数超出范围!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			DisplayPage(tvUsers.SelectedNode, pageNum);
		}

		/// <summary>
		/// Shifts the Go image while the left button is held down, and MouseUp moves it back.
		/// </summary>
		private void btnGo_MouseDown(object sender, MouseEventArgs e)
		{
			if(e.Button == MouseButtons.Left)
			{
				btnGo.ImageLeftPosition = 2;
			}
		}

		private void btnGo_MouseUp(object sender, MouseEventArgs e)
		{
			if(e.Button == MouseButtons.Left)
			{
				btnGo.ImageLeftPosition = 1;
			}
		}

		private void btnFirst_Click(object sender, EventArgs e)
		{
			DisplayPage(tvUsers.SelectedNode, 1);
		}

		/// <summary>
		/// The current page is read back from lblCurrentPage, which DisplayPage keeps up to date.
		/// After a search it is 0, so Previous asks for page -1 and nothing happens.
		/// </summary>
		private void btnPre_Click(object sender, EventArgs e)
		{
			DisplayPage(tvUsers.SelectedNode, int.Parse(lblCurrentPage.Text) - 1);
		}

		private void btnNext_Click(object sender, EventArgs e)
		{
			// After a search there are no items, so page 1 is out of range and is ignored.
			DisplayPage(tvUsers.SelectedNode, int.Parse(lblCurrentPage.Text) + 1);
		}

		/// <summary>
		/// With no pages, Items.Count is 0, which DisplayPage ignores.
		/// </summary>
		private void btnEnd_Click(object sender, EventArgs e)
		{
			DisplayPage(tvUsers.SelectedNode, cbPages.Items.Count);
		}

		/// <summary>
		/// Draws a frame around the pager panel, with its rectangle shifted up by 2 pixels.
		/// </summary>
		private void scChatHistory_Panel2_Paint(object sender, PaintEventArgs e)
		{
			Rectangle rect = scChatHistory.Panel2.Bounds;
			rect.Y -= 2;
			SharedFunction.DrawRectButton(e.Graphics, rect, BackColor, 1);
		}

		#endregion
		
		#region ToolBar Evt
		/// <summary>
		/// Clicking the main part of the split button runs the import, the same as its first
		/// drop-down item.
		/// </summary>
		private void btnGuideAndExport_ButtonClick(object sender, EventArgs e)
		{
			导入消息记录ToolStripMenuItem_Click(sender, e);
		}

		/// <summary>
		/// Turns the window into a borderless strip 400 pixels wide, centred on the primary
		/// screen's working area, with pbGuide filling the space right of x=150. For example, a
		/// working area 1920 wide gives Left = (1920-400)/2 = 760.
		/// </summary>
		private void StartUseProgressBar(String title)
		{
			// The form's position and sizes are saved here so that EndUseProgressBar can restore
			// them.
			frmLocation = Location;
			frmSize = Size;
			minSize = MinimumSize;

			WindowState = FormWindowState.Normal;
			// The minimum size is cleared first. Otherwise the 600x430 MinimumSize would block the
			// 400-wide strip set below.
			MinimumSize = new Size(0, 0);

			Width = 400;
			Height = topicHeight;
			
			ShowInTaskbar = false;
			FormBorderStyle = FormBorderStyle.None;

			Text = title;
			
			Left = (Screen.PrimaryScreen.WorkingArea.Width - Width)/2;
			Top = (Screen.PrimaryScreen.WorkingArea.Height - Height)/2;

			pbGuide.Visible = true;
			pbGuide.Value = 0;

			pbGuide.Left = 150;
			pbGuide.Top = 0;
			// If ClientSize.Width is 400, the bar is 400-150-2 = 248 pixels wide.
			pbGuide.Width = ClientSize.Width - pbGuide.Left - 2;
			pbGuide.Height = ClientSize.Height + 1;
		}

		/// <summary>
		/// Hides the bar, then restores the taskbar entry, minimum size, position, size, border and
		/// title. Any exception during the restore is caught and ignored.
		/// </summary>
		private void EndUseProgressBar()
		{
			try
			{
				pbGuide.Visible = false;
				ShowInTaskbar = true;

				MinimumSize = minSize;
				Location = frmLocation;
				Size = frmSize;

				FormBorderStyle = FormBorderStyle.Sizable;
				Text = "消息管理器";
			}
			catch
			{
			}
		}

		/// <summary>
		/// Imports a backup. It decompresses the file to a temp path, opens it, and for each Users
		/// row copies that user's ChatHistory rows through faForm.WriteToHistory, moving pbGuide
		/// forward as rows are done.
		/// </summary>
		private void 导入消息记录ToolStripMenuItem_Click(object sender, EventArgs e)
		{
			OpenFileDialog dlg = new OpenFileDialog();
			dlg.Filter = "消息记录备份文件|*.bak|所有文件|*.*";
			dlg.Title = "请选择要导入的消息记录备份文件";

			if(dlg.ShowDialog() != DialogResult.OK)
			{
				return;
			}

			StartUseProgressBar("导入消息记录中...");

			// The backup is decompressed into a temp file and opened there as a Jet database. Both
			// exit paths delete this file.
			String tmpPath = Path.GetTempFileName();
			OleDbConnection cnnTemp = null;
			
			try
			{
				// recordCount is the total number of rows in the backup, currentNum counts rows
				// visited, and importCount counts rows that WriteToHistory accepted.
				int recordCount = 0;
				int currentNum = 0;
				int importCount = 0;

				// A file that is not a valid compressed backup surfaces as InvalidDataException,
				// which is reported as an invalid backup file.
				SharedFunction.DecompressFile(dlg.FileName, tmpPath);

				string cnnStr = string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}'", tmpPath);
				cnnTemp = new OleDbConnection(cnnStr);
				cnnTemp.Open();

				OleDbCommand cmd = cnnTemp.CreateCommand();

				string cmdText = "SELECT COUNT(*) FROM ChatHistory";
				cmd.CommandText = cmdText;
				// The total drives the progress bar. With 400 records, the bar reads 200*1000/400
				// = 500 after 200 rows.
				recordCount = (int)cmd.ExecuteScalar();

				cmdText = "SELECT * FROM Users";
				cmd.CommandText = cmdText;
				
				OleDbDataAdapter adapter = new OleDbDataAdapter(cmd);
				adapter.SelectCommand  = cmd;
				DataSet ds = new DataSet();
				adapter.Fill(ds);

				DataTable oldTable = ds.Tables[0];
				
				for(int i = 0; i <= oldTable.Rows.Count - 1; i++)
				{
					DataRow row = oldTable.Rows[i];

					string UID = (string)row[0];
					string userName = (string)row[1];

					// The same command is pointed at each user in turn, and Parameters is cleared
					// before each new UID is added.
					cmdText = "SELECT * FROM ChatHistory WHERE UID=?";
					cmd.CommandText = cmdText;
					cmd.Parameters.Clear();
					cmd.Parameters.AddWithValue("@UID", UID);

					adapter.SelectCommand = cmd;

					ds = new DataSet();
					adapter.Fill(ds);
					DataTable oldHistoryTable = ds.Tables[0];
					
					// Users with no messages in the backup add nothing and move no progress.
					if(oldHistoryTable.Rows.Count == 0)
					{
						continue;
					}

					for(int k = 0; k <= oldHistoryTable.Rows.Count - 1; k++)
					{
						DataRow historyRow = oldHistoryTable.Rows[k];

						// Columns are read by position: 1 direction, 2 ticks as text, 3 content, 4
						// font name, 5 size, 6 colour. A column of another type fails its cast and
						// lands in the general catch below.
						bool isSendOut = (bool)historyRow[1];
						long time = long.Parse((string)historyRow[2]);
						string content = (string)historyRow[3];
						string font = (string)historyRow[4];
						int size = (int)historyRow[5];
						int color = (int)historyRow[6];

						// WriteToHistory returns false for rows it does not store. So importCount
						// can be below recordCount.
						if(faForm.WriteToHistory(UID, userName, time, content, font, size, color, isSendOut))
						{
							importCount++;
						}

						currentNum++;
						
						pbGuide.Value = Convert.ToInt32(currentNum * 1000f / recordCount);
						Application.DoEvents();
					}
				}

				cnnTemp.Close();
				
				MessageBox.Show(string.Format("成功导入记录备份文件！\n\n备份文件中消息条数：{0}\n导入的消息条数：{1}", recordCount.ToString(), importCount.ToString()), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);

				// Re-running AfterSelect reloads the page counts for the current node to include
				// imported messages. With no selection it only clears the text box.
				TreeViewEventArgs te = new TreeViewEventArgs(tvUsers.SelectedNode, TreeViewAction.ByMouse);
				tvUsers_AfterSelect(sender, te);
			}
			catch(InvalidDataException)
			{
				MessageBox.Show("该文件不是有效的消息记录备份文件！", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				if(cnnTemp != null && cnnTemp.State == ConnectionState.Open)
				{
					cnnTemp.Close();
				}
			}
			catch(Exception er)
			{
				MessageBox.Show("导入消息记录时出错，原因：" + er.Message);
				if(cnnTemp != null &&  cnnTemp.State == ConnectionState.Open)
				{
					cnnTemp.Close();
				}
			}

            File.Delete(tmpPath);
			// The window is restored last, after every message box has been shown from the
			// strip-sized window.
			EndUseProgressBar();
		}

		/// <summary>
		/// Writes a compressed copy of the live history database to the chosen file.
		/// </summary>
		private void 备份消息记录ToolStripMenuItem_Click(object sender, EventArgs e)
		{
			SaveFileDialog dlg = new SaveFileDialog();
			dlg.Filter = "消息记录备份文件|*.bak|所有文件|*.*";
			dlg.Title = "保存消息记录备份文件到";

			if(dlg.ShowDialog() != DialogResult.OK)
			{
				return;
			}

			// The live connection is closed inside the lock so the database file can be opened and
			// compressed. It is reopened before the lock is released.
			lock(faForm.cnnChatHistory)
			{
				faForm.cnnChatHistory.Close();
				try
				{
					// The destination is opened first. FileMode.Open throws if ChatHistoryFileName
					// does not exist, and the finally block still reopens the connection.
					using(Stream dest = dlg.OpenFile())
					using(FileStream sourceFile = new FileStream(FileSendSetting.ChatHistoryFileName, FileMode.Open))
					{
						SharedFunction.CompressFile(sourceFile, dest);
					}
				}
				finally
				{
					faForm.cnnChatHistory.Open();
				}
			}
		}

		#endregion
		
		#region Delete Selected History
		/// <summary>
		/// Deletes the history of the selected contact or group after a confirmation.
		/// </summary>
		private void btnDelete_Click(object sender, EventArgs e)
		{
			DelTreeNodeHistory(tvUsers.SelectedNode);
		}

		/// <summary>
		/// Shared by the toolbar button and the context menu.
		/// </summary>
		private void DelTreeNodeHistory(TreeNode newTN)
		{
			if(newTN == null)
			{
				MessageBox.Show("没有选中要删除消息记录的联系人或分组。", "提示", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				return;
			}

			// A contact node deletes one UID. A group node deletes every UID under it.
			if(newTN.Parent != null)
			{
				if(MessageBox.Show("您确定删除选中联系人的所有消息记录吗？", "提示", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) == DialogResult.Cancel)
				{
					return;
				}

				string UID = newTN.Name;
				DelUserHistory(UID);
			}
			else
			{
				if(MessageBox.Show("您确定删除选中分组的所有消息记录吗？", Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) == DialogResult.Cancel)
				{
					return;
				}

				// An empty group, such as 黑名单 when it has no members, deletes nothing here.
				foreach(TreeNode tmpTN in newTN.Nodes)
				{
					DelUserHistory(tmpTN.Name);
				}
			}

			// The tree is rebuilt because deleted Users rows drop contacts from the "陌生人" group.
			btnRefrush_Click(null, null);
		}

		private void DelUserHistory(string UID)
		{
			// The @UID parameter stays set for the second DELETE as well. After its Users row is
			// gone, a contact reappears under "陌生人" only if it is still a friend or online.
			string delCmdText = "DELETE FROM ChatHistory WHERE UID=?";
			faForm.cmdChatHistory.CommandText = delCmdText;
			faForm.cmdChatHistory.Parameters.Clear();
			faForm.cmdChatHistory.Parameters.AddWithValue("@UID", UID);
			faForm.cmdChatHistory.ExecuteNonQuery();

			delCmdText = "DELETE FROM Users WHERE UID=?";
			faForm.cmdChatHistory.CommandText = delCmdText;
			faForm.cmdChatHistory.ExecuteNonQuery();
			faForm.cmdChatHistory.Parameters.Clear();
		}

		/// <summary>
		/// Rebuilds the tree through InitHistoryForm and selects the previous node again by name.
		/// With nothing selected it returns at once, without rebuilding.
		/// </summary>
		private void btnRefrush_Click(object sender, EventArgs e)
		{
			TreeNode tmpTN = tvUsers.SelectedNode;
			if(tmpTN == null)
			{
				return;
			}

			// A parent means a contact node. The flag and the name are taken before
			// InitHistoryForm clears the tree.
			bool isFriend = false;
			if(tmpTN.Parent == null)
			{
				isFriend = false;
			}
			else
			{
				isFriend = true;
			}

			// For a group node this holds the group name, which is that node's key.
			String UID = tmpTN.Name;
			
			InitHistoryForm();
			
			if(isFriend)
			{
				// Every group is searched because the contact may now sit in a different group.
				// The first match is selected.
				foreach(TreeNode tmpG in tvUsers.Nodes)
				{
					foreach(TreeNode tmpU in tmpG.Nodes)
					{
						if(tmpU.Name == UID)
						{
							tvUsers.SelectedNode = tmpU;
							return;
						}
					}
				}
			}
			else
			{
				// If the group no longer exists after the rebuild, nothing is selected.
				if(tvUsers.Nodes.ContainsKey(UID))
				{
					tvUsers.SelectedNode = tvUsers.Nodes[UID];
				}
			}
		}

		#endregion

		#region Search History
		/// <summary>
		/// Runs a LIKE search on Content, across all contacts or only the one picked in
		/// cbSearchUser, and shows every match in one unpaged list.
		/// </summary>
		private void btnSearch_Click(object sender, EventArgs e)
		{
			try
			{
				if(txtSearchContent.Text.Trim() == string.Empty)
				{
					MessageBox.Show("请输入要搜索的内容。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
					return;
				}

				rtbChatHistory.Clear();
				// The page list is emptied so that paging cannot run against search results.
				cbPages.Items.Clear();
				lblCurrentPage.Text = "0";
				lblPages.Text = "";
				
				gbChatHistory.Text = string.Format("搜索'{0}'的结果", txtSearchContent.Text.Trim());
				Invalidate(gbChatHistory.Bounds);

				string strUID = string.Empty;
				// Index 0 is the "全部" entry, meaning all contacts.
				if(cbSearchUser.SelectedIndex != 0)
				{
					string s = (string)cbSearchUser.SelectedItem;
					// Items read "Name(UID)". For example, "Bob(" plus 16 characters plus ")" is
					// 21 long, so the UID starts at index 4.
					strUID = s.Substring(s.Length - 17, 16);
				}

				// The text is placed inside a quoted SQL literal, so each single quote is doubled
				// to keep the literal from ending early.
				String str = txtSearchContent.Text.Trim().Replace("'", "''");
				string cmdText = string.Empty;

				if(strUID == string.Empty)
				{
					// {0} does not appear in the text. The UID goes only through the ? parameter.
					cmdText = string.Format("SELECT * FROM ChatHistory WHERE Content LIKE '%{1}%' ORDER BY Time DESC", strUID, str);
				}
				else
				{
					cmdText = string.Format("SELECT * FROM ChatHistory WHERE UID=? AND Content LIKE '%{1}%' ORDER BY Time DESC", strUID, str);
				}

				faForm.cmdChatHistory.CommandText = cmdText;
				faForm.cmdChatHistory.Parameters.Clear();
				if(strUID != string.Empty)
				{
					faForm.cmdChatHistory.Parameters.AddWithValue("@UID", strUID);
				}

				OleDbDataAdapter adapter = new OleDbDataAdapter(faForm.cmdChatHistory);
				DataSet ds = new DataSet();
				// Every matching row is loaded at once, with no page limit.
				adapter.Fill(ds, "newTable");
				faForm.cmdChatHistory.Parameters.Clear();
				DataTable newTable = ds.Tables["newTable"];

				DisplayDataTable(newTable);
			}
			catch(Exception er)
			{
				// Parameters are cleared here too, so a failed search does not leave @UID on the
				// shared command.
				faForm.cmdChatHistory.Parameters.Clear();
				MessageBox.Show("搜索消息记录时出错，原因：" + er.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
		}

		/// <summary>
		/// Pressing Enter in the search box runs the search.
		/// </summary>
		private void txtSearchContent_KeyDown(object sender, KeyEventArgs e)
		{
			if(e.KeyCode == Keys.Enter)
			{
				btnSearch_Click(sender, e);
			}
		}

		#endregion
		
		#region Menu Evt
		/// <summary>
		/// Delete stays visible for both kinds of node. Only export depends on whether the node is
		/// a contact or a group.
		/// </summary>
		private void cmsHistory_Opening(object sender, CancelEventArgs e)
		{
			TreeNode tmpTN = tvUsers.SelectedNode;

			if(tmpTN == null)
			{
				e.Cancel = true;
				return;
			}

			// Export handles one contact, so it is hidden for group nodes.
			if(tmpTN.Parent == null)
			{
				导出消息记录ToolStripMenuItem.Visible = false;
			}
			else
			{
				导出消息记录ToolStripMenuItem.Visible = true;
			}


			// The menu is cancelled when the cursor is not over a node, for example on a right
			// click in empty space.
			if(tvUsers.GetNodeAt(tvUsers.PointToClient(Control.MousePosition)) == null)
			{
				e.Cancel = true;
			}
		}

		/// <summary>
		/// Exports all of the selected contact's messages to a text file, oldest first. A header
		/// block comes first, then DisplayDataTable writes the rows through InsertText while
		/// pbGuide advances.
		/// </summary>
		private void 导出消息记录ToolStripMenuItem_Click(object sender, EventArgs e)
		{
			SaveFileDialog dlg = new SaveFileDialog();
			dlg.Filter = "文本文件|*.txt";
			dlg.Title = "导出消息记录到";

			if(dlg.ShowDialog() != DialogResult.OK)
			{
				return;
			}

			// The file is opened before the query and closed only at the end. The progress strip
			// starts after the query, so the window shrinks only while writing.
			StreamWriter sw = new StreamWriter(dlg.OpenFile());

			TreeNode tmpTN = tvUsers.SelectedNode;
			
			// This strips the same 18-character "(UID)" suffix as DisplayPage.
			String userName = tmpTN.Text.Substring(0, tmpTN.Text.Length - 18);
			faForm.cmdChatHistory.CommandText = "SELECT * FROM ChatHistory WHERE UID=? ORDER BY Time DESC";
			faForm.cmdChatHistory.Parameters.Clear();
			faForm.cmdChatHistory.Parameters.AddWithValue("@UID", tmpTN.Name);
			OleDbDataAdapter adapter = new OleDbDataAdapter(faForm.cmdChatHistory);
			DataSet ds = new DataSet();
			adapter.Fill(ds);
			faForm.cmdChatHistory.Parameters.Clear();
			DataTable newTable = ds.Tables[0];

			StartUseProgressBar("导出消息记录中...");
			// 写说明

			sw.WriteLine("***************************************");
			sw.WriteLine(string.Format("小驴快运聊天记录 ({0})", DateTime.Now.ToString()));
			sw.WriteLine();
			sw.WriteLine("自己UID:{0}", faForm.MainSetting.UID);
			sw.WriteLine("自己昵称:{0}", faForm.MainSetting.Name);
			sw.WriteLine("对方UID:{0}", tmpTN.Name);
			sw.WriteLine("软件版本:{0}", Assembly.GetExecutingAssembly().GetName().Version.ToString());
			// This count matches the rows written below, since the whole table is exported without
			// paging.
			sw.WriteLine("消息条数:{0}", newTable.Rows.Count.ToString());
			sw.WriteLine("***************************************");
			sw.WriteLine();

			DisplayDataTable(newTable, userName, sw);
			sw.Flush();
			sw.Close();
			MessageBox.Show("成功导出消息记录！", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
			EndUseProgressBar();
		}

		private void 删除消息记录ToolStripMenuItem_Click(object sender, EventArgs e)
		{
			DelTreeNodeHistory(tvUsers.SelectedNode);
		}

		#endregion

		/// <summary>
		/// Picking a page in the list jumps to it through the same checks as Go.
		/// </summary>
		private void cbPages_SelectedIndexChanged(object sender, EventArgs e)
		{
			btnGo_Click(sender, e);
		}

		/// <summary>
		/// Enter lets a typed page number take effect without clicking Go.
		/// </summary>
		private void cbPages_KeyDown(object sender, KeyEventArgs e)
		{
			if(e.KeyCode == Keys.Enter)
			{
				btnGo_Click(sender, e);
			}
		}
	}
}
