/*
 * A separator control that clears itself to its parent's background colour. It then draws one
 * horizontal line across its middle, coloured from its own BackColor through
 * SharedFunction.GetDeeperColor.
 */
using System.Drawing;
using System.Windows.Forms;

namespace FileSend.MyControls
{
    /// <summary>
    /// 分隔线：在父控件的背景上画一条横线，颜色取自本控件的背景色。
    /// </summary>
    public class MySeparator : Control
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

        public MySeparator()
        {
            InitializeComponent();
            //设置控件双缓冲
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.ResizeRedraw, true);
        }

        protected override void OnParentBackColorChanged(System.EventArgs e)
        {
            base.OnParentBackColorChanged(e);
            // Painting takes its background from the parent's BackColor, so a change there must
            // also repaint this control.
            this.Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(this.Parent != null ? this.Parent.BackColor : this.BackColor);
            //加深一些，背景色与父控件相同时也能看见
            using (Pen pen = new Pen(SharedFunction.GetDeeperColor(this.BackColor, 0.8f)))
            {
                // The line runs the full width at Height / 2; for a separator 3 pixels high, that
                // is the row at y = 1.
                e.Graphics.DrawLine(pen, 0, this.Height / 2, this.Width, this.Height / 2);
            }
        }
    }
}
