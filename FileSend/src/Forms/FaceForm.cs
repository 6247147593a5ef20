#region

using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using FileSend.MyControls;

#endregion

namespace FileSend.Forms
{
    /// <summary>
    /// 表情选择窗口
    /// </summary>
    public class FaceForm : MyForm
    {
        private const int picWidth = 25;
        private const int picHeight = 25;
        public ChatForm faForm;
        public int wCount;
        private Point startLocation;
        private System.ComponentModel.IContainer components = null;
        private MyTabControl tcFaces;

        #region 构造函数
        /// <summary>
        /// 初始化 FaceForm 类的新实例
        /// </summary>
        /// <param name="fatherForm">对应的聊天窗口</param>
        /// <param name="location">表情窗口左下角在屏幕上的位置</param>
        public FaceForm(ChatForm fatherForm, Point location)
        {
            InitializeComponent();
            faForm = fatherForm;
            startLocation = location;
            faForm.btnFace.Checked = true;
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
            this.tcFaces = new FileSend.MyControls.MyTabControl();
            this.SuspendLayout();
            // 
            // tcFaces
            // 
            this.tcFaces.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.tcFaces.Location = new System.Drawing.Point(2, 2);
            this.tcFaces.Name = "tcFaces";
            this.tcFaces.SelectedIndex = 0;
            this.tcFaces.Size = new System.Drawing.Size(370, 272);
            this.tcFaces.TabIndex = 0;
            this.tcFaces.SelectedIndexChanged += new System.EventHandler(this.tcFaces_SelectedIndexChanged);
            // 
            // FaceForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(374, 276);
            this.Controls.Add(this.tcFaces);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.IsShowCationText = false;
            this.IsShowTopic = false;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FaceForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "表情";
            this.TopMost = true;
            this.Deactivate += new System.EventHandler(this.FaceForm_Deactivate);
            this.Load += new System.EventHandler(this.FaceForm_Load);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FaceForm_FormClosed);
            this.ResumeLayout(false);

        }
        #endregion

        #region 事件方法
        /// <summary>
        /// 载入表情：Face 文件夹下每个子文件夹一页
        /// </summary>
        private void FaceForm_Load(object sender, EventArgs e)
        {
            //计算每行可放的表情数
            wCount = tcFaces.DisplayRectangle.Width / picWidth;

            DirectoryInfo faceFolder = new DirectoryInfo(Path.Combine(Application.StartupPath, "Face"));
            if (!faceFolder.Exists)
            {
                DrawNoFaceString(faceFolder.FullName);
            }
            else
            {
                foreach (DirectoryInfo dirInfo in faceFolder.GetDirectories())
                {
                    TabPage newPage = new TabPage(dirInfo.Name);
                    newPage.Name = dirInfo.Name;
                    newPage.BackColor = Color.White;
                    newPage.Paint += new PaintEventHandler(TabPage_Paint);
                    tcFaces.TabPages.Add(newPage);
                    AddFace(dirInfo, newPage);
                }
                tcFaces_SelectedIndexChanged(null, null);
            }

            //窗口左下角位于聊天窗口的接收框下方
            this.Left = startLocation.X;
            this.Top = startLocation.Y - this.Height;
        }

        /// <summary>
        /// 将一个文件夹内的图片加入表情页，读取失败的文件跳过，不留空格
        /// </summary>
        private void AddFace(DirectoryInfo dirInfo, TabPage facePage)
        {
            int i = 0;
            foreach (FileInfo fi in dirInfo.GetFiles())
            {
                try
                {
                    Image pic = Image.FromFile(fi.FullName);
                    PictureBox picFace = new PictureBox();
                    //比格子小一个像素，留出画格线的位置
                    picFace.Width = picWidth - 1;
                    picFace.Height = picHeight - 1;
                    picFace.Left = (i % wCount) * picWidth;
                    picFace.Top = (i / wCount) * picHeight;
                    picFace.Cursor = Cursors.Hand;
                    picFace.SizeMode = PictureBoxSizeMode.StretchImage;
                    picFace.Image = pic;
                    picFace.Click += new EventHandler(picFace_Click);
                    facePage.Controls.Add(picFace);
                    i++;
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// 未找到表情文件夹时显示提示
        /// </summary>
        private void DrawNoFaceString(string faceFolderPath)
        {
            this.Controls.Remove(tcFaces);

            Label lblNoFace = new Label();
            lblNoFace.AutoSize = false;
            lblNoFace.Dock = DockStyle.Fill;
            lblNoFace.TextAlign = ContentAlignment.MiddleCenter;
            lblNoFace.ForeColor = Color.Red;
            lblNoFace.BackColor = Color.Transparent;
            lblNoFace.Text = string.Format("未找到表情文件夹 {0}", faceFolderPath);
            this.Controls.Add(lblNoFace);
        }

        /// <summary>
        /// 点击表情：经剪贴板粘贴到发送框，再恢复用户原先的剪贴板
        /// </summary>
        private void picFace_Click(object sender, EventArgs e)
        {
            PictureBox picFace = (PictureBox)sender;

            //隐藏的RichTextBox先粘贴下当前剪贴板的内容，表情粘贴完毕后再复制回去
            RichTextBox rtbTemp = new RichTextBox();
            rtbTemp.Paste();

            Clipboard.SetImage(picFace.Image);
            faForm.rtbSend.Paste();

            rtbTemp.SelectAll();
            rtbTemp.Copy();

            this.Close();
        }

        /// <summary>
        /// 切换表情页时按表情数加高窗口（只加高不缩小）
        /// </summary>
        private void tcFaces_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (tcFaces.SelectedTab == null)
            {
                return;
            }
            int rows = tcFaces.SelectedTab.Controls.Count / wCount + 1;
            int h = rows * picHeight + this.Height - tcFaces.DisplayRectangle.Height;
            if (h > this.Height)
            {
                this.Height = h;
                this.Top = startLocation.Y - this.Height;
            }
            tcFaces.SelectedTab.Invalidate();
        }

        /// <summary>
        /// 画表情格线
        /// </summary>
        private void TabPage_Paint(object sender, PaintEventArgs e)
        {
            TabPage facePage = (TabPage)sender;
            Graphics g = e.Graphics;
            using (Pen p = new Pen(Color.LightBlue))
            {
                for (int i = 1; i * picHeight - 1 < facePage.Height; i++)
                {
                    g.DrawLine(p, 0, i * picHeight - 1, facePage.Width, i * picHeight - 1);
                }
                for (int i = 1; i <= wCount; i++)
                {
                    g.DrawLine(p, i * picWidth - 1, 0, i * picWidth - 1, facePage.Height);
                }
            }
        }

        /// <summary>
        /// 失去焦点时关闭
        /// </summary>
        private void FaceForm_Deactivate(object sender, EventArgs e)
        {
            this.Close();
        }

        private void FaceForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            faForm.btnFace.Checked = false;
        }
        #endregion
    }
}
