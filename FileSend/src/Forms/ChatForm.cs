/*
 * Runs one conversation window with a single peer held in faUserNode: rich-text messages with
 * inline pictures, a typing indicator, window shake, chat history, video and audio calls, and file
 * and folder transfer. Network and worker threads come in through the public Push*, Handle* and
 * Show* methods, which use Invoke to run their control updates on the UI thread. Messages typed
 * here leave through btnSend_Click and go out on a background thread. Sending, incoming messages
 * and system messages wait on the lockRevRTB flag before appending, so their lines do not
 * interleave. Call state lives in myMediaStatus, whose setter also enables buttons and resizes the
 * layout. Each transfer is driven by setting MyState on the SendFileThread or RevFileThread stored
 * in its list item's Tag.
 */
using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Drawing.Imaging;
using System.Threading;
using System.Data.OleDb;
using System.Data;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using FileSend.MyControls;
using FileSend.Media;
using System.ComponentModel;
using System.Collections.Generic;
using FileSend.Threads;

namespace FileSend.Forms
{
    public partial class ChatForm : MyForm
    {
        /// <summary>
        /// Member order must match the ilInfo image list, Information at 0 through CriticalError at
        /// 5, because InsertImage uses the numeric value as the image index.
        /// </summary>
        public enum InfoIcon
        {
            Information,
            SeriousWarning,
            Warning,
            Blocked,
            Complete_OK,
            CriticalError
        }
        /// <summary>
        /// Owning main window; it supplies settings, the history database, UDP sending and this
        /// user's own picture.
        /// </summary>
        public MainForm faForm;
        /// <summary>
        /// The peer this window talks to; it also stores per-peer font, window geometry, send-key
        /// and sidebar preferences, and the peer's endpoint.
        /// </summary>
        private UserNode faUserNode;
        /// <summary>
        /// Length of rtbSend after the last restyle in WhenFontChanged; the difference to the
        /// current length tells how many characters were just added.
        /// </summary>
        private int preTextLength;
        /// <summary>
        /// Caret position recorded on each selection change of rtbSend; WhenFontChanged treats it
        /// as the end of the newly typed run.
        /// </summary>
        private int preSelectionStart = 1;
        /// <summary>
        /// Turned on only at the end of InitChatForm, so the setup steps neither save window
        /// geometry nor send typing notices.
        /// </summary>
        private bool IsLoadFinish;
        /// <summary>
        /// Window handle cached in InitChatForm; the FlashWindow calls in ShakeSelf and
        /// PushMessageNode use it instead of reading Handle again.
        /// </summary>
        private IntPtr hWnd;
        /// <summary>
        /// Chosen receive folder, set once the path has passed the checks in
        /// cbSaveFolder_SelectedIndexChanged, and also by the folder dialog.
        /// </summary>
        public string SaveFolderPath;
        /// <summary>
        /// Busy flag that sending, incoming messages and system messages set while they append to
        /// rtbRecive; the others poll it until it clears.
        /// </summary>
        public bool lockRevRTB;
        /// <summary>
        /// Both throttle stamps start one hour in the past, so neither the first typing notice nor
        /// the first shake is held back by its 5- or 10-second limit.
        /// </summary>
        private DateTime LastSendWriteStatusTime = DateTime.Now - new TimeSpan(1, 0, 0);
        private DateTime LastSendFormShakeTime = DateTime.Now - new TimeSpan(1, 0, 0);
        /// <summary>
        /// Only stores the owner and the peer; the controls are filled later by InitChatForm from
        /// the Load event, once the window handle exists.
        /// </summary>
        public ChatForm(MainForm fatherForm, UserNode fatherUserNode)
        {
            InitializeComponent();
            faForm = fatherForm;
            faUserNode = fatherUserNode;
        }       
        #region 窗体初始化与关闭
        /// <summary>
        /// Builds the window from the stored settings, then puts the focus in the input box.
        /// </summary>
        private void ChatForm_Load(object sender, EventArgs e)
        {
            InitChatForm();
            rtbSend.Select();
        }
        /// <summary>
        /// Disposes the component container, which holds the tooltip, context menus, image lists
        /// and timer, before the base form is disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Draws the peer's personal note beside the name link, or a typing marker instead for 10
        /// seconds after the last received typing notice. The text rectangle starts 3 pixels right
        /// of the link and ends 3 pixels short of m_rtBtnMin.Left. It draws through CreateGraphics
        /// rather than e.Graphics.
        /// </summary>
        private void ChatForm_Paint(object sender, PaintEventArgs e)
        {
            Graphics g = this.CreateGraphics();
            StringFormat sf = new StringFormat();
            sf.Alignment =StringAlignment.Near;
            sf.LineAlignment = StringAlignment.Center;
            string str = faUserNode.PersonalNote;
            if ((DateTime.Now - LastRevWriteStatusTime).TotalSeconds <= 10)
            {
                str = "- 正在输入";
            }
            g.DrawString(str, this.Font, Brushes.Black, new Rectangle(lklUserName.Right + 3, lklUserName.Top + 1, m_rtBtnMin.Left - lklUserName.Right - 6, lklUserName.Height), sf);
        }

        /// <summary>
        /// Opens the peer's information window, owned by the main form.
        /// </summary>
        private void lklUserName_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            faUserNode.ShowInfoForm(faForm);
        }

        /// <summary>
        /// Both tool strips paint their background from BackColor in their Paint handlers, so they
        /// have to repaint when it changes.
        /// </summary>
        private void ChatForm_BackColorChanged(object sender, EventArgs e)
        {
            tsTools.Invalidate();
            tsFont.Invalidate();
        }

        /// <summary>
        /// Paints the strip as a shaded rectangle over its bounds in the form's back color;
        /// tsFont_Paint does the same with 1.2f instead of 1.1f.
        /// </summary>
        private void tsTools_Paint(object sender, PaintEventArgs e)
        {
            ToolStrip ts = (ToolStrip)sender;
            Graphics g = e.Graphics;
            SharedFunction.DrawRectButton(g, ts.Bounds, BackColor, 1.1f);
        }

        private void tsFont_Paint(object sender, PaintEventArgs e)
        {
            ToolStrip ts = (ToolStrip)sender;
            Graphics g = e.Graphics;
            SharedFunction.DrawRectButton(g, ts.Bounds, BackColor, 1.2f);
        }

        /// <summary>
        /// Time of the last frame used in vc_VideoCaptured, which enforces a 50 ms gap between
        /// frames.
        /// </summary>
        private DateTime lastSendVideoTime = DateTime.Now;
        /// <summary>
        /// Shows or hides the right-hand picture column by shifting width between the chat box and
        /// the form. Hiding with the 159-pixel box gives w = 159: gbChat grows by 159, each
        /// MyButton placed directly on the form moves 159 to the right, the minimum width drops
        /// from 456 to 297 and the form narrows by 159. Showing applies the same steps with w =
        /// -159. The choice is stored in faUserNode.IsShowSideBar.
        /// </summary>
        private void btnShowUserIcon_Click(object sender, EventArgs e)
        {
            // Layout is suspended so anchored controls are not laid out again between the separate
            // width and position changes.
            this.SuspendLayout();
            int w = 0;
            if (gbUserIcon.Visible)
            {
                btnShowUserIcon.Text = "<";
                w = gbUserIcon.Width;
                faUserNode.IsShowSideBar = false;
            }
            else
            {
                btnShowUserIcon.Text = ">";
                w = -1 * gbUserIcon.Width;
                faUserNode.IsShowSideBar = true;
            }
            gbChat.Width += w;
            // Only direct children of the form are shifted; the buttons inside gbFileSend stay
            // where they are.
            foreach (Control c in this.Controls)
            {
                if (c is MyButton) c.Left += w;
            }
            Size newMinSize = new Size(this.MinimumSize.Width - w, this.MinimumSize.Height);
            // The order depends on direction: when shrinking, the minimum is lowered before the
            // width so the new width is not held at the old minimum; when growing, the width is
            // widened first so the minimum never sits above the current width.
            if (w > 0)
            {
                this.MinimumSize = newMinSize;
                this.Width -= w;
            }
            else
            {
                this.Width -= w;
                this.MinimumSize = newMinSize;
            }
            gbUserIcon.Visible = !gbUserIcon.Visible;
            gbSelfIcon.Visible = !gbSelfIcon.Visible;
            this.ResumeLayout();
        }

        /// <summary>
        /// Shows or hides the font tool strip by expanding or collapsing the lower panel of
        /// scRecive, which holds tsFont.
        /// </summary>
        private void btnFont_Click(object sender, EventArgs e)
        {
            btnFont.Checked = !btnFont.Checked;
            if (btnFont.Checked)
            {
                scRecive.Panel2Collapsed = false;
            }
            else
            {
                scRecive.Panel2Collapsed = true;
            }
        }

        /// <summary>
        /// Opens the face picker at the splitter between the receive and send areas, but only while
        /// btnFace is unchecked. The Y position adds the form's top, topicHeight, twice sideHeight,
        /// gbChat's top and the splitter distance.
        /// </summary>
        private void btnFace_Click(object sender, EventArgs e)
        {
            if (!btnFace.Checked)
            {
                Point location = new Point();
                location.X = this.Left + scChat.Left + 5;
                location.Y = this.Top + topicHeight + 2 * sideHeight + gbChat.Top + scChat.SplitterDistance;
                FaceForm ff = new FaceForm(this, location);
                ff.BackColor = AllBackColor;
                ff.Show();
            }
        }

        /// <summary>
        /// Opens the screen capture window and hands it this form.
        /// </summary>
        private void btnCutScreen_Click(object sender, EventArgs e)
        {
            PrintScreenForm psForm = new PrintScreenForm(this);
            psForm.Show();
        }

        /// <summary>
        /// Sends a shake to an online peer and shakes this window as well, at most once every 10
        /// seconds; otherwise a tooltip is shown and nothing is sent.
        /// </summary>
        private void btnShake_Click(object sender, EventArgs e)
        {
            if (!faUserNode.IsUserOnline())
            {
                PushToolTip("对方已下线,无法发送窗口振动");
                return;
            }
            // Example: a shake at 12:00:00 blocks further shakes until 12:00:10. The stamp is
            // updated only when a shake is actually sent, so refused clicks do not extend the
            // wait.
            if ((DateTime.Now - LastSendFormShakeTime).TotalSeconds >= 10)
            {
                SharedFunction.TcpThreadSendObj("Shake", faUserNode.MyIPEndPoint);
                ShakeSelf();
                LastSendFormShakeTime = DateTime.Now;
                InsertSystemMessage("您向对方发送了一个窗口振动", InfoIcon.Information);
            }
            else
            {
                PushToolTip("您发送窗口振动过于频繁,请稍候再发");
            }
        }
        /// <summary>
        /// Runs the shake animation on a background thread and meanwhile plays the shake sound and
        /// flashes the window at once. A failure to play the sound is ignored, so the flash still
        /// happens.
        /// </summary>
        public void ShakeSelf()
        {
            Thread t = new Thread(_ShakeSelf);
            t.IsBackground = true;
            t.Name = "窗口振动线程";
            t.Start();
            try
            {
                SharedFunction.PlayWavFile(@"Sound\Shake.wav");
            }
            catch { }
            UnsafeNativeMethods.FlashWindow(hWnd, true);
        }
        /// <summary>
        /// Moves the window through 4 points on a circle of radius 3 pixels, 30 ms apart, for 3
        /// rounds, which is 12 moves or about 360 ms, then puts it back where it started.
        /// </summary>
        private void _ShakeSelf()
        {
            Point oldPoint = this.Location;
            int n = 4;
            int r = 3;
            Point[] p = new Point[n];
            // The angle step is 2π/4 = π/2. From an origin (x, y) the points come out as (x, y-3),
            // (x-3, y), (x, y+3) and (x+3, y); Convert.ToInt32 rounds away the tiny floating-point
            // remainders of sin and cos.
            double adlt = 360 * Math.PI / 180 / n;
            for (int i = 0; i <= n - 1; i++)
            {
                p[i].X = Convert.ToInt32(oldPoint.X - Math.Sin(i * adlt) * r);
                p[i].Y = Convert.ToInt32(oldPoint.Y - Math.Cos(i * adlt) * r);
            }
            for (int j = 1; j <= 3; j++)
            {
                for (int k = 0; k <= p.Length - 1; k++)
                {
                    // Each move goes through SetMyLocation, which waits on Invoke, so the 30 ms
                    // sleep starts only after the window has really moved.
                    SetMyLocation(p[k]);
                    Thread.Sleep(30);
                }
            }
            SetMyLocation(oldPoint);
        }
        /// <summary>
        /// Marshals a location change onto the UI thread; any thread may call it, and the call
        /// waits until the UI thread has applied the change.
        /// </summary>
        public void SetMyLocation(Point location)
        {
            SetMyLocationDelegate setMyLocation = new SetMyLocationDelegate(_SetMyLocation);
            this.Invoke(setMyLocation, new object[] { location });
        }
        private delegate void SetMyLocationDelegate(Point location);
        private void _SetMyLocation(Point location)
        {
            this.Location = location;
        }
        /// <summary>
        /// Clears the receive box and unchecks the history item, so the next history click loads
        /// the history again instead of switching it off.
        /// </summary>
        private void 清屏ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            rtbRecive.Clear();
            显示消息记录ToolStripMenuItem.Checked = false;
        }

        /// <summary>
        /// Zoom values for the percentage items of the display-scale submenu, in menu order. Entry
        /// k belongs to the submenu item at index k + 3, after the zoom-in item, the zoom-out item
        /// and the separator.
        /// </summary>
        private readonly float[] scaleFactor = new float[] { 4.0f, 2.0f, 1.5f, 1.25f, 1.0f, 0.75f, 0.5f };
        /// <summary>
        /// Finds the clicked item's position in the submenu. Indexes 0 and 1 raise or lower the
        /// zoom by 0.5, index 2 is the separator and does nothing, and each later index picks a
        /// fixed factor: clicking index 5 sets scaleFactor[2] = 1.5.
        /// </summary>
        private void 显示比例ToolStripMenuItem_DropDownItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            for (int i = 0; i <= 显示比例ToolStripMenuItem.DropDownItems.Count - 1; i++)
            {
                if (显示比例ToolStripMenuItem.DropDownItems[i].Equals(e.ClickedItem))
                {
                    switch (i)
                    {
                        case 0://放大
                            rtbRecive.ZoomFactor += 0.5f;
                            break;
                        case 1://缩小
                            rtbRecive.ZoomFactor -= 0.5f;
                            break;
                        case 2://分割线
                            break;
                        default:
                            rtbRecive.ZoomFactor = scaleFactor[i - 3];
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Before the submenu opens, unchecks every menu item, then checks the percentage item
        /// whose factor equals the current ZoomFactor exactly. After stepping, for example 1.25 +
        /// 0.5 = 1.75, no entry matches and nothing is checked.
        /// </summary>
        private void 显示比例ToolStripMenuItem_DropDownOpening(object sender, EventArgs e)
        {
            foreach (ToolStripItem tsi in 显示比例ToolStripMenuItem.DropDownItems)
            {
                if (tsi is ToolStripMenuItem) (tsi as ToolStripMenuItem).Checked = false;
            }
            for (int i = 0; i <= scaleFactor.Length - 1; i++)
            {
                if (rtbRecive.ZoomFactor == scaleFactor[i])
                {
                    (显示比例ToolStripMenuItem.DropDownItems[i + 3] as ToolStripMenuItem).Checked = true;
                    return;
                }
            }
        }
        /// <summary>
        /// The split button's main part does the same as its history menu item.
        /// </summary>
        private void btnMessageHistory_ButtonClick(object sender, EventArgs e)
        {
            显示消息记录ToolStripMenuItem_Click(sender, e);
        }
        /// <summary>
        /// Toggles between showing recent history and an empty receive box. The box is cleared
        /// either way, so any live messages shown before are removed. When switching on, it loads
        /// this peer's 10 newest rows from ChatHistory, writes them with a footer, turns the whole
        /// text gray and scrolls to the end.
        /// </summary>
        private void 显示消息记录ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Without a history connection nothing is cleared or toggled; only a warning line is
            // added.
            if (faForm.cnnChatHistory == null)
            {
                InsertSystemMessage("打开消息记录数据库失败，无法显示消息记录。", InfoIcon.Warning);
                return;
            }
            rtbRecive.Clear();
            显示消息记录ToolStripMenuItem.Checked = !显示消息记录ToolStripMenuItem.Checked;
            if (显示消息记录ToolStripMenuItem.Checked)
            {
                OleDbCommand cmdHistory = new OleDbCommand("SELECT * FROM ChatHistory WHERE UID=? ORDER BY Time DESC", faForm.cmdChatHistory.Connection);
                // A null UID is passed as an empty string, so the parameter always has a value.
                cmdHistory.Parameters.AddWithValue("@UID", faUserNode.UID ?? string.Empty);
                OleDbDataAdapter odda = new OleDbDataAdapter(cmdHistory);
                DataSet ds = new DataSet();
                // Fill with start record 0 and at most 10 records keeps the first 10 rows of the
                // descending order, which are the latest ones.
                odda.Fill(ds, 0, 10, "newTable");
                DataTable dt = ds.Tables["newTable"];
                SharedFunction.DisplayDataTableToRtb(rtbRecive, dt, faForm.MainSetting.Name, lklUserName.Text, true);
                InsertText(string.Empty, this.Font, Color.Gray, 4);
                InsertText("更多消息记录，请打开消息管理器查看", this.Font, Color.Gray, 4);
                InsertText("_____________________________________________________", new Font("宋体", 6, FontStyle.Bold), Color.Gray, 0);
                rtbRecive.SelectAll();
                rtbRecive.SelectionColor = Color.Gray;
                rtbRecive.SelectionStart = rtbRecive.TextLength;
                rtbRecive.SelectionLength = 0;
                rtbRecive.ScrollToCaret();
            }
        }
        /// <summary>
        /// Opens the history manager window and, when the history database is connected, selects
        /// this peer in it.
        /// </summary>
        private void 消息管理器ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            faForm.ShowHistoryForm();
            if (faForm.cnnChatHistory != null) faForm.frmHistory.SelectUser(faUserNode);
        }

        /// <summary>
        /// Each font control stores its new value on faUserNode, where it is kept for this peer,
        /// and then reapplies the combined font to the input box.
        /// </summary>
        private void cbFontName_SelectedIndexChanged(object sender, EventArgs e)
        {
            faUserNode.ChatFontName = cbFontName.Text;
            WhenFontChanged();
        }

        private void cbFontSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The items are boxed ints from 8 to 22 added by InitChatForm, so this cast matches
            // them.
            faUserNode.ChatFontSize = (int)(cbFontSize.SelectedItem);
            WhenFontChanged();
        }

        private void btnFontBold_Click(object sender, EventArgs e)
        {
            btnFontBold.Checked = !btnFontBold.Checked;
            faUserNode.ChatFontBold = btnFontBold.Checked;
            WhenFontChanged();
        }

        private void btnFontItalic_Click(object sender, EventArgs e)
        {
            btnFontItalic.Checked = !btnFontItalic.Checked;
            faUserNode.ChatFontItalic = btnFontItalic.Checked;
            WhenFontChanged();
        }

        private void btnFontUnderline_Click(object sender, EventArgs e)
        {
            btnFontUnderline.Checked = !btnFontUnderline.Checked;
            faUserNode.ChatFontUnderline = btnFontUnderline.Checked;
            WhenFontChanged();
        }

        /// <summary>
        /// Opens a color dialog seeded with the current input color. On OK it colors the input box
        /// and stores the red, green and blue parts separately on faUserNode.
        /// </summary>
        private void btnFontColor_Click(object sender, EventArgs e)
        {
            ColorDialog cd = new ColorDialog();
            cd.Color = rtbSend.ForeColor;
            if (cd.ShowDialog() == DialogResult.OK)
            {
                rtbSend.ForeColor = cd.Color;
                faUserNode.ChatFontColorR = cd.Color.R;
                faUserNode.ChatFontColorG = cd.Color.G;
                faUserNode.ChatFontColorB = cd.Color.B;
                WhenFontChanged();
            }
        }

        /// <summary>
        /// Keeps the latest caret position for WhenFontChanged.
        /// </summary>
        private void rtbSend_SelectionChanged(object sender, EventArgs e)
        {
            preSelectionStart = rtbSend.SelectionStart;
        }

        /// <summary>
        /// Every edit restyles the new text. Once loading has finished and the peer is online, a
        /// "Writing" notice goes out, at most once every 5 seconds.
        /// </summary>
        private void rtbSend_TextChanged(object sender, EventArgs e)
        {
            WhenFontChanged();
            if (IsLoadFinish && (DateTime.Now - LastSendWriteStatusTime).TotalSeconds >= 5 && faUserNode.IsUserOnline())
            {
                SharedFunction.TcpThreadSendObj("Writing", faUserNode.MyIPEndPoint);
                LastSendWriteStatusTime = DateTime.Now;
            }
        }
        /// <summary>
        /// Saves the position only after loading and only in the normal window state, so a
        /// minimized or maximized position is never stored as the preferred place.
        /// </summary>
        private void ChatForm_LocationChanged(object sender, EventArgs e)
        {
            if (IsLoadFinish && this.WindowState == FormWindowState.Normal)
            {
                faUserNode.ChatFormLeft = this.Left;
                faUserNode.ChatFormTop = this.Top;
            }
        }

        /// <summary>
        /// Same rule as for the position: the size is stored only after loading and only in the
        /// normal state.
        /// </summary>
        private void ChatForm_SizeChanged(object sender, EventArgs e)
        {
            if (IsLoadFinish && this.WindowState == FormWindowState.Normal)
            {
                faUserNode.ChatFormWidth = this.Width;
                faUserNode.ChatFormHeight = this.Height;
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Sends the input box as a chat message. It requires an online peer and a non-empty
        /// message, echoes the message into the receive box under this user's name and the time,
        /// writes it to history as sent, sends it on a background thread and clears the input.
        /// </summary>
        private void btnSend_Click(object sender, EventArgs e)
        {
            // Moving the last typing notice one hour back lets the very next keystroke after
            // sending announce typing again without the 5-second wait.
            LastSendWriteStatusTime = DateTime.Now - new TimeSpan(1, 0, 0);
            if (!faUserNode.IsUserOnline())
            {
                PushToolTip("对方不在线，无法发送离线消息。");
                return;
            }
            // CollectImagesFromRtf turns the RTF into the message string; an empty result means
            // there is nothing to send.
            string strMsg = SharedFunction.CollectImagesFromRtf(rtbSend.Rtf);
            if (strMsg == string.Empty)
            {
                PushToolTip("不能发送空消息", Color.Red);
                return;
            }
            // The button is disabled during the wait so a second click cannot start another send.
            btnSend.Enabled = false;
            // Waits for another writer to release the receive box, pumping window messages every
            // 100 ms so the window keeps responding meanwhile.
            while (lockRevRTB) { Application.DoEvents(); Thread.Sleep(100); }
            lockRevRTB = true;
            MessageNode newMN = new MessageNode(strMsg, rtbSend.Font, rtbSend.ForeColor);
            InsertText(string.Format("{0}  {1}", faForm.MainSetting.Name, DateTime.Now.ToLongTimeString()), this.Font, Color.DarkBlue);
            // The body is indented by 12, beneath the name and time header.
            InsertText(newMN.msgContent, newMN.msgFont, newMN.msgColor, 12);
            faForm.WriteToHistory(faUserNode, newMN, false);
            SendChatMessage(newMN);
            rtbSend.Clear();
            SharedFunction.TrunToPicture(rtbRecive);
            lockRevRTB = false;
            btnSend.Enabled = true;
        }
        /// <summary>
        /// Ticks exactly one of the two send-key items to match the stored setting before the menu
        /// shows.
        /// </summary>
        private void cmsSendMessageKey_Opening(object sender, CancelEventArgs e)
        {
            按Enter键发送消息ToolStripMenuItem.Checked = false;
            按CtrlEnter键发送消息ToolStripMenuItem.Checked = false;
            if (faUserNode.IsEnterSendMessage)
            {
                按Enter键发送消息ToolStripMenuItem.Checked = true;
            }
            else
            {
                按CtrlEnter键发送消息ToolStripMenuItem.Checked = true;
            }
        }

        /// <summary>
        /// In Enter mode, Enter sends only when pressed alone; in Ctrl+Enter mode it sends only
        /// together with Ctrl and without Alt or Shift. Any other combination, such as Shift+Enter
        /// in Enter mode, is left to the text box.
        /// </summary>
        private void rtbSend_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                if (faUserNode.IsEnterSendMessage)
                {
                    if (!e.Alt && !e.Shift && !e.Control)
                    {
                        btnSend_Click(sender, e);
                        e.Handled = true;
                    }
                }
                else
                {
                    if (!e.Alt && !e.Shift && e.Control)
                    {
                        btnSend_Click(sender, e);
                        e.Handled = true;
                    }
                }
            }
        }
        /// <summary>
        /// Shows the send-key menu right below the small arrow button, converting the button's
        /// form-relative location to screen coordinates.
        /// </summary>
        private void btnSendKey_Click(object sender, EventArgs e)
        {
            Point pShowPoint = this.PointToScreen(btnSendKey.Location);
            pShowPoint.Y += btnSendKey.Height;
            cmsSendMessageKey.Show(pShowPoint);
        }
        private void 按Enter键发送消息ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            faUserNode.IsEnterSendMessage = true;
        }
        private void 按CtrlEnter键发送消息ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            faUserNode.IsEnterSendMessage = false;
        }

        /// <summary>
        /// On closing, stops any local video and audio and tells the peer over UDP to disconnect
        /// both kinds of call, whether or not a call was running. Every incoming and outgoing
        /// transfer in the two lists is then set to SelfCancel.
        /// </summary>
        private void ChatForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            EndVideo();
            faForm.UdpSendData(SharedFunction.XmlToByte("Video|DisConnect"), faUserNode.IP);
            EndAudio();
            faForm.UdpSendData(SharedFunction.XmlToByte("Audio|DisConnect"), faUserNode.IP);
            foreach (ListViewItem lvi in lvRevFile.Items)
            {
                // Each list item's Tag holds the transfer thread object assigned when the item was
                // queued.
                RevFileThread revFileThread = (RevFileThread)lvi.Tag;
                revFileThread.MyState = RevFileThread.ThreadStateEnum.SelfCancel;
            }
            foreach (ListViewItem lvi in lvSendFile.Items)
            {
                SendFileThread sendFileThread = (SendFileThread)lvi.Tag;
                sendFileThread.MyState = SendFileThread.ThreadStateEnum.SelfCancel;
            }
        }

        /// <summary>
        /// Call state. Sended means this side asked and is waiting, Reved means the peer asked and
        /// this side has to answer, Chating means the call is running, and AVChating is a video
        /// call with audio added.
        /// </summary>
        private enum MediaStatus
        {
            None,
            VideoSended,
            VideoReved,
            VideoChating,
            AudioSended,
            AudioReved,
            AudioChating,
            AVChating
        }
        /// <summary>
        /// True while the layout is in its call form, with smaller pictures and a taller minimum
        /// size; WhenMediaChat flips it.
        /// </summary>
        private bool IsMediaChating;
        
        /// <summary>
        /// The setter keeps the buttons and the layout in step with the state. None enables both
        /// call buttons. Any other state disables video and leaves audio enabled only in
        /// VideoChating, so audio can be added to a running video call. The layout changes only
        /// when crossing between None and some other state: None to VideoSended resizes,
        /// VideoSended to VideoChating does not.
        /// </summary>
        private MediaStatus myMediaStatus
        {
            get
            {
                return _myMediaStatus;
            }
            set
            {
                _myMediaStatus = value;
                if (value == MediaStatus.None)
                {
                    btnVideo.Enabled = true;
                    btnAudio.Enabled = true;
                    if (IsMediaChating) WhenMediaChat();
                }
                else
                {
                    btnVideo.Enabled = false;
                    if (value == MediaStatus.VideoChating)
                    {
                        btnAudio.Enabled = true;
                    }
                    else
                    {
                        btnAudio.Enabled = false;
                    }
                    if (!IsMediaChating) WhenMediaChat();
                }
            }
        }
        /// <summary>
        /// Backing field; assign through myMediaStatus so the buttons and the layout follow each
        /// change.
        /// </summary>
        private MediaStatus _myMediaStatus;

        /// <summary>
        /// Flips IsMediaChating and resizes to match. Entering a call shrinks both picture group
        /// boxes and both pictures by 30 pixels, raises the minimum height by 50 and moves
        /// gbSelfIcon up by 50; leaving applies the negatives, which restores the earlier sizes
        /// exactly.
        /// </summary>
        private void WhenMediaChat()
        {
            IsMediaChating = !IsMediaChating;
            int iconShrink = 0;
            int formGrow = 0;
            if (IsMediaChating)
            {
                iconShrink = 30;
                formGrow = 50;
            }
            else
            {
                iconShrink = -30;
                formGrow = -50;
            }
            gbSelfIcon.Height -= iconShrink;
            gbUserIcon.Height -= iconShrink;
            pbSelfIcon.Height -= iconShrink;
            pbUserIcon.Height -= iconShrink;
            this.MinimumSize = new Size(this.MinimumSize.Width, this.MinimumSize.Height + formGrow);
            gbSelfIcon.Top -= formGrow;
        }

        #endregion
        /// <summary>
        /// Fills the window from the stored settings. Warnings go into the receive box first, then
        /// the handle is cached and the file panel parked, followed by the folder list, images,
        /// pictures, fonts, position and sidebar. Selecting folders and fonts runs their handlers
        /// immediately, and IsLoadFinish turns on only at the very end.
        /// </summary>
        private void InitChatForm()
        {
            if (faForm.cnnChatHistory == null) InsertSystemMessage("由于无法连接到消息记录数据库，消息记录将无法保存和查看。", InfoIcon.Warning);
            // Compares the peer's reported version with this build's ProductVersion; a null
            // version skips the hint.
            if (faUserNode.SoftVersion != null && faUserNode.SoftVersion > new System.Version(Application.ProductVersion)) InsertSystemMessage("对方使用的小驴快运版本高于你的版本，建议更新软件。", InfoIcon.Information);
            hWnd = this.Handle;
            // Parks the file panel just past the right edge of the client area;
            // ShowSendFileGroupBox slides it in from there.
            gbFileSend.Left = ClientSize.Width;
            foreach (string tmpFolder in faForm.MainSetting.LastSaveFolderList)
            {
                cbSaveFolder.Items.Add(tmpFolder);
            }
            // With no remembered folders, the single last folder is offered, so the list is never
            // empty.
            if (cbSaveFolder.Items.Count == 0) cbSaveFolder.Items.Add(faForm.MainSetting.LastSaveFolder);
            // Selecting the item raises cbSaveFolder_SelectedIndexChanged, which checks the path
            // and sets SaveFolderPath.
            cbSaveFolder.SelectedItem = faForm.MainSetting.LastSaveFolder;
            // Image 0 is the generic file icon and image 1 the folder icon; _AddToListView falls
            // back to these two indexes.
            ilFileSend.Images.Add(SharedFunction.getLargeIconFromFIle("", 0));
            ilFileSend.Images.Add(SharedFunction.getLargeFolderIcon());
            this.Text = faUserNode.ItemInListView.Text;
            lklUserName.Text = this.Text;
            // The splitters are set from the current heights: the font strip's height at the
            // bottom of scRecive, and 120 pixels for the send area of scChat.
            scRecive.SplitterDistance = scRecive.Height - tsFont.Height;
            scChat.SplitterDistance = scChat.Height - 120;
            // rtbSend is placed by hand below tsTools and sized to fill the rest of the send
            // panel.
            rtbSend.Left = 0;
            rtbSend.Top = tsTools.Height;
            rtbSend.Width = scChat.Panel2.Width;
            rtbSend.Height = scChat.Panel2.Height - tsTools.Height;
            if (faUserNode.UserImage == null)
            {
                // A peer without a picture of its own gets image 1 from its list item's image
                // list.
                pbUserIcon.Image = faUserNode.ItemInListView.ImageList.Images[1];
            }
            else
            {
                pbUserIcon.Image = faUserNode.UserImage;
            }
            // The window icon is built from the peer picture, which therefore has to be a Bitmap.
            this.Icon = Icon.FromHandle(((Bitmap)pbUserIcon.Image).GetHicon());
            pbSelfIcon.Image = faForm.pbUserHead.Image;
            foreach (FontFamily fontFamily in FontFamily.Families)
            {
                cbFontName.Items.Add(fontFamily.Name);
            }
            // Sizes 8 to 22 are added in order, so size s sits at index s - 8: a stored size of 12
            // selects index 4.
            for (int i = 8; i <= 22; i++)
            {
                cbFontSize.Items.Add(i);
            }
            // These selections fire the font handlers, which write the same values back to
            // faUserNode and restyle the input box.
            cbFontName.SelectedItem = faUserNode.ChatFontName;
            cbFontSize.SelectedIndex = faUserNode.ChatFontSize - 8;
            // The style buttons start unchecked, so calling a click handler once for each stored
            // flag turns that style on.
            if (faUserNode.ChatFontBold) btnFontBold_Click(btnFontBold, null);
            if (faUserNode.ChatFontItalic) btnFontItalic_Click(btnFontItalic, null);
            if (faUserNode.ChatFontUnderline) btnFontUnderline_Click(btnFontUnderline, null);
            rtbSend.ForeColor = Color.FromArgb(faUserNode.ChatFontColorR, faUserNode.ChatFontColorG, faUserNode.ChatFontColorB);
            // Left and top both equal to -1 mean that no position has been saved yet; the window
            // then gets a random location.
            if (faUserNode.ChatFormLeft == -1 && faUserNode.ChatFormTop == -1)
            {
                SharedFunction.SetRandomFormLocation(this);
            }
            else
            {
                this.Location = new Point(faUserNode.ChatFormLeft, faUserNode.ChatFormTop);
            }
            // The sidebar starts out visible, so a stored hidden state is applied by running the
            // same toggle a click would run.
            if (!faUserNode.IsShowSideBar)
            {
                btnShowUserIcon_Click(btnShowUserIcon, null);
            }
            SharedFunction.SetLayout(this);
            IsLoadFinish = true;
        }
        /// <summary>
        /// Builds a font from the combo boxes and style buttons, makes it the input box's font and
        /// restyles the most recently typed run with it and the current color. Nothing happens
        /// until both combos have a selection, and any exception inside is caught and ignored.
        /// </summary>
        private void WhenFontChanged()
        {
            try
            {
                int start = rtbSend.SelectionStart;
                if (!(cbFontName.SelectedItem == null || cbFontSize.SelectedItem == null))
                {
                    int result = 0;
                    // The flags are added as FontStyle bit values, Bold 1, Italic 2 and Underline
                    // 4; bold with underline gives 5.
                    if (btnFontBold.Checked) result += 1;
                    if (btnFontItalic.Checked) result += 2;
                    if (btnFontUnderline.Checked) result += 4;
                    FontStyle fs = (FontStyle)result;

                    Font temp = new Font(cbFontName.Text, (int)cbFontSize.SelectedItem, fs, GraphicsUnit.Point);
                    rtbSend.Font = temp;
                    // Example: the length was 10, is now 13 and preSelectionStart is 13, so
                    // characters 10 to 12 are selected and restyled.
                    int textIncrease = rtbSend.TextLength - preTextLength;
                    rtbSend.Select(preSelectionStart - textIncrease, textIncrease);
                    rtbSend.SelectionFont = temp;
                    rtbSend.SelectionColor = rtbSend.ForeColor;
                    // The caret goes back where it was, and both trackers are refreshed so the
                    // next call measures from this point.
                    rtbSend.SelectionStart = start;
                    preSelectionStart = rtbSend.SelectionStart;
                    preTextLength = rtbSend.TextLength;
                    rtbSend.SelectionLength = 0;
                }
            }
            catch (Exception ee) { }
        }
        /// <summary>
        /// Sends on a background thread so the UI thread does not wait on the network.
        /// </summary>
        public void SendChatMessage(MessageNode newMN)
        {
            Thread newThread = new Thread(SendChatMessageThread);
            newThread.Name = "发送聊天消息线程";
            newThread.IsBackground = true;
            newThread.Start(newMN);
         }
        /// <summary>
        /// On failure the message text is reported in the receive box; InsertSystemMessage itself
        /// moves that write onto the UI thread.
        /// </summary>
        private void SendChatMessageThread(object obj)
        {
            if (!SharedFunction.TcpSendObject(obj, faUserNode.MyIPEndPoint))
            {
                MessageNode mn = (MessageNode)obj;
                InsertSystemMessage(string.Format("由于网络原因，发送消息“{0}”失败。", mn.msgContent), InfoIcon.Blocked);
            }
        }
        /// <summary>
        /// Time of the last typing notice received from the peer; it starts an hour back so no
        /// typing marker shows when the window opens. The title timer and Paint show the marker
        /// while this is at most 10 seconds old.
        /// </summary>
        public DateTime LastRevWriteStatusTime = DateTime.Now - new TimeSpan(1, 0, 0);
        /// <summary>
        /// Entry point for an incoming chat message from a non-UI thread. It waits for the
        /// receive-box flag, appends the message on the UI thread, then flashes the window and
        /// plays the message sound. If anything throws, the flag is released and the exception goes
        /// no further.
        /// </summary>
        public void PushMessageNode(MessageNode newMN)
        {
            try
            {
                while (lockRevRTB) Thread.Sleep(100);
                lockRevRTB = true;
                PushMessageNodeDelegate pushMessageNode = new PushMessageNodeDelegate(_PushMessageNode);
                this.Invoke(pushMessageNode, new object[] { newMN });
                lockRevRTB = false;
                UnsafeNativeMethods.FlashWindow(hWnd, true);
                SharedFunction.PlayWavFile(@"Sound\Message.wav");
            }
            catch (Exception ee) { lockRevRTB = false; }
        }
        private delegate void PushMessageNodeDelegate(MessageNode newMN);
        /// <summary>
        /// Appends an incoming message and resolves its inline pictures. Names that pass
        /// IsPictureFileName and are found locally have their [PIC:name] placeholders replaced in
        /// the RTF. Missing names are requested from the peer in one string with a "|" after each
        /// name, for example "ChatImages|Get|a.png|b.png|".
        /// </summary>
        private void _PushMessageNode(MessageNode newMN)
        {
            // Receiving the message ends the peer's typing marker at once.
            LastRevWriteStatusTime = DateTime.Now - new TimeSpan(1, 0, 0);
            InsertText(string.Format("{0}  {1}", faUserNode.ItemInListView.Text, DateTime.Now.ToLongTimeString()), this.Font, Color.DarkGreen);
            InsertText(newMN.msgContent, newMN.msgFont, newMN.msgColor, 12);
            UnsafeNativeMethods.FlashWindow(this.Handle, true);
            // The true argument records the message as received rather than sent.
            faForm.WriteToHistory(faUserNode, newMN, true);
            List<string> cs = new List<string>();
            SharedFunction.CollectImagesFromText(newMN.msgContent, cs);
            if (cs.Count > 0)
            {
                List<string> cf = new List<string>();
                StringBuilder getStr = new StringBuilder("ChatImages|Get|");
                bool IsLackImage = false;
                foreach (string tmpImage in cs)
                {
                    if (!IsPictureFileName(tmpImage)) continue;
                    string tmpPath = SharedFunction.OpenChatPicture(tmpImage);
                    if (tmpPath == string.Empty)
                    {
                        getStr.Append(tmpImage);
                        getStr.Append("|");
                        IsLackImage = true;
                    }
                    else
                    {
                        cf.Add(tmpImage);
                    }
                }
                if (cf.Count > 0)
                {
                    // All replacements are made on one copy of the RTF, which is assigned back
                    // once at the end.
                    string OriginStr = rtbRecive.Rtf;
                    foreach (string tmpImage in cf)
                    {
                        string tmpPath = SharedFunction.OpenChatPicture(tmpImage);
                        if (tmpPath.Length > 0)
                            SharedFunction.ReplaceString(ref OriginStr, string.Format("[PIC:{0}]", tmpImage), tmpPath);
                    }
                    rtbRecive.Rtf = OriginStr;
                }
                if (IsLackImage)
                {
                    SharedFunction.TcpSendString(faUserNode.MyIPEndPoint, getStr.ToString());
                }
            }
        }

        /// <summary>
        /// Appends to the receive box with no indent.
        /// </summary>
        public void InsertText(string msgStr, Font msgFont, Color msgColor)
        {
            InsertText(msgStr, msgFont, msgColor, 0);
        }
        /// <summary>
        /// txtIndent is passed on to SharedFunction.RtfInsertText; this form uses 12 for message
        /// bodies, 20 for system text, and 4 or 0 for the history footer.
        /// </summary>
        public void InsertText(string msgStr, Font msgFont, Color msgColor, int txtIndent)
        {
            SharedFunction.RtfInsertText(rtbRecive, msgStr, msgFont, msgColor, txtIndent, true);
        }
        /// <summary>
        /// Looks up the image by the enum's numeric value, so InfoIcon has to keep the ilInfo
        /// order.
        /// </summary>
        public void InsertImage(InfoIcon icon)
        {
            InsertImage(ilInfo.Images[(int)icon]);
        }
        /// <summary>
        /// Puts an image at the end of the read-only receive box by way of the clipboard and keeps
        /// the clipboard's earlier contents. The current clipboard is first pasted into a throwaway
        /// box. The image is then placed on the clipboard and pasted while ReadOnly is briefly off,
        /// and the throwaway box's contents are copied back to the clipboard.
        /// </summary>
        public void InsertImage(Image newImage)
        {
            rtbRecive.SelectionStart = rtbRecive.Text.Length;
            RichTextBox rtbTemp = new RichTextBox();
            rtbTemp.Paste();
            Clipboard.SetImage(newImage);
            rtbRecive.ReadOnly = false;
            rtbRecive.Paste();
            rtbRecive.ReadOnly = true;
            rtbTemp.SelectAll();
            rtbTemp.Copy();
            rtbRecive.ScrollToCaret();
        }
        /// <summary>
        /// Adds a timestamped system line with an icon and may be called from any thread. Unlike
        /// the other writers, it waits for the flag at most 2 seconds and then takes it anyway.
        /// </summary>
        public void InsertSystemMessage(string msg, InfoIcon icon)
        {
            try
            {
                DateTime enterTime = DateTime.Now;
                while (lockRevRTB)
                {
                    TimeSpan ts = DateTime.Now - enterTime;
                    if (ts.TotalSeconds > 2) break;
                    Thread.Sleep(100);
                }
                lockRevRTB = true;
                InsertSystemMessageDelegate insertSysMsg = new InsertSystemMessageDelegate(_InsertSystemMessage);
                this.Invoke(insertSysMsg, new object[] { msg, icon });
                lockRevRTB = false;
            }
            catch (Exception ee) { lockRevRTB = false; }
        }
        private delegate void InsertSystemMessageDelegate(string msg, InfoIcon icon);
        private void _InsertSystemMessage(string msg, InfoIcon icon)
        {
            //Mono 的 RichTextBox 不显示图片，且在没有窗口的文本框里粘贴剪贴板会出错
            if (SharedFunction.IsRunOnWindows())
            {
                InsertImage(icon);
            }
            // The time and the message are written in black, with the message indented by 20.
            InsertText(" " + DateTime.Now.ToLongTimeString(), this.Font, Color.Black);
            InsertText(msg, this.Font, Color.Black, 20);
        }
        public void PushToolTip(string str)
        {
            PushToolTip(str, Color.Black);
        }
        /// <summary>
        /// Shows a three-second tooltip 8 pixels down inside the chat group box, in the given
        /// color.
        /// </summary>
        public void PushToolTip(string str, Color ttColor)
        {
            ttChatForm.ForeColor = ttColor;
            ttChatForm.Show(str, gbChat, 0, 8, 3000);
        }
        /// <summary>
        /// Runs every 1000 ms. For 10 seconds after the last received typing notice the title
        /// carries a typing marker; after that the plain peer name comes back, provided the peer
        /// still has a list item.
        /// </summary>
        private void tmrWriteStatus_Tick(object sender, EventArgs e)
        {
            if ((DateTime.Now - LastRevWriteStatusTime).TotalSeconds <= 10)
            {
                this.Text = string.Format("{0} - 正在输入", faUserNode.ItemInListView.Text);
            }
            else
            {
                if (faUserNode.ItemInListView != null)
                {
                    this.Text = faUserNode.ItemInListView.Text;
                }
            }
        }
        //媒体聊天
        #region 视屏聊天
        [Serializable]
        public class VideoData
        {
            /// <summary>
            /// Sender's UID, taken from MainSetting.UID in InitVideo.
            /// </summary>
            public string UID;
            /// <summary>
            /// One 160×120 frame; InitVideo creates a single Bitmap, and each frame is drawn into
            /// it before sending.
            /// </summary>
            public Image srcImage;
            public VideoData()
            {
            }
        }
        private VideoCapturer vc;
        /// <summary>
        /// Kept so EndVideo can unsubscribe the same delegate instance it attached.
        /// </summary>
        private VideoCaptureEventHandler vce;
        private ChatForm.VideoData vd;
        /// <summary>
        /// Draws captured frames onto pbSelfIcon; created only when a capture device exists.
        /// </summary>
        private DrawDib selfdd;
        /// <summary>
        /// Raw frame buffer sized to one 160×120, 24-bit frame in InitVideo.
        /// </summary>
        private byte[] data;
        /// <summary>
        /// Graphics over vd.srcImage, used to copy each frame into the bitmap that is sent.
        /// </summary>
        private Graphics videoGraphic;
        /// <summary>
        /// Sets up capture at 160×120 and 24 bits per pixel, with a preview drawer for this user's
        /// own picture and a bitmap that carries frames to the peer. The frame handler is attached
        /// last, after every buffer it uses exists.
        /// </summary>
        private void InitVideo()
        {
            vc = new VideoCapturer(lblMedia, 0);
            vc.ConnectDevice();
            CaptureParms cp = vc.CaptureParms;
            // Mouse clicks are set not to abort capture.
            cp.fAbortLeftMouse = false;
            cp.fAbortRightMouse = false;
            cp.fYield = true;
            vc.CaptureParms = cp;
            BITMAPINFO bi = vc.BITMAPINFO;
            bi.bmiHeader.biBitCount = 24;
            bi.bmiHeader.biWidth = 160;
            bi.bmiHeader.biHeight = 120;
            vc.BITMAPINFO = bi;
            vc.CaptureWithOutFile();
            BITMAPINFOHEADER bih = default(BITMAPINFOHEADER);
            bih.biCompression = 0;
            bih.biWidth = 160;
            bih.biHeight = 120;
            bih.biPlanes = 1;
            bih.biBitCount = 24;
            bih.biXPelsPerMeter = 0;
            bih.biYPelsPerMeter = 0;
            bih.biClrUsed = 0;
            bih.biClrImportant = 0;
            // At 24 bits each pixel takes 3 bytes, so a row is 160 × 3 = 480 bytes. That is a
            // multiple of 4, so rows need no padding, and 120 rows make 57600 bytes.
            bih.biSizeImage = 57600;//160*120*3
            bih.biSize = Marshal.SizeOf(bih);
            if (VideoCapturer.GetDevices().Count > 0)
            {
                selfdd = new DrawDib();
                selfdd.Control = this.pbSelfIcon;
                selfdd.BITMAPINFOHEADER = bih;
                selfdd.Open();
            }
            vd = new VideoData();
            vd.UID = faForm.MainSetting.UID;
            vd.srcImage = new Bitmap(160, 120);
            videoGraphic = Graphics.FromImage(vd.srcImage);
            data = new byte[bih.biSizeImage];
            vce = new VideoCaptureEventHandler(vc_VideoCaptured);
            vc.VideoCaptured += vce;
        }
        /// <summary>
        /// Handles each captured frame, using at most one every 50 ms, which is about 20 a second.
        /// The frame is shown in the own picture, drawn into vd.srcImage and sent with a 1000 ms
        /// timeout. A failed send, an offline peer or any exception ends the video and returns to
        /// MediaStatus.None; an exception also writes an error line.
        /// </summary>
        private void vc_VideoCaptured(object sender, VIDEOHDR hdr)
        {
            try
            {
                if ((DateTime.Now - lastSendVideoTime).TotalMilliseconds >= 50)
                {
                    lastSendVideoTime = DateTime.Now;
                    // Copies only the dwBytesUsed bytes of the frame into the preallocated buffer.
                    Marshal.Copy(hdr.lpData, data, 0, hdr.dwBytesUsed);
                    if (selfdd != null)
                    {
                        selfdd.Draw(data);
                    }
                    if (faUserNode.IsUserOnline())
                    {
                        selfdd.Draw(data, videoGraphic);
                        if (!SharedFunction.TcpSendObject(vd, faUserNode.MyIPEndPoint, 1000))
                        {
                            EndVideo();
                            myMediaStatus = MediaStatus.None;
                        }
                    }
                    else
                    {
                        EndVideo();
                        myMediaStatus = MediaStatus.None;
                    }
                }
            }
            catch (Exception ee)
            {
                InsertSystemMessage("视频聊天时出错，原因：" + ee.Message, InfoIcon.CriticalError);
                EndVideo();
                myMediaStatus = MediaStatus.None;
            }
        }
        /// <summary>
        /// Takes a video connect (true) or disconnect (false) signal from any thread and applies it
        /// on the UI thread.
        /// </summary>
        public void PushVideo(bool IsConnect)
        {
            PushMediaDelegate pushMedia = new PushMediaDelegate(_PushVideo);
            this.Invoke(pushMedia, new object[] { IsConnect });
        }
        private delegate void PushMediaDelegate(bool IsConnect);
        /// <summary>
        /// Handles video signals by state. In None, a connect becomes an incoming request with the
        /// accept button shown. In VideoReved, a disconnect withdraws the request. In VideoSended,
        /// a connect is the peer's acceptance and starts capture, while a disconnect is a refusal.
        /// In VideoChating, a disconnect ends the call. Every other combination is ignored.
        /// </summary>
        private void _PushVideo(bool IsConnect)
        {
            switch (myMediaStatus)
            {
                case MediaStatus.None:
                    if (IsConnect)
                    {
                        myMediaStatus = MediaStatus.VideoReved;
                        lblMedia.Text = "是否接受对方的视频聊天请求?";
                        btnMediaAccept.Visible = true;
                        btnMediaRefuse.Text = "拒绝";
                    }
                    break;
                case MediaStatus.VideoReved:
                    if (!IsConnect)
                    {
                        myMediaStatus = MediaStatus.None;
                    }
                    break;
                case MediaStatus.VideoSended:
                    if (IsConnect)
                    {
                        myMediaStatus = MediaStatus.VideoChating;
                        lblMedia.Text = string.Empty;
                        btnMediaAccept.Visible = false;
                        btnMediaRefuse.Text = "断开";
                        InitVideo();
                        InsertSystemMessage("已和对方建立视频会话连接，如需语音通话请点击上方话筒按钮。", InfoIcon.Information);
                    }
                    else
                    {
                        myMediaStatus = MediaStatus.None;
                    }
                    break;
                case MediaStatus.VideoChating:
                    if (!IsConnect)
                    {
                        myMediaStatus = MediaStatus.None;
                        EndVideo();
                        InsertSystemMessage("对方中止了视频会话。", InfoIcon.Information);
                    }
                    break;
            }
        }
        /// <summary>
        /// Detaches the frame handler, stops the preview, closes capture and drops vd. Both
        /// pictures are then invalidated, so frames drawn straight onto them are painted over by
        /// their normal images. With no video running, only the invalidation happens.
        /// </summary>
        private void EndVideo()
        {
            if (vc != null)
            {
                vc.VideoCaptured -= vce;
                vce = null;
                vc.Preview = false;
                vc.Close();
                vc = null;
            }
            if (vd != null)
            {
                vd = null;
            }
            pbUserIcon.Invalidate();
            pbSelfIcon.Invalidate();
        }
        /// <summary>
        /// Shows one peer frame by drawing it straight onto pbUserIcon's surface. The picture's
        /// Image is left untouched, so the next repaint brings back the normal picture.
        /// </summary>
        public void PushVideo(VideoData newVD)
        {
            if (InvokeRequired)
            {
                this.Invoke(new Action<VideoData>(PushVideo), newVD);
                return;
            }
            using (Graphics g = pbUserIcon.CreateGraphics())
            {
                g.DrawImage(newVD.srcImage, 0, 0);
            }
        }
        #endregion
        #region 语音聊天
        /// <summary>
        /// Requests a video call over UDP and waits in VideoSended; the refuse button now reads as
        /// a cancel button.
        /// </summary>
        private void btnVideo_Click(object sender, EventArgs e)
        {
            faForm.UdpSendData(SharedFunction.XmlToByte("Video|Connect"), faUserNode.IP);
            myMediaStatus = MediaStatus.VideoSended;
            lblMedia.Text = "等待对方同意中...";
            btnMediaAccept.Visible = false;
            btnMediaRefuse.Text = "取消";
        }

        /// <summary>
        /// Asks for audio over UDP. During a video call, audio starts at once and the state becomes
        /// AVChating without waiting for an answer; otherwise this side waits in AudioSended.
        /// </summary>
        private void btnAudio_Click(object sender, EventArgs e)
        {
            faForm.UdpSendData(SharedFunction.XmlToByte("Audio|Connect"), faUserNode.IP);
            if (myMediaStatus == MediaStatus.VideoChating)
            {
                InitAudio();
                myMediaStatus = MediaStatus.AVChating;
            }
            else
            {
                myMediaStatus = MediaStatus.AudioSended;
                lblMedia.Text = "等待对方同意中...";
                btnMediaAccept.Visible = false;
                btnMediaRefuse.Text = "取消";
            }
        }
        /// <summary>
        /// Answers an incoming request: sends the same Connect signal the requester sent, switches
        /// to the Chating state and starts local capture or the audio devices.
        /// </summary>
        private void btnMediaAccept_Click(object sender, EventArgs e)
        {
            switch (myMediaStatus)
            {
                case MediaStatus.VideoReved:
                    myMediaStatus = MediaStatus.VideoChating;
                    lblMedia.Text = string.Empty;
                    btnMediaAccept.Visible = false;
                    btnMediaRefuse.Text = "断开";
                    faForm.UdpSendData(SharedFunction.XmlToByte("Video|Connect"), faUserNode.IP);
                    InitVideo();
                    InsertSystemMessage("已和对方建立视频会话连接，如需语音通话请点击上方话筒按钮。", InfoIcon.Information);
                    break;
                case MediaStatus.AudioReved:
                    myMediaStatus = MediaStatus.AudioChating;
                    lblMedia.Text = string.Empty;
                    btnMediaAccept.Visible = false;
                    btnMediaRefuse.Text = "断开";
                    faForm.UdpSendData(SharedFunction.XmlToByte("Audio|Connect"), faUserNode.IP);
                    InitAudio();
                    break;
            }
        }
        /// <summary>
        /// Ends, declines or cancels whichever call state is current, tells the peer over UDP and
        /// always finishes in None. For AVChating only Audio|DisConnect is sent, and an audio
        /// disconnect in AVChating is what _PushAudio handles by ending both audio and video.
        /// </summary>
        private void btnMediaRefuse_Click(object sender, EventArgs e)
        {
            switch (myMediaStatus)
            {
                case MediaStatus.VideoSended:
                case MediaStatus.VideoReved:
                case MediaStatus.VideoChating:
                    EndVideo();
                    faForm.UdpSendData(SharedFunction.XmlToByte("Video|DisConnect"), faUserNode.IP);
                    InsertSystemMessage("您中止了视频会话。", InfoIcon.Information);
                    break;
                case MediaStatus.AudioSended:
                case MediaStatus.AudioReved:
                case MediaStatus.AudioChating:
                    EndAudio();
                    faForm.UdpSendData(SharedFunction.XmlToByte("Audio|DisConnect"), faUserNode.IP);
                    InsertSystemMessage("您中止了语音通话。", InfoIcon.Information);
                    break;
                case MediaStatus.AVChating:
                    EndAudio();
                    EndVideo();
                    faForm.UdpSendData(SharedFunction.XmlToByte("Audio|DisConnect"), faUserNode.IP);
                    InsertSystemMessage("您中止了视频通话。", InfoIcon.Information);
                    break;
            }
            myMediaStatus = MediaStatus.None;
        }
        /// <summary>
        /// Serializable so it can be sent with TcpSendObject; it carries the sender's UID and one
        /// recorded chunk.
        /// </summary>
        [Serializable]
        public class AudioData
        {
            public string UID;
            public byte[] data;
            public AudioData() { }
        }
        private WaveOutPlayer m_Player = null;
        private WaveInRecorder m_Recorder = null;
        /// <summary>
        /// Reusable buffers that are replaced only when a callback asks for more bytes than they
        /// hold.
        /// </summary>
        private byte[] m_PlayBuffer;
        private byte[] m_RecBuffer;
        private AudioData ad;
        /// <summary>
        /// Queue between received chunks, which PushAudio writes, and playback, which Filler reads.
        /// </summary>
        private FifoStream m_Fifo = new FifoStream();
        /// <summary>
        /// Playback callback that fills size bytes at data. With at least size bytes queued it
        /// takes exactly that many. Otherwise it outputs zeros, so playback gets silence instead of
        /// partial data, and the queued bytes wait for a later call.
        /// </summary>
        private void Filler(IntPtr data, int size)
        {
            if (m_PlayBuffer == null || m_PlayBuffer.Length < size)
                m_PlayBuffer = new byte[size];
            if (m_Fifo.Length >= size)
                m_Fifo.Read(m_PlayBuffer, 0, size);
            else
            {
                for (int i = 0; i < m_PlayBuffer.Length; i++)
                    m_PlayBuffer[i] = 0;
            }
            Marshal.Copy(m_PlayBuffer, 0, data, size);
        }
        /// <summary>
        /// Recording callback: copies the recorded chunk into m_RecBuffer and sends it to the peer
        /// with a 1000 ms timeout. ad.data is pointed at m_RecBuffer on the first call, and later
        /// calls overwrite that same array, so ad carries the newest chunk. A failed send, an
        /// offline peer or an exception ends audio and resets the state.
        /// </summary>
        private void DataArrived(IntPtr data, int size)
        {
            try
            {
                if (m_RecBuffer == null || m_RecBuffer.Length < size)
                    m_RecBuffer = new byte[size];
                Marshal.Copy(data, m_RecBuffer, 0, size);
                if (ad.data == null)
                {
                    ad.data = m_RecBuffer;
                }
                if (faUserNode.IsUserOnline())
                {
                    if (!SharedFunction.TcpSendObject(ad, faUserNode.MyIPEndPoint, 1000))
                    {
                        EndAudio();
                        myMediaStatus = MediaStatus.None;
                    }
                }
                else
                {
                    EndAudio();
                    myMediaStatus = MediaStatus.None;
                }
            }
            catch (Exception ee)
            {
                InsertSystemMessage("语音聊天时出错，原因：" + ee.Message, InfoIcon.CriticalError);
                EndAudio();
                myMediaStatus = MediaStatus.None;
            }

        }
        /// <summary>
        /// Closes any earlier devices, then opens playback and recording at 44100 Hz, 16 bits and 2
        /// channels, with 3 buffers of 16384 bytes each. That format moves 44100 × 2 × 2 = 176400
        /// bytes a second, so one buffer holds about 93 ms. If either device fails, both are
        /// released and the exception is passed on.
        /// </summary>
        private void InitAudio()
        {
            EndAudio();
            try
            {
                this.ad = new AudioData();
                this.ad.UID = faForm.MainSetting.UID;
                WaveFormat format = new WaveFormat(44100, 16, 2);
                m_Player = new WaveOutPlayer(-1, format, 16384, 3, new BufferFillEventHandler(Filler));
                m_Recorder = new WaveInRecorder(-1, format, 16384, 3, new BufferDoneEventHandler(DataArrived));
            }
            catch
            {
                EndAudio();
                throw;
            }
        }
        /// <summary>
        /// Disposes the player and the recorder; the finally blocks null each field even when
        /// Dispose throws. m_Fifo.Flush() is called afterwards.
        /// </summary>
        private void EndAudio()
        {
            if (m_Player != null)
            {
                try { m_Player.Dispose(); }
                finally { m_Player = null; }
            }
            if (m_Recorder != null)
            {
                try { m_Recorder.Dispose(); }
                finally { m_Recorder = null; }
            }
            m_Fifo.Flush();
        }
        /// <summary>
        /// Takes an audio connect (true) or disconnect (false) signal from any thread and applies
        /// it on the UI thread.
        /// </summary>
        public void PushAudio(bool IsConnect)
        {
            PushMediaDelegate pushMedia = new PushMediaDelegate(_PushAudio);
            this.Invoke(pushMedia, new object[] { IsConnect });
        }
        /// <summary>
        /// Handles audio signals by state. None plus a connect is an incoming request, and
        /// AudioReved plus a disconnect withdraws it. AudioSended plus a connect is acceptance and
        /// starts audio, plus a disconnect a refusal. VideoChating plus a connect adds audio and
        /// becomes AVChating. AudioChating or AVChating plus a disconnect ends the call, and
        /// AVChating ends video too.
        /// </summary>
        private void _PushAudio(bool IsConnect)
        {
            switch (myMediaStatus)
            {
                case MediaStatus.None:
                    if (IsConnect)
                    {
                        myMediaStatus = MediaStatus.AudioReved;
                        lblMedia.Text = "是否接受对方的语音聊天请求?";
                        btnMediaAccept.Visible = true;
                        btnMediaRefuse.Text = "拒绝";
                    }
                    break;
                case MediaStatus.AudioReved:
                    if (!IsConnect)
                    {
                        myMediaStatus = MediaStatus.None;
                    }
                    break;
                case MediaStatus.AudioSended:
                    if (IsConnect)
                    {
                        myMediaStatus = MediaStatus.AudioChating;
                        lblMedia.Text = string.Empty;
                        btnMediaAccept.Visible = false;
                        btnMediaRefuse.Text = "断开";
                        InitAudio();
                    }
                    else
                    {
                        myMediaStatus = MediaStatus.None;
                    }
                    break;
                case MediaStatus.VideoChating:
                    if (IsConnect)
                    {
                        myMediaStatus = MediaStatus.AVChating;
                        InitAudio();
                    }
                    else
                    {
                        myMediaStatus = MediaStatus.None;
                    }
                    break;
                case MediaStatus.AudioChating:
                    if (!IsConnect)
                    {
                        myMediaStatus = MediaStatus.None;
                        EndAudio();
                        InsertSystemMessage("对方中止了语音通话。", InfoIcon.Information);
                    }
                    break;
                case MediaStatus.AVChating:
                    if (!IsConnect)
                    {
                        myMediaStatus = MediaStatus.None;
                        EndAudio();
                        EndVideo();
                        InsertSystemMessage("对方中止了视频通话。", InfoIcon.Information);
                    }
                    break;
            }
        }

        /// <summary>
        /// Queues a received chunk for Filler; it runs on the caller's thread and touches no
        /// controls.
        /// </summary>
        public void PushAudio(AudioData newAD)
        {
            byte[] data = newAD.data;
            m_Fifo.Write(data, 0, data.Length);
        }
        #endregion
        #region 聊天图片传输
        private delegate void PushChatImagesDelegate(string[] strImages);
        /// <summary>
        /// Applies the peer's reply carrying picture data on the UI thread.
        /// </summary>
        public void PushChatImages(string[] strImages)
        {
            PushChatImagesDelegate pushChatImageStr = new PushChatImagesDelegate(_PushChatImages);
            this.Invoke(pushChatImageStr, new object[] { strImages });
        }
        /// <summary>
        /// Reads strImages as id and data pairs starting at index 1: a length of 5 gives the pairs
        /// (1,2) and (3,4), while with a length of 4 the lone index 3 is skipped. Each pair with a
        /// valid name has its [PIC:id] placeholder replaced and is saved under that id, and the RTF
        /// is written back once.
        /// </summary>
        private void _PushChatImages(string[] strImages)
        {
            string strTemp = rtbRecive.Rtf;
            for (int i = 1; i <= strImages.Length - 1; i += 2)
            {
                if ((i + 1) <= strImages.Length - 1)
                {
                    string strID = strImages[i];
                    string strPic = strImages[i + 1];
                    if (!IsPictureFileName(strID)) continue;
                    SharedFunction.ReplaceString(ref strTemp, string.Format("[PIC:{0}]", strID), strPic);
                    SharedFunction.SaveChatPicture(strID, strPic);
                }
            }
            rtbRecive.Rtf = strTemp;
        }
        /// <summary>
        /// Accepts a picture name only if it is a plain file name: not null or empty, not "." or
        /// "..", and free of every character Path.GetInvalidFileNameChars lists, which includes the
        /// directory separator. These names come from the peer and are used to open and save
        /// picture files.
        /// </summary>
        private static bool IsPictureFileName(string strID)
        {
            if (string.IsNullOrEmpty(strID)) return false;
            if (strID == "." || strID == "..") return false;
            return strID.IndexOfAny(Path.GetInvalidFileNameChars()) < 0;
        }
        #endregion
        #region 发送文件夹及文件

        /// <summary>
        /// Slides a control horizontally from startLeft to endLeft in steps of one eighth of the
        /// distance, 10 ms apart, pumping messages between steps, then snaps it to endLeft.
        /// Example: 466 to 304 is 162 pixels with a step of 162 / 8 = 20, so 466, 446 … 306 are
        /// shown before the final 304.
        /// </summary>
        private void FloatControl(Control crl,int startLeft,int endLeft)
        {
            DateTime now = DateTime.Now;
            // Each call stamps SendFileGroupBoxFloatTime. If a newer call starts during DoEvents,
            // the stamp changes and this older slide stops at its next step.
            SendFileGroupBoxFloatTime = now;
            crl.Left = startLeft;
            int add = 1;
            if (startLeft > endLeft) add = -1;
            for (int i = 0, len = Math.Abs(startLeft - endLeft); i <= len; i += len / 8)
            {
                if (now != SendFileGroupBoxFloatTime)
                {
                    return;
                }
                crl.Left = startLeft + i * add;
                Application.DoEvents();
                Thread.Sleep(10);
            }
            crl.Left = endLeft;
        }
        /// <summary>
        /// Stamp of the newest slide, compared against in FloatControl.
        /// </summary>
        private DateTime SendFileGroupBoxFloatTime = DateTime.Now;
        /// <summary>
        /// Toggles the file panel; the button's checked state records whether the panel is shown.
        /// </summary>
        private void btnSendFileSweep_Click(object sender, EventArgs e)
        {
            ShowSendFileGroupBox(!btnSendFileSweep.Checked);
        }

        /// <summary>
        /// Shows or hides the file panel from any thread through a synchronous Invoke.
        /// </summary>
        public void ShowSendFileGroupBox(bool IsShow)
        {
            ShowSendFileGroupBoxDelegate showSendFileGroupBox = new ShowSendFileGroupBoxDelegate(_ShowSendFileGroupBox);
            this.Invoke(showSendFileGroupBox, new object[] { IsShow });
        }
        private delegate void ShowSendFileGroupBoxDelegate(bool IsShow);
        private void _ShowSendFileGroupBox(bool IsShow)
        {
            // A request matching the current state does nothing, so repeated show calls from
            // several transfers do not restart the slide.
            if (btnSendFileSweep.Checked == IsShow) return;
            btnSendFileSweep.Checked = !btnSendFileSweep.Checked;
            if (IsShow)
            {
                // Showing slides from the form's right edge to the left of the picture column;
                // hiding runs the same path backwards.
                FloatControl(gbFileSend, this.Width, gbSelfIcon.Left);
            }
            else
            {
                FloatControl(gbFileSend, gbSelfIcon.Left, this.Width);
            }
        }

        /// <summary>
        /// Accepts every incoming item that is still waiting and leaves running or finished ones
        /// alone.
        /// </summary>
        private void btnRevAll_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem lvi in lvRevFile.Items)
            {
                RevFileThread revFileThread = (RevFileThread)lvi.Tag;
                if (revFileThread.MyState == RevFileThread.ThreadStateEnum.Wait)
                {
                    revFileThread.MyState = RevFileThread.ThreadStateEnum.Reving;
                }
            }
        }

        /// <summary>
        /// A double click accepts the first selected item if it is waiting.
        /// </summary>
        private void lvRevFile_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (lvRevFile.SelectedItems.Count == 0) return;
            ListViewItem lvi = lvRevFile.SelectedItems[0];
            RevFileThread rft = (RevFileThread)(lvi.Tag);
            if (rft.MyState == RevFileThread.ThreadStateEnum.Wait)
            {
                rft.MyState = RevFileThread.ThreadStateEnum.Reving;
            }
        }
        private void 同意AToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (lvRevFile.SelectedItems.Count == 0)
                return;
            foreach (ListViewItem lvi in lvRevFile.SelectedItems)
            {
                RevFileThread rft = (RevFileThread)(lvi.Tag);
                if (rft.MyState == RevFileThread.ThreadStateEnum.Wait)
                {
                    rft.MyState = RevFileThread.ThreadStateEnum.Reving;
                }
            }
        }
        /// <summary>
        /// Sets every selected incoming item to SelfCancel, whatever its state.
        /// </summary>
        private void 拒绝CToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (lvRevFile.SelectedItems.Count == 0) return;
            foreach (ListViewItem lvi in lvRevFile.SelectedItems)
            {
                RevFileThread rft = (RevFileThread)(lvi.Tag);
                rft.MyState = RevFileThread.ThreadStateEnum.SelfCancel;
            }
        }
        /// <summary>
        /// Sets every selected outgoing item to SelfCancel.
        /// </summary>
        private void 取消CToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (lvSendFile.SelectedItems.Count== 0)
                return;
            foreach (ListViewItem lvi in lvSendFile.SelectedItems)
            {
                SendFileThread sft = (SendFileThread)lvi.Tag;
                sft.MyState = SendFileThread.ThreadStateEnum.SelfCancel;
            }
        }
        /// <summary>
        /// Opens the menu only when something is selected, and shows only the actions that fit. A
        /// waiting item shows accept and decline, and a receiving item shows the second entry as
        /// cancel. With a mixed selection the later item's text wins, and with only finished items
        /// both entries stay hidden.
        /// </summary>
        private void cmsRevFile_Opening(object sender, CancelEventArgs e)
        {
            if (lvRevFile.SelectedItems.Count == 0)
            {
                e.Cancel = true;
                return;
            }
            同意AToolStripMenuItem.Visible = false;
            拒绝CToolStripMenuItem.Visible = false;
            foreach (ListViewItem lvi in lvRevFile.SelectedItems)
            {
                RevFileThread rft = (RevFileThread)(lvi.Tag);
                switch (rft.MyState)
                {
                    case RevFileThread.ThreadStateEnum.Wait:
                        同意AToolStripMenuItem.Visible = true;
                        拒绝CToolStripMenuItem.Text = "拒绝(&C)";
                        拒绝CToolStripMenuItem.Visible = true;
                        break;
                    case RevFileThread.ThreadStateEnum.Reving:
                        拒绝CToolStripMenuItem.Text = "取消(&C)";
                        拒绝CToolStripMenuItem.Visible = true;
                        break;
                }
            }
        }

        /// <summary>
        /// Keeps the cancel menu from opening when nothing is selected.
        /// </summary>
        private void cmsSendFile_Opening(object sender, CancelEventArgs e)
        {
            if (lvSendFile.SelectedItems.Count == 0) e.Cancel = true;
        }

        /// <summary>
        /// Opens the same file and folder drop-down as the toolbar split button.
        /// </summary>
        private void btnSendFile_Right_Click(object sender, EventArgs e)
        {
            btnSendFile.ShowDropDown();
        }

        /// <summary>
        /// Lets the user browse for a receive folder, starting at the current one. The choice is
        /// added to the combo if it is not among the remembered folders, stored as LastSaveFolder
        /// and then selected, which runs the combo's checks.
        /// </summary>
        private void btnSelectSaveFolder_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog fbd = new FolderBrowserDialog();
            fbd.Description = "请选择保存目录";
            fbd.SelectedPath = SaveFolderPath;
            if (fbd.ShowDialog() == DialogResult.Cancel) return;
            SaveFolderPath = fbd.SelectedPath;
            if (!faForm.MainSetting.LastSaveFolderList.Contains(SaveFolderPath))
            {
                cbSaveFolder.Items.Add(SaveFolderPath);
            }
            faForm.MainSetting.LastSaveFolder = SaveFolderPath;
            cbSaveFolder.SelectedItem = fbd.SelectedPath;
        }

        private delegate bool SendListContainsKeyDelegate(string key);
        /// <summary>
        /// Checks for a key in the send list from any thread; the lookup runs on the UI thread, and
        /// the boxed result of Invoke is unboxed.
        /// </summary>
        public bool SendListContainsKey(string key)
        {
            SendListContainsKeyDelegate sendListContainsKey = new SendListContainsKeyDelegate(_SendListContainsKey);
            return (bool)this.Invoke(sendListContainsKey, new object[] { key });
        }
        private bool _SendListContainsKey(string key)
        {
            // Keys are the full paths set in _AddToListView, so the same file or folder cannot be
            // queued twice.
            if (lvSendFile.Items.ContainsKey(key)) return true;
            return false;
        }
        private void btnSendFile_ButtonClick(object sender, EventArgs e)
        {
            发送文件ToolStripMenuItem_Click(sender, e);
        }
        /// <summary>
        /// Queues one file. It refuses duplicates and files that cannot be opened for reading, adds
        /// a list item with the file's size, and starts a SendFileThread tied to that item. It runs
        /// on the worker thread started for WhenDragFiles.
        /// </summary>
        private void SendFile(string fileName)
        {
            if (SendListContainsKey(fileName))
            {
                MessageBox.Show(string.Format("文件{0}已经存在于发送列表中！", fileName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            try
            {
                // Opening and closing at once only tests that the file can be read right now.
                FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read);
                fs.Close();
            }
            catch
            {
                MessageBox.Show(string.Format("文件{0}正在由另一进程使用中，无法打开！", fileName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            FileInfo fi = new FileInfo(fileName);
            ListViewItem newLvi = AddToListView(lvSendFile, fi.FullName, fi.Name, 0, fi.Length);
            FileNode fso = new FileNode(fi, fi.Directory);
            SendFileThread sft = new SendFileThread(this, faUserNode, newLvi, fso);
            // Tag is set before Start, so code reading the item's thread object finds it from the
            // first moment.
            newLvi.Tag = sft;
            sft.Start();
        }
        /// <summary>
        /// Queues a whole folder. The item starts with a length of -1 and a status text in column 2
        /// while FolderNode gathers the contents. Column 1 then gets the total size, and column 2
        /// the waiting text once the thread has started.
        /// </summary>
        private void SendFolder(string folderName)
        {
            if (SendListContainsKey(folderName))
            {
                MessageBox.Show(string.Format("文件夹{0}已经存在于发送列表中！", folderName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            DirectoryInfo di = new DirectoryInfo(folderName);
            ListViewItem newLvi = AddToListView(lvSendFile, di.FullName, di.Name, 1, -1);
            ChangeListViewItemText(newLvi, "获取信息中..", 2);
            FolderNode fso = new FolderNode(di, true);
            ChangeListViewItemText(newLvi, SharedFunction.getFileLengthLevel(fso.getLength(), 2), 1);
            SendFileThread sft = new SendFileThread(this, faUserNode, newLvi, fso);
            newLvi.Tag = sft;
            sft.Start();
            ChangeListViewItemText(newLvi, "等待接收", 2);
        }
        /// <summary>
        /// The chosen files are queued on a new thread, so existence checks, size scans and the
        /// marshalled list updates do not block the UI thread.
        /// </summary>
        private void 发送文件ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            OpenFileDialog ofd = new OpenFileDialog();
            ofd.Multiselect = true;
            if (ofd.ShowDialog() == DialogResult.Cancel) return;
            ShowSendFileGroupBox(true);
            Thread t = new Thread(new ParameterizedThreadStart(WhenDragFiles));
            t.Start(ofd.FileNames);
        }

        /// <summary>
        /// The chosen folder goes through the same worker-thread path as files.
        /// </summary>
        private void 发送文件夹ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog fbd = new FolderBrowserDialog();
            fbd.ShowNewFolderButton = false;
            if (fbd.ShowDialog() == DialogResult.Cancel) return;
            ShowSendFileGroupBox(true);
            Thread t = new Thread(new ParameterizedThreadStart(WhenDragFiles));
            t.Start(new string[] { fbd.SelectedPath });
        }
        /// <summary>
        /// Accepts only file-system drops; both the form and the input box use this handler.
        /// </summary>
        private void ChatForm_DragEnter(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
                e.Effect = DragDropEffects.All;
            else
                e.Effect = DragDropEffects.None;
        }

        /// <summary>
        /// Dropped paths are handed to a worker thread, the same route the menu items take.
        /// </summary>
        private void ChatForm_DragDrop(object sender, DragEventArgs e)
        {
            string[] strFileName = (string[])e.Data.GetData(DataFormats.FileDrop, false);
            Thread t = new Thread(new ParameterizedThreadStart(WhenDragFiles));
            t.Start(strFileName);
        }
        /// <summary>
        /// Shows the file panel and queues each path: existing files go to SendFile, and every
        /// other path is treated as a folder.
        /// </summary>
        private void WhenDragFiles(object obj)
        {
            ShowSendFileGroupBox(true);
            string[] fileNames = (string[])obj;
            for (int i = 0; i <= fileNames.Length - 1; i++)
            {
                if (File.Exists(fileNames[i]))
                {
                    SendFile(fileNames[i]);
                }
                else
                {
                    SendFolder(fileNames[i]);
                }
            }
        }
        /// <summary>
        /// Sets column n of a list item from any thread, where 0 is the name, 1 the size and 2 the
        /// status. Any exception, such as a closed window or a missing column, is caught and
        /// ignored.
        /// </summary>
        public void ChangeListViewItemText(ListViewItem newLvi, string Text, int n)
        {
            try
            {
                ChangeListViewItemTextDelegate changeListViewItemText = new ChangeListViewItemTextDelegate(_ChangeListViewItemText);
                this.Invoke(changeListViewItemText, new object[] { newLvi, Text, n });
            }
            catch (Exception ee) { }
        }
        private delegate void ChangeListViewItemTextDelegate(ListViewItem newLvi, string Text, int n);
        private void _ChangeListViewItemText(ListViewItem newLvi, string Text, int n)
        {
            try
            {
                newLvi.SubItems[n].Text = Text;
            }
            catch (Exception ee) { }
        }
        /// <summary>
        /// Adds an item through the main form's Invoke and returns it, or returns null if that call
        /// throws.
        /// </summary>
        public ListViewItem AddToListView(ListView newLv, string Key, string Text, int imageIndex, long Length)
        {
            ListViewItem lvi;
            try
            {
                AddToListViewDelegate addToListView = new AddToListViewDelegate(_AddToListView);
                lvi = (ListViewItem)faForm.Invoke(addToListView, new object[] { newLv, Key, Text, imageIndex, Length });
            }
            catch (Exception ee) { lvi = null; }
            return lvi;
        }
        private delegate ListViewItem AddToListViewDelegate(ListView newLv, string Key, string Text, int imageIndex, long Length);
        /// <summary>
        /// Builds an item keyed by its full path, with gray size and status columns. Files get one
        /// icon per upper-cased extension, extracted on first use and kept in ilFileSend, with
        /// image 0 as the fallback; folders use image 1. Example: a.txt and then B.TXT both map to
        /// the key ".TXT", so the second reuses the first icon.
        /// </summary>
        private ListViewItem _AddToListView(ListView newLv, string Key, string Text, int imageIndex, long Length)
        {
            ListViewItem sysItem = newLv.Items.Add(Key, Text, 0);
            sysItem.SubItems.Add(SharedFunction.getFileLengthLevel(Length, 2), Color.DarkGray, Color.Transparent, sysItem.Font);
            sysItem.SubItems.Add("等待接收", Color.DarkGray, Color.Transparent, sysItem.Font);
            if (imageIndex == 0)
            {
                string strExt = Path.GetExtension(Text).ToUpper();
                // The lock covers the check-then-add on the shared image list.
                lock (ilFileSend)
                {
                    if (!ilFileSend.Images.ContainsKey(strExt))
                    {
                        Bitmap icon = SharedFunction.getLargeIconFromFIle(Text, 0);
                        if (icon != null)
                        {
                            ilFileSend.Images.Add(strExt, icon);
                            sysItem.ImageKey = strExt;
                        }
                        else
                        {
                            sysItem.ImageIndex = 0;
                        }
                    }
                    else
                    {
                        sysItem.ImageKey = strExt;
                    }
                }
            }
            else
            {
                sysItem.ImageIndex = 1;
            }
            return sysItem;
        }

        /// <summary>
        /// Handles a peer's file offer: adds it to the receive list keyed by its full name, ties a
        /// RevFileThread on the connection to the item and shows the file panel.
        /// </summary>
        public void PushFileNode(FileNode tmpFileNode, NetworkStream ns)
        {
            ListViewItem newLvi = AddToListView(lvRevFile, tmpFileNode.FullName, tmpFileNode.Name, 0, tmpFileNode.Length);
            RevFileThread revFileThread = new RevFileThread(this, faUserNode, newLvi, ns, tmpFileNode);
            newLvi.Tag = revFileThread;
            ShowSendFileGroupBox(true);
        }
        /// <summary>
        /// Same as PushFileNode for a folder offer, with image 1 and the folder's total length.
        /// </summary>
        public void PushFolderNode(FolderNode tmpFolderNode, NetworkStream ns)
        {
            ListViewItem newLvi = AddToListView(lvRevFile, tmpFolderNode.FullName, tmpFolderNode.Name, 1, tmpFolderNode.getLength());
            RevFileThread revFileThread = new RevFileThread(this, faUserNode, newLvi, ns, tmpFolderNode);
            newLvi.Tag = revFileThread;
            ShowSendFileGroupBox(true);
        }
        /// <summary>
        /// Reads the item key that follows a control string from the stream, then handles the pair
        /// on the UI thread.
        /// </summary>
        public void PushControlString(string controlString, NetworkStream ns)
        {
            string Key = SharedFunction.TcpRevString(ns);
            HandleFileSendControlString(controlString, Key);
        }
        private delegate void HandleFileSendControlStringDelegate(string ControlString, string Key);
        public void HandleFileSendControlString(string ControlString, string Key)
        {
            HandleFileSendControlStringDelegate handleFileSendControlString = new HandleFileSendControlStringDelegate(_HandleFileSendControlString);
            this.Invoke(handleFileSendControlString, new object[] { ControlString, Key });
        }
        /// <summary>
        /// Maps a peer's transfer signal to a state on the matching list item. RevCancel,
        /// RevAccept, RevError and RevSuccess act on outgoing items, while SendCancel and
        /// SendCheckFinish act on incoming ones. Unknown signals, empty keys and keys missing from
        /// the list are ignored.
        /// </summary>
        private void _HandleFileSendControlString(string ControlString, string Key)
        {
            if (string.IsNullOrEmpty(Key)) return;
            switch (ControlString)
            {
                case "RevCancel":
                    if (lvSendFile.Items.ContainsKey(Key))
                    {
                        ListViewItem lvi = lvSendFile.Items[Key];
                        SendFileThread sft = (SendFileThread)lvi.Tag;
                        sft.MyState = SendFileThread.ThreadStateEnum.RemoteCancel;
                    }
                    break;
                case "RevAccept":
                    if (lvSendFile.Items.ContainsKey(Key))
                    {
                        ListViewItem lvi = lvSendFile.Items[Key];
                        SendFileThread sft = (SendFileThread)lvi.Tag;
                        sft.MyState = SendFileThread.ThreadStateEnum.Sending;
                    }
                    break;
                case "RevError":
                    if (lvSendFile.Items.ContainsKey(Key))
                    {
                        ListViewItem lvi = lvSendFile.Items[Key];
                        SendFileThread sft = (SendFileThread)lvi.Tag;
                        sft.MyState = SendFileThread.ThreadStateEnum.Error;
                    }
                    break;
                case "SendCancel":
                    if (lvRevFile.Items.ContainsKey(Key))
                    {
                        ListViewItem lvi = lvRevFile.Items[Key];
                        RevFileThread rft = (RevFileThread)lvi.Tag;
                        rft.MyState = RevFileThread.ThreadStateEnum.RemoteCancel;
                    }
                    break;
                case "RevSuccess":
                    if (lvSendFile.Items.ContainsKey(Key))
                    {
                        ListViewItem lvi = lvSendFile.Items[Key];
                        SendFileThread sft = (SendFileThread)lvi.Tag;
                        sft.MyState = SendFileThread.ThreadStateEnum.Success;
                    }
                    break;
                case "SendCheckFinish":
                    if (lvRevFile.Items.ContainsKey(Key))
                    {
                        ListViewItem lvi = lvRevFile.Items[Key];
                        RevFileThread rft = (RevFileThread)lvi.Tag;
                        rft.MyState = RevFileThread.ThreadStateEnum.Reving;
                    }
                    break;
            }
        }
        #endregion

        /// <summary>
        /// Checks the chosen receive folder: it must be absolute, and a missing folder is created
        /// only after the user agrees. SaveFolderPath and LastSaveFolder are updated only on
        /// success; after a refusal or a failure the previous path stays.
        /// </summary>
        private void cbSaveFolder_SelectedIndexChanged(object sender, EventArgs e)
        {
            string tmpSaveFolderPath = cbSaveFolder.Text.Trim();
            if (!Path.IsPathRooted(tmpSaveFolderPath))
            {
                MessageBox.Show("请输入绝对路径！", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            if (!Directory.Exists(tmpSaveFolderPath))
            {
                if (MessageBox.Show(string.Format("目录{0}不存在，是否创建？", tmpSaveFolderPath), Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) == DialogResult.Cancel)
                    return;
                try
                {
                    SharedFunction.CreateMultiFolder(tmpSaveFolderPath);
                }
                catch (Exception ee)
                {
                    MessageBox.Show(string.Format("创建目录{0}失败，原因：{1}", tmpSaveFolderPath, ee.Message), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }
            SaveFolderPath = tmpSaveFolderPath;
            faForm.MainSetting.LastSaveFolder = SaveFolderPath;
        }
    }
}
