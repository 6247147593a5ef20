/*
 * Base form that removes the system caption and frame and draws its own skin in the client area.
 * The skin consists of a tiled, recoloured title image, an optional logo, the icon and caption, a
 * border of graded rings, and minimize and close buttons. Static members hold the skin shared by
 * all forms, and their setters repaint or recolour every open MyForm. Mouse handlers hit-test the
 * drawn buttons, move the window by its title strip, and resize it from its edges using the bounds
 * captured at mouse-down. A timer moves a form that touches the top, left or right of the working
 * area almost off screen when the mouse leaves it, and brings the form back when the mouse
 * returns.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace FileSend.MyControls
{
    /// <summary>
    /// 所有窗体的基类：无系统边框的皮肤窗体，自己绘制标题栏、边框、最小化和关闭按钮，
    /// 可以拖动标题栏移动，拖动边缘改变大小，停靠在屏幕边缘时可自动隐藏。
    /// 皮肤画在客户区里，窗体自己的 Paint 事件在其后绘制，坐标与窗口坐标相同。
    /// </summary>
    public class MyForm : Form
    {
        /// <summary> 必需的设计器变量。</summary>
        private System.ComponentModel.IContainer components = null;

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

        #region 组件设计器生成的代码

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.tmrHide = new System.Windows.Forms.Timer(this.components);
            // 
            // tmrHide
            // 
            this.tmrHide.Interval = 300;
            this.tmrHide.Tick += new System.EventHandler(this.tmrHide_Tick);
        }

        /// <summary>
        /// Polls the mouse every 300 ms. It is created disabled and runs only while IsCanHiden is
        /// true.
        /// </summary>
        private System.Windows.Forms.Timer tmrHide;

        #endregion

        public MyForm()
        {
            this.InitializeComponent();
            // Repaints the whole form on every resize, because the border and button positions
            // depend on the size.
            this.SetStyle(ControlStyles.ResizeRedraw, true);
        }

        #region 皮肤（所有窗体共用）

        /// <summary>标题栏图片（无色，按窗体背景色着色），调用 LoadDefaultSkin 之前为 null。</summary>
        public static Image topicImage;

        /// <summary>标题栏的高度。</summary>
        public static int topicHeight = 30;

        /// <summary>皮肤边框的厚度。</summary>
        public static int sideHeight = 4;

        /// <summary>
        /// Resource name of the current logo, and the image loaded from it. The image is reloaded
        /// only when the name is set.
        /// </summary>
        private static string _BackLogo;
        private static Image backLogoImage;
        /// <summary>
        /// 标题栏上底纹的名称（资源名，如“经典蓝色”），空串表示没有底纹。
        /// </summary>
        public static string BackLogo
        {
            get { return _BackLogo; }
            set
            {
                _BackLogo = value;
                // A resource that is not an Image becomes null through the as cast, and then no
                // logo is drawn.
                backLogoImage = string.IsNullOrEmpty(value) ? null : SharedFunction.GetObjectResource(value) as Image;
                // Only forms already in Application.OpenForms are repainted here. Forms opened
                // later read the static image on their first paint.
                foreach (Form frm in Application.OpenForms)
                {
                    if (frm is MyForm) frm.Invalidate();
                }
            }
        }

        /// <summary>
        /// Setting this pushes the colour into the BackColor of every open MyForm. That colour in
        /// turn drives the tint of the title image, the border and the buttons.
        /// </summary>
        private static Color _AllBackColor = Color.LightSkyBlue;
        /// <summary>
        /// 所有窗体的背景色，设置时立即改变每个打开的窗体的颜色。
        /// </summary>
        public static Color AllBackColor
        {
            get { return _AllBackColor; }
            set
            {
                _AllBackColor = value;
                foreach (Form frm in Application.OpenForms)
                {
                    if (frm is MyForm) frm.BackColor = value;
                }
            }
        }

        /// <summary>
        /// 载入默认皮肤。
        /// </summary>
        public static void LoadDefaultSkin()
        {
            // The title image is shared by all forms. Each form rebuilds its own tinted copy on
            // its next paint, because DrawSkin sees that the source image changed.
            topicImage = SharedFunction.GetBitmapResource("Topic");
            foreach (Form frm in Application.OpenForms)
            {
                if (frm is MyForm) frm.Invalidate();
            }
        }

        #endregion

        #region 属性

        /// <summary>设计器记录的客户区位置，程序不使用。</summary>
        [Browsable(false)]
        public int ClientLeft { get; set; }

        /// <summary>设计器记录的客户区位置，程序不使用。</summary>
        [Browsable(false)]
        public int ClientTop { get; set; }

        private bool _IsCanHiden;
        /// <summary>
        /// 是否在停靠屏幕边缘（上、左、右）且鼠标离开后自动隐藏，只露出一条边。
        /// </summary>
        [DefaultValue(false)]
        public bool IsCanHiden
        {
            get { return _IsCanHiden; }
            set
            {
                _IsCanHiden = value;
                // Starts or stops the polling timer together with the flag.
                tmrHide.Enabled = value;
            }
        }

        private bool _ShowWindowsBorder;
        /// <summary>
        /// 是否绘制皮肤边框（厚 sideHeight），否则只画一像素的边线。
        /// </summary>
        [DefaultValue(false)]
        public bool ShowWindowsBorder
        {
            get { return _ShowWindowsBorder; }
            set
            {
                _ShowWindowsBorder = value;
                // Button positions depend on sideWidth, so they are recomputed before the repaint.
                SetButtonRects();
                this.Invalidate();
            }
        }

        private bool _IsShowCationText = true;
        /// <summary>是否在标题栏上绘制窗体标题。</summary>
        [DefaultValue(true)]
        public bool IsShowCationText
        {
            get { return _IsShowCationText; }
            set
            {
                _IsShowCationText = value;
                this.Invalidate();
            }
        }

        private bool _IsShowBackLogo = true;
        /// <summary>是否在标题栏上绘制底纹。</summary>
        [DefaultValue(true)]
        public bool IsShowBackLogo
        {
            get { return _IsShowBackLogo; }
            set
            {
                _IsShowBackLogo = value;
                this.Invalidate();
            }
        }

        private bool _IsShowTopic = true;
        /// <summary>是否绘制标题栏、边框和按钮（全屏时不绘制，也不能拖动）。</summary>
        [DefaultValue(true)]
        public bool IsShowTopic
        {
            get { return _IsShowTopic; }
            set
            {
                _IsShowTopic = value;
                this.Invalidate();
            }
        }

        /// <summary>左右边框的宽度。</summary>
        [Browsable(false)]
        public int sideWidth
        {
            // 1 when the skin border is off, so the one-pixel edge line still counts. With the
            // border on, sideWidth equals sideHeight, which is 4 by default.
            get { return ShowWindowsBorder ? sideHeight : 1; }
        }

        /// <summary>窗口上沿到客户区上沿的距离。</summary>
        [Browsable(false)]
        public int formTopOffset
        {
            // Measured in screen coordinates, so it includes any non-client area above the client
            // rectangle.
            get { return this.RectangleToScreen(this.ClientRectangle).Top - this.Top; }
        }

        /// <summary>最小化按钮的矩形。</summary>
        protected Rectangle m_rtBtnMin;
        /// <summary>关闭按钮的矩形。</summary>
        protected Rectangle m_rtBtnClose;

        #endregion

        //去掉系统的标题栏和边框，由本窗体自己绘制。
        protected override CreateParams CreateParams
        {
            get
            {
                const int WS_CAPTION = 0x00C00000, WS_THICKFRAME = 0x00040000;
                const int WS_EX_DLGMODALFRAME = 0x0001, WS_EX_WINDOWEDGE = 0x0100, WS_EX_CLIENTEDGE = 0x0200;
                // The styles are cleared before the window is created, so the window has no system
                // caption or sizing frame. FormBorderStyle still matters, because GetSizingEdge
                // reads it to decide whether the drawn edges resize the window.
                CreateParams cp = base.CreateParams;
                cp.Style &= ~(WS_CAPTION | WS_THICKFRAME);
                cp.ExStyle &= ~(WS_EX_DLGMODALFRAME | WS_EX_WINDOWEDGE | WS_EX_CLIENTEDGE);
                return cp;
            }
        }

        /// <summary>
        /// 返回窗口的圆角矩形范围。
        /// </summary>
        protected Region GetRoundRectWnd()
        {
            return SharedFunction.CreateRoundRectRgn(0, 0, this.Width + 1, this.Height + 1, 7, 7);
        }

        //标题栏按钮靠右上角，在边框以内。
        private void SetButtonRects()
        {
            // For example, with client width 300 and the border on (sideWidth 4), close is 28 by
            // 19 at x 268 and y 4, and minimize sits directly to its left at x 240.
            m_rtBtnClose = new Rectangle(this.ClientSize.Width - sideWidth - 28, sideWidth, 28, 19);
            m_rtBtnMin = new Rectangle(m_rtBtnClose.Left - 28, sideWidth, 28, 19);
        }

        //范围要在 SizeChanged 事件之前设好，派生窗体在事件里再修改它。
        protected override void OnSizeChanged(EventArgs e)
        {
            SetButtonRects();
            // Only a form in the normal state gets the rounded region. A maximized or minimized
            // form has its region set to null.
            if (this.WindowState == FormWindowState.Normal)
            {
                this.Region = GetRoundRectWnd();
            }
            else
            {
                this.Region = null;
            }
            base.OnSizeChanged(e);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            // Only the title strip, the full client width by topicHeight, is repainted when the
            // caption changes.
            this.Invalidate(new Rectangle(0, 0, this.ClientSize.Width, topicHeight));
        }

        #region 绘制皮肤

        protected override void OnPaint(PaintEventArgs e)
        {
            DrawSkin(e.Graphics);
            base.OnPaint(e);
        }

        //按背景色着色后的标题栏图片，颜色或皮肤改变时重建。
        private Bitmap topicColorImage;
        /// <summary>
        /// Cache key for topicColorImage: the colour and the source image it was built from.
        /// </summary>
        private Color topicColor;
        private Image topicSrcImage;

        /// <summary>
        /// 绘制标题栏、底纹、标题、边框和按钮。
        /// </summary>
        public void DrawSkin(Graphics g)
        {
            // With IsShowTopic off, nothing is drawn at all, including the border.
            if (!IsShowTopic)
            {
                return;
            }
            int w = this.ClientSize.Width;
            int h = this.ClientSize.Height;
            g.SmoothingMode = SmoothingMode.AntiAlias;

            //标题栏
            if (topicImage != null)
            {
                // The tinted image is rebuilt only when it is missing, or when BackColor or the
                // shared source image has changed since it was built.
                if (topicColorImage == null || topicColor != this.BackColor || topicSrcImage != topicImage)
                {
                    // A new Bitmap copy is passed, so the shared topicImage is not the object
                    // handed to the recolouring call.
                    topicColorImage = SharedFunction.ChangeImageToColorImage(new Bitmap(topicImage), this.BackColor);
                    topicColor = this.BackColor;
                    topicSrcImage = topicImage;
                }
                using (TextureBrush brush = new TextureBrush(topicColorImage, WrapMode.Tile))
                {
                    // Tiled from the origin across the full client width, topicHeight tall.
                    g.FillRectangle(brush, 0, 0, w, topicHeight);
                }
            }

            //底纹
            if (IsShowBackLogo && backLogoImage != null)
            {
                // Drawn at its own size, aligned to the right inside the border at the top.
                g.DrawImage(backLogoImage, w - sideWidth - backLogoImage.Width, sideWidth, backLogoImage.Width, backLogoImage.Height);
            }

            //标题
            if (IsShowCationText)
            {
                int textLeft = 8;
                if (this.ShowIcon && this.Icon != null)
                {
                    // A 16 by 16 icon, centred vertically. For example, with topicHeight 30 it
                    // sits at y 7, and the text then starts at x 26 instead of 8.
                    g.DrawIcon(this.Icon, new Rectangle(6, (topicHeight - 16) / 2, 16, 16));
                    textLeft = 26;
                }
                StringFormat sf = new StringFormat();
                sf.LineAlignment = StringAlignment.Center;
                sf.Trimming = StringTrimming.EllipsisCharacter;
                sf.FormatFlags = StringFormatFlags.NoWrap;
                using (Font titleFont = new Font(this.Font, FontStyle.Bold))
                {
                    // The caption ends at the minimize button's left edge, with an ellipsis and no
                    // wrapping. That limit uses m_rtBtnMin even when MinimizeBox is false.
                    g.DrawString(this.Text, titleFont, Brushes.Black, new RectangleF(textLeft, 0, m_rtBtnMin.Left - textLeft, topicHeight), sf);
                }
            }

            //边框：从外向里逐渐变浅
            for (int i = 0; i < sideWidth; i++)
            {
                // Each ring is one pixel further in. With sideWidth 4, the factors from the outer
                // ring inward are 0.6, 0.7, 0.8 and 0.9. With the border off, only the 0.6 ring is
                // drawn.
                using (Pen pen = new Pen(SharedFunction.GetDeeperColor(this.BackColor, 0.6f + 0.1f * i)))
                {
                    g.DrawRectangle(pen, i, i, w - 1 - 2 * i, h - 1 - 2 * i);
                }
            }

            //按钮
            if (this.MinimizeBox)
            {
                // MinimizeBox and ControlBox control both the drawing here and the hit-testing in
                // GetButtonAt.
                DrawTitleButton(g, m_rtBtnMin, false);
            }
            if (this.ControlBox)
            {
                DrawTitleButton(g, m_rtBtnClose, true);
            }
        }

        private void DrawTitleButton(Graphics g, Rectangle rect, bool IsCloseButton)
        {
            // Rectangles are compared by value, so a button is highlighted when its rectangle
            // equals the hovered one.
            if (rect == hoverButton)
            {
                //按下时颜色更浓
                int alpha = (rect == pressButton) ? 255 : 160;
                Color hoverColor = Color.FromArgb(alpha, IsCloseButton ? Color.IndianRed : Color.White);
                using (SolidBrush brush = new SolidBrush(hoverColor))
                {
                    g.FillRegion(brush, SharedFunction.CreateRoundRectRgn(rect.Left, rect.Top, rect.Right, rect.Bottom, 4, 4));
                }
            }
            // The glyphs are 2-pixel lines around the button centre: an 8-pixel cross for close,
            // and a 10-pixel bar 4 pixels below the centre for minimize.
            using (Pen pen = new Pen(SharedFunction.GetDeeperColor(this.BackColor, 0.3f), 2f))
            {
                int cx = rect.Left + rect.Width / 2;
                int cy = rect.Top + rect.Height / 2;
                if (IsCloseButton)
                {
                    g.DrawLine(pen, cx - 4, cy - 4, cx + 4, cy + 4);
                    g.DrawLine(pen, cx + 4, cy - 4, cx - 4, cy + 4);
                }
                else
                {
                    g.DrawLine(pen, cx - 5, cy + 4, cx + 5, cy + 4);
                }
            }
        }

        #endregion

        #region 按钮、拖动和改变大小

        /// <summary>
        /// Each of these holds a copy of a button rectangle, or Rectangle.Empty when no button
        /// applies. A button is identified by equality with m_rtBtnMin or m_rtBtnClose.
        /// </summary>
        private Rectangle hoverButton;
        private Rectangle pressButton;
        /// <summary>
        /// True from a mouse-down that starts a move or resize until the next mouse-up. It also
        /// pauses the auto-hide timer.
        /// </summary>
        private bool IsMoving;
        /// <summary>
        /// The screen point and window bounds at mouse-down. Every move sets an absolute position
        /// from the total offset since then, not from the previous move.
        /// </summary>
        private Point mouseDownPoint;
        private Rectangle mouseDownBounds;
        //正在拖动的边缘：1左 2上 4右 8下，0表示移动窗体。
        private int sizingEdge;

        private Rectangle GetButtonAt(Point p)
        {
            // The two rectangles are adjacent, and Contains excludes the right edge, so a point
            // matches at most one button.
            if (this.MinimizeBox && m_rtBtnMin.Contains(p)) return m_rtBtnMin;
            if (this.ControlBox && m_rtBtnClose.Contains(p)) return m_rtBtnClose;
            return Rectangle.Empty;
        }

        private int GetSizingEdge(Point p)
        {
            // Only a form in the normal state with a sizable border style can be resized.
            // Otherwise 0 is returned, which callers treat as no edge.
            if (this.WindowState != FormWindowState.Normal ||
                (this.FormBorderStyle != FormBorderStyle.Sizable && this.FormBorderStyle != FormBorderStyle.SizableToolWindow))
            {
                return 0;
            }
            // The grip band is at least 4 pixels wide even when the border is 1 pixel. Bits
            // combine at corners: a point at (2, 2) gives 1 | 2 = 3, the top-left corner.
            int grip = Math.Max(sideWidth, 4);
            int edge = 0;
            if (p.X < grip) edge |= 1;
            if (p.Y < grip) edge |= 2;
            if (p.X >= this.ClientSize.Width - grip) edge |= 4;
            if (p.Y >= this.ClientSize.Height - grip) edge |= 8;
            return edge;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // Non-left presses, and forms with the skin hidden, neither press a button nor start a
            // drag.
            if (e.Button != MouseButtons.Left || !IsShowTopic)
            {
                return;
            }
            pressButton = GetButtonAt(e.Location);
            // A press on a button is acted on at mouse-up, and it does not start a drag.
            if (pressButton != Rectangle.Empty)
            {
                this.Invalidate(pressButton);
                return;
            }
            sizingEdge = GetSizingEdge(e.Location);
            // Edges can start a resize anywhere in the window; otherwise only the title strip
            // starts a move, and only in the normal state. Edges are tested first, so the top grip
            // band inside the title strip resizes rather than moves.
            if (sizingEdge != 0 || (e.Y < topicHeight && this.WindowState == FormWindowState.Normal))
            {
                IsMoving = true;
                // Stored in screen coordinates because the form moves during the drag, which would
                // shift client coordinates.
                mouseDownPoint = this.PointToScreen(e.Location);
                mouseDownBounds = this.Bounds;
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (IsMoving)
            {
                //用事件里的位置，不用 Control.MousePosition：处理事件时鼠标可能已经又移动了
                Point p = this.PointToScreen(e.Location);
                int dx = p.X - mouseDownPoint.X;
                int dy = p.Y - mouseDownPoint.Y;
                Rectangle r = mouseDownBounds;
                if (sizingEdge == 0)
                {
                    // For example, mouse-down at screen (500, 100) with the window at (400, 80),
                    // then moving to (530, 90), gives dx 30, dy -10 and a new location of (430,
                    // 70).
                    this.Location = new Point(r.X + dx, r.Y + dy);
                    return;
                }
                // The left and top edges keep the opposite edge fixed: the size is clamped to
                // MinimumSize, and the position is recomputed from the original right or bottom
                // edge. For example, width 300, right edge 700 and dx 50 give width 250 and X 450.
                if ((sizingEdge & 1) != 0)
                {
                    r.Width = Math.Max(mouseDownBounds.Width - dx, this.MinimumSize.Width);
                    r.X = mouseDownBounds.Right - r.Width;
                }
                if ((sizingEdge & 2) != 0)
                {
                    r.Height = Math.Max(mouseDownBounds.Height - dy, this.MinimumSize.Height);
                    r.Y = mouseDownBounds.Bottom - r.Height;
                }
                // The right and bottom edges change only the size, by the total offset.
                if ((sizingEdge & 4) != 0) r.Width = mouseDownBounds.Width + dx;
                if ((sizingEdge & 8) != 0) r.Height = mouseDownBounds.Height + dy;
                this.Bounds = r;
                return;
            }

            // When not dragging, the cursor shows the resize direction for the edge bits under the
            // mouse. 3 and 12 are the top-left and bottom-right corners; 6 and 9 are the top-right
            // and bottom-left corners.
            switch (GetSizingEdge(e.Location))
            {
                case 1: case 4: this.Cursor = Cursors.SizeWE; break;
                case 2: case 8: this.Cursor = Cursors.SizeNS; break;
                case 3: case 12: this.Cursor = Cursors.SizeNWSE; break;
                case 6: case 9: this.Cursor = Cursors.SizeNESW; break;
                default: this.Cursor = Cursors.Default; break;
            }

            Rectangle newHover = IsShowTopic ? GetButtonAt(e.Location) : Rectangle.Empty;
            // The old and new rectangles are invalidated only when the hovered button changes, so
            // moving within one button does not repaint.
            if (newHover != hoverButton)
            {
                this.Invalidate(hoverButton);
                this.Invalidate(newHover);
                hoverButton = newHover;
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            // Any mouse-up ends a move or resize.
            IsMoving = false;
            Rectangle pressed = pressButton;
            pressButton = Rectangle.Empty;
            // A button acts only if it was pressed and then released over that same button.
            if (pressed == Rectangle.Empty || pressed != GetButtonAt(e.Location))
            {
                return;
            }
            this.Invalidate(pressed);
            if (pressed == m_rtBtnClose)
            {
                // Goes through the form's normal closing events.
                this.Close();
            }
            else
            {
                this.WindowState = FormWindowState.Minimized;
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            this.Cursor = Cursors.Default;
            // Clears the highlight and the resize cursor when the mouse leaves the client area.
            this.Invalidate(hoverButton);
            hoverButton = Rectangle.Empty;
        }

        #endregion

        #region 停靠屏幕边缘自动隐藏

        private enum HideEdge { None, Top, Left, Right }
        /// <summary>
        /// The edge the form is currently hidden against, or None while it is fully on screen.
        /// </summary>
        private HideEdge hiddenEdge = HideEdge.None;
        /// <summary>
        /// Set once the mouse has been seen over the form. Hiding happens only after the mouse has
        /// been inside and then left.
        /// </summary>
        private bool IsMouseInside;

        //鼠标离开停靠在屏幕边缘的窗体时把窗体移到屏幕外，只露出 2*sideHeight 宽的一条；
        //鼠标回到这一条上时再显示。
        private void tmrHide_Tick(object sender, EventArgs e)
        {
            // Does nothing while the form is invisible, not in the normal state, or being dragged,
            // so a drag toward an edge is not interrupted.
            if (!this.Visible || this.WindowState != FormWindowState.Normal || IsMoving)
            {
                return;
            }
            // Bounds includes the strip of a hidden form that is still visible, so hovering that
            // strip brings the form back.
            if (this.Bounds.Contains(Control.MousePosition))
            {
                if (hiddenEdge != HideEdge.None)
                {
                    WhenMouseEnter();
                }
                IsMouseInside = true;
                return;
            }
            // Does not hide while any mouse button is held.
            if (!IsMouseInside || Control.MouseButtons != MouseButtons.None)
            {
                return;
            }
            IsMouseInside = false;
            // Top is checked first, then left, then right, so a form touching both the top and the
            // left hides upward. For example, height 400, working-area top 0 and sideHeight 4 set
            // Top to -392, leaving 8 pixels visible.
            Rectangle screen = Screen.GetWorkingArea(this);
            if (this.Top <= screen.Top)
            {
                hiddenEdge = HideEdge.Top;
                this.Top = screen.Top - this.Height + 2 * sideHeight;
            }
            else if (this.Left <= screen.Left)
            {
                hiddenEdge = HideEdge.Left;
                this.Left = screen.Left - this.Width + 2 * sideHeight;
            }
            else if (this.Right >= screen.Right)
            {
                hiddenEdge = HideEdge.Right;
                // The form's left edge moves to 8 pixels inside the working area's right edge when
                // sideHeight is 4.
                this.Left = screen.Right - 2 * sideHeight;
            }
        }

        /// <summary>
        /// 把隐藏在屏幕边缘的窗体显示出来。
        /// </summary>
        public void WhenMouseEnter()
        {
            // Puts the form flush against the edge it was hidden on. With None, it only resets the
            // state.
            Rectangle screen = Screen.GetWorkingArea(this);
            switch (hiddenEdge)
            {
                case HideEdge.Top:
                    this.Top = screen.Top;
                    break;
                case HideEdge.Left:
                    this.Left = screen.Left;
                    break;
                case HideEdge.Right:
                    this.Left = screen.Right - this.Width;
                    break;
            }
            hiddenEdge = HideEdge.None;
        }

        #endregion
    }
}
