// Stands in for quateDex.Update.exe, the maker's online updater (not to be had), which FileSend releases
// from its resource quateDex_Update_exe and runs as: quateDex.Update.exe 小驴快运 "<StartupPath>" <pid>.
// It updates from the update server of FileSend's settings (FileSendSetting.UpdateServerUrl) by handing on
// to FileSend's own updater, FileSendUpdate.exe (from FileSend's resource FileSendUpdate_exe), in its online
// mode. The server holds, under that address, FileSend/Version.txt, FileSend/FileList.txt (lines "\FileSend.exe 2",
// "\Sound\Message.wav 1" ...: relative name and type, as FileSendUpdate reads them) and the listed files under FileSend/.
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;

using quateDex.SharedLibrary;

namespace quateDex.Update
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            if (args.Length != 3)
            {
                MessageBox.Show("参数个数错误。");
                return;
            }
            //FileSend 自己的代码读出设置、放出升级程序
            string mainExe = Path.Combine(args[1], "FileSend.exe");
            Assembly fileSend = Assembly.LoadFrom(mainExe);
            Type settingType = fileSend.GetType("FileSend.FileSendSetting");
            object setting = settingType.GetMethod("ReadSetting").Invoke(null, null);
            string server = (string)settingType.GetField("UpdateServerUrl").GetValue(setting);

            UpdateInfo info = new UpdateInfo();
            info.AppName = args[0];
            info.AppProcessID = int.Parse(args[2]);
            info.AppVersion = fileSend.GetName().Version.ToString();
            try
            {
                info.AppNewVersion = new WebClient().DownloadString(server + "FileSend/Version.txt").Trim();
            }
            catch (WebException ex)
            {
                MessageBox.Show("连接升级服务器失败，原因：" + ex.Message, args[0] + "智能升级");
                return;
            }
            info.AppFolderName = args[1];
            info.AppExecuteFileName = mainExe;
            info.AppMainExeFileName = mainExe;
            info.UpdateFileListUrl = server + "FileSend/FileList.txt";
            info.UpdateFileBaseUrl = server + "FileSend";

            string infoFile = Path.GetTempFileName();
            using (StreamWriter writer = new StreamWriter(infoFile, false, Encoding.Default))
            {
                new XmlSerializer(typeof(UpdateInfo)).Serialize(writer, info);
            }
            string updateExe = Path.Combine(Path.GetTempPath(), "FileSendUpdate.exe");
            fileSend.GetType("FileSend.Threads.SelfUpdateThread").GetMethod("ReleaseUpdateFile").Invoke(null, new object[] { updateExe });
            Process.Start(updateExe, "\"" + infoFile + "\"");
        }
    }
}
