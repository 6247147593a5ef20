using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Xunit;

namespace FileSendUpdate.Tests
{
    // Runs the built FileSendUpdate.exe with mono on $DISPLAY, as FileSend starts it.
    public class UpdaterTests
    {
        static readonly string Exe = Path.Combine(Path.GetDirectoryName(typeof(UpdaterTests).Assembly.Location), "FileSendUpdate.exe");

        static Process Start(string file, string args)
        {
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

        // U2: the file list's types 0/1/2 and a .gz; the running app ends, the XML goes, the app is restarted with -DEL.
        [Fact]
        public void OnlineUpdateFromFileListUrl()
        {
            string dir = NewFolder(), srv = Path.Combine(dir, "srv"), app = Path.Combine(dir, "app"), script = Path.Combine(dir, "start.sh");
            Directory.CreateDirectory(Path.Combine(srv, "sub"));
            Directory.CreateDirectory(Path.Combine(app, "sub"));
            foreach (string f in new[] { "a.txt", "sub/b.txt", "sub/c.txt", "main.bin" })
                File.WriteAllText(Path.Combine(srv, f), "new");
            using (var gz = new GZipStream(File.Create(Path.Combine(srv, "d.dat.gz")), CompressionMode.Compress))
                gz.Write(Encoding.ASCII.GetBytes("new"), 0, 3);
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
                for (int i = 0; i < 50 && !Connects(port); i++) Thread.Sleep(100);
                string info = Path.Combine(dir, "info.xml");
                File.WriteAllText(info, String.Format("<?xml version=\"1.0\"?><UpdateInfo><AppName>FileSend</AppName><AppProcessID>{0}</AppProcessID>" +
                    "<AppFolderName>{1}</AppFolderName><AppExecuteFileName>{2}</AppExecuteFileName><AppMainExeFileName>{1}/FileSend.exe</AppMainExeFileName>" +
                    "<UpdateFileListUrl>http://127.0.0.1:{3}/list.txt</UpdateFileListUrl><UpdateFileBaseUrl>http://127.0.0.1:{3}</UpdateFileBaseUrl></UpdateInfo>",
                    running.Id, app, script, port));
                updater = Start("mono", "\"" + Exe + "\" \"" + info + "\"");
                Assert.True(updater.WaitForExit(60000));
                for (int i = 0; i < 50 && !File.Exists(script + ".args"); i++) Thread.Sleep(100);

                Assert.True(running.HasExited);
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

        static bool Connects(int port)
        {
            try { new TcpClient("127.0.0.1", port).Close(); return true; }
            catch (SocketException) { return false; }
        }

        // U3: each bad argument shows its own message box (seen through mono's call trace); OK ends the program.
        [Theory]
        [InlineData(null, "参数个数错误。")]
        [InlineData("missing", "参数文件未找到。")]
        [InlineData("big", "参数文件太大。")]
        [InlineData("other", "参数文件错误。")]
        public void BadArgumentShowsItsMessageAndExits(string kind, string message)
        {
            string info = Path.Combine(NewFolder(), "info.xml");
            if (kind == "big") File.WriteAllText(info, "<?xml version=\"1.0\"?><UpdateInfo>" + new string(' ', 101 * 1024) + "</UpdateInfo>");
            if (kind == "other") File.WriteAllText(info, "<?xml version=\"1.0\"?><FileNode />");
            Process p = Start("mono", "--trace=M:System.Windows.Forms.MessageBox:Show \"" + Exe + "\"" + (kind == null ? "" : " \"" + info + "\""));
            var shown = Task.Run(() =>
            {
                string line;
                while ((line = p.StandardOutput.ReadLine()) != null && !line.Contains("ENTER: System.Windows.Forms.MessageBox:Show")) { }
                return line;
            });
            shown.Wait(30000);
            for (int i = 0; i < 20 && !p.WaitForExit(1000); i++)
                Start("xdotool", "key Return").WaitForExit();
            bool exited = p.HasExited;
            if (!exited) p.Kill();

            Assert.Contains(message, shown.Result);
            Assert.True(exited);
            Assert.Equal(0, p.ExitCode);
        }

        // A file list entry may not lead out of the application folder.
        [Fact]
        public void PathOutsideTheAppFolderIsRefused()
        {
            MethodInfo m = typeof(MainForm).GetMethod("GetPathInAppFolder", BindingFlags.NonPublic | BindingFlags.Static);
            var e = Assert.Throws<TargetInvocationException>(() => m.Invoke(null, new object[] { NewFolder(), @"\..\x.txt" }));
            Assert.IsType<UnauthorizedAccessException>(e.InnerException);
        }
    }
}
