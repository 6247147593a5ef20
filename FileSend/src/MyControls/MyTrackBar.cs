/*
 * Draws a horizontal slider: a 6-pixel-high groove centred vertically, the parent's own painting
 * shown around it, and a downward pentagon thumb whose colour follows Value. A mouse press, or a
 * move with the left button held, maps the pointer's X to a Value; the Value setter then raises
 * ValueChanged, and Scroll follows. Setting Value from code raises only ValueChanged. Maximum,
 * Minimum and Value check one another and throw on bad input, so the order of assignments matters
 * when the range moves. Every appearance change ends in Invalidate, and all drawing happens in
 * OnPaint.
 */
using System;

namespace FileSend.MyControls
{
    public class MyTrackBar : System.Windows.Forms.Control
    {
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// UserPaint, AllPaintingInWmPaint and DoubleBuffer make Windows Forms do all painting from
        /// WM_PAINT into an off-screen buffer, so the several passes in OnPaint reach the screen
        /// together.
        /// </summary>
        public MyTrackBar()
        {
            InitializeComponent();
            //设置控件双缓冲
            this.SetStyle(System.Windows.Forms.ControlStyles.UserPaint | System.Windows.Forms.ControlStyles.AllPaintingInWmPaint | System.Windows.Forms.ControlStyles.DoubleBuffer, true);
        }

        #region 自定义事件
        /// <summary>
        /// 当Value属性的值发生改变后触发
        /// </summary>
        public event EventHandler ValueChanged;
        /// <summary>
        /// The delegate is copied to a local before the null check, so a handler removed on another
        /// thread between the check and the call cannot cause a NullReferenceException.
        /// </summary>
        protected virtual void OnValueChanged(EventArgs e)
        {
            EventHandler handler = this.ValueChanged;

            if (handler != null)
                handler(this, e);
        }
        /// <summary>
        /// 当用户与控件交互，又使Value发生的改变后触发
        /// </summary>
        public event EventHandler Scroll;
        /// <summary>
        /// Only OnMouseDown raises this, after the Value setter has already raised ValueChanged, so
        /// a subscriber to both events sees ValueChanged first.
        /// </summary>
        protected virtual void OnScroll(EventArgs e)
        {
            EventHandler handler = this.Scroll;

            if (handler != null)
                handler(this, e);
        }
        #endregion
        #region 成员变量、属性的定义
        private int _RoundRectWidth = 2;
        /// <summary>
        /// 滑轨的圆角宽度
        /// </summary>
        public int RoundRectWidth
        {
            get { return _RoundRectWidth; }
            set
            {
                // Zero or negative widths are ignored without an error, and the previous width is
                // kept.
                if (value <= 0)
                    return;
                _RoundRectWidth = value;
                RefrushMyTrackBar();
            }
        }

        private int _BorderWidth = 1;
        /// <summary>
        /// 滑轨的边界宽度。
        /// </summary>
        public int BorderWidth
        {
            get { return _BorderWidth; }
            set
            {
                // Non-positive widths are ignored; an accepted width becomes the pen width of the
                // groove outline in DrawRectButton.
                if (value <= 0)
                    return;
                _BorderWidth = value;
                RefrushMyTrackBar();
            }
        }

        private int _Maximum = 100;
        /// <summary>
        /// Value的最大值，默认为100。
        /// 此处的最大值，指的是用户能控制滑块所能达到的最大值。
        /// 当您将该值赋得比Minimun小时，将会触发异常。
        /// </summary>
        public int Maximum
        {
            get { return _Maximum ; }
            set
            {
                // Equality is rejected too, so the range always spans at least one step. The check
                // uses the current Minimum, so to move the whole range above the old Maximum, set
                // Maximum first. Value is not re-checked here and can be left outside the new
                // range.
                if (value <= Minimum)
                    throw new Exception("Maximum的值应大于Minimum.");
                _Maximum = value;
                this.Invalidate();
            }
        }
        private int _Minimum;

        /// <summary>
        /// Value的最小值，默认为0。
        /// 此处的最小值，指的是用户能控制滑块所能达到的最小值。
        /// 当您将该值赋得比Maximun大时，将会触发异常。
        /// </summary>
        public int Minimum
        {
            get { return _Minimum ; }
            set
            {
                // This mirrors the Maximum check: to move the whole range below the old Minimum,
                // set Minimum first.
                if (value >= Maximum )
                    throw new Exception("Minimum的值应小于Maximum.");
                _Minimum = value;
                this.Invalidate();
            }
        }

        private int _Value;
        /// <summary>
        /// 滑块的当前值。
        /// 该值应介于Maximun和Minimun之间，
        /// 当您将该值赋得比Maximun大或比Minimun小时，将会触发异常。
        /// </summary>
        public int Value
        {
            get { return _Value ; }
            set 
            {
                // The bounds are inclusive, so Minimum and Maximum are themselves valid values.
                // The non-short-circuit & evaluates both comparisons.
                if (!(value >= Minimum & value <= Maximum))
                    throw new Exception("Value的值应介于Maximum与Minimum之间.");
                // The comparison is made before assigning, so assigning the current value again
                // neither repaints nor raises ValueChanged.
                bool needRefrush = _Value != value;
                _Value = value;
                //只有当该属性的值发生变化时，
                //才重画控件，并触发ValueChange事件
                if (needRefrush)
                {
                    this.RefrushMyTrackBar();
                    OnValueChanged(new EventArgs());
                }
            }
        }
        #endregion
        #region 重载的方法

        /// <summary>
        /// 刷新控件
        /// </summary>
        private void RefrushMyTrackBar()
        {
            this.Invalidate();
        }
        /// <summary>
        /// 在父控件背景颜色发生变化的时候，重绘控件
        /// </summary>
        /// <param name="e"></param>
        protected override void OnParentBackColorChanged(EventArgs e)
        {
            base.OnParentBackColorChanged(e);
            RefrushMyTrackBar();
        }
        /// <summary>
        /// 重载OnPaint方法
        /// </summary>
        /// <param name="pe"></param>
        protected override void OnPaint(System.Windows.Forms.PaintEventArgs pe)
        {
            System.Drawing.Graphics graphics = pe.Graphics;
            graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            #region 绘制主体区域
            //get the rect area
            int height = this.Height - 6;
            // The groove band is 6 pixels high and starts at (Height - 6) / 2. With the designer
            // Height of 17, height is 11 and yStart is 5, so the band covers rows 5 to 10.
            int yStart = height / 2;

            // One Graphics is used in two passes. First it is clipped to the groove band for
            // DrawRectButton. Then it is clipped to the rest of the control while the parent's
            // background and content are painted, shifted by -Left and -Top, which makes the area
            // outside the groove show what the parent draws beneath it.
            System.Drawing.Region rectRegion =
                new System.Drawing.Region(new System.Drawing.Rectangle(0, yStart, this.Width, 6));
            System.Drawing.Region boundRegion =
                new System.Drawing.Region(new System.Drawing.Rectangle(0, 0, this.Width, this.Height));
            // boundRegion is the whole control minus the groove band, plus the band's four corner
            // pixels, so the parent painting covers everything except the interior of the groove.
            boundRegion.Exclude(rectRegion);
            boundRegion.Union(new System.Drawing.Rectangle(0, yStart, 1, 1));
            boundRegion.Union(new System.Drawing.Rectangle(this.Width - 1, yStart, 1, 1));
            boundRegion.Union(new System.Drawing.Rectangle(0, yStart + 6 - 1, 1, 1));
            boundRegion.Union(new System.Drawing.Rectangle(this.Width - 1, yStart + 6 - 1, 1, 1));

            //填充需要的区域
            graphics.Clip = rectRegion;
            //绘制矩形按钮
            DrawRectButton(graphics);
            //还原整个区域
            graphics.Clip = boundRegion;
            //平移，消除父控件移动对于本次绘画的影响
            graphics.TranslateTransform(0 - this.Left, 0 - this.Top);
            //绘制父控件背景
            this.InvokePaintBackground(this.Parent, pe);
            //绘制父控件内容
            this.InvokePaint(this.Parent, pe);
            //还原
            graphics.ResetClip();
            // The clip and the transform are both reset before the thumb is drawn, because the
            // thumb spans the full height in the control's own coordinates.
            graphics.ResetTransform();
            // Each Region wraps a GDI+ object, so both are disposed as soon as painting through
            // them is done.
            rectRegion.Dispose();
            boundRegion.Dispose();
            #endregion
            #region 绘制滑块
            //Get The Area of the Slider
            int width = this.Width * this.Value / Maximum;
            // The thumb centre is at Width * Value / Maximum, and the thumb is 60% of Height wide.
            // With Width 148, Height 17, Value 50 and Maximum 100, the centre is x = 74, panWidth
            // is 10, and the thumb spans x 69 to 79. At the ends of the range, half of the thumb
            // falls outside the control.
            int panWidth = (int)(this.Height * 0.6);
            System.Drawing.Rectangle panRect = new System.Drawing.Rectangle(width - panWidth / 2, 0, panWidth, this.Height - 1);

            System.Drawing.Drawing2D.GraphicsPath path = new System.Drawing.Drawing2D.GraphicsPath();
            System.Drawing.Point[] points = new System.Drawing.Point[6];
            // The six points trace a pentagon pointing down: the top edge, both sides down to two
            // thirds of the height, then a tip at the bottom centre. The last point repeats the
            // first to close the outline.
            points[0] = new System.Drawing.Point(panRect.Left, panRect.Top);
            points[1] = new System.Drawing.Point(panRect.Right, panRect.Top);
            points[2] = new System.Drawing.Point(panRect.Right, panRect.Top + panRect.Height * 2 / 3);
            points[3] = new System.Drawing.Point((panRect.Left + panRect.Width / 2), panRect.Bottom);
            points[4] = new System.Drawing.Point(panRect.Left, panRect.Top + panRect.Height * 2 / 3);
            points[5] = new System.Drawing.Point(panRect.Left, panRect.Top);

            //Get The Border Color
            int hue = (this.Value * 255) / Maximum;
            // hue goes from 0 to 255 as Value goes from 0 to Maximum; Value 50 of 100 gives 127.
            // HSB2RGBColor caps hue at 239 and saturation 255 at 240, and brightness 50 gives a
            // dark, fully saturated colour.
            System.Drawing.Color resultColor = SharedFunction.HSB2RGBColor(hue, 255, 50);
            path.AddLines(points);
            System.Drawing.Pen pen = new System.Drawing.Pen(System.Drawing.Color.White);

            // The outline uses the thumb colour at 80% of its brightness, computed by
            // GetDeeperColor's round trip through the HSB scale.
            pen.Color = SharedFunction.GetDeeperColor(resultColor, 0.8F);
            pen.Width = 1.5F;
            graphics.DrawPath(pen, path);

            // A vertical gradient across panRect, from translucent white (alpha 200) at the top to
            // a faint tint (alpha 100) of the thumb colour at the bottom.
            System.Drawing.Drawing2D.LinearGradientBrush brush =
                new System.Drawing.Drawing2D.LinearGradientBrush(panRect,
                System.Drawing.Color.FromArgb(200, System.Drawing.Color.White), System.Drawing.Color.FromArgb(100, resultColor),
                System.Drawing.Drawing2D.LinearGradientMode.Vertical);
            graphics.FillPath(brush, path);
            brush.Dispose();
            pen.Dispose();
            path.Dispose();
            #endregion
        }

        /// <summary>
        /// 在控件可用的情况下将滑块移至鼠标位置
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
        {
            base.OnMouseDown(e);

            // The pointer is mapped by scaling X + 1 against Width: with Width 148 and Maximum
            // 100, a press at X = 73 gives 100 * 74 / 148 = 50. The result is clamped to [Minimum,
            // Maximum] because X can fall outside the control during a drag.
            int completeValue = Maximum * (e.Location.X + 1) / Width;

            if (completeValue < Minimum)
                completeValue = Minimum;
            if (completeValue > Maximum)
                completeValue = Maximum;
            // Scroll is raised only when Value actually changes, after the Value setter has raised
            // ValueChanged, and it carries the mouse arguments as its EventArgs.
            if (completeValue != Value)
            {
                Value = completeValue;
                OnScroll(e);
            }
        }
        /// <summary>
        /// 在已点下鼠标并移动的情况，实现类似滚动条滑块拖动的效果
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseMove(System.Windows.Forms.MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // Only moves with the left button held count as drags; each one reuses the press
            // mapping, so a drag and a click set Value the same way.
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                OnMouseDown(e);
            }
        }
        #endregion
        #region 成员函数
        /// <summary>
        /// 绘制矩形按钮
        /// </summary>
        /// <param name="graphics"></param>
        private void DrawRectButton(System.Drawing.Graphics graphics)
        {
            // The groove outline is drawn in BackColor at half brightness, with BorderWidth as the
            // pen width, using the same (Height - 6) / 2 top as OnPaint. An optional
            // BackgroundImage is stretched into the same rectangle. OnPaint's groove clip cuts off
            // anything drawn outside the band.
            System.Drawing.Pen p = new System.Drawing.Pen(
                SharedFunction.GetDeeperColor(this.BackColor, 0.5F),
                this.BorderWidth);
            System.Drawing.Rectangle rect = new System.Drawing.Rectangle(0,
                (this.Height - 6) / 2, Width - 1, 5);
            //绘制按钮底框
            graphics.DrawRectangle(p, rect);
            if (this.BackgroundImage != null)
            {
                //绘制背景
                graphics.DrawImage(this.BackgroundImage, rect);
            }
            p.Dispose();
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
            // MyTrackBar
            // 
            this.Name = "MyTrackBar";
            this.Size = new System.Drawing.Size(148, 17);
            this.ResumeLayout(false);

        }
        #endregion

    }
}
