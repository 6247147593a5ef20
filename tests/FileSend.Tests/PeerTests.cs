using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using FileSend;
using FileSend.Forms;
using Xunit;

namespace FileSend.Tests
{
    /// <summary>
    /// The jobs between peers, with the peer played on loopback: either by the test over the program's own
    /// packets, or by the program itself listed as its own contact (a MainForm that is not loaded binds
    /// no UDP port, so these run beside any other MainForm of the test run).
    /// </summary>
    public class PeerTests
    {
        private const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;

        private static object Call(object target, string method, params object[] args)
        {
            return target.GetType().GetMethod(method, Any).Invoke(target, args);
        }

        private static T Field<T>(object target, string name)
        {
            return (T)target.GetType().GetField(name, Any).GetValue(target);
        }

        private static bool PumpUntil(Func<bool> done, int ms)
        {
            for (DateTime end = DateTime.Now.AddMilliseconds(ms); !done(); Thread.Sleep(10))
            {
                if (DateTime.Now > end) return false;
                Application.DoEvents();
            }
            return true;
        }

        private static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), "fs-peer-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        private static MainForm NewMain()
        {
            MainForm main = new MainForm();
            main.MainSetting = new FileSendSetting();
            IntPtr handle = main.Handle;
            Call(main, "StartTcpListen");
            Call(main, "InitUDPSender");
            return main;
        }

        private static int TcpPort(MainForm main)
        {
            return ((IPEndPoint)main.TCPListener.LocalEndpoint).Port;
        }

        /// <summary>The program as its own online contact, as the list would hold it.</summary>
        private static UserNode SelfPeer(MainForm main)
        {
            return ListedPeer(main, main.MainSetting.UID, "自己", IPAddress.Loopback, TcpPort(main));
        }

        private static UserNode ListedPeer(MainForm main, string uid, string name, IPAddress ip, int tcpPort)
        {
            UserNode peer = new UserNode(main);
            peer.UID = uid;
            peer.UserName = name;
            peer.IP = ip;
            peer.TcpPort = tcpPort;
            main.htOnlineUsersList.Add(peer.UID, peer);
            main.AddItemToList(peer);
            return peer;
        }

        private static void Udp(MainForm main, string uid, SelfIPInfo.UDPType type, int tcpPort)
        {
            SelfIPInfo info = new SelfIPInfo();
            info.UID = uid;
            info.Type = type;
            info.TcpPort = tcpPort;
            Call(main, "HandleNewUdpConnectThread", new object[] { new object[] { info.ToByte(), new IPEndPoint(IPAddress.Loopback, 13144) } });
        }

        /// <summary>What the peer's TCP port receives, one object a connection (read off the UI thread).</summary>
        private static System.Collections.Generic.Queue<object> Listen(TcpListener listener)
        {
            System.Collections.Generic.Queue<object> got = new System.Collections.Generic.Queue<object>();
            new Thread(delegate()
            {
                while (true)
                {
                    TcpClient client = listener.AcceptTcpClient();
                    object o = SharedFunction.TcpRevObject(client.GetStream());
                    lock (got) got.Enqueue(o);
                }
            }) { IsBackground = true }.Start();
            return got;
        }

        private static object Next(System.Collections.Generic.Queue<object> got)
        {
            Assert.True(PumpUntil(() => { lock (got) return got.Count > 0; }, 5000));
            lock (got) return got.Dequeue();
        }

        // It starts with its own settings and deletes the file named after -DEL
        [Fact]
        public void StartsWithOwnSettingsAndDeletesTheDelFile()
        {
            string home = NewFolder();
            string doomed = Path.Combine(home, "FileSendUpdate.exe");
            File.WriteAllText(doomed, "old");
            string exe = typeof(MainForm).Assembly.Location;
            // a network namespace of its own, so its UDP port is free whatever else this run has open
            ProcessStartInfo psi = new ProcessStartInfo("unshare",
                string.Format("-n sh -c 'ip link set lo up && exec mono \"$0\" -DEL \"$1\"' \"{0}\" \"{1}\"", exe, doomed));
            psi.UseShellExecute = false;
            psi.EnvironmentVariables["HOME"] = home;
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            psi.EnvironmentVariables.Remove("XDG_CONFIG_HOME");
            Process p = Process.Start(psi);
            try
            {
                string setting = Path.Combine(home, ".config", "FileSend", "Setting.xml");
                Assert.True(PumpUntil(() => !File.Exists(doomed) && File.Exists(setting), 30000));
                Assert.False(p.HasExited);
            }
            finally
            {
                p.Kill();
            }
        }

        // A peer answering on UDP gets this side's profile, sends its own, is listed with name and
        // avatar, stays listed while it announces itself, and goes when it says offline
        [Fact]
        public void PeerIsListedWithNameAndAvatarAndLeavesOnOffline()
        {
            MainForm main = NewMain();
            TcpListener peer = new TcpListener(IPAddress.Loopback, 0);
            peer.Start();
            int peerPort = ((IPEndPoint)peer.LocalEndpoint).Port;
            IPEndPoint mainEP = new IPEndPoint(IPAddress.Loopback, TcpPort(main));
            System.Collections.Generic.Queue<object> got = Listen(peer);

            Udp(main, "PEER000000000001", SelfIPInfo.UDPType.Respond, peerPort);
            UserInfoNode mine = (UserInfoNode)Next(got);
            UserInfoNode info = new UserInfoNode();
            info.UID = "PEER000000000001";
            info.UserName = "小王";
            info.PersonalNote = "在线";
            info.SoftVersion = "1.0";
            SharedFunction.TcpThreadSendObj(info, mainEP);
            Assert.True(PumpUntil(() => main.htOnlineUsersList.ContainsKey(info.UID), 5000));
            Assert.Equal("HeadIcon|" + mainEP.Port, Next(got));
            SharedFunction.TcpThreadSendObj(SharedFunction.ToBase64String(new Bitmap(150, 150)), mainEP);
            ListView users = Field<ListView>(main, "lvUsers");
            ListViewItem item = users.Items[info.UID];
            Assert.True(PumpUntil(() => item.ImageKey == info.UID, 5000));

            Assert.Equal(main.MainSetting.UID, mine.UID);
            Assert.Equal(new[] { "小王", "在线", "陌生人" }, new[] { item.Text, item.SubItems[1].Text, item.Group.Name });
            // a later profile from the listed stranger is taken even while its answer is awaited
            Udp(main, info.UID, SelfIPInfo.UDPType.Respond, peerPort);
            Next(got);
            info.UserName = "小王2";
            SharedFunction.TcpThreadSendObj(info, mainEP);
            Assert.True(PumpUntil(() => item.Text == "小王2", 5000));
            // and a new note from the listed peer shows at once
            info.PersonalNote = "忙";
            SharedFunction.TcpThreadSendObj(info, mainEP);
            Assert.True(PumpUntil(() => item.SubItems[1].Text == "忙", 5000));
            UserNode un = (UserNode)main.htOnlineUsersList[info.UID];
            un.LastHeartBeatTime = DateTime.Now.AddMinutes(-1);
            Udp(main, info.UID, SelfIPInfo.UDPType.Online, peerPort);
            Assert.True((DateTime.Now - un.LastHeartBeatTime).TotalSeconds < 5);
            Udp(main, info.UID, SelfIPInfo.UDPType.Offline, peerPort);
            Assert.False(main.htOnlineUsersList.ContainsKey(info.UID));
            Assert.False(users.Items.ContainsKey(info.UID));
        }

        // The heartbeat thread sends to each listed peer by its address (no broadcast needed), so a peer
        // that answers what is addressed to it stays listed, while a silent one drops out after 20 s
        [Fact]
        public void PeerAnsweringTheAddressedHeartBeatStaysListed()
        {
            MainForm main = NewMain();
            UserNode answering = ListedPeer(main, "PEER00000000000A", "甲", IPAddress.Parse("127.0.0.2"), 1);
            UserNode silent = ListedPeer(main, "PEER00000000000B", "乙", IPAddress.Parse("127.0.0.3"), 1);
            answering.LastHeartBeatTime = silent.LastHeartBeatTime = DateTime.Now.AddSeconds(-2);
            // what reaches the peer's address, read off the wire (the UDP port may be held by another MainForm)
            Socket wire = new Socket(AddressFamily.InterNetwork, SocketType.Raw, ProtocolType.Udp);
            wire.Bind(new IPEndPoint(IPAddress.Any, 0));
            new Thread(delegate()
            {
                byte[] packet = new byte[65536];
                object info;
                try
                {
                    for (int n; (n = wire.Receive(packet)) > 0; )
                    {
                        int data = (packet[0] & 15) * 4 + 8;
                        if (new IPAddress(new byte[] { packet[16], packet[17], packet[18], packet[19] }).Equals(answering.IP)
                            && SharedFunction.XmlTryParse(packet.Skip(data).Take(n - data).ToArray(), typeof(SelfIPInfo), true, out info)
                            && ((SelfIPInfo)info).Type == SelfIPInfo.UDPType.HeartBeat)
                            Udp(main, answering.UID, SelfIPInfo.UDPType.HeartBeat, 1);
                    }
                }
                catch (SocketException) { }
            }) { IsBackground = true }.Start();
            // a listener of its own, which the heartbeat thread restarts after it dropped a peer
            main.UDPListener = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0));
            Thread heart = new Thread(delegate() { Call(main, "HeartBeatThread"); }) { IsBackground = true };
            heart.Start();

            PumpUntil(() => false, 21000);
            heart.Abort();
            wire.Close();
            Assert.True(main.htOnlineUsersList.ContainsKey(answering.UID));
            Assert.False(main.htOnlineUsersList.ContainsKey(silent.UID));
        }

        // An object sent to a peer's address goes on a connection of its own, closed once the peer took it
        [Fact]
        public void ObjectSentToAnAddressClosesItsConnection()
        {
            TcpListener peer = new TcpListener(IPAddress.Loopback, 0);
            peer.Start();
            new Thread(delegate() { SharedFunction.TcpSendString((IPEndPoint)peer.LocalEndpoint, "Shake"); }) { IsBackground = true }.Start();
            NetworkStream ns = peer.AcceptTcpClient().GetStream();

            Assert.Equal("Shake", SharedFunction.TcpRevObject(ns));
            ns.ReadTimeout = 5000;
            Assert.Equal(-1, ns.ReadByte());
        }

        // A message goes over TCP into the contact's chat window, and the typing status arrives
        [Fact]
        public void MessageAndTypingStatusReachTheChatWindow()
        {
            MainForm main = NewMain();
            Directory.CreateDirectory(FileSendSetting.SettingFolderPath);
            Call(main, "CrateHistoryDatabase");
            Call(main, "OpenHistoryDatabase");
            UserNode self = SelfPeer(main);
            self.ShowChatForm(main);
            ChatForm chat = self.UserChatForm;
            DateTime before = chat.LastRevWriteStatusTime;

            // through the send box, whose Rtf carries the text to the message
            Field<RichTextBox>(chat, "rtbSend").Text = "你好 {\\}";
            Call(chat, "btnSend_Click", null, EventArgs.Empty);
            SharedFunction.TcpSendString(self.MyIPEndPoint, "Writing");
            RichTextBox received = Field<RichTextBox>(chat, "rtbRecive");

            Assert.True(PumpUntil(() => received.Text.Contains("你好 {\\}") && chat.LastRevWriteStatusTime > before, 5000));
            chat.Dispose();
        }

        // System lines show in the chat window, and the user's clipboard (several lines of RTF) stays as it was
        [Fact]
        public void SystemLineShowsWithMultiLineRtfOnTheClipboard()
        {
            MainForm main = NewMain();
            UserNode self = SelfPeer(main);
            self.ShowChatForm(main);
            ChatForm chat = self.UserChatForm;
            RichTextBox send = Field<RichTextBox>(chat, "rtbSend");
            send.Text = "one\ntwo";
            send.SelectAll();
            send.Copy();

            string before = Clipboard.GetText();
            chat.InsertSystemMessage("对方拒绝接收文件", ChatForm.InfoIcon.Warning);
            chat.InsertSystemMessage("您向对方发送了一个窗口振动", ChatForm.InfoIcon.Information);
            string text = Field<RichTextBox>(chat, "rtbRecive").Text;
            Assert.Contains("对方拒绝接收文件", text);
            Assert.Contains("您向对方发送了一个窗口振动", text);
            Assert.Equal(before, Clipboard.GetText());
            chat.Dispose();
        }

        // A folder is sent, accepted into the save folder and resumed from what is already there
        [Fact]
        public void FolderIsAcceptedIntoSaveFolderAndResumed()
        {
            string dir = NewFolder();
            string src = Path.Combine(dir, "src");
            string save = Path.Combine(dir, "save");
            Directory.CreateDirectory(Path.Combine(src, "sub"));
            Directory.CreateDirectory(Path.Combine(save, "src", "sub"));
            byte[] data = new byte[300000];
            new Random(4).NextBytes(data);
            File.WriteAllBytes(Path.Combine(src, "sub", "big.bin"), data);
            File.WriteAllText(Path.Combine(src, "a.txt"), "a");
            byte[] half = new byte[100000];
            Array.Copy(data, half, half.Length);
            File.WriteAllBytes(Path.Combine(save, "src", "sub", "big.bin"), half);
            MainForm main = NewMain();
            UserNode self = SelfPeer(main);
            self.ShowChatForm(main);
            ChatForm chat = self.UserChatForm;
            chat.SaveFolderPath = save;
            ListView revList = Field<ListView>(chat, "lvRevFile");
            ListView sendList = Field<ListView>(chat, "lvSendFile");

            Call(chat, "SendFolder", src);
            Assert.True(PumpUntil(() => revList.Items.Count == 1, 5000));
            Threads.RevFileThread rev = (Threads.RevFileThread)revList.Items[0].Tag;
            Call(chat, "btnRevAll_Click", null, EventArgs.Empty);

            Assert.True(PumpUntil(() => revList.Items.Count + sendList.Items.Count == 0, 20000));
            Assert.Equal(data, File.ReadAllBytes(Path.Combine(save, "src", "sub", "big.bin")));
            Assert.Equal("a", File.ReadAllText(Path.Combine(save, "src", "a.txt")));
            Assert.Equal(half.Length, rev.BreakPointLength);
            chat.Dispose();
        }

        // A sender whose connection drops mid-file: the receiver ends the row, says why, and stops updating it
        [Fact]
        public void FileWhoseSenderDropsMidWayEndsTheRow()
        {
            string dir = NewFolder();
            string big = Path.Combine(dir, "big.bin");
            using (FileStream fs = File.Create(big)) fs.SetLength(500L << 20);
            Directory.CreateDirectory(Path.Combine(dir, "save"));
            MainForm main = NewMain();
            UserNode self = SelfPeer(main);
            self.ShowChatForm(main);
            ChatForm chat = self.UserChatForm;
            chat.SaveFolderPath = Path.Combine(dir, "save");
            ListView revList = Field<ListView>(chat, "lvRevFile");
            ListView sendList = Field<ListView>(chat, "lvSendFile");

            Call(chat, "SendFile", big);
            Assert.True(PumpUntil(() => revList.Items.Count == 1, 5000));
            ListViewItem row = revList.Items[0];
            Threads.RevFileThread rev = (Threads.RevFileThread)row.Tag;
            Threads.SendFileThread send = (Threads.SendFileThread)sendList.Items[0].Tag;
            Call(chat, "btnRevAll_Click", null, EventArgs.Empty);
            Assert.True(PumpUntil(() => rev.CurrentLength > 0, 10000));
            Field<TcpClient>(send, "sendTcpClient").Close();

            Assert.True(PumpUntil(() => revList.Items.Count == 0, 10000));
            row.SubItems[1].Text = "";
            PumpUntil(() => false, 2500);
            Assert.Equal("", row.SubItems[1].Text);
            Assert.Contains("接收文件“big.bin”(500.00 MB)时出错", Field<RichTextBox>(chat, "rtbRecive").Text);
            chat.Dispose();
        }

        // A file that cannot be created in the save folder (a folder holds its name): the receiver says so,
        // and the sender is told and ends its row instead of waiting
        [Fact]
        public void FileThatCannotBeSavedEndsBothRows()
        {
            string dir = NewFolder();
            File.WriteAllText(Path.Combine(dir, "a.txt"), "a");
            Directory.CreateDirectory(Path.Combine(dir, "save", "a.txt"));
            MainForm main = NewMain();
            UserNode self = SelfPeer(main);
            self.ShowChatForm(main);
            ChatForm chat = self.UserChatForm;
            chat.SaveFolderPath = Path.Combine(dir, "save");
            ListView revList = Field<ListView>(chat, "lvRevFile");
            ListView sendList = Field<ListView>(chat, "lvSendFile");

            Call(chat, "SendFile", Path.Combine(dir, "a.txt"));
            Assert.True(PumpUntil(() => revList.Items.Count == 1, 5000));
            Call(chat, "btnRevAll_Click", null, EventArgs.Empty);

            Assert.True(PumpUntil(() => revList.Items.Count + sendList.Items.Count == 0, 10000));
            string text = Field<RichTextBox>(chat, "rtbRecive").Text;
            Assert.Contains("接收文件“a.txt”", text);
            Assert.Contains("发送文件“a.txt”(1 B)时出错", text);
            chat.Dispose();
        }

        // A peer that closes before all it announced has come ends the read of an object or a file
        [Fact]
        public void ReadsEndWhenThePeerClosesEarly()
        {
            foreach (bool file in new[] { false, true })
            {
                TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
                listener.Start();
                TcpClient peer = new TcpClient();
                peer.Connect((IPEndPoint)listener.LocalEndpoint);
                NetworkStream ns = listener.AcceptTcpClient().GetStream();
                peer.GetStream().Write(BitConverter.GetBytes(5000L), 0, 8);
                peer.GetStream().Write(new byte[1000], 0, 1000);
                peer.Close();
                string saved = Path.Combine(NewFolder(), "f.bin");
                object got = "nothing yet";
                Thread read = new Thread(delegate() { got = file ? (object)SharedFunction.CommonRevFile(saved, ns) : SharedFunction.TcpRevObject(ns); }) { IsBackground = true };
                read.Start();

                Assert.True(read.Join(5000));
                Assert.Equal(file ? (object)false : null, got);
                Assert.False(File.Exists(saved));
            }
        }

        // Blacklist, move back to a group (becoming a friend), and the remark-name display mode
        [Fact]
        public void ContactIsBlacklistedMovedAndShownByRemarkName()
        {
            MainForm main = NewMain();
            main.MainSetting.IsShowBlacklistGroup = true;
            UserNode self = SelfPeer(main);
            self.RemarkName = "老王";
            ListViewItem item = self.ItemInListView;
            IntPtr listHandle = Field<ListView>(main, "lvUsers").Handle;
            item.Selected = true;

            Call(main, "移至黑名单ToolStripMenuItem_Click", null, EventArgs.Empty);
            Assert.Equal(new object[] { "黑名单", "黑名单", false }, new object[] { self.GroupName, item.Group.Name, self.IsUserOnline() });
            item.Selected = true;
            Call(main, "移动联系人至ToolStripMenuItem_DropDownItemClicked", null, new ToolStripItemClickedEventArgs(new ToolStripMenuItem("我的好友")));
            Assert.Equal(new object[] { "我的好友", "我的好友", true }, new object[] { self.GroupName, item.Group.Name, main.htFriendList.ContainsKey(self.UID) });

            ToolStripItem byNick = Field<ToolStripItem>(main, "显示昵称ToolStripMenuItem");
            ToolStripItem byRemark = Field<ToolStripItem>(main, "显示备注姓名ToolStripMenuItem");
            Call(main, "名称显示ToolStripMenuItem_DropDownItemClicked", null, new ToolStripItemClickedEventArgs(byNick));
            Assert.Equal("自己", item.Text);
            Call(main, "名称显示ToolStripMenuItem_DropDownItemClicked", null, new ToolStripItemClickedEventArgs(byRemark));
            Assert.Equal("老王", item.Text);
        }

        // The about box opens, and the friends saved on exit come back with group and remark
        [Fact]
        public void AboutOpensAndSavedFriendsComeBack()
        {
            string file = FileSendSetting.FriendListFileName;
            byte[] kept = File.Exists(file) ? File.ReadAllBytes(file) : null;
            try
            {
                MainForm main = NewMain();
                UserNode self = SelfPeer(main);
                self.GroupName = "我的好友";
                self.RemarkName = "老王";
                main.htFriendList.Add(self.UID, self);
                Call(main, "关于ToolStripMenuItem_Click", null, EventArgs.Empty);
                Assert.True(Field<Form>(main, "frmAbout").Visible);
                Assert.True((bool)Call(main, "SaveFriendInfo"));

                MainForm next = NewMain();
                Call(next, "ReadFriendInfo");
                UserNode back = (UserNode)next.htFriendList[self.UID];
                Assert.Equal(new object[] { "自己", "老王", "我的好友", false }, new object[] { back.UserName, back.RemarkName, back.ItemInListView.Group.Name, back.IsUserOnline() });
            }
            finally
            {
                if (kept != null) File.WriteAllBytes(file, kept); else File.Delete(file);
            }
        }
    }
}
