/*
 * Runs the built FileSendUpdate.exe as a separate mono process. Online updates use an HTTP server,
 * either python's or one written inline. Peer updates use a TCP peer written inline that speaks
 * the update protocol. Some helpers in SharedFunction and MainForm are called directly through
 * reflection. Message boxes are detected in mono's --trace output on standard output and dismissed
 * by xdotool pressing Return, so an X display is needed. Each run works in its own GUID-named temp
 * folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Xunit;

namespace FileSendUpdate.Tests
{
    // Runs the built FileSendUpdate.exe with mono on $DISPLAY, as FileSend starts it.
    public class UpdaterTests
    {
        /// <summary>
        /// The updater is expected next to this assembly in the build output.
        /// </summary>
        static readonly string Exe = Path.Combine(Path.GetDirectoryName(typeof(UpdaterTests).Assembly.Location), "FileSendUpdate.exe");

        static Process Start(string file, string args)
        {
            // Standard output is redirected and read as UTF-8 so the traced message box text, in
            // Chinese, can be matched.
            var psi = new ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, StandardOutputEncoding = Encoding.UTF8 };
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(psi);
        }

        static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), "fsu-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        // The file list's types 0/1/2 and a .gz; the running app ends, the XML goes, the app is restarted with -DEL.
        [Fact]
        public void OnlineUpdateFromFileListUrl()
        {
            string dir = NewFolder(), srv = Path.Combine(dir, "srv"), app = Path.Combine(dir, "app"), script = Path.Combine(dir, "start.sh");
            Directory.CreateDirectory(Path.Combine(srv, "sub"));
            Directory.CreateDirectory(Path.Combine(app, "sub"));
            // Every served file holds "new", while the files already in app hold "old", so each
            // result shows whether it was replaced.
            foreach (string f in new[] { "a.txt", "sub/b.txt", "sub/c.txt", "main.bin" })
                File.WriteAllText(Path.Combine(srv, f), "new");
            using (var gz = new GZipStream(File.Create(Path.Combine(srv, "d.dat.gz")), CompressionMode.Compress))
                gz.Write(Encoding.ASCII.GetBytes("new"), 0, 3);
            // Per the assertions below: a.txt, type 0, replaces the old file. sub\b.txt, type 1,
            // keeps its existing content. sub\c.txt, type 1, is created because it is missing.
            // main.bin, type 2, is written as FileSend.exe. d.dat.gz, type 0, is unpacked to d.dat
            // and the .gz is not kept.
            File.WriteAllText(Path.Combine(srv, "list.txt"), String.Join(Environment.NewLine,
                "#files", @"\a.txt 0", @"\sub\b.txt 1", @"\sub\c.txt 1", @"\main.bin 2", @"\d.dat.gz 0"));
            File.WriteAllText(Path.Combine(app, "a.txt"), "old");
            File.WriteAllText(Path.Combine(app, "sub/b.txt"), "old");
            File.WriteAllText(script, "#!/bin/sh\necho \"$@\" > \"$0.args\"\n");
            Start("chmod", "+x " + script).WaitForExit();

            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            Process http = Start("python3", String.Format("-m http.server {0} --bind 127.0.0.1 --directory {1}", port, srv));
            Process running = Start("sleep", "60"), updater = null;
            try
            {
                // Waits up to 5 seconds (50 × 100 ms) until python's server accepts connections.
                for (int i = 0; i < 50 && !Connects(port); i++) Thread.Sleep(100);
                string info = Path.Combine(dir, "info.xml");
                // AppProcessID is the sleep process, which must be ended. AppExecuteFileName is
                // the recording script. Files come from UpdateFileBaseUrl plus each list path.
                File.WriteAllText(info, String.Format("<?xml version=\"1.0\"?><UpdateInfo><AppName>FileSend</AppName><AppProcessID>{0}</AppProcessID>" +
                    "<AppFolderName>{1}</AppFolderName><AppExecuteFileName>{2}</AppExecuteFileName><AppMainExeFileName>{1}/FileSend.exe</AppMainExeFileName>" +
                    "<UpdateFileListUrl>http://127.0.0.1:{3}/list.txt</UpdateFileListUrl><UpdateFileBaseUrl>http://127.0.0.1:{3}</UpdateFileBaseUrl></UpdateInfo>",
                    running.Id, app, script, port));
                updater = Start("mono", "\"" + Exe + "\" \"" + info + "\"");
                Assert.True(updater.WaitForExit(60000));
                // The restarted script may write its arguments just after the updater exits, so
                // this polls up to 5 seconds more.
                for (int i = 0; i < 50 && !File.Exists(script + ".args"); i++) Thread.Sleep(100);

                Assert.True(running.HasExited);
                // The updater deletes its argument file once done.
                Assert.False(File.Exists(info));
                Assert.Equal("new", File.ReadAllText(Path.Combine(app, "a.txt")));
                Assert.Equal("old", File.ReadAllText(Path.Combine(app, "sub/b.txt")));
                Assert.Equal("new", File.ReadAllText(Path.Combine(app, "sub/c.txt")));
                Assert.Equal("new", File.ReadAllText(Path.Combine(app, "FileSend.exe")));
                Assert.Equal("new", File.ReadAllText(Path.Combine(app, "d.dat")));
                Assert.False(File.Exists(Path.Combine(app, "d.dat.gz")));
                Assert.Equal("-DEL " + Exe, File.ReadAllText(script + ".args").Trim());
            }
            finally
            {
                if (!http.HasExited) http.Kill();
                if (!running.HasExited) running.Kill();
                if (updater != null && !updater.HasExited) updater.Kill();
            }
        }

        // A server that sends no Content-Length (the length is -1): the file is read to the end of the answer.
        [Fact]
        public void OnlineFileWithoutContentLengthIsDownloaded()
        {
            string dir = NewFolder(), app = Path.Combine(dir, "app");
            Directory.CreateDirectory(app);
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            // A minimal HTTP/1.0 server: no Content-Length is sent, and the body ends when the
            // using block closes the connection.
            new Thread(() =>
            {
                while (true)
                    using (TcpClient c = l.AcceptTcpClient())
                        try
                        {
                            var r = new StreamReader(c.GetStream());
                            // The request line is "GET <path> HTTP/1.x", so field 1 is the path;
                            // header lines are then skipped up to the blank line.
                            string path = r.ReadLine().Split(' ')[1];
                            while (r.ReadLine() != "") { }
                            // The list has the single entry a.txt of type 0; any other path
                            // answers "new".
                            byte[] b = Encoding.ASCII.GetBytes("HTTP/1.0 200 OK\r\n\r\n" + (path == "/list.txt" ? @"\a.txt 0" : "new"));
                            c.GetStream().Write(b, 0, b.Length);
                        }
                        catch (Exception) { }
            }) { IsBackground = true }.Start();
            string info = Path.Combine(dir, "info.xml");
            File.WriteAllText(info, String.Format("<?xml version=\"1.0\"?><UpdateInfo><AppName>FileSend</AppName><AppProcessID>{0}</AppProcessID>" +
                "<AppFolderName>{1}</AppFolderName><AppExecuteFileName>/bin/true</AppExecuteFileName><AppMainExeFileName>{1}/FileSend.exe</AppMainExeFileName>" +
                "<UpdateFileListUrl>http://127.0.0.1:{2}/list.txt</UpdateFileListUrl><UpdateFileBaseUrl>http://127.0.0.1:{2}</UpdateFileBaseUrl></UpdateInfo>",
                Start("sleep", "60").Id, app, ((IPEndPoint)l.LocalEndpoint).Port));
            Process updater = Start("mono", "\"" + Exe + "\" \"" + info + "\"");
            bool exited = updater.WaitForExit(30000);
            // A hanging updater is killed so it does not outlive the run; the assertion below then
            // reports it.
            if (!exited) updater.Kill();

            Assert.True(exited);
            Assert.Equal("new", File.ReadAllText(Path.Combine(app, "a.txt")));
        }

        static bool Connects(int port)
        {
            // A connection that opens and closes means the port is listening; a refused connection
            // throws SocketException.
            try { new TcpClient("127.0.0.1", port).Close(); return true; }
            catch (SocketException) { return false; }
        }

        // Each bad argument shows its own message box (seen through mono's call trace); OK ends the program.
        [Theory]
        [InlineData(null, "参数个数错误。")]
        [InlineData("missing", "参数文件未找到。")]
        [InlineData("big", "参数文件太大。")]
        [InlineData("other", "参数文件错误。")]
        public void BadArgumentShowsItsMessageAndExits(string kind, string message)
        {
            // "missing" leaves the file unwritten in a fresh folder; null passes no argument at
            // all.
            string info = Path.Combine(NewFolder(), "info.xml");
            // 101 × 1024 spaces make the file just over 101 KiB.
            if (kind == "big") File.WriteAllText(info, "<?xml version=\"1.0\"?><UpdateInfo>" + new string(' ', 101 * 1024) + "</UpdateInfo>");
            // Well-formed XML whose root is not UpdateInfo.
            if (kind == "other") File.WriteAllText(info, "<?xml version=\"1.0\"?><FileNode />");
            // Mono's trace prints an "ENTER:" line with the arguments whenever MessageBox.Show is
            // called, so the shown text can be read from output.
            Process p = Start("mono", "--trace=M:System.Windows.Forms.MessageBox:Show \"" + Exe + "\"" + (kind == null ? "" : " \"" + info + "\""));
            var shown = Task.Run(() =>
            {
                string line;
                // Reads lines until the Show call appears or output ends; on end of output the
                // result is null.
                while ((line = p.StandardOutput.ReadLine()) != null && !line.Contains("ENTER: System.Windows.Forms.MessageBox:Show")) { }
                return line;
            });
            shown.Wait(30000);
            // Up to 20 rounds: each waits 1 second for exit and otherwise presses Return to close
            // the box.
            for (int i = 0; i < 20 && !p.WaitForExit(1000); i++)
                Start("xdotool", "key Return").WaitForExit();
            bool exited = p.HasExited;
            if (!exited) p.Kill();

            Assert.Contains(message, shown.Result);
            Assert.True(exited);
            // Exit code 0 means the program ended normally after OK rather than by the Kill above.
            Assert.Equal(0, p.ExitCode);
        }

        // A peer as FileSend serves the command "Update": the file list (FileNode XML as a BinaryFormatter string),
        // then each file ("\name type length content": the list announces length, the peer sends content), types 0 and 1
        // only when the updater answers 1; then it closes. With cutList it closes halfway through the list.
        static IPEndPoint Peer(bool cutList, params string[] files)
        {
            // Each entry is "name type length content". The Format uses the split parts as
            // arguments: {0} name, {1} type as StartPosition, {2} announced length. {3} is sent as
            // the content, so "length 100, content new" announces more than is sent.
            string xml = "<?xml version=\"1.0\"?><ArrayOfFileNode>";
            foreach (string f in files)
                xml += String.Format("<FileNode><Name>{0}</Name><Length>{2}</Length><RelativeName>{0}</RelativeName><StartPosition>{1}</StartPosition></FileNode>", f.Split(' '));
            var list = new MemoryStream();
            // The list is sent as a BinaryFormatter-serialized string, not as a serialized list
            // object.
            new BinaryFormatter().Serialize(list, xml + "</ArrayOfFileNode>");
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            new Thread(() =>
            {
                using (TcpClient c = l.AcceptTcpClient())
                    try
                    {
                        NetworkStream ns = c.GetStream();
                        byte[] command = new byte[8];
                        // The command arrives as an 8-byte length read with BitConverter, followed
                        // by that many bytes.
                        ns.Read(command, 0, 8);
                        command = new byte[BitConverter.ToInt64(command, 0)];
                        for (int got = 0; got < command.Length; ) got += ns.Read(command, got, command.Length - got);
                        // One byte, 1, answers the command before the length and list bytes
                        // follow.
                        ns.WriteByte(1);
                        ns.Write(BitConverter.GetBytes(list.Length), 0, 8);
                        // With cutList only half the list bytes are sent, then return closes the
                        // connection.
                        ns.Write(list.ToArray(), 0, (int)(cutList ? list.Length / 2 : list.Length));
                        if (cutList) return;
                        // One byte from the updater after the list is read and not checked.
                        ns.ReadByte();
                        foreach (string f in files)
                            if (f.Split(' ')[1] == "2" || ns.ReadByte() == 1)
                                ns.Write(Encoding.ASCII.GetBytes(f.Split(' ')[3]), 0, f.Split(' ')[3].Length);
                    }
                    catch (IOException) { }
            }) { IsBackground = true }.Start();
            return (IPEndPoint)l.LocalEndpoint;
        }

        // Runs the updater against the peer in the folder app; returns whether it showed a message box (seen through mono's
        // call trace), pressing OK until it ends.
        static bool UpdateFromPeer(IPEndPoint peer, string app)
        {
            string info = Path.Combine(app, "info.xml");
            // RemoteIPAddress and RemoteTcpPort select a peer update instead of an online one; a
            // new sleep process supplies the PID to end.
            File.WriteAllText(info, String.Format("<?xml version=\"1.0\"?><UpdateInfo><AppName>FileSend</AppName><AppProcessID>{0}</AppProcessID>" +
                "<AppFolderName>{1}</AppFolderName><AppExecuteFileName>/bin/true</AppExecuteFileName><AppMainExeFileName>{1}/FileSend.exe</AppMainExeFileName>" +
                "<RemoteIPAddress>127.0.0.1</RemoteIPAddress><RemoteTcpPort>{2}</RemoteTcpPort></UpdateInfo>", Start("sleep", "60").Id, app, peer.Port));
            Process p = Start("mono", "--trace=M:System.Windows.Forms.MessageBox:Show \"" + Exe + "\" \"" + info + "\"");
            var shown = Task.Run(() =>
            {
                string line;
                while ((line = p.StandardOutput.ReadLine()) != null && !line.Contains("ENTER: System.Windows.Forms.MessageBox:Show")) { }
                return line != null;
            });
            // Whether a box appeared within 30 seconds decides whether Return is pressed at all.
            bool boxShown = shown.Wait(30000) && shown.Result;
            // Each round waits 1 second for exit, then presses Return, at most 20 times.
            for (int i = 0; i < 20 && boxShown && !p.WaitForExit(1000); i++)
                Start("xdotool", "key Return").WaitForExit();
            bool exited = p.WaitForExit(1000);
            if (!exited) p.Kill();
            Assert.True(exited);
            return shown.Result;
        }

        // A peer that closes before all it announced has come: the updater reports the failure instead of waiting forever.
        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void PeerClosingEarlyIsReportedAsFailure(bool inList)
        {
            string app = NewFolder();
            // inList true cuts the list in half. False sends a complete list but only 3 of the 100
            // announced bytes. Both must show a box and leave no FileSend.exe.
            Assert.True(UpdateFromPeer(Peer(inList, @"\FileSend.exe 2 100 new"), app));
            Assert.False(File.Exists(Path.Combine(app, "FileSend.exe")));
        }

        // A file of type 1 that cannot be written after it was asked for (its folder is a file here) ends the update;
        // the files after it are not filled with its bytes.
        [Fact]
        public void PeerFileThatCannotBeWrittenDoesNotShiftTheFollowingFiles()
        {
            string app = NewFolder();
            // A file named sub stops the folder sub from being created, so sub\a.txt cannot be
            // written.
            File.WriteAllText(Path.Combine(app, "sub"), "");
            // After a.txt fails, its three bytes "aaa" must not be taken as b.txt's content, and
            // neither b.txt nor FileSend.exe may be written.
            Assert.True(UpdateFromPeer(Peer(false, @"\sub\a.txt 1 3 aaa", @"\b.txt 1 3 bbb", @"\FileSend.exe 2 3 new"), app));
            Assert.False(File.Exists(Path.Combine(app, "b.txt")));
            Assert.False(File.Exists(Path.Combine(app, "FileSend.exe")));
        }

        // Of a peer's bytes only a string (the file list's XML) is read back; no object of another type is built.
        [Fact]
        public void OnlyAStringIsReadFromAPeer()
        {
            // ToObject(byte[]) is looked up by its parameter list and invoked on serialized bytes.
            MethodInfo m = typeof(MainForm).Assembly.GetType("FileSendUpdate.SharedFunction").GetMethod("ToObject", new[] { typeof(byte[]) });
            var bytes = new MemoryStream();
            new BinaryFormatter().Serialize(bytes, new System.Collections.Generic.List<string> { "<x/>" });
            // A serialized List<string> yields null even though it holds the same XML text.
            Assert.Null(m.Invoke(null, new object[] { bytes.ToArray() }));
            bytes = new MemoryStream();
            new BinaryFormatter().Serialize(bytes, "<x/>");
            Assert.Equal("<x/>", m.Invoke(null, new object[] { bytes.ToArray() }));
        }

        // The plain file receive and send (8-byte length, then the bytes) fail when the other side leaves early.
        static Type SharedFunction = typeof(MainForm).Assembly.GetType("FileSendUpdate.SharedFunction");

        /// <summary>
        /// Returns the client end and gives the accepted server end through the out parameter, so
        /// both ends of one loopback connection are at hand.
        /// </summary>
        static TcpClient Connected(TcpListener l, out TcpClient server)
        {
            var client = new TcpClient("127.0.0.1", ((IPEndPoint)l.LocalEndpoint).Port);
            server = l.AcceptTcpClient();
            return client;
        }

        [Fact]
        public void FileReceiveFailsWhenTheSenderLeavesEarly()
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            TcpClient sender, client = Connected(l, out sender);
            // The 8-byte header is 10 in little-endian order, but only 3 content bytes follow
            // before the sender closes.
            sender.GetStream().Write(new byte[] { 10, 0, 0, 0, 0, 0, 0, 0, 1, 2, 3 }, 0, 11);
            sender.Close();
            // Run on a task so a hang shows as the 20-second Wait failing rather than blocking
            // forever.
            var rev = Task.Run(() => SharedFunction.GetMethod("CommonRevFile").Invoke(null, new object[] { Path.Combine(NewFolder(), "a.txt"), client.GetStream() }));
            Assert.True(rev.Wait(20000));
            // A false return, not an exception, reports the short file.
            Assert.Equal(false, rev.Result);
        }

        [Fact]
        public void FileSendFailsWhenTheReceiverLeavesEarly()
        {
            string file = Path.Combine(NewFolder(), "a.bin");
            // 10 << 20 is 10,485,760 bytes, more than socket buffers hold, so sending must reach
            // the closed peer.
            File.WriteAllBytes(file, new byte[10 << 20]);
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            TcpClient receiver, client = Connected(l, out receiver);
            // Linger on with timeout 0 makes Close reset the connection, so the sender's writes
            // fail.
            receiver.LingerState = new LingerOption(true, 0);
            receiver.Close();
            // Invoke wraps the method's exception in TargetInvocationException; the IOException is
            // its InnerException.
            var e = Assert.Throws<TargetInvocationException>(() => SharedFunction.GetMethod("CommonSendFile").Invoke(null, new object[] { file, client.GetStream() }));
            Assert.IsType<IOException>(e.InnerException);
        }

        // A file list entry may not lead out of the application folder.
        [Fact]
        public void PathOutsideTheAppFolderIsRefused()
        {
            MethodInfo m = typeof(MainForm).GetMethod("GetPathInAppFolder", BindingFlags.NonPublic | BindingFlags.Static);
            // "\..\x.txt" resolves to the parent of the folder, outside it, and the call throws
            // rather than returning that path.
            var e = Assert.Throws<TargetInvocationException>(() => m.Invoke(null, new object[] { NewFolder(), @"\..\x.txt" }));
            Assert.IsType<UnauthorizedAccessException>(e.InnerException);
        }
    }
}
