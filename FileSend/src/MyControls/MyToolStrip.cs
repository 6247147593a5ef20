/*
 * A ToolStrip whose painting is clipped to a rectangle two pixels narrower and two pixels shorter
 * than the control, so the base painter cannot draw into the rightmost and bottom two pixels.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace FileSend.MyControls
{
    public class MyToolStrip : ToolStrip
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



        public MyToolStrip()
        {
            InitializeComponent();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            // For a 100x25 strip the clip is (0, 0, 98, 23); the clip is set before base.OnPaint
            // so it applies to everything the base class draws.
            Rectangle clipRectangle=new Rectangle(0, 0, this.Width - 2, this.Height - 2);

            pe.Graphics.SetClip(clipRectangle);
            base.OnPaint(pe);
        }

    }
}
