/*
 * Updates the application in one of three modes, fixed by the constructor used. Start checks the
 * mode and runs the matching method on a new thread; Online first runs InitUpdate on the caller's
 * thread. Online releases an embedded updater and launches it with the startup folder and process
 * ID. Self saves settings, writes update details to a temporary XML file and launches an updater
 * with that file's path. Remote builds a file list from UpdateFileArray plus the main program
 * file, sends it over the stream, then streams file contents.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;

using Microsoft.Win32;

using quateDex.SharedLibrary;

namespace FileSend.Threads
{
    class SelfUpdateThread
    {
        /// <summary>
        /// SendFile reads and writes in chunks of this size; a read shorter than this ends its
        /// loop.
        /// </summary>
        const int bufferSize = 1000;

        UpdateModeEnum MyMode;

        MainForm faForm;
        NetworkStream remoteNs;
        IPEndPoint remoteIPep;
        String newVersion;

        public enum UpdateModeEnum
        {
            Self,//本地更新
            Remote,//发布给别人更新
            Online//网络下载更新
        }

        /// <summary>
        /// Each entry is a path relative to the startup folder, a space and a one-digit start
        /// position; "\\Sound\\Online.wav 1" yields path \Sound\Online.wav and position 1.
        /// </summary>
        public String[] UpdateFileArray = { 
                "\\Sound\\DownloadComplete.wav 1",
                "\\Sound\\Message.wav 1",
                "\\Sound\\Online.wav 1",
                "\\Sound\\Shake.wav 1",
            };



        /// <summary>
        /// Filled by ReadUpdateFileList; its order is the order UpdateRemote sends the files.
        /// </summary>
        List<FileNode> UpdateFileList = new List<FileNode>();

        public SelfUpdateThread(MainForm fatherForm)
        {
            MyMode = UpdateModeEnum.Online;
            this.faForm = fatherForm;
        }
        /// <summary>
        /// faForm stays null here; UpdateRemote and ReadUpdateFileList never use it.
        /// </summary>
        public SelfUpdateThread(NetworkStream ns)
        {
            MyMode = UpdateModeEnum.Remote;
            this.remoteNs = ns;
        }
        /// <summary>
        /// remoteIPep and newVersion are read only by UpdateSelfLocal.
        /// </summary>
        public SelfUpdateThread(MainForm fatherForm, IPEndPoint ipEp, String newVer)
        {
            MyMode = UpdateModeEnum.Self;
            this.faForm = fatherForm;
            this.remoteIPep = ipEp;
            this.newVersion = newVer;
        }



        public void Start()
        {
            Thread tmpThread;

            switch (MyMode)
            {
                case UpdateModeEnum.Self:
                    tmpThread = new Thread(UpdateSelfLocal);
                    tmpThread.Start();
                    break;
                case UpdateModeEnum.Remote:
                    tmpThread = new Thread(UpdateRemote);
                    tmpThread.Start();
                    break;
                case UpdateModeEnum.Online:
                    InitUpdate();
                    tmpThread = new Thread(UpdateSelfOnline);
                    tmpThread.Start();
                    break;
            }
        }


        /// <summary>
        /// Only acts when IsVMRun is true. Delete comes first because File.Copy without overwrite
        /// throws if the target exists.
        /// </summary>
        public static void InitUpdate()
        {
            if (SharedFunction.IsVMRun())
            {
                ReleaseUpdateFile(@"FileSendUpdate.exe");
                ReleaseUpdateFile(@"FileSendUpdateVM.rsm");

                string fullName = Application.StartupPath + @"\FileSendUpdateVM.exe";
                if (File.Exists(fullName))
                {
                    File.Delete(fullName);
                }
                File.Copy(Application.ExecutablePath, fullName);
            }
        }

        /// <summary>
        /// A 2500-byte file goes out as 1000, 1000 and 500 bytes, and the short read stops the
        /// loop. An exact multiple of 1000 ends with a zero-length read and write. An empty file
        /// sends nothing.
        /// </summary>
        void SendFile(FileNode cFileNode, NetworkStream SendStream)
        {
            int bytesSent = 0;
            byte[] buffer = new byte[bufferSize];
            FileStream fs = new FileStream(cFileNode.FullName, FileMode.Open, FileAccess.Read, FileShare.Read, 1024 * 1024);
            try
            {
                if (fs.Length != 0)
                {
                    do
                    {
                        bytesSent = fs.Read(buffer, 0, bufferSize);

                        SendStream.Write(buffer, 0, bytesSent);

                    } while (bytesSent == bufferSize);
                }
            }
            finally
            {
                fs.Close();
            }
        }

        void UpdateSelfOnline()
        {
            String updateFileName = "quateDex.Update.exe";

            SharedFunction.ReleaseResourceFile("quateDex_Update_exe", updateFileName);

            // Arguments are a label, the quoted startup folder and this process's ID.
            SharedFunction.RunApp(updateFileName, String.Format("{0} \"{1}\" {2}", "小驴快运", Application.StartupPath, Process.GetCurrentProcess().Id));
        }

        void UpdateSelfLocal()
        {
            String mainExe = String.Empty;
            String updateExe = String.Empty;
            if (SharedFunction.IsVMRun())
            {
                mainExe = Path.GetFileNameWithoutExtension(Application.ExecutablePath) + ".rsm";
                updateExe = "FileSendUpdateVM.exe";
            }
            else
            {
                mainExe = Application.ExecutablePath;
                updateExe = "FileSendUpdate.exe";
            }
            // Saved before the updater is launched, so current settings are on disk when it runs.
            faForm.MainSetting.SaveSetting();

            UpdateInfo myUpdateInfo = new UpdateInfo();
            myUpdateInfo.AppName = Application.ProductName;
            myUpdateInfo.AppProcessID = Process.GetCurrentProcess().Id;
            myUpdateInfo.AppVersion = Application.ProductVersion;
            myUpdateInfo.AppNewVersion = newVersion;
            myUpdateInfo.AppFolderName = Application.StartupPath;
            myUpdateInfo.AppExecuteFileName = Application.ExecutablePath;
            myUpdateInfo.AppMainExeFileName = mainExe;
            myUpdateInfo.RemoteIPAddress = remoteIPep.Address.ToString();
            myUpdateInfo.RemoteTcpPort = remoteIPep.Port.ToString();



            // GetTempFileName creates an empty file with a unique name. The XML goes into it, and
            // its quoted path is the updater's only argument.
            String myUpdateFileName = Path.GetTempFileName();

            SharedFunction.SaveToXmlfile(myUpdateInfo, myUpdateFileName);

            // In VM mode the updater is FileSendUpdateVM.exe, which InitUpdate copies from the
            // running executable. Otherwise the embedded updater is released into the temp folder
            // and run from there.
            if (SharedFunction.IsVMRun())
            {
                SharedFunction.RunApp(updateExe, String.Format("{0}{1}{0}", '\"', myUpdateFileName));
            }
            else
            {
                String updateTmpFileName = Path.GetTempPath() + "\\FileSendUpdate.exe";
                ReleaseUpdateFile(updateTmpFileName);
                SharedFunction.RunApp(updateTmpFileName, String.Format("{0}{1}{0}", '\"', myUpdateFileName));
            }
        }

        /// <summary>
        /// For each list entry in order, positions 0 and 1 wait for one byte from the peer and send
        /// the file only if it is nonzero. End of stream (-1) also counts as nonzero. Position 2 is
        /// sent without waiting, and other positions are skipped. Any exception ends the exchange
        /// silently.
        /// </summary>
        void UpdateRemote()
        {
            try
            {
                ReadUpdateFileList();

                SharedFunction.TcpSendObject(SharedFunction.XmlToString(UpdateFileList), remoteNs);


                for (int i = 0; i <= UpdateFileList.Count - 1; i++)
                {
                    FileNode cFileNode = UpdateFileList[i];
                    switch (cFileNode.StartPosition)
                    {
                        case 0:
                        case 1:
                            int AnswerByte = remoteNs.ReadByte();
                            if (AnswerByte != 0)
                            {
                                SendFile(cFileNode, remoteNs);
                            }
                            break;
                        case 2:
                            SendFile(cFileNode, remoteNs);
                            break;
                    }
                }
            }
            catch { }
        }

        void ReadUpdateFileList()
        {
            String fileString = null;
            String fileName = null;
            String sourceFullName = null;
            int startPos = 0;
            DirectoryInfo mainAppFolder = new DirectoryInfo(Application.StartupPath);


            for (int i = 0; i <= UpdateFileArray.Length - 1; i++)
            {
                fileString = UpdateFileArray[i];
                // Dropping the last two characters removes the space and the digit, so entries
                // must end in exactly that pattern.
                fileName = fileString.Substring(0, fileString.Length - 2).Trim();
                sourceFullName = Application.StartupPath + fileName;
                startPos = int.Parse(fileString.Substring(fileString.Length - 1).Trim());

                // Missing files are left out of the list, so the peer never hears of them.
                if (File.Exists(sourceFullName))
                {
                    FileInfo MFileInfo = new FileInfo(sourceFullName);
                    FileNode cFileNode = new FileNode(MFileInfo, mainAppFolder);
                    cFileNode.StartPosition = startPos;
                    UpdateFileList.Add(cFileNode);
                }
            }
            //添加可执行文件
            String mainExe = String.Empty;
            // In VM mode the main file is the .rsm named after the executable. This is a relative
            // path, so FileInfo resolves it against the current directory.
            if (SharedFunction.IsVMRun())
            {
                mainExe = Path.GetFileNameWithoutExtension(Application.ExecutablePath) + ".rsm";
            }
            else
            {
                mainExe = Application.ExecutablePath;
            }

            FileInfo exeFileInfo = new FileInfo(mainExe);
            // The base folder here is the file's own directory, not the startup folder used for
            // the other entries.
            FileNode exeFileNode = new FileNode(exeFileInfo, exeFileInfo.Directory);
            // Position 2 makes UpdateRemote send this file without waiting for a reply byte.
            exeFileNode.StartPosition = 2;

            UpdateFileList.Add(exeFileNode);
        }

        /// <summary>
        /// Failures are swallowed, so a missing resource or locked target leaves no new file and
        /// raises no error.
        /// </summary>
        public static void ReleaseUpdateFile(string fileFullName)
        {
            try
            {
                SharedFunction.ReleaseResourceFile("FileSendUpdate_exe", fileFullName);
            }
            catch (Exception) { }
        }
    }
}
