/*
 * Adds nothing to TabControl except a component container, which InitializeComponent creates in
 * the constructor and Dispose releases when disposing is true; tabs, drawing and events all come
 * from the base class.
 */
using System.Windows.Forms;

namespace FileSend.MyControls
{
    /// <summary>
    /// 选项卡控件。
    /// </summary>
    public class MyTabControl : TabControl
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

        public MyTabControl()
        {
            InitializeComponent();
        }
    }
}
