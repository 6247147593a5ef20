/*
 * A Button that paints itself completely. It draws the parent's background outside a rounded
 * rectangle, a vertical gradient based on BackColor inside it, a border, an optional image on the
 * left and the text beside the image. The mouse handlers only update two flags and invalidate.
 * OnPaint reads those flags and scales the gradient factors, so the normal, hover and pressed
 * looks all come from one paint routine. Every appearance setter also invalidates, so a change
 * shows at once.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace FileSend.MyControls
{
    /// <summary>
    /// 圆角渐变按钮，按背景色绘制，左边可以有一幅图片。
    /// </summary>
    public class MyButton : Button
    {
        /// <summary>
        /// Designer container, disposed together with the control.
        /// </summary>
        private System.ComponentModel.IContainer components;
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
        }

        #endregion

        public MyButton()
        {
            InitializeComponent();
            //设置控件双缓冲
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        #region 成员变量、属性的定义

        /// <summary>
        /// TextAlign hides Button.TextAlign. It sets only the horizontal StringFormat alignment;
        /// vertical centring is fixed in OnPaint.
        /// </summary>
        private StringAlignment _TextAlign = StringAlignment.Center;
        /// <summary>
        /// 文本的水平对齐方式。
        /// </summary>
        [DefaultValue(StringAlignment.Center)]
        public new StringAlignment TextAlign
        {
            get { return _TextAlign; }
            set
            {
                _TextAlign = value;
                this.Invalidate();
            }
        }

        private int _BorderWidth = 1;
        /// <summary>
        /// 按钮边框的宽度。
        /// </summary>
        public int BorderWidth
        {
            get { return _BorderWidth; }
            set
            {
                // A zero or negative width is ignored, and the previous value stays.
                if (value <= 0)
                    return;
                _BorderWidth = value;
                this.Invalidate();
            }
        }

        private int _RoundRectWidth = 2;
        /// <summary>
        /// 按钮的圆角宽度。
        /// </summary>
        public int RoundRectWidth
        {
            get { return _RoundRectWidth; }
            set
            {
                // A value that is not positive is ignored. OnPaint uses twice this value as the
                // arc diameter, so the default 2 gives 4-pixel corner arcs.
                if (value <= 0)
                    return;
                _RoundRectWidth = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Used directly as the image's x coordinate. The text rectangle starts where the image
        /// ends.
        /// </summary>
        private float _ImageLeftPosition = 0.1F;
        /// <summary>
        /// 图片左边距按钮左边的距离（像素），文本画在图片右边。
        /// </summary>
        public float ImageLeftPosition
        {
            get { return _ImageLeftPosition; }
            set
            {
                _ImageLeftPosition = value;
                this.Invalidate();
            }
        }

        private bool IsMouseOver;
        private bool IsMouseDown;

        #endregion

        #region 重载的方法

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            IsMouseOver = true;
            this.Invalidate();
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            IsMouseOver = false;
            this.Invalidate();
        }

        protected override void OnMouseDown(MouseEventArgs mevent)
        {
            base.OnMouseDown(mevent);
            // Only the left button sets the pressed look, but any button release clears it.
            if (mevent.Button == MouseButtons.Left)
            {
                IsMouseDown = true;
                this.Invalidate();
            }
        }

        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            base.OnMouseUp(mevent);
            IsMouseDown = false;
            this.Invalidate();
        }

        protected override void OnPaint(PaintEventArgs pevent)
        {
            Graphics graphics = pevent.Graphics;
            //圆角以外露出父控件的背景色
            graphics.Clear(this.Parent != null ? this.Parent.BackColor : this.BackColor);
            graphics.SmoothingMode = SmoothingMode.AntiAlias;

            //鼠标在上面时变亮，按下时变暗
            float deep = 1.0f;
            // Pressed takes precedence over hover. The gradient factors become 1.3 * 0.85 = 1.105
            // and 0.9 * 0.85 = 0.765 when pressed, 1.43 and 0.99 when hovered, and 1.3 and 0.9
            // otherwise.
            if (IsMouseDown)
                deep = 0.85f;
            else if (IsMouseOver)
                deep = 1.1f;

            // One pixel smaller than the control, so the pen along the right and bottom edges
            // stays inside the client area.
            Rectangle rect = new Rectangle(0, 0, this.Width - 1, this.Height - 1);
            using (GraphicsPath path = GetRoundRectPath(rect, 2 * RoundRectWidth))
            {
                // The gradient spans the full control from top to bottom: the first colour is at
                // the top and the second at the bottom.
                using (LinearGradientBrush brush = new LinearGradientBrush(new Rectangle(0, 0, this.Width, this.Height),
                        SharedFunction.GetDeeperColor(this.BackColor, 1.3f * deep),
                        SharedFunction.GetDeeperColor(this.BackColor, 0.9f * deep),
                        LinearGradientMode.Vertical))
                {
                    graphics.FillPath(brush, path);
                }
                // A focused button gets its border from factor 0.4; other buttons use 0.6.
                Color borderColor = this.Focused ? SharedFunction.GetDeeperColor(this.BackColor, 0.4f) : SharedFunction.GetDeeperColor(this.BackColor, 0.6f);
                using (Pen pen = new Pen(borderColor, BorderWidth))
                {
                    graphics.DrawPath(pen, path);
                }
            }

            //图片
            float textLeft = 0;
            if (this.Image != null)
            {
                // Centred vertically and drawn at the image's own size, starting at
                // ImageLeftPosition.
                float imageTop = (this.Height - this.Image.Height) / 2f;
                graphics.DrawImage(this.Image, ImageLeftPosition, imageTop, this.Image.Width, this.Image.Height);
                // The text starts at the image's right edge. Without an image, it uses the full
                // width from x 0.
                textLeft = ImageLeftPosition + this.Image.Width;
            }

            //文本
            StringFormat sf = new StringFormat();
            sf.Alignment = this.TextAlign;
            sf.LineAlignment = StringAlignment.Center;
            // An & mnemonic is drawn as an underlined character, not as a literal ampersand.
            sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
            // A disabled button draws its text in GrayText, whatever ForeColor is.
            Color textColor = this.Enabled ? this.ForeColor : SystemColors.GrayText;
            using (SolidBrush textBrush = new SolidBrush(textColor))
            {
                graphics.DrawString(this.Text, this.Font, textBrush, new RectangleF(textLeft, 0, this.Width - textLeft, this.Height), sf);
            }
        }

        #endregion

        #region 成员函数

        /// <summary>
        /// 圆角矩形路径。
        /// </summary>
        private static GraphicsPath GetRoundRectPath(Rectangle rect, int diameter)
        {
            // Adds four quarter arcs clockwise from the top-left corner. The joins between
            // consecutive arcs, and CloseFigure, supply the straight edges. For example, a
            // diameter of 4 puts a 4 by 4 arc box in each corner.
            GraphicsPath path = new GraphicsPath();
            path.AddArc(rect.Left, rect.Top, diameter, diameter, 180, 90);
            path.AddArc(rect.Right - diameter, rect.Top, diameter, diameter, 270, 90);
            path.AddArc(rect.Right - diameter, rect.Bottom - diameter, diameter, diameter, 0, 90);
            path.AddArc(rect.Left, rect.Bottom - diameter, diameter, diameter, 90, 90);
            path.CloseFigure();
            return path;
        }

        #endregion
    }
}
