using FileSend.MyControls;

namespace FileSend.Forms
{
    partial class FileSendProgressForm : MyForm
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FileSendProgressForm));
            this.pbFileSendTotal = new FileSend.MyControls.MyProgressBar();
            this.tmrFileSendProgress = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            // 
            // pbFileSendTotal
            // 
            this.pbFileSendTotal.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.pbFileSendTotal.BackColor = System.Drawing.Color.White;
            this.pbFileSendTotal.Location = new System.Drawing.Point(77, 0);
            this.pbFileSendTotal.Maximum = 1000;
            this.pbFileSendTotal.Minimum = 0;
            this.pbFileSendTotal.Name = "pbFileSendTotal";
            this.pbFileSendTotal.ProgressColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
            this.pbFileSendTotal.ProgressImage = null;
            this.pbFileSendTotal.ShowLight = true;
            this.pbFileSendTotal.ShowProgressImage = false;
            this.pbFileSendTotal.ShowProgressText = true;
            this.pbFileSendTotal.Size = new System.Drawing.Size(170, 31);
            this.pbFileSendTotal.TabIndex = 0;
            this.pbFileSendTotal.Value = 0;
            // 
            // tmrFileSendProgress
            // 
            this.tmrFileSendProgress.Enabled = true;
            this.tmrFileSendProgress.Interval = 1000;
            this.tmrFileSendProgress.Tick += new System.EventHandler(this.tmrFileSendProgress_Tick);
            // 
            // FileSendProgressForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientLeft = 13;
            this.ClientSize = new System.Drawing.Size(251, 30);
            this.ClientTop = 320;
            this.Controls.Add(this.pbFileSendTotal);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FileSendProgressForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "总进度";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.FileSendProgressForm_Load);
            this.ResumeLayout(false);

        }

        #endregion

        private MyProgressBar pbFileSendTotal;
        private System.Windows.Forms.Timer tmrFileSendProgress;
    }
}
