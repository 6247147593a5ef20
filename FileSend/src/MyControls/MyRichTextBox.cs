/*
 * A RichTextBox whose Rtf getter builds minimal RTF from the plain Text when not running on
 * Windows, and otherwise returns the native RTF.
 */
using System.Text;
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

        /// <summary>
        /// Mono 的 RichTextBox 写出的 Rtf 把汉字写成 \'XXXX，也不转义 \ { }，读回即成乱码；
        /// 它本就不含图片，故非 Windows 下按文本生成 Rtf。
        /// </summary>
        public new string Rtf
        {
            // The property is declared with new, so code that holds the control as a plain
            // RichTextBox reaches base.Rtf and skips this getter.
            get
            {
                if (SharedFunction.IsRunOnWindows())
                {
                    return base.Rtf;
                }
                StringBuilder rtf = new StringBuilder(@"{\rtf1\ansi ");
                foreach (char c in Text)
                {
                    if (c == '\\' || c == '{' || c == '}')
                        rtf.Append('\\').Append(c);
                    else if (c == '\n')
                        rtf.Append(@"\par ");
                    else if (c > 127)
                        rtf.Append(@"\u").Append((short)c).Append('?');
                    else
                        rtf.Append(c);
                }
                return rtf.Append('}').ToString();
            }
            set
            {
                base.Rtf = value;
            }
        }
    }
}
