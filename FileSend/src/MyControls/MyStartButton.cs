/*
 * A round button that paints itself. On every resize its Region is rebuilt from an ellipse that
 * fills its bounds, and the mouse handlers set two flags and trigger a repaint. OnPaint fills the
 * ellipse with a vertical gradient derived from the parent's background, shifted by those flags,
 * then draws any images and a darker outline.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace FileSend.MyControls
{
    /// <summary>
    /// 主窗体左下角的圆形开始按钮，颜色随父窗体的背景色。
    /// </summary>
    public class MyStartButton : Button
    {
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

        private bool IsMouseOver;
        private bool IsMouseDown;

        public MyStartButton()
        {
            InitializeComponent();
            //设置控件双缓冲
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        //只有圆形以内可以点击。
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            GraphicsPath path = new GraphicsPath();
            path.AddEllipse(0, 0, this.Width, this.Height);
            // The Region is rebuilt from the new Width and Height each time, so the clipping
            // follows the size and also hides the rectangle's corners from painting.
            this.Region = new Region(path);
        }

        protected override void OnParentBackColorChanged(EventArgs e)
        {
            base.OnParentBackColorChanged(e);
            this.Invalidate();
        }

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
            // Only the left button sets the pressed look, while OnMouseUp clears it for any
            // button.
            IsMouseDown = mevent.Button == MouseButtons.Left;
            this.Invalidate();
        }

        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            base.OnMouseUp(mevent);
            IsMouseDown = false;
            this.Invalidate();
        }

        protected override void OnPaint(PaintEventArgs pevent)
        {
            Graphics g = pevent.Graphics;
            Color baseColor = this.Parent != null ? this.Parent.BackColor : this.BackColor;
            g.Clear(baseColor);
            g.SmoothingMode = SmoothingMode.AntiAlias;

            //鼠标在上面时变亮，按下时变暗
            float deep = IsMouseDown ? 0.85f : (IsMouseOver ? 1.15f : 1.0f);
            // The pressed factor takes precedence over hover. The top and bottom colours scale the
            // base colour by 1.4 and 0.8 times that factor: hovering gives 1.61 and 0.92, and
            // pressing gives 1.19 and 0.68. The rectangle is one pixel smaller so the ellipse
            // stays inside the bounds.
            Rectangle rect = new Rectangle(0, 0, this.Width - 1, this.Height - 1);
            using (LinearGradientBrush brush = new LinearGradientBrush(rect,
                    SharedFunction.GetDeeperColor(baseColor, 1.4f * deep),
                    SharedFunction.GetDeeperColor(baseColor, 0.8f * deep),
                    LinearGradientMode.Vertical))
            {
                g.FillEllipse(brush, rect);
            }
            if (this.BackgroundImage != null)
            {
                g.DrawImage(this.BackgroundImage, rect);
            }
            if (this.Image != null)
            {
                // The image is drawn at its own size and centred: a 24-pixel image in a 40-pixel
                // button starts at (40 - 24) / 2 = 8.
                g.DrawImage(this.Image, (this.Width - this.Image.Width) / 2, (this.Height - this.Image.Height) / 2, this.Image.Width, this.Image.Height);
            }
            using (Pen pen = new Pen(SharedFunction.GetDeeperColor(baseColor, 0.5f), 1.6f))
            {
                // The 1.6-wide outline is inset by one pixel on each side so its stroke stays
                // inside the clipping ellipse.
                g.DrawEllipse(pen, 1, 1, this.Width - 3, this.Height - 3);
            }
        }
    }
}
