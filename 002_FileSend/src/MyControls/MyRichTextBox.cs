using System.Windows.Forms;

namespace FileSend.MyControls
{
    /// <summary>
    /// 带格式文本框，聊天记录和输入框都用它。
    /// </summary>
    public class MyRichTextBox : RichTextBox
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

        public MyRichTextBox()
        {
            InitializeComponent();
        }
    }
}
