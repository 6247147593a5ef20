#region

using System;
using System.Windows.Forms;
using FileSend.MyControls;

#endregion

namespace FileSend.Forms
{
    /// <summary>
    /// 用户输入对话框
    /// </summary>
    public class InputBoxForm : MyForm
    {
        private string[] InputResult;
        private System.ComponentModel.IContainer components = null;
        private Label lblPrompt;
        private TextBox txtInput;
        private MyButton btnOK;
        private MyButton btnCancel;

        #region 构造函数
        /// <summary>
        /// 初始化 InputBoxForm 类的新实例
        /// </summary>
        /// <param name="Title">标题</param>
        /// <param name="Prompt">文本框前显示的文本内容</param>
        /// <param name="DefaultText">文本框先显示的默认文本内容</param>
        /// <param name="Result">确定时输入的文本放入Result[0]，取消时不变</param>
        public InputBoxForm(string Title, string Prompt, string DefaultText, string[] Result)
        {
            InitializeComponent();
            this.Text = Title;
            lblPrompt.Text = Prompt;
            txtInput.Text = DefaultText;
            InputResult = Result;
        }
        #endregion

        #region 析构函数
        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.lblPrompt = new System.Windows.Forms.Label();
            this.txtInput = new System.Windows.Forms.TextBox();
            this.btnOK = new FileSend.MyControls.MyButton();
            this.btnCancel = new FileSend.MyControls.MyButton();
            this.SuspendLayout();
            // 
            // lblPrompt
            // 
            this.lblPrompt.BackColor = System.Drawing.Color.Transparent;
            this.lblPrompt.Location = new System.Drawing.Point(12, 36);
            this.lblPrompt.Name = "lblPrompt";
            this.lblPrompt.Size = new System.Drawing.Size(256, 30);
            this.lblPrompt.TabIndex = 0;
            this.lblPrompt.Text = "请输入:";
            // 
            // txtInput
            // 
            this.txtInput.Location = new System.Drawing.Point(14, 70);
            this.txtInput.Name = "txtInput";
            this.txtInput.Size = new System.Drawing.Size(252, 21);
            this.txtInput.TabIndex = 1;
            // 
            // btnOK
            // 
            this.btnOK.BorderWidth = 1;
            this.btnOK.ImageLeftPosition = 0.1F;
            this.btnOK.Location = new System.Drawing.Point(122, 102);
            this.btnOK.Name = "btnOK";
            this.btnOK.RoundRectWidth = 2;
            this.btnOK.Size = new System.Drawing.Size(69, 23);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "确定";
            this.btnOK.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.BorderWidth = 1;
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.ImageLeftPosition = 0.1F;
            this.btnCancel.Location = new System.Drawing.Point(197, 102);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.RoundRectWidth = 2;
            this.btnCancel.Size = new System.Drawing.Size(69, 23);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "取消";
            this.btnCancel.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // InputBoxForm
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(280, 136);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.txtInput);
            this.Controls.Add(this.lblPrompt);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "InputBoxForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "输入";
            this.TopMost = true;
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        #region 事件方法
        /// <summary>
        /// 确定：返回输入的文本
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            InputResult[0] = txtInput.Text;
            this.DialogResult = DialogResult.OK;
        }
        #endregion
    }
}
