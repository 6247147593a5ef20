/*
 * Checks self-update end to end. A peer serves its file list and executable over TCP through
 * SelfUpdateThread, which is reached only through reflection. A full peer update runs the released
 * FileSendUpdate under mono. An HTTP update goes through the released quateDex.Update.exe and a
 * local python http.server. ServeUpdate opens a one-connection loopback server, and Start runs
 * child processes with HOME and TMPDIR set to the run's own folder. RecordingScript is started in
 * the application's place and writes its restart arguments, which WaitForArgs reads back. The runs
 * need mono, python3, sh and chmod on the machine.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using quateDex.SharedLibrary;
using Xunit;

namespace FileSend.Tests
{
    // Updates. The updaters run as FileSend runs them: released from FileSend's resources, started with mono.
    public class UpdateTests
    {
        /// <summary>
        /// Resolved by full name from the assembly holding MainForm; its constructor and methods
        /// are then used through reflection only.
        /// </summary>
        static readonly Type SelfUpdateThread = typeof(MainForm).Assembly.GetType("FileSend.Threads.SelfUpdateThread");

        // A peer serves an updater as MainForm does on the TCP command "Update" (SelfUpdateThread, Remote mode).
        static IPEndPoint ServeUpdate(bool readCommand)
        {
            // Port 0 lets the system choose a free port; LocalEndpoint reports which one, and the
            // caller connects to it.
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            // The thread accepts exactly one client and is marked background, so it does not keep
            // the process alive.
            new Thread(() =>
            {
                NetworkStream ns = listener.AcceptTcpClient().GetStream();
                // An updater sends the command string "Update" first; a caller that connects
                // directly sends nothing and passes false.
                if (readCommand) Assert.Equal("Update", SharedFunction.TcpRevObject(ns));
                // A SelfUpdateThread is built on the accepted stream and started, so it answers
                // this one connection.
                SelfUpdateThread.GetMethod("Start").Invoke(Activator.CreateInstance(SelfUpdateThread, ns), null);
            }) { IsBackground = true }.Start();
            return (IPEndPoint)listener.LocalEndpoint;
        }

        static Process Start(string file, string args, string home)
        {
            // UseShellExecute must be false for EnvironmentVariables to be applied to the child.
            ProcessStartInfo psi = new ProcessStartInfo(file, args) { UseShellExecute = false };
            // MONO_IOMAP=all lets mono resolve backslash paths and mismatched file name case, as
            // in the Windows-style paths the updaters use.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            // With HOME and TMPDIR in the run's folder, temporary files of the child land there.
            // With XDG_CONFIG_HOME removed, its settings are read from HOME/.config.
            psi.EnvironmentVariables["HOME"] = psi.EnvironmentVariables["TMPDIR"] = home;
            psi.EnvironmentVariables.Remove("XDG_CONFIG_HOME");
            return Process.Start(psi);
        }

        static string NewFolder()
        {
            // The 32-hex-digit GUID ("N" format) keeps each folder unique, so runs do not see each
            // other's files.
            string dir = Path.Combine(Path.GetTempPath(), "fs-update-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        // A script standing for FileSend that records the arguments it is started with (-DEL "<updater>").
        static string RecordingScript(string fileName)
        {
            // "$0" is the script's own path, so its arguments land in "<script>.args".
            File.WriteAllText(fileName, "#!/bin/sh\necho \"$@\" > \"$0.args\"\n");
            return Chmod(fileName);
        }

        static string Chmod(string fileName)
        {
            // chmod is awaited so the file is executable before anything starts it.
            Process.Start("chmod", "+x \"" + fileName + "\"").WaitForExit();
            return fileName;
        }

        static string WaitForArgs(string script)
        {
            // Polls up to 600 times 100 ms, that is 60 seconds. The extra 200 ms lets echo finish
            // writing. If the file never appears, ReadAllText throws.
            for (int i = 0; i < 600 && !File.Exists(script + ".args"); i++) Thread.Sleep(100);
            Thread.Sleep(200);
            return File.ReadAllText(script + ".args").Trim();
        }

        [Fact]
        public void PeerServesItsFileListAndProgram()
        {
            TcpClient client = new TcpClient();
            client.Connect(ServeUpdate(false));
            NetworkStream ns = client.GetStream();

            object list;
            // The first message on the stream is a string holding the XML of a List<FileNode>.
            Assert.True(SharedFunction.XmlTryParse((string)SharedFunction.TcpRevObject(ns), typeof(List<FileNode>), false, out list));
            // The last entry describes the program itself, marked by StartPosition 2. Its raw
            // bytes, exe.Length of them, follow the list on the stream.
            FileNode exe = ((List<FileNode>)list)[((List<FileNode>)list).Count - 1];
            Assert.Equal(2, exe.StartPosition);
            Assert.Equal(Path.GetFileName(Application.ExecutablePath), exe.Name);
            byte[] data = new byte[exe.Length];
            // Read may return fewer bytes than asked, so reading repeats at the offset reached
            // until the buffer is full.
            for (int got = 0; got < data.Length; ) got += ns.Read(data, got, data.Length - got);
            Assert.Equal(File.ReadAllBytes(Application.ExecutablePath), data);
        }

        // B's FileSendUpdate ends B, fetches A's files over TCP, and starts B again with -DEL.
        [Fact]
        public void UpdateFromPeerThroughFileSendUpdate()
        {
            string dir = NewFolder(), updater = Path.Combine(dir, "FileSendUpdate.exe"), info = Path.Combine(dir, "info.xml");
            // The updater is written into the run's folder from FileSend's resources, as FileSend
            // does before running it.
            SelfUpdateThread.GetMethod("ReleaseUpdateFile").Invoke(null, new object[] { updater });
            // This process's PID is given as AppProcessID; HasExited below shows the updater ended
            // it.
            Process running = Start("sleep", "60", dir);
            IPEndPoint peer = ServeUpdate(true);
            UpdateInfo updateInfo = new UpdateInfo();
            updateInfo.AppName = "小驴快运";
            updateInfo.AppProcessID = running.Id;
            updateInfo.AppFolderName = dir;
            // Restarting the application runs this script, which records the "-DEL <updater>"
            // arguments.
            updateInfo.AppExecuteFileName = RecordingScript(Path.Combine(dir, "start.sh"));
            // The peer serves this runner's own executable, so the file written here is compared
            // with Application.ExecutablePath.
            updateInfo.AppMainExeFileName = Path.Combine(dir, "FileSend.exe");
            updateInfo.RemoteIPAddress = peer.Address.ToString();
            updateInfo.RemoteTcpPort = peer.Port.ToString();
            SharedFunction.SaveToXmlfile(updateInfo, info);

            Start("mono", "\"" + updater + "\" \"" + info + "\"", dir);

            Assert.Equal("-DEL " + updater, WaitForArgs(updateInfo.AppExecuteFileName));
            Assert.True(running.HasExited);
            Assert.Equal(File.ReadAllBytes(Application.ExecutablePath), File.ReadAllBytes(updateInfo.AppMainExeFileName));
        }

        // From the official server: quateDex.Update.exe (FileSend 小驴快运 "<StartupPath>" <pid>) reads the update server
        // from FileSend's settings and hands on to FileSendUpdate, which fetches the file list and files from there.
        [Fact]
        public void UpdateFromOfficialServerThroughStandIn()
        {
            // app is the installed folder. The HTTP root is dir/srv, so the update files are
            // served under /Update/FileSend/, below the UpdateServerUrl written into the settings.
            string dir = NewFolder(), app = Path.Combine(dir, "app"), srv = Path.Combine(dir, "srv", "Update", "FileSend");
            string bin = Path.GetDirectoryName(typeof(MainForm).Assembly.Location);
            Directory.CreateDirectory(app);
            Directory.CreateDirectory(Path.Combine(srv, "Sound"));
            // The copied FileSend.exe is kept together with the System.*.dll assemblies from the
            // build output.
            foreach (string f in Directory.GetFiles(bin, "System.*.dll")) File.Copy(f, Path.Combine(app, Path.GetFileName(f)));
            File.Copy(Path.Combine(bin, "FileSend.exe"), Path.Combine(app, "FileSend.exe"));
            Chmod(Path.Combine(app, "FileSend.exe"));
            // The served FileSend.exe is a script, so once it replaces app/FileSend.exe, the
            // restart records its arguments.
            RecordingScript(Path.Combine(srv, "FileSend.exe"));
            File.WriteAllText(Path.Combine(srv, "Version.txt"), "9.0.0.0");
            File.WriteAllText(Path.Combine(srv, "Sound", "Message.wav"), "wav");
            // Each list line is a backslash path relative to the server folder and a type: 2 for
            // FileSend.exe, 1 for the sound file.
            File.WriteAllText(Path.Combine(srv, "FileList.txt"), "\\FileSend.exe 2\n\\Sound\\Message.wav 1\n");
            // A free port is taken by binding to 0 and releasing it at once; python's server then
            // binds that port.
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            Directory.CreateDirectory(Path.Combine(dir, ".config", "FileSend"));
            // Found through HOME/.config/FileSend because of the environment set in Start; only
            // UpdateServerUrl is given.
            File.WriteAllText(Path.Combine(dir, ".config", "FileSend", "Setting.xml"), String.Format(
                "<?xml version=\"1.0\"?><FileSendSetting><UpdateServerUrl>http://127.0.0.1:{0}/Update/</UpdateServerUrl></FileSendSetting>", port));
            string standIn = Path.Combine(app, "quateDex.Update.exe");
            SharedFunction.ReleaseResourceFile("quateDex_Update_exe", standIn);
            Process http = Start("python3", String.Format("-m http.server {0} --bind 127.0.0.1 --directory {1}", port, Path.Combine(dir, "srv")), dir);
            Process running = Start("sleep", "60", dir);
            try
            {
                Thread.Sleep(1500);
                // The arguments are the application name, the application folder and the PID of
                // the process to end.
                Start("mono", String.Format("\"{0}\" 小驴快运 \"{1}\" {2}", standIn, app, running.Id), dir);

                // The restart names FileSendUpdate.exe in dir because TMPDIR for the children is
                // dir.
                Assert.Equal("-DEL " + Path.Combine(dir, "FileSendUpdate.exe"), WaitForArgs(Path.Combine(app, "FileSend.exe")));
                Assert.True(running.HasExited);
                Assert.Equal(File.ReadAllText(Path.Combine(srv, "FileSend.exe")), File.ReadAllText(Path.Combine(app, "FileSend.exe")));
                Assert.Equal("wav", File.ReadAllText(Path.Combine(app, "Sound", "Message.wav")));
            }
            finally
            {
                // The HTTP server is killed even when an assertion fails, so the port and process
                // do not outlive the run.
                http.Kill();
            }
        }
    }
}
