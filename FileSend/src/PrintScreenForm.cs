/*
 * Captures the primary screen into a bitmap when the form is built and shows it as the form's own
 * background. The user then drags out, moves and resizes a selection rectangle with the left mouse
 * button. The selection lives in LeftTopPoint and RightBottomPoint, and RightBottomPoint.X == 0
 * means no selection exists. With no button held, MouseMove hit-tests the pointer against the
 * rectangle to pick a cursor and handle (MouseStat); with the left button held, it edits the
 * corners according to that cursor. MouseUp normalizes the corners, and a left double-click inside
 * the selection crops it to the clipboard, pastes it into the parent chat form if one was given,
 * and closes.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;
using FileSend.Forms;

namespace FileSend {
    public class PrintScreenForm : Form {
        private System.ComponentModel.IContainer components;
        private ToolTip ttCutScreen;

        /// <summary>
        /// The screen is copied here, before the form is first shown, so the overlay itself does
        /// not appear in the capture. Double buffering keeps the many Invalidate calls during
        /// dragging from flickering.
        /// </summary>
        public PrintScreenForm() {
            InitializeComponent();
            this.InitBackgroundImage();//截取全屏
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);//设置窗体双缓冲
        }

        /// <summary>
        /// The captured region is later pasted into this form's rtbSend, so leaving it null only
        /// puts the image on the clipboard.
        /// </summary>
        public PrintScreenForm(ChatForm fatherForm)
            : this() {
            this.faForm = fatherForm;
        }

        private Point RightTopPoint {
            get {
                return new Point(this.RightBottomPoint.X, LeftTopPoint.Y);
            }
        }

        private Point LeftBottomPoint {
            get {
                return new Point(this.LeftTopPoint.X, this.RightBottomPoint.Y);
            }
        }

        /// <summary>
        /// Normalizes the two corners, since they can cross while the user drags or resizes. For
        /// example, LeftTop (100,80) and RightBottom (40,20) give a 60×60 rectangle at (40,20).
        /// </summary>
        private Rectangle Area {
            get {
                return new Rectangle(new Point() { X = Math.Min(this.LeftTopPoint.X, this.RightBottomPoint.X), Y = Math.Min(this.LeftTopPoint.Y, this.RightBottomPoint.Y) }, new Size(Math.Abs(this.RightBottomPoint.X - this.LeftTopPoint.X), Math.Abs(this.RightBottomPoint.Y - this.LeftTopPoint.Y)));
            }
        }

        /// <summary>
        /// Says which of the eight grab handles the pointer was over when no button was held, so
        /// that a later left-button drag knows which edges to move.
        /// </summary>
        public enum MouseOperate {
            None,//在区域外
            LeftTop,//左上角
            TopMiddle,//顶部中间
            RightTop,//右上角
            RightMiddle,//右侧中间
            RightBottom,//右下角
            BottomMiddle,//底部中间
            LeftBottom,//左下角
            LeftMiddle//左侧中间
        }

        //画出的图片对象
        private Bitmap memoryImage;
        //截图的左上角坐标
        public Point LeftTopPoint;
        //截图的右下角坐标
        public Point RightBottomPoint;
        private Point mouseDownPoint;
        /// <summary>
        /// Pointer position from the previous MouseMove, used to compute the move delta while
        /// dragging the whole selection.
        /// </summary>
        private int lastMouseX, lastMouseY;
        private Point OldLeftTopPoint;
        private Point OldRightBottomPoint;
        /// <summary>
        /// Set while the left button drags, so Paint shows the width×height label; cleared on left
        /// MouseUp.
        /// </summary>
        public bool IsShowString;
        public ChatForm faForm;
        private MouseOperate MouseStat;

        /// <summary>
        /// memoryImage is also the form's BackgroundImage, so it is released together with the
        /// form.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            if (disposing && (memoryImage != null)) {
                memoryImage.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            this.ttCutScreen = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // PrintScreenForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(284, 264);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "PrintScreenForm";
            this.Text = "PrintScreenForm";
            this.TopMost = true;
            this.Load += new System.EventHandler(this.PrintScreenForm_Load);
            this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.PrintScreenForm_MouseUp);
            this.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.PrintScreenForm_MouseDoubleClick);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.PrintScreenForm_Paint);
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.PrintScreenForm_MouseDown);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.PrintScreenForm_MouseMove);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.PrintScreenForm_KeyDown);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// The bitmap is sized to the primary screen and copied from its origin, so only the
        /// primary monitor is captured. It is kept in memoryImage because the double-click handler
        /// crops from it.
        /// </summary>
        private void InitBackgroundImage() //将全屏幕快照放在form中
        {
            var MyGraphics = CreateGraphics();
            var ImageSize = Screen.PrimaryScreen.Bounds.Size;
            memoryImage = new Bitmap(ImageSize.Width, ImageSize.Height, MyGraphics);
            var memoryGraphics = System.Drawing.Graphics.FromImage(memoryImage);
            memoryGraphics.CopyFromScreen(0, 0, 0, 0, ImageSize);
            memoryGraphics.Dispose();
            MyGraphics.Dispose();
            this.BackgroundImage = memoryImage;
        }

        /// <summary>
        /// The first Escape clears an existing selection; with none left, the next Escape closes
        /// the form.
        /// </summary>
        private void PrintScreenForm_KeyDown(object sender, KeyEventArgs e) {
            if (e.KeyCode == Keys.Escape) {
                if (RightBottomPoint.X == 0)
                    this.Close();
                else {
                    LeftTopPoint = new Point(0, 0);
                    RightBottomPoint = new Point(0, 0);
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// The SizeAll cursor is set only while the pointer is strictly inside the selection, so
        /// double-clicking outside it does nothing.
        /// </summary>
        private void PrintScreenForm_MouseDoubleClick(object sender, MouseEventArgs e) {
            if (e.Button == MouseButtons.Left && Cursor == Cursors.SizeAll) {
                // Clamps the corners to the primary screen, since moving the selection can push it
                // past the edges.
                if (LeftTopPoint.X < 0)
                    LeftTopPoint.X = 0;
                if (LeftTopPoint.Y < 0)
                    LeftTopPoint.Y = 0;
                if (RightBottomPoint.X > Screen.PrimaryScreen.Bounds.Width)
                    RightBottomPoint.X = Screen.PrimaryScreen.Bounds.Width;
                if (RightBottomPoint.Y > Screen.PrimaryScreen.Bounds.Height)
                    RightBottomPoint.Y = Screen.PrimaryScreen.Bounds.Height;
                int width = 0;
                int height = 0;
                // This assumes CheckSelect has already ordered the corners on MouseUp. For
                // example, LeftTop (100,50) and RightBottom (300,200) give a 200×150 crop.
                width = RightBottomPoint.X - LeftTopPoint.X;
                height = RightBottomPoint.Y - LeftTopPoint.Y;
                // The resized copy of the background only provides a bitmap of the right size;
                // DrawImage then overwrites it with the unscaled screen pixels taken from
                // LeftTopPoint.
                var copyImage = new Bitmap(BackgroundImage, width, height);
                Graphics graph = Graphics.FromImage(copyImage);
                graph.DrawImage(memoryImage, new Rectangle(0, 0, width, height), new Rectangle(LeftTopPoint, new Size(width, height)), GraphicsUnit.Pixel);
                graph.Dispose();
                // The crop is written as BMP into a memory stream and reloaded, so the image
                // placed on the clipboard does not depend on copyImage, which is disposed first.
                System.IO.MemoryStream stream = new System.IO.MemoryStream();
                copyImage.Save(stream, ImageFormat.Bmp);
                copyImage.Dispose();
                Clipboard.SetImage(Image.FromStream(stream));
                if (faForm != null) {
                    // Paste takes the image just placed on the clipboard.
                    faForm.rtbSend.Paste();
                }
                Close();
            }
        }

        /// <summary>
        /// With no selection, a press starts a 1×1 selection. The +1 keeps RightBottomPoint.X
        /// nonzero even when pressing at x = 0, so the rest of the code sees that a selection
        /// exists.
        /// </summary>
        private void PrintScreenForm_MouseDown(object sender, MouseEventArgs e) {
            switch (e.Button) {
            case MouseButtons.Left: {
                    if (RightBottomPoint.X == 0) {
                        LeftTopPoint = e.Location;
                        RightBottomPoint.X = e.X + 1;
                        RightBottomPoint.Y = e.Y + 1;
                    }
                    mouseDownPoint = e.Location;
                }
                break;
            }
        }

        private void PrintScreenForm_MouseMove(object sender, MouseEventArgs e) {
            switch (e.Button) {
            case MouseButtons.Left: {
                    // Hides the start hint as soon as a drag begins.
                    ttCutScreen.RemoveAll();
                    this.IsShowString = true;
                    // Moving translates both corners by the pointer delta since the previous
                    // event. For example, from (100,100) to (105,98), both corners shift by
                    // (+5,−2).
                    if (this.Cursor == Cursors.SizeAll) {
                        this.LeftTopPoint.X += e.X - this.lastMouseX;
                        this.LeftTopPoint.Y += e.Y - this.lastMouseY;
                        this.RightBottomPoint.X += e.X - this.lastMouseX;
                        this.RightBottomPoint.Y += e.Y - this.lastMouseY;
                    } else if (this.Cursor == Cursors.Cross) {
                        RightBottomPoint = e.Location;
                    } else if (this.Cursor == Cursors.Default) {
                        OldLeftTopPoint = LeftTopPoint;
                        OldRightBottomPoint = RightBottomPoint;
                        return;
                    } else {
                        if (MouseStat == MouseOperate.LeftTop) {
                            LeftTopPoint = e.Location;
                        } else if (MouseStat == MouseOperate.TopMiddle) {
                            LeftTopPoint.Y = e.Y;
                        } else if (MouseStat == MouseOperate.RightTop) {
                            LeftTopPoint.Y = e.Y;
                            RightBottomPoint.X = e.X;
                        } else if (MouseStat == MouseOperate.RightMiddle) {
                            RightBottomPoint.X = e.X;
                        } else if (MouseStat == MouseOperate.RightBottom) {
                            RightBottomPoint = e.Location;
                        } else if (MouseStat == MouseOperate.BottomMiddle) {
                            RightBottomPoint.Y = e.Y;
                        } else if (MouseStat == MouseOperate.LeftBottom) {
                            LeftTopPoint.X = e.X;
                            RightBottomPoint.Y = e.Y;
                        } else if (MouseStat == MouseOperate.LeftMiddle) {
                            LeftTopPoint.X = e.X;
                        }
                    }
                    Invalidate();
                    OldLeftTopPoint = LeftTopPoint;
                    OldRightBottomPoint = RightBottomPoint;
                }
                break;
            // No left button is held: this branch only chooses the cursor and handle for the next
            // drag.
            default: {
                    if (RightBottomPoint.X == 0) {
                        Cursor = Cursors.Cross;
                        int locationX = 0, locationY = 0;
                        // Keeps the hint inside the working area by limiting its position to 150
                        // px from the right and 27 px from the bottom. For example, with a width
                        // of 1920 and e.X = 1850, locationX becomes 1770.
                        if (e.X < Screen.PrimaryScreen.WorkingArea.Width - 150) {
                            locationX = e.X + 2;
                        } else {
                            locationX = Screen.PrimaryScreen.WorkingArea.Width - 150;
                        }
                        if (e.Y < Screen.PrimaryScreen.WorkingArea.Height - 27) {
                            locationY = e.Y + 10;
                        } else {
                            locationY = Screen.PrimaryScreen.WorkingArea.Height - 27;
                        }
                        this.ttCutScreen.Show("按住左键不放选择截图区域", this, locationX, locationY);
                    } else {
                        // The interior test uses strict bounds and is checked first, so points on
                        // the border fall through to the handle tests. Each handle test allows ±2
                        // pixels around a corner or an integer edge midpoint, matching the 5×5
                        // squares drawn in Paint. These tests assume left < right and top <
                        // bottom, which CheckSelect establishes on MouseUp.
                        int SelectLeft = 0, SelectRight = 0, SelectTop = 0, SelectBottom = 0;
                        SelectLeft = this.LeftTopPoint.X;
                        SelectTop = this.LeftTopPoint.Y;
                        SelectRight = this.RightBottomPoint.X;
                        SelectBottom = this.RightBottomPoint.Y;
                        if ((e.X > SelectLeft) && (e.X < SelectRight) && (e.Y > SelectTop) && (e.Y < SelectBottom)) {
                            this.Cursor = Cursors.SizeAll;
                        } else if ((e.X >= SelectLeft - 2) && (e.X <= SelectLeft + 2) && (e.Y >= SelectTop - 2) && (e.Y <= SelectTop + 2)) {
                            this.Cursor = Cursors.SizeNWSE;
                            MouseStat = MouseOperate.LeftTop;
                        } else if ((e.X >= (SelectLeft + SelectRight) / 2 - 2) && (e.X <= (SelectLeft + SelectRight) / 2 + 2) && ((e.Y >= SelectTop - 2) && (e.Y <= SelectTop + 2))) {
                            this.Cursor = Cursors.SizeNS;
                            MouseStat = MouseOperate.TopMiddle;
                        } else if ((e.X >= SelectRight - 2) && (e.X <= SelectRight + 2) && (e.Y >= SelectTop - 2) && (e.Y <= SelectTop + 2)) {
                            this.Cursor = Cursors.SizeNESW;
                            MouseStat = MouseOperate.RightTop;
                        } else if ((e.X >= SelectRight - 2) && (e.X <= SelectRight + 2) && (e.Y >= (SelectTop + SelectBottom) / 2 - 2) && (e.Y <= (SelectTop + SelectBottom) / 2 + 2)) {
                            this.Cursor = Cursors.SizeWE;
                            MouseStat = MouseOperate.RightMiddle;
                        } else if ((e.X >= SelectRight - 2) && (e.X <= SelectRight + 2) && (e.Y >= SelectBottom - 2) && (e.Y <= SelectBottom + 2)) {
                            this.Cursor = Cursors.SizeNWSE;
                            MouseStat = MouseOperate.RightBottom;
                        } else if ((e.X >= (SelectLeft + SelectRight) / 2 - 2) && (e.X <= (SelectLeft + SelectRight) / 2 + 2) && (e.Y >= SelectBottom - 2) && (e.Y <= SelectBottom + 2)) {
                            this.Cursor = Cursors.SizeNS;
                            MouseStat = MouseOperate.BottomMiddle;
                        } else if ((e.X >= SelectLeft - 2) && (e.X <= SelectLeft + 2) && (e.Y >= SelectBottom - 2) && (e.Y <= SelectBottom + 2)) {
                            this.Cursor = Cursors.SizeNESW;
                            MouseStat = MouseOperate.LeftBottom;
                        } else if ((e.X >= SelectLeft - 2) && (e.X <= SelectLeft + 2) && (e.Y >= (SelectTop + SelectBottom) / 2 - 2) && (e.Y <= (SelectTop + SelectBottom) / 2 + 2)) {
                            this.Cursor = Cursors.SizeWE;
                            MouseStat = MouseOperate.LeftMiddle;
                        } else {
                            // Outside both the selection and the handles, the Default cursor makes
                            // a left drag do nothing.
                            this.Cursor = Cursors.Default;
                            MouseStat = MouseOperate.None;
                        }
                    }
                }
                break;
            }
            // Recorded after every handled event so the next SizeAll drag step measures only the
            // latest movement.
            this.lastMouseX = e.X;
            this.lastMouseY = e.Y;
        }

        private void PrintScreenForm_MouseUp(object sender, MouseEventArgs e) {
            switch (e.Button) {
            case MouseButtons.Left: {
                    // A drag that changed the selection (any cursor except Default) has its
                    // corners reordered, so later hit-tests and the crop see positive extents.
                    if (Cursor != Cursors.Default) {
                        CheckSelect();
                        Invalidate();
                    }
                    ttCutScreen.RemoveAll();
                    IsShowString = false;
                    break;
                }
            case MouseButtons.Right: {
                    // Right-click works like Escape. Refresh repaints at once rather than waiting
                    // for Invalidate.
                    if (RightBottomPoint.X == 0)
                        Close();
                    else {
                        LeftTopPoint = new Point(0, 0);
                        RightBottomPoint = new Point(0, 0);
                        Refresh();
                    }
                    break;
                }
            }
        }

        /// <summary>
        /// Puts the smaller X and Y into LeftTopPoint and the larger into RightBottomPoint. For
        /// example, (300,200)/(100,50) become (100,50)/(300,200).
        /// </summary>
        private void CheckSelect() {
            int left = 0, right = 0, top = 0, bottom = 0;
            if (LeftTopPoint.X < RightBottomPoint.X) {
                left = this.LeftTopPoint.X;
                right = this.RightBottomPoint.X;
            } else {
                left = this.RightBottomPoint.X;
                right = this.LeftTopPoint.X;
            }
            if (LeftTopPoint.Y < RightBottomPoint.Y) {
                top = this.LeftTopPoint.Y;
                bottom = this.RightBottomPoint.Y;
            } else {
                top = this.RightBottomPoint.Y;
                bottom = this.LeftTopPoint.Y;
            }
            this.LeftTopPoint = new Point(left, top);
            this.RightBottomPoint = new Point(right, bottom);
        }

        private void PrintScreenForm_Paint(object sender, PaintEventArgs e) {
            Graphics g = e.Graphics;
            // The dim mask covers the whole form, minus the selection once one exists, so the
            // selected area shows the capture at full brightness.
            Region reg = new Region(this.Bounds);
            if (RightBottomPoint.X != 0) {
                reg.Exclude(this.Area);
                g.DrawRectangle(Pens.DarkGreen, this.Area);
                int x1 = LeftTopPoint.X;
                int y1 = LeftTopPoint.Y;
                int x2 = RightBottomPoint.X;
                int y2 = RightBottomPoint.Y;
                Brush brush = null;
                brush = Brushes.DarkGreen;
                // Draws eight 5×5 handles centered on the corners and edge midpoints, at the same
                // positions the MouseMove hit-test checks.
                g.FillRectangle(brush, x1 - 2, y1 - 2, 5, 5);
                g.FillRectangle(brush, (x1 + x2) / 2 - 2, y1 - 2, 5, 5);
                g.FillRectangle(brush, x2 - 2, y1 - 2, 5, 5);
                g.FillRectangle(brush, x2 - 2, (y1 + y2) / 2 - 2, 5, 5);
                g.FillRectangle(brush, x2 - 2, y2 - 2, 5, 5);
                g.FillRectangle(brush, (x1 + x2) / 2 - 2, y2 - 2, 5, 5);
                g.FillRectangle(brush, x1 - 2, y2 - 2, 5, 5);
                g.FillRectangle(brush, x1 - 2, (y1 + y2) / 2 - 2, 5, 5);

                if (IsShowString) {
                    string cz = string.Format("{0}×{1}", Math.Abs(RightBottomPoint.X - LeftTopPoint.X), Math.Abs(RightBottomPoint.Y - LeftTopPoint.Y));
                    // Places the size label just above the selection's top-left corner, in a box
                    // 70 px wide and one font-height tall, 3 px above the edge.
                    var cz_Rectangle = new Rectangle(Math.Min(LeftTopPoint.X, RightBottomPoint.X), Math.Min(LeftTopPoint.Y, RightBottomPoint.Y) - this.FontHeight - 3, 70, FontHeight);
                    g.FillRectangle(System.Drawing.Brushes.Black, cz_Rectangle);
                    g.DrawString(cz, this.Font, System.Drawing.Brushes.White, cz_Rectangle);
                }
            }
            // Uses black at alpha 60 of 255, so everything outside the selection stays visible but
            // darkened.
            var MaskBrush = new SolidBrush(Color.FromArgb(60, Color.Black));
            g.FillRegion(MaskBrush, reg);
            MaskBrush.Dispose();
            reg.Dispose();
        }

        private void PrintScreenForm_Load(object sender, System.EventArgs e) {
            // Maximizing makes the borderless, top-most form cover the screen, so every click
            // lands on the capture. The direct Paint call draws the initial mask at once.
            this.WindowState = FormWindowState.Maximized;
            this.PrintScreenForm_Paint(sender, new PaintEventArgs(this.CreateGraphics(), this.Bounds));
        }
    }
}
