/*
 * A self-painted progress bar control. Each property setter stores its value and calls Invalidate,
 * and OnPaint redraws everything from the current values in this order: background, a filled part
 * sized by Value's place between Minimum and Maximum, an optional highlight, a border and an
 * optional percentage. Minimum, Maximum and Value are checked against each other on every set and
 * throw on a conflict, so the order of assignments matters when the range moves.
 */
using System;

namespace FileSend.MyControls
{
    public class MyProgressBar : System.Windows.Forms.Control
    {
        private System.ComponentModel.IContainer components;

        public MyProgressBar()
        {
            // UserPaint hands all drawing to OnPaint. AllPaintingInWmPaint with DoubleBuffer draws
            // the frame off-screen in one pass. ResizeRedraw repaints on resize, which is needed
            // because the filled width is computed from Width.
            InitializeComponent();
            //设置控件双缓冲
            this.SetStyle(System.Windows.Forms.ControlStyles.UserPaint | System.Windows.Forms.ControlStyles.AllPaintingInWmPaint | System.Windows.Forms.ControlStyles.DoubleBuffer | System.Windows.Forms.ControlStyles.ResizeRedraw, true);
        }

        #region 成员变量、属性的定义
        private int _Maximum = 100;
        /// <summary>
        /// Value的最大值，默认为100。
        /// 当您将该值赋得比Minimun小时，将会触发异常。
        /// </summary>
        public int Maximum
        {
            get { return _Maximum; }
            set
            {
                // The strict comparison keeps Maximum - Minimum at least 1, and OnPaint divides by
                // that difference. To move the range from 0..100 to 200..300, set Maximum to 300
                // first; setting Minimum to 200 first throws, because 200 >= 100.
                if (value <= Minimum)
                    throw new Exception("Maximum的值应大于Minimum.");
                _Maximum = value;
                this.Invalidate();
            }
        }

        private int _Minimum;
        /// <summary>
        /// Value的最小值，默认为0。
        /// 当您将该值赋得比Maximun大时，将会触发异常。
        /// </summary>
        public int Minimum
        {
            get { return _Minimum; }
            set
            {
                if (value >= Maximum)
                    throw new Exception("Minimum的值应小于Maximum.");
                _Minimum = value;
                this.Invalidate();
            }
        }

        private int _Value;
        /// <summary>
        /// 进度条的当前值。
        /// 该值应介于Maximun和Minimun之间(包括两端)，
        /// 当您将该值赋得比Maximun大或比Minimun小时，将会触发异常。
        /// </summary>
        public int Value
        {
            get { return _Value; }
            set
            {
                // Both ends are allowed: with the default range, 0 and 100 pass, while -1 and 101
                // throw.
                if (!(value >= Minimum & value <= Maximum))
                    throw new Exception("Value的值应介于Maximum与Minimum之间.");
                //只有当该属性的值发生变化时，才重画控件
                if (_Value != value)
                {
                    _Value = value;
                    this.Invalidate();
                }
            }
        }

        private System.Drawing.Color _ProgressColor = System.Drawing.Color.FromArgb(128, 255, 128);
        /// <summary>
        /// 已完成部分的颜色
        /// </summary>
        public System.Drawing.Color ProgressColor
        {
            get { return _ProgressColor; }
            set { _ProgressColor = value; this.Invalidate(); }
        }

        private System.Drawing.Image _ProgressImage;
        /// <summary>
        /// 已完成部分的图片，ShowProgressImage为true时绘制
        /// </summary>
        public System.Drawing.Image ProgressImage
        {
            get { return _ProgressImage; }
            set { _ProgressImage = value; this.Invalidate(); }
        }

        private bool _ShowLight = true;
        /// <summary>
        /// 是否在已完成部分上绘制高光
        /// </summary>
        public bool ShowLight
        {
            get { return _ShowLight; }
            set { _ShowLight = value; this.Invalidate(); }
        }

        private bool _ShowProgressImage;
        /// <summary>
        /// 是否用ProgressImage绘制已完成部分
        /// </summary>
        public bool ShowProgressImage
        {
            get { return _ShowProgressImage; }
            set { _ShowProgressImage = value; this.Invalidate(); }
        }

        private bool _ShowProgressText;
        /// <summary>
        /// 是否在进度条中间显示百分比
        /// </summary>
        public bool ShowProgressText
        {
            get { return _ShowProgressText; }
            set { _ShowProgressText = value; this.Invalidate(); }
        }
        #endregion
        #region 重载的方法
        /// <summary>
        /// 重载OnPaint方法
        /// </summary>
        /// <param name="pe"></param>
        protected override void OnPaint(System.Windows.Forms.PaintEventArgs pe)
        {
            System.Drawing.Graphics graphics = pe.Graphics;
            graphics.Clear(this.BackColor);
            // A control one pixel wide or high has no interior inside the one-pixel border, and
            // Width - 2 or Height - 2 below would be zero or negative. The cleared background is
            // still shown.
            if (this.Width <= 1 || this.Height <= 1)
                return;
            //已完成部分的区域
            int width = (int)((long)(this.Width - 2) * (this.Value - this.Minimum) / (this.Maximum - this.Minimum));
            // The filled part sits inside the one-pixel border. Its width is Width - 2 scaled by
            // the covered fraction of the range, with the product computed as a long so it cannot
            // overflow int. At the default 148 pixels, range 0..100 and Value 50, the width is 146
            // * 50 / 100 = 73.
            System.Drawing.Rectangle progressRect = new System.Drawing.Rectangle(1, 1, width, this.Height - 2);
            if (width > 0)
            {
                // The image is stretched into progressRect, so it scales with the filled width.
                // Without an image, the solid ProgressColor fill is used instead.
                if (this.ShowProgressImage && this.ProgressImage != null)
                {
                    graphics.DrawImage(this.ProgressImage, progressRect);
                }
                else
                {
                    System.Drawing.SolidBrush brush = new System.Drawing.SolidBrush(this.ProgressColor);
                    graphics.FillRectangle(brush, progressRect);
                    brush.Dispose();
                }
                //绘制上半部分的高光
                if (this.ShowLight && progressRect.Height > 1)
                {
                    // The highlight covers the upper half of the filled part. The Height > 1 check
                    // keeps this half at least one pixel high for the gradient brush.
                    System.Drawing.Rectangle lightRect = new System.Drawing.Rectangle(progressRect.X, progressRect.Y, progressRect.Width, progressRect.Height / 2);
                    // White fades from alpha 180 at the top to 40 at the middle, blended over the
                    // fill already drawn.
                    System.Drawing.Drawing2D.LinearGradientBrush lightBrush =
                        new System.Drawing.Drawing2D.LinearGradientBrush(lightRect,
                        System.Drawing.Color.FromArgb(180, System.Drawing.Color.White), System.Drawing.Color.FromArgb(40, System.Drawing.Color.White),
                        System.Drawing.Drawing2D.LinearGradientMode.Vertical);
                    graphics.FillRectangle(lightBrush, lightRect);
                    lightBrush.Dispose();
                }
            }
            //绘制边框
            System.Drawing.Pen pen = new System.Drawing.Pen(System.Drawing.Color.FromArgb(
                this.ProgressColor.R * 3 / 5, this.ProgressColor.G * 3 / 5, this.ProgressColor.B * 3 / 5));
            // The border pen takes 3/5 of each ProgressColor channel, so for the default (128,
            // 255, 128) it is (76, 153, 76). The rectangle ends at Width - 1 and Height - 1 so
            // that its right and bottom edges fall on the last pixel column and row.
            graphics.DrawRectangle(pen, 0, 0, this.Width - 1, this.Height - 1);
            pen.Dispose();
            //绘制百分比
            if (this.ShowProgressText)
            {
                // The percentage is truncated by integer division: Value 999 in 0..1000 shows 99%.
                string text = String.Format("{0}%", (long)(this.Value - this.Minimum) * 100 / (this.Maximum - this.Minimum));
                // The text is centred on the whole client area rather than the filled part, and it
                // is drawn last so it stays on top.
                System.Windows.Forms.TextRenderer.DrawText(graphics, text, this.Font, this.ClientRectangle, this.ForeColor,
                    System.Windows.Forms.TextFormatFlags.HorizontalCenter | System.Windows.Forms.TextFormatFlags.VerticalCenter | System.Windows.Forms.TextFormatFlags.SingleLine);
            }
        }
        #endregion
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
        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // MyProgressBar
            // 
            this.Name = "MyProgressBar";
            this.Size = new System.Drawing.Size(148, 17);
            this.ResumeLayout(false);

        }
        #endregion

    }
}
