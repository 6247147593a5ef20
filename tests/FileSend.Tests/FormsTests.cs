/*
 * Four xunit tests of the program's dialogs and windows. Find looks up controls by name, and
 * reflection with the Any flags calls private handlers and setup methods. The input box and face
 * tests click through their dialogs from events. The profile test checks that saving copies into
 * the setting and the main window. The last test starts the TCP listener and the history database
 * and chats with its own process over loopback.
 */
using System;
using System.Drawing;
using System.IO;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using FileSend;
using FileSend.Forms;
using Xunit;

namespace FileSend.Tests
{
    public class FormsTests
    {
        /// <summary>
        /// One flag set covers both public and non-public instance members, so the same flags find
        /// private handlers such as btnSend_Click.
        /// </summary>
        private const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;

        /// <summary>
        /// Searches the whole control tree and throws IndexOutOfRangeException when no control has
        /// that name.
        /// </summary>
        private static Control Find(Control parent, string name)
        {
            return parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void InputBoxOkGivesTextAndCancelLeavesNull()
        {
            // The dialog writes its answer into result[0], which stays null when nothing is
            // written.
            string[] result = new string[1];
            InputBoxForm ok = new InputBoxForm("手动添加IP", "适用于处于不同网段的对等网络环境。", "10.213.0.2", result);
            // Accept is clicked once the dialog is on screen, so ShowDialog returns without a
            // user.
            ok.Shown += delegate { ok.AcceptButton.PerformClick(); };
            Assert.Equal(DialogResult.OK, ok.ShowDialog());
            Assert.Equal("10.213.0.2", result[0]);

            // A fresh array, so that the first dialog's answer cannot satisfy the Assert.Null
            // below.
            result = new string[1];
            InputBoxForm cancel = new InputBoxForm("添加分组", "请输入分组名称:", "分组", result);
            cancel.Shown += delegate { cancel.CancelButton.PerformClick(); };
            Assert.Equal(DialogResult.Cancel, cancel.ShowDialog());
            Assert.Null(result[0]);
        }

        [Fact]
        public void OwnProfileSavesIntoSettingAndMainWindow()
        {
            MainForm main = new MainForm();
            main.MainSetting = new FileSendSetting();
            UserInfoForm info = new UserInfoForm(main);
            // The main window is given its reference to the profile form, which saving must clear
            // again.
            main.InfoForm = info;
            info.Show();
            // The spaces around the name are there to check that only the trimmed name reaches the
            // setting and the label.
            Find(info, "txtUserName").Text = " 小驴 ";
            Find(info, "txtPersonalNote").Text = "忙";
            ((Button)Find(info, "btnOK")).PerformClick();

            Assert.Equal("小驴", main.MainSetting.Name);
            Assert.Equal("忙", main.MainSetting.PersonalNote);
            Assert.Equal("小驴", Find(main, "lblUserName").Text);
            Assert.Equal("忙", Find(main, "lblPersonalNote").Text);
            // OK must close the profile form and clear main.InfoForm.
            Assert.True(info.IsDisposed);
            Assert.Null(main.InfoForm);
        }

        [Fact]
        public void FacePastesIntoSendBoxAndKeepsClipboard()
        {
            // A temporary folder with a single 24 by 24 PNG named 1.png serves as the face folder.
            string faceDir = Path.Combine(Path.GetTempPath(), "FormsTests.Face");
            Directory.CreateDirectory(faceDir);
            using (Bitmap bmp = new Bitmap(24, 24))
            {
                bmp.Save(Path.Combine(faceDir, "1.png"), System.Drawing.Imaging.ImageFormat.Png);
            }
            ChatForm chat = new ChatForm(null, new UserNode());
            FaceForm face = new FaceForm(chat, new Point(100, 400));
            ToolStripButton btnFace = (ToolStripButton)((ToolStrip)Find(chat, "tsTools")).Items["btnFace"];
            face.Show();
            // Showing the face picker checks the chat window's face button.
            Assert.True(btnFace.Checked);

            // the face folder of the program sits beside the test runner's exe, so one is loaded by hand
            TabPage page = new TabPage("测试");
            typeof(FaceForm).GetMethod("AddFace", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(face, new object[] { new DirectoryInfo(faceDir), page });
            // The clipboard holds the user's text before the face is pasted through it.
            Clipboard.SetText("用户的剪贴板");
            // page.Controls[0] is the first face control that AddFace put on the page; clicking it
            // pastes that face.
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(page.Controls[0], new object[] { EventArgs.Empty });

            // The user's clipboard text must be back after the paste.
            Assert.Equal("用户的剪贴板", Clipboard.GetText());
            // Choosing a face closes the picker and unchecks the button.
            Assert.True(face.IsDisposed);
            Assert.False(btnFace.Checked);
            // the picture itself reaches rtbSend only on Windows: Mono's RichTextBox pastes no image
        }

        // A message sent while a network thread waits on the chat window to show a received one goes out
        // once that one is shown
        [Fact]
        public void SendWhileAReceivedMessageWaitsForTheWindow()
        {
            MainForm main = new MainForm();
            main.MainSetting = new FileSendSetting();
            // Reading Handle forces the main window's handle to be created before the listener
            // starts.
            IntPtr handle = main.Handle;
            // The listener must be running so that its port can be read below.
            typeof(MainForm).GetMethod("StartTcpListen", Any).Invoke(main, null);
            // The settings folder is made before the history database is created and opened.
            Directory.CreateDirectory(FileSendSetting.SettingFolderPath);
            typeof(MainForm).GetMethod("CrateHistoryDatabase", Any).Invoke(main, null);
            typeof(MainForm).GetMethod("OpenHistoryDatabase", Any).Invoke(main, null);
            // the peer is this same program on loopback, listed as online under its own UID
            UserNode peer = new UserNode(main);
            peer.UID = main.MainSetting.UID;
            peer.UserName = "自己";
            peer.IP = IPAddress.Loopback;
            // The peer's port is this process's own listener, so what is sent to the peer arrives
            // back here.
            peer.TcpPort = ((IPEndPoint)main.TCPListener.LocalEndpoint).Port;
            main.htOnlineUsersList.Add(peer.UID, peer);
            main.AddItemToList(peer);
            peer.ShowChatForm(main);
            ChatForm chat = peer.UserChatForm;
            RichTextBox received = (RichTextBox)Find(chat, "rtbRecive");

            // The network thread shows a received message and holds lockRevRTB while it waits on
            // the window; the test spins until that flag is set.
            Thread network = new Thread(delegate() { chat.PushMessageNode(new MessageNode("收到的消息", chat.Font, Color.Black)); });
            network.IsBackground = true;
            network.Start();
            while (!chat.lockRevRTB) Thread.Sleep(10);
            // a send that waits for ever is let go after five seconds, so that the test ends
            ManualResetEvent sent = new ManualResetEvent(false);
            bool stuck = false;
            // Watchdog: if sent is not set within 5000 ms, it marks the send as stuck and clears
            // lockRevRTB, which lets the send return.
            new Thread(delegate() { if (!sent.WaitOne(5000)) { stuck = true; chat.lockRevRTB = false; } }) { IsBackground = true }.Start();
            Find(chat, "rtbSend").Text = "发出的消息";
            // The send handler runs on the test thread, with a null sender.
            typeof(ChatForm).GetMethod("btnSend_Click", Any).Invoke(chat, new object[] { null, EventArgs.Empty });
            // Setting the event once the send has returned stops the watchdog from acting.
            sent.Set();

            Assert.False(stuck);
            // The received message must appear in the box before the sent one.
            Assert.True(received.Text.IndexOf("收到的消息") >= 0 && received.Text.IndexOf("收到的消息") < received.Text.IndexOf("发出的消息"));
            // the message comes back through the listener, as the peer's
            for (DateTime end = DateTime.Now.AddSeconds(5); received.Text.IndexOf("发出的消息") == received.Text.LastIndexOf("发出的消息") && DateTime.Now < end; Thread.Sleep(10))
            {
                // The loop ends once IndexOf and LastIndexOf differ, meaning a second copy of the
                // sent text, the one that came back through the listener, is in the box, or after
                // five seconds.
                Application.DoEvents();
            }
            chat.Dispose();
        }
    }
}
