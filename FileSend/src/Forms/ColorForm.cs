/*
 * Shows a small palette window for the main form: colour swatches, a random-colour label and
 * BackLogo swatches set the shared background colour, and four sliders adjust hue, saturation,
 * brightness and transparency. Load wires the swatch clicks, places the window at a given point or
 * under the main form's tsFormColor, loads the sliders and starts a timer. Each choice writes to
 * MyForm.AllBackColor or the main form's MainSetting, then reloads the sliders from MainSetting.
 * On each tick the timer closes and disposes the window once it is no longer the active form on
 * Windows, or once the message filter has seen a click in another window elsewhere.
 */
#region Using directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace FileSend.Forms
{
	/// <summary>
	/// Summary description for ColorForm.
	/// </summary>
	public class ColorForm : Form, IMessageFilter
	{
		/// <summary>
		/// The main form, whose position, TopMost, Opacity and MainSetting are read here and whose
		/// MainSetting is written.
		/// </summary>
		private MainForm faForm;
		private Point startLocation;
		/// <summary>
		/// True only when the second constructor ran; Load then uses startLocation instead of
		/// placing the window under tsFormColor.
		/// </summary>
		private bool HasLocation;
		/// <summary>
		/// Set by PreFilterMessage and read by the timer only when not on Windows; it is ORed in,
		/// so once a click outside is seen it stays true.
		/// </summary>
		private bool IsClickedOutside;
		
		#region 捎带的私有函数

		private System.ComponentModel.IContainer components;
		internal Label lblRndColor;
		internal Label Label10;
		internal Label Label8;
		internal Label Label11;
		internal Label Label9;
		internal Label Label6;
		internal Label Label4;
		internal Label Label2;
		internal Label lblOpacity;
		internal Label Label1;
		internal Label Label3;
		internal Label Label5;
		internal Label Label7;
		private Timer tmrCheckActive;
		private MyControls.MyTabControl tcVisualStyle;
		private TabPage tpColor;
		private TabPage tpBackLogo;
		private Label label16;
		private Label label24;
		private Label label21;
		private Label label18;
		private Label label23;
		private Label label22;
		private Label label20;
		private Label label19;
		private Label label17;
		private ToolTip toolTip;
		private MyControls.MyTrackBar tbB;
		private MyControls.MyTrackBar tbS;
		private MyControls.MyTrackBar tbH;
		private MyControls.MyTrackBar tbTouMing;
		
		#endregion
		
		#region 更自然的构造函数, 参数成了窗体的要素.
		
        /// <summary>
        /// fatherForm must be non-null, because Load reads its position, settings and TopMost.
        /// </summary>
        public ColorForm(MainForm fatherForm)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			
			faForm = fatherForm;
		}
		
		public ColorForm(MainForm fatherForm, Point sLocation)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			
			faForm = fatherForm;
			// 初始化自身位置启动定位变量.
			startLocation = sLocation;
			HasLocation = true;
		}
		
		#endregion
		
		#region Helper functions
		
		/// <summary>
		/// 装载窗体时自动运行的过程.
		/// </summary>
		void ColorForm_Load(object sender, System.EventArgs e)
		{
			// 取消对话框的关闭按钮.
			this.ControlBox = false;
			
			// 初始化选项卡的宽度, 使其原竟不可见.
			tcVisualStyle.Width = Width + 10;
			
			// 为所有的颜色选择标签指定选取颜色事件
			foreach (Control lblColor in tpColor.Controls)
			{
				// Only blank-text labels are swatches, so lblRndColor ("?") keeps its own handler
				// instead.
				if (lblColor is Label && lblColor.Text == "")
				{
					lblColor.Click += new EventHandler(ColorLabel_Click);
				}
			}
			
			foreach (Control lblColor in tpBackLogo.Controls)
			{
				if (lblColor is Label && lblColor.Text == "")
				{
					// These swatches also have blank text; each one's Tag holds the BackLogo name
					// that BackLogoLabel_Click reads.
					lblColor.Click += new EventHandler(BackLogoLabel_Click);
				}
			}
			
			if (HasLocation)
			{
				Location = startLocation;
			}
			else
			{
				// sideWidth cancels out, so the palette's right edge lines up with tsFormColor's
				// right edge, directly beneath it.
				Left = faForm.Left + faForm.sideWidth + faForm.tsFormColor.Right - faForm.sideWidth - Width;
				Top = faForm.Top + faForm.formTopOffset + faForm.tsFormColor.Bottom;
			}
			
			// 主窗体最前时传递属性.
			if (faForm.TopMost)
			{
				// Matches the main form so the palette is not hidden behind it.
				TopMost = true;
			}
			
			// Runs after faForm is set, so the sliders start from the main form's current colour
			// settings and Opacity.
			InitTrackBar();
			
			// 启动定时器, 检查活动状态.
			tmrCheckActive.Enabled = true;
			// Under Mono (no window manager) a click on another window does not make it active: the palette watches the clicks.
			if (!SharedFunction.IsRunOnWindows())
			{
				// On Windows the timer checks Form.ActiveForm instead, so the filter is added only
				// here.
				Application.AddMessageFilter(this);
			}
		}
		
		/// <summary>
		/// 标签单击时选中.
		/// </summary>
		private void ColorLabel_Click(object sender, System.EventArgs e)
		{
			// 更改设置.
			MyControls.MyForm.AllBackColor = ((Label) sender).BackColor;
			
			// The sliders are reloaded from MainSetting so they follow the newly chosen colour.
			InitTrackBar();
		}
		private void BackLogoLabel_Click(object sender, System.EventArgs e)
		{
			// 更改设置.
			Label tlb = (Label) sender;
			MyControls.MyForm.AllBackColor = tlb.BackColor;
			MyControls.MyForm.BackLogo = (string) tlb.Tag;
			// Keeps MainSetting's BackLogo equal to the one just given to MyForm.
			faForm.MainSetting.BackLogo = MyControls.MyForm.BackLogo;
			
			InitTrackBar();
			
			// This must come after InitTrackBar, which has just reloaded the sliders from
			// MainSetting.
			int nH = tbH.Value;
			int nS = tbS.Value;
			int nB = tbB.Value;
			// Stores the swatch's colour in MainSetting as the H, S, B values the sliders now
			// show.
			faForm.MainSetting.SetBackColor(nH, nS, nB);
		}
		
		private void tkbAll_Scroll(object sender, EventArgs e)
		{
			int nH = tbH.Value;
			int nS = tbS.Value;
			int nB = tbB.Value;
			// Rebuilds the colour from all three sliders on any slider's Scroll, so moving one
			// keeps the other two components.
			Color FitRgb = SharedFunction.HSB2RGBColor(nH, nS, nB);
			
			// Assigns only when the colour has changed, so a scroll of the transparency slider
			// alone leaves AllBackColor untouched.
			if (FitRgb != MyControls.MyForm.AllBackColor)
			{
				MyControls.MyForm.AllBackColor = FitRgb;
			}
			
			// Slider 0 gives alpha 1.0. The divisor is 240 * 1.2 = 288, so the far end (240) gives
			// 1 - 240/288 ≈ 0.17 and never reaches full transparency.
			faForm.MainSetting.ColorAlpha = 1 - tbTouMing.Value * 1.0f / (tbTouMing.Maximum *1.2);
		}
		
		/// <summary>
		/// Loads H, S and B straight from MainSetting and derives the transparency slider from
		/// faForm.Opacity, since alpha is not read back from MainSetting.
		/// </summary>
		private void InitTrackBar()
		{
			tbH.Value = faForm.MainSetting.ColorH;
			tbS.Value = faForm.MainSetting.ColorS;
			tbB.Value = faForm.MainSetting.ColorB;
			// This is the inverse of the alpha formula in tkbAll_Scroll, read from the main form's
			// Opacity. For example, Opacity 0.5 gives (1 - 0.5) * 288 = 144.
			tbTouMing.Value = Convert.ToInt32((1 - faForm.Opacity) * (tbTouMing.Maximum * 1.2));
		}
		
		/// <summary>
		/// 当窗体已经失去焦点并且没有子窗体处于活动状态时关闭窗体.
		/// </summary>
		void tmrCheckActive_Tick(object sender, EventArgs e)
		{
			// ActiveForm is null when another application has focus, so switching away also closes
			// the palette.
			if (SharedFunction.IsRunOnWindows() ? Form.ActiveForm == null || Form.ActiveForm.Handle != Handle : IsClickedOutside)
			{
				// The filter is removed before the form closes, so no click is routed to a
				// disposed form.
				Application.RemoveMessageFilter(this);
				this.Close();
				this.Dispose();
			}
		}
		
		/// <summary>
		/// 鼠标在程序的其它窗口按下.
		/// </summary>
		bool IMessageFilter.PreFilterMessage(ref Message m)
		{
			// Maps the message's window handle to a control of this application; it is null for
			// windows that are not its controls.
			Control target = Control.FromChildHandle(m.HWnd);
			// WM_LBUTTONDOWN, WM_RBUTTONDOWN
			IsClickedOutside |= (m.Msg == 0x201 || m.Msg == 0x204) && target != null && target.FindForm() != this;
			// Returning false lets every message go on to its target, so the filter only watches
			// clicks.
			return false;
		}
		
		private void lblRndColor_Click(object sender, EventArgs e)
		{
			// A new Random is created per click, and its three values replace the colour before
			// the sliders are reloaded.
			Random rnd = new Random();
			
			// The upper bound is exclusive, so each component falls in 0..254.
			int nH = rnd.Next(0, 255);
			int nS = rnd.Next(0, 255);
			int nB = rnd.Next(0, 255);
			
			MyControls.MyForm.AllBackColor = SharedFunction.HSB2RGBColor(nH, nS, nB);
			
			// The sliders are reloaded from MainSetting, not from the random H, S and B just
			// drawn.
			InitTrackBar();
		}

		#endregion region

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only an explicit Dispose releases the timer and tooltip held in components;
			// finalization skips them.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		#region Windows Form Designer generated code
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ColorForm));
			this.lblRndColor = new System.Windows.Forms.Label();
			this.Label10 = new System.Windows.Forms.Label();
			this.Label8 = new System.Windows.Forms.Label();
			this.Label11 = new System.Windows.Forms.Label();
			this.Label9 = new System.Windows.Forms.Label();
			this.Label6 = new System.Windows.Forms.Label();
			this.Label4 = new System.Windows.Forms.Label();
			this.Label2 = new System.Windows.Forms.Label();
			this.lblOpacity = new System.Windows.Forms.Label();
			this.Label1 = new System.Windows.Forms.Label();
			this.Label3 = new System.Windows.Forms.Label();
			this.Label5 = new System.Windows.Forms.Label();
			this.Label7 = new System.Windows.Forms.Label();
			this.tmrCheckActive = new System.Windows.Forms.Timer(this.components);
			this.tcVisualStyle = new FileSend.MyControls.MyTabControl();
			this.tpColor = new System.Windows.Forms.TabPage();
			this.tbTouMing = new FileSend.MyControls.MyTrackBar();
			this.tbB = new FileSend.MyControls.MyTrackBar();
			this.tbS = new FileSend.MyControls.MyTrackBar();
			this.tbH = new FileSend.MyControls.MyTrackBar();
			this.tpBackLogo = new System.Windows.Forms.TabPage();
			this.label24 = new System.Windows.Forms.Label();
			this.label21 = new System.Windows.Forms.Label();
			this.label18 = new System.Windows.Forms.Label();
			this.label23 = new System.Windows.Forms.Label();
			this.label22 = new System.Windows.Forms.Label();
			this.label20 = new System.Windows.Forms.Label();
			this.label19 = new System.Windows.Forms.Label();
			this.label17 = new System.Windows.Forms.Label();
			this.label16 = new System.Windows.Forms.Label();
			this.toolTip = new System.Windows.Forms.ToolTip(this.components);
			this.tcVisualStyle.SuspendLayout();
			this.tpColor.SuspendLayout();
			this.tpBackLogo.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblRndColor
			// 
			this.lblRndColor.BackColor = System.Drawing.Color.White;
			this.lblRndColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.lblRndColor.Font = new System.Drawing.Font("黑体", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(134)));
			this.lblRndColor.Location = new System.Drawing.Point(107, 36);
			this.lblRndColor.Name = "lblRndColor";
			this.lblRndColor.Size = new System.Drawing.Size(20, 22);
			this.lblRndColor.TabIndex = 9;
			this.lblRndColor.Text = "?";
			this.lblRndColor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.lblRndColor.Click += new System.EventHandler(this.lblRndColor_Click);
			// 
			// Label10
			// 
			this.Label10.BackColor = System.Drawing.Color.MediumAquamarine;
			this.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Label10.Location = new System.Drawing.Point(74, 36);
			this.Label10.Name = "Label10";
			this.Label10.Size = new System.Drawing.Size(20, 22);
			this.Label10.TabIndex = 10;
			// 
			// Label8
			// 
			this.Label8.BackColor = System.Drawing.Color.LightSalmon;
			this.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Label8.Location = new System.Drawing.Point(41, 36);
			this.Label8.Name = "Label8";
			this.Label8.Size = new System.Drawing.Size(20, 22);
			this.Label8.TabIndex = 11;
			// 
			// Label11
			// 
			this.Label11.BackColor = System.Drawing.Color.Orange;
			this.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Label11.Location = new System.Drawing.Point(107, 8);
			this.Label11.Name = "Label11";
			this.Label11.Size = new System.Drawing.Size(20, 22);
			this.Label11.TabIndex = 8;
			// 
			// Label9
			// 
			this.Label9.BackColor = System.Drawing.Color.Orchid;
			this.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Label9.Location = new System.Drawing.Point(74, 8);
			this.Label9.Name = "Label9";
			this.Label9.Size = new System.Drawing.Size(20, 22);
			this.Label9.TabIndex = 6;
			// 
			// Label6
			// 
			this.Label6.BackColor = System.Drawing.Color.Silver;
			this.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Label6.Location = new System.Drawing.Point(41, 8);
			this.Label6.Name = "Label6";
			this.Label6.Size = new System.Drawing.Size(20, 22);
			this.Label6.TabIndex = 7;
			// 
			// Label4
			// 
			this.Label4.BackColor = System.Drawing.Color.Pink;
			this.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Label4.Location = new System.Drawing.Point(8, 36);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(20, 22);
			this.Label4.TabIndex = 5;
			// 
			// Label2
			// 
			this.Label2.BackColor = System.Drawing.Color.LightSkyBlue;
			this.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Label2.Location = new System.Drawing.Point(8, 8);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(20, 22);
			this.Label2.TabIndex = 4;
			// 
			// lblOpacity
			// 
			this.lblOpacity.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lblOpacity.Location = new System.Drawing.Point(143, 65);
			this.lblOpacity.Name = "lblOpacity";
			this.lblOpacity.Size = new System.Drawing.Size(32, 17);
			this.lblOpacity.TabIndex = 23;
			// 
			// Label1
			// 
			this.Label1.AutoSize = true;
			this.Label1.Location = new System.Drawing.Point(16, 23);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(17, 12);
			this.Label1.TabIndex = 13;
			// 
			// Label3
			// 
			this.Label3.AutoSize = true;
			this.Label3.Location = new System.Drawing.Point(16, 49);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(17, 12);
			this.Label3.TabIndex = 16;
			// 
			// Label5
			// 
			this.Label5.AutoSize = true;
			this.Label5.Location = new System.Drawing.Point(16, 75);
			this.Label5.Name = "Label5";
			this.Label5.Size = new System.Drawing.Size(17, 12);
			this.Label5.TabIndex = 19;
			// 
			// Label7
			// 
			this.Label7.AutoSize = true;
			this.Label7.Location = new System.Drawing.Point(2, 102);
			this.Label7.Name = "Label7";
			this.Label7.Size = new System.Drawing.Size(41, 12);
			this.Label7.TabIndex = 22;
			// 
			// tmrCheckActive
			// 
			this.tmrCheckActive.Tick += new System.EventHandler(this.tmrCheckActive_Tick);
			// 
			// tcVisualStyle
			// 
			this.tcVisualStyle.Controls.Add(this.tpColor);
			this.tcVisualStyle.Controls.Add(this.tpBackLogo);
			this.tcVisualStyle.ItemSize = new System.Drawing.Size(0, 15);
			this.tcVisualStyle.Location = new System.Drawing.Point(-6, -2);
			this.tcVisualStyle.Name = "tcVisualStyle";
			this.tcVisualStyle.SelectedIndex = 0;
			this.tcVisualStyle.Size = new System.Drawing.Size(141, 179);
			this.tcVisualStyle.TabIndex = 23;
			// 
			// tpColor
			// 
			this.tpColor.Controls.Add(this.tbTouMing);
			this.tpColor.Controls.Add(this.tbB);
			this.tpColor.Controls.Add(this.tbS);
			this.tpColor.Controls.Add(this.tbH);
			this.tpColor.Controls.Add(this.Label2);
			this.tpColor.Controls.Add(this.Label6);
			this.tpColor.Controls.Add(this.Label9);
			this.tpColor.Controls.Add(this.Label4);
			this.tpColor.Controls.Add(this.Label11);
			this.tpColor.Controls.Add(this.lblRndColor);
			this.tpColor.Controls.Add(this.Label10);
			this.tpColor.Controls.Add(this.Label8);
			this.tpColor.Location = new System.Drawing.Point(4, 19);
			this.tpColor.Name = "tpColor";
			this.tpColor.Padding = new System.Windows.Forms.Padding(3);
			this.tpColor.Size = new System.Drawing.Size(133, 156);
			this.tpColor.TabIndex = 0;
			this.tpColor.Text = "调色    ";
			this.tpColor.UseVisualStyleBackColor = true;
			// 
			// tbTouMing
			// 
			this.tbTouMing.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tbTouMing.BackgroundImage")));
			this.tbTouMing.BorderWidth = 1;
			this.tbTouMing.Location = new System.Drawing.Point(6, 136);
			this.tbTouMing.Maximum = 240;
			this.tbTouMing.Minimum = 0;
			this.tbTouMing.Name = "tbTouMing";
			this.tbTouMing.RoundRectWidth = 2;
			this.tbTouMing.Size = new System.Drawing.Size(122, 16);
			this.tbTouMing.TabIndex = 23;
			this.tbTouMing.Text = "透明度";
			this.toolTip.SetToolTip(this.tbTouMing, "透明度");
			this.tbTouMing.Value = 128;
			this.tbTouMing.Scroll += new System.EventHandler(this.tkbAll_Scroll);
			// 
			// tbB
			// 
			this.tbB.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tbB.BackgroundImage")));
			this.tbB.BorderWidth = 1;
			this.tbB.Location = new System.Drawing.Point(6, 114);
			this.tbB.Maximum = 240;
			this.tbB.Minimum = 0;
			this.tbB.Name = "tbB";
			this.tbB.RoundRectWidth = 2;
			this.tbB.Size = new System.Drawing.Size(122, 16);
			this.tbB.TabIndex = 23;
			this.tbB.Text = "亮度";
			this.toolTip.SetToolTip(this.tbB, "亮度");
			this.tbB.Value = 128;
			this.tbB.Scroll += new System.EventHandler(this.tkbAll_Scroll);
			// 
			// tbS
			// 
			this.tbS.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tbS.BackgroundImage")));
			this.tbS.BorderWidth = 1;
			this.tbS.Location = new System.Drawing.Point(6, 92);
			this.tbS.Maximum = 240;
			this.tbS.Minimum = 0;
			this.tbS.Name = "tbS";
			this.tbS.RoundRectWidth = 2;
			this.tbS.Size = new System.Drawing.Size(122, 16);
			this.tbS.TabIndex = 23;
			this.tbS.Text = "饱和度";
			this.toolTip.SetToolTip(this.tbS, "饱和度");
			this.tbS.Value = 128;
			this.tbS.Scroll += new System.EventHandler(this.tkbAll_Scroll);
			// 
			// tbH
			// 
			this.tbH.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("tbH.BackgroundImage")));
			this.tbH.BorderWidth = 1;
			this.tbH.Location = new System.Drawing.Point(6, 70);
			this.tbH.Maximum = 240;
			this.tbH.Minimum = 0;
			this.tbH.Name = "tbH";
			this.tbH.RoundRectWidth = 2;
			this.tbH.Size = new System.Drawing.Size(122, 16);
			this.tbH.TabIndex = 23;
			this.tbH.Text = "色调";
			this.toolTip.SetToolTip(this.tbH, "色调");
			this.tbH.Value = 128;
			this.tbH.Scroll += new System.EventHandler(this.tkbAll_Scroll);
			// 
			// tpBackLogo
			// 
			this.tpBackLogo.Controls.Add(this.label24);
			this.tpBackLogo.Controls.Add(this.label21);
			this.tpBackLogo.Controls.Add(this.label18);
			this.tpBackLogo.Controls.Add(this.label23);
			this.tpBackLogo.Controls.Add(this.label22);
			this.tpBackLogo.Controls.Add(this.label20);
			this.tpBackLogo.Controls.Add(this.label19);
			this.tpBackLogo.Controls.Add(this.label17);
			this.tpBackLogo.Controls.Add(this.label16);
			this.tpBackLogo.Location = new System.Drawing.Point(4, 19);
			this.tpBackLogo.Name = "tpBackLogo";
			this.tpBackLogo.Padding = new System.Windows.Forms.Padding(3);
			this.tpBackLogo.Size = new System.Drawing.Size(133, 156);
			this.tpBackLogo.TabIndex = 1;
			this.tpBackLogo.Text = "底纹    ";
			this.tpBackLogo.UseVisualStyleBackColor = true;
			// 
			// label24
			// 
			this.label24.BackColor = System.Drawing.Color.LightSkyBlue;
			this.label24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label24.Image = ((System.Drawing.Image)(resources.GetObject("label24.Image")));
			this.label24.Location = new System.Drawing.Point(94, 98);
			this.label24.Name = "label24";
			this.label24.Size = new System.Drawing.Size(30, 32);
			this.label24.TabIndex = 0;
			this.label24.Tag = "晶莹霏雪";
			this.toolTip.SetToolTip(this.label24, "晶莹霏雪");
			// 
			// label21
			// 
			this.label21.BackColor = System.Drawing.Color.Silver;
			this.label21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label21.Image = ((System.Drawing.Image)(resources.GetObject("label21.Image")));
			this.label21.Location = new System.Drawing.Point(94, 55);
			this.label21.Name = "label21";
			this.label21.Size = new System.Drawing.Size(30, 32);
			this.label21.TabIndex = 0;
			this.label21.Tag = "民族风采";
			this.toolTip.SetToolTip(this.label21, "民族风采");
			// 
			// label18
			// 
			this.label18.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(208)))), ((int)(((byte)(54)))));
			this.label18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label18.Image = ((System.Drawing.Image)(resources.GetObject("label18.Image")));
			this.label18.Location = new System.Drawing.Point(94, 13);
			this.label18.Name = "label18";
			this.label18.Size = new System.Drawing.Size(30, 32);
			this.label18.TabIndex = 0;
			this.label18.Tag = "纯真童趣";
			this.toolTip.SetToolTip(this.label18, "纯真童趣");
			// 
			// label23
			// 
			this.label23.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(181)))), ((int)(((byte)(175)))), ((int)(((byte)(139)))));
			this.label23.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label23.Image = ((System.Drawing.Image)(resources.GetObject("label23.Image")));
			this.label23.Location = new System.Drawing.Point(53, 98);
			this.label23.Name = "label23";
			this.label23.Size = new System.Drawing.Size(30, 32);
			this.label23.TabIndex = 0;
			this.label23.Tag = "悠悠琴声";
			this.toolTip.SetToolTip(this.label23, "悠悠琴声");
			// 
			// label22
			// 
			this.label22.BackColor = System.Drawing.Color.LightGreen;
			this.label22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label22.Image = ((System.Drawing.Image)(resources.GetObject("label22.Image")));
			this.label22.Location = new System.Drawing.Point(12, 98);
			this.label22.Name = "label22";
			this.label22.Size = new System.Drawing.Size(30, 32);
			this.label22.TabIndex = 0;
			this.label22.Tag = "春意盎然";
			this.toolTip.SetToolTip(this.label22, "春意盎然");
			// 
			// label20
			// 
			this.label20.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(231)))), ((int)(((byte)(153)))), ((int)(((byte)(204)))));
			this.label20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label20.Image = ((System.Drawing.Image)(resources.GetObject("label20.Image")));
			this.label20.Location = new System.Drawing.Point(53, 55);
			this.label20.Name = "label20";
			this.label20.Size = new System.Drawing.Size(30, 32);
			this.label20.TabIndex = 0;
			this.label20.Tag = "浪漫花饰";
			this.toolTip.SetToolTip(this.label20, "浪漫花饰");
			// 
			// label19
			// 
			this.label19.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(209)))), ((int)(((byte)(190)))), ((int)(((byte)(129)))));
			this.label19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label19.Image = ((System.Drawing.Image)(resources.GetObject("label19.Image")));
			this.label19.Location = new System.Drawing.Point(12, 55);
			this.label19.Name = "label19";
			this.label19.Size = new System.Drawing.Size(30, 32);
			this.label19.TabIndex = 0;
			this.label19.Tag = "中华书蕴";
			this.toolTip.SetToolTip(this.label19, "中华书蕴");
			// 
			// label17
			// 
			this.label17.BackColor = System.Drawing.Color.MediumAquamarine;
			this.label17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label17.Image = ((System.Drawing.Image)(resources.GetObject("label17.Image")));
			this.label17.Location = new System.Drawing.Point(53, 13);
			this.label17.Name = "label17";
			this.label17.Size = new System.Drawing.Size(30, 32);
			this.label17.TabIndex = 0;
			this.label17.Tag = "君子青竹";
			this.toolTip.SetToolTip(this.label17, "君子青竹");
			// 
			// label16
			// 
			this.label16.BackColor = System.Drawing.Color.LightSkyBlue;
			this.label16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.label16.Image = ((System.Drawing.Image)(resources.GetObject("label16.Image")));
			this.label16.Location = new System.Drawing.Point(12, 13);
			this.label16.Name = "label16";
			this.label16.Size = new System.Drawing.Size(30, 32);
			this.label16.TabIndex = 0;
			this.label16.Tag = "经典蓝色";
			this.toolTip.SetToolTip(this.label16, "经典蓝色");
			// 
			// ColorForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.White;
			this.ClientSize = new System.Drawing.Size(130, 174);
			this.Controls.Add(this.tcVisualStyle);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Location = new System.Drawing.Point(-500, -500);
			this.Name = "ColorForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Load += new System.EventHandler(this.ColorForm_Load);
			this.tcVisualStyle.ResumeLayout(false);
			this.tpColor.ResumeLayout(false);
			this.tpBackLogo.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
