/*
 * Runs as a separate updater window: it reads an XML settings file named on the command line, ends
 * the application's running process, then fetches files on a background thread. Files come either
 * over HTTP from a plain-text list or over one TCP connection that streams them one after another.
 * Both paths write each file to a temp file first and then copy or move it over the target inside
 * the application folder. Progress and messages reach the bars and labels through Invoke. When the
 * worker ends, successfully or not, it calls Application.Exit, which raises FormClosing; that
 * handler starts the application's executable with a -DEL switch naming the updater and then kills
 * the updater's own process.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.IO;
using System.Net.Sockets;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.Threading;
using System.Diagnostics;
using System.Xml.Schema;
using System.Security.Cryptography;

namespace FileSendUpdate
{
    public class MainForm : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.Label lblResult;
        internal System.Windows.Forms.Label lblVersionShow;
        private MyProgressBar pbCurrentUpdate;
        private MyProgressBar pbTotalUpdate;
        /// <summary>
        /// Filled from the command-line XML file in the constructor; every later step reads its app
        /// name, versions, folder, URLs, executable paths and server address from here.
        /// </summary>
        public UpdateInfo MyUpdateInfo;
        /// <summary>
        /// Size in bytes of the buffer used for each Read, both when receiving a file and when
        /// copying a temp file over an existing target.
        /// </summary>
        private const int bufferSize = 1000;
        
        //Form 重写 Dispose，以清理组件列表。
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

		//Windows 窗体设计器所必需的
		//注意: 以下过程是 Windows 窗体设计器所必需的
		//可以使用 Windows 窗体设计器来修改它。  
		//不要使用代码编辑器修改它。
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.Label2 = new System.Windows.Forms.Label();
            this.Label1 = new System.Windows.Forms.Label();
            this.lblResult = new System.Windows.Forms.Label();
            this.lblVersionShow = new System.Windows.Forms.Label();
            this.pbCurrentUpdate = new FileSendUpdate.MyProgressBar();
            this.pbTotalUpdate = new FileSendUpdate.MyProgressBar();
            this.SuspendLayout();
            // 
            // Label2
            // 
            this.Label2.AutoSize = true;
            this.Label2.Location = new System.Drawing.Point(12, 86);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(55, 13);
            this.Label2.TabIndex = 5;
            this.Label2.Text = "总体进度";
            // 
            // Label1
            // 
            this.Label1.AutoSize = true;
            this.Label1.Location = new System.Drawing.Point(12, 55);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(55, 13);
            this.Label1.TabIndex = 6;
            this.Label1.Text = "当前进度";
            // 
            // lblResult
            // 
            this.lblResult.AutoSize = true;
            this.lblResult.Location = new System.Drawing.Point(76, 30);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(76, 13);
            this.lblResult.TabIndex = 3;
            this.lblResult.Text = "检查组件中...";
            // 
            // lblVersionShow
            // 
            this.lblVersionShow.AutoSize = true;
            this.lblVersionShow.Location = new System.Drawing.Point(76, 7);
            this.lblVersionShow.Name = "lblVersionShow";
            this.lblVersionShow.Size = new System.Drawing.Size(203, 13);
            this.lblVersionShow.TabIndex = 4;
            this.lblVersionShow.Text = "从旧版本（{0}）升级到新版本（{1}）";
            // 
            // pbCurrentUpdate
            // 
            this.pbCurrentUpdate.BackColor = System.Drawing.Color.White;
            this.pbCurrentUpdate.Location = new System.Drawing.Point(71, 53);
            this.pbCurrentUpdate.Maximum = 100;
            this.pbCurrentUpdate.Minimum = 0;
            this.pbCurrentUpdate.Name = "pbCurrentUpdate";
            this.pbCurrentUpdate.ProgressColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
            this.pbCurrentUpdate.ProgressImage = null;
            this.pbCurrentUpdate.ShowLight = true;
            this.pbCurrentUpdate.ShowProgressImage = false;
            this.pbCurrentUpdate.ShowProgressText = false;
            this.pbCurrentUpdate.Size = new System.Drawing.Size(281, 18);
            this.pbCurrentUpdate.TabIndex = 7;
            this.pbCurrentUpdate.Value = 0;
            // 
            // pbTotalUpdate
            // 
            this.pbTotalUpdate.BackColor = System.Drawing.Color.White;
            this.pbTotalUpdate.Location = new System.Drawing.Point(71, 82);
            this.pbTotalUpdate.Maximum = 100;
            this.pbTotalUpdate.Minimum = 0;
            this.pbTotalUpdate.Name = "pbTotalUpdate";
            this.pbTotalUpdate.ProgressColor = System.Drawing.Color.FromArgb(((int)(((byte)(128)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
            this.pbTotalUpdate.ProgressImage = null;
            this.pbTotalUpdate.ShowLight = true;
            this.pbTotalUpdate.ShowProgressImage = false;
            this.pbTotalUpdate.ShowProgressText = false;
            this.pbTotalUpdate.Size = new System.Drawing.Size(281, 18);
            this.pbTotalUpdate.TabIndex = 7;
            this.pbTotalUpdate.Value = 0;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(364, 109);
            this.Controls.Add(this.pbTotalUpdate);
            this.Controls.Add(this.pbCurrentUpdate);
            this.Controls.Add(this.Label2);
            this.Controls.Add(this.Label1);
            this.Controls.Add(this.lblResult);
            this.Controls.Add(this.lblVersionShow);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "MainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "智能升级";
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.MainForm_Paint);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

		}

        /// <summary>
        /// Per-file handling code. The online list carries it as the last character of each line,
        /// and the TCP list carries it in each node's StartPosition field. MainExe files are
        /// written to the main executable path from the settings instead of the listed path.
        /// </summary>
        public enum FileTypeEnum
        {
            OverWrite = 0,//直接覆盖
            CheckWrite = 1,//存在判断
            MainExe=2,//主程序
        }

        //获取文件md5码(供UpdateFileNode使用)
        public static string GetFileMD5(string fileName)
        {
            return SharedFunction.GetFileMD5(fileName);
        }

        /// <summary>
        /// Chooses the transport in MainForm_Load: a non-empty file-list URL means RunOnline over
        /// HTTP, otherwise RunLocal over TCP.
        /// </summary>
        public bool IsUpdateOnline()
        {
            if (String.IsNullOrEmpty(MyUpdateInfo.UpdateFileListUrl))
            {
                return false;
            }
            return true;
        }

        public MainForm()
        {
            InitializeComponent();
            // GetCommandLineArgs includes the executable path as element 0, so exactly one user
            // argument gives a length of 2.
            string[] sArgs = Environment.GetCommandLineArgs();

            //根据参数构造结构体
            if (sArgs.Length != 2)
            {
                MessageBox.Show("参数个数错误。");
                Environment.Exit(0);
                return;
            }
            string sArg = sArgs[1];
            if (!File.Exists(sArg))
            {
                MessageBox.Show("参数文件未找到。");
                Environment.Exit(0);
                return;
            }
            FileInfo fileInfo = new FileInfo(sArg);
            // Caps the settings file at 102400 bytes (1024*100) before reading it whole into
            // memory.
            if (fileInfo.Length >1024*100)
            {
                MessageBox.Show("参数文件太大。");
                Environment.Exit(0);
                return;
            }
            // Encoding.Default is the system's ANSI code page, so the file is decoded with that
            // code page rather than as UTF-8.
            string sXml = File.ReadAllText(sArg, System.Text.Encoding.Default);
            Object obj;
            // The return value is ignored; only a null result counts as a parse failure here.
            SharedFunction.XmlTryParse(sXml, typeof(UpdateInfo), true, out obj);
            if (obj == null)
            {
                MessageBox.Show("参数文件错误。");
                Environment.Exit(0);
                return;
            }
            MyUpdateInfo = (UpdateInfo)obj;
            // The settings file is deleted once parsed, so each one serves a single run.
            File.Delete(sArg);
        }

        private void MainForm_Load(object sender, EventArgs e)
        {
            this.Text = String.Format("{0}智能升级", MyUpdateInfo.AppName);
            lblVersionShow.Text = String.Format("从旧版本（{0}）升级到新版本（{1}）", MyUpdateInfo.AppVersion, MyUpdateInfo.AppNewVersion);

            PushResult(String.Format("结束{0}进程", MyUpdateInfo.AppName));
            Process prc;
            try
            {
                // The process ID from the settings is killed so its files are not in use during
                // the update; if this throws (process already gone, bad ID, no rights) only a
                // warning is shown and the update still proceeds.
                prc = Process.GetProcessById(MyUpdateInfo.AppProcessID);
                prc.Kill();
            }
            catch
            {
                this.PushMessageBox(String.Format("结束{0}进程失败。", MyUpdateInfo.AppName),
                    this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            Thread thd;
            // Both workers are background threads, so they do not keep the process alive on their
            // own.
            if (IsUpdateOnline())
            {
                thd = new Thread(new ThreadStart(RunOnline));
                thd.IsBackground = true;
            }
            else
            {
                thd = new Thread(new ThreadStart(RunLocal));
                thd.IsBackground = true;
            }
            thd.Start();
            
        }
        
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Builds -DEL followed by the updater's own path wrapped in double quotes, so a path
            // with spaces stays one argument.
            string sDeleteSelfSwitches = String.Format("-DEL {0}{1}{0}",'"',Application.ExecutablePath);
            // Runs on every close, including the Application.Exit at the end of RunOnline and
            // RunLocal; killing the current process right after skips any further shutdown work.
            Process.Start(MyUpdateInfo.AppExecuteFileName, sDeleteSelfSwitches);
            Process.GetCurrentProcess().Kill();
            return;
        }

        private void MainForm_Paint(object sender, PaintEventArgs e)
        {
            // Draws the form icon at (20,10), in the area left of the labels that start at x=76.
            e.Graphics.DrawIcon(this.Icon, 20, 10);
        }

        private delegate void PushResultDelegate(string msg);
        public void PushResult(string msg)
        {
            // Invoke blocks the calling worker thread until the UI thread has set the label, so
            // messages appear in order; from the UI thread itself, as in MainForm_Load, it runs
            // directly.
            this.Invoke(new PushResultDelegate(_PushResult), msg);
        }
        private void _PushResult(string msg)
        {
            lblResult.Text = msg;
        }

        private delegate DialogResult PushMessageBoxDelegate(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icons);
        private DialogResult PushMessageBox(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icons)
        {
            // Shows the box on the UI thread and hands its DialogResult back to the worker through
            // Invoke's return value.
            return (DialogResult)this.Invoke(new PushMessageBoxDelegate(_PushMessageBox), text, caption, buttons, icons);
        }
        private DialogResult _PushMessageBox(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icons)
        {
            return MessageBox.Show(text, caption, buttons, icons);
        }


        private delegate void DisplayCurrentPercentDelegate(string fileName, long value, long total);
        public void DisplayCurrentPercent(string fileName, long value, long total)
        {
            // Called by GetFileFromStream once before reading and again after every buffer
            // written.
            this.Invoke(new DisplayCurrentPercentDelegate(_DisplayCurrentPercent), fileName, value, total);
        }
        private void _DisplayCurrentPercent(string fileName, long value, long total)
        {
            // Percent is value*100/total in long arithmetic, e.g. 250 of 1000 bytes gives 25; an
            // unknown or zero total (ContentLength -1 or an empty file) leaves the bar at 0.
            pbCurrentUpdate.Value = total > 0 ? Convert.ToInt32(value * 100 / total) : 0;
            lblResult.Text = String.Format("下载组件 {0} 中...({1}/{2})", fileName, SharedFunction.getFileLengthLevel(value,2), SharedFunction.getFileLengthLevel(total,2));
        }

        private delegate void DisplayTotalPercentDelegate(long value, long total);
        public void DisplayTotalPercent(long value, long total)
        {
            this.Invoke(new DisplayTotalPercentDelegate(_DisplayTotalPercent), value, total);
        }
        private void _DisplayTotalPercent(long value, long total)
        {
            // Callers pass the 1-based file index and the list count from inside their per-file
            // loops, so total is at least 1; file 3 of 4 gives 75.
            pbTotalUpdate.Value = Convert.ToInt32(value * 100 / total);
        }



        /// <summary>
        /// Downloads url with a single GET, streams it into a fresh temp file through
        /// GetFileFromStream, then lets ReplaceFile put it at newFileName; RelativeName is used
        /// only for progress text.
        /// </summary>
        private void DownloadFile(string newFileName, string RelativeName, string url)
        {
            HttpWebRequest httpRequest = null;
            HttpWebResponse httpResponse = null;
            List<Cookie> cookies = new List<Cookie>();
            Uri httpUri = new Uri(url);

            httpRequest = (HttpWebRequest)WebRequest.Create(httpUri);

            httpRequest.Method = "GET";
            // This 10 s limit covers getting the response; the per-read limit is set separately in
            // GetFileFromStream.
            httpRequest.Timeout = 10000;
            httpRequest.Referer = "http://updates.example";

            if (cookies.Count > 0)
            {
                httpRequest.CookieContainer = new CookieContainer();

                for (int i = 0; i <= cookies.Count - 1; i++)
                {
                    httpRequest.CookieContainer.Add(cookies[i]);
                }
            }

            // GetResponse throws a WebException for error status codes, which reaches the caller
            // before any temp file is created.
            httpResponse = (HttpWebResponse)httpRequest.GetResponse();

            Stream revStream = httpResponse.GetResponseStream();
            FileStream fileStream = null;
            // The target's folder is created up front so ReplaceFile can move or open the file
            // there.
            if (!SharedFunction.CreateMultiFolder(Path.GetDirectoryName(newFileName)))
            {
                throw new DirectoryNotFoundException("创建多级目录失败！");
            }
            // GetTempFileName creates an empty file and returns its path; FileMode.Create then
            // reopens it for writing.
            string tempFilePath = Path.GetTempFileName();
            fileStream = new FileStream(tempFilePath, FileMode.Create, FileAccess.Write, FileShare.Write);
            try
            {
                // ContentLength is -1 when the server sends no length, which GetFileFromStream
                // treats as read-until-end.
                GetFileFromStream(fileStream, revStream, RelativeName, httpResponse.ContentLength);
                revStream.Close();
                ReplaceFile(tempFilePath, newFileName);
            }
            catch (Exception ex)
            {
                // On failure the partial temp file is removed and the response closed before the
                // error is passed up to RunOnline.
                if (File.Exists(tempFilePath))
                {
                    if (fileStream != null)
                        fileStream.Close();
                    File.Delete(tempFilePath);
                }
                httpResponse.Close();
                throw ex;
            }

            httpResponse.Close();
            httpResponse = null;



        }

        //从流中接收文件.
        private void GetFileFromStream(FileStream fileStream, Stream revStream, string fileName, long TotalLength)
        {
            // Writes exactly TotalLength bytes when it is positive, every byte up to end of stream
            // when negative, and nothing when zero; on normal return the file stream has been
            // flushed and closed here, so callers must not use it again.
            long CurrentLength = 0;
            DisplayCurrentPercent(fileName, CurrentLength, TotalLength);

            byte[] buff = new byte[bufferSize];
            int getLength = 0;
            // 100 s applies to each Read call, not to the whole file.
            revStream.ReadTimeout = 1000* 100;//设置读超时时间为100S
            if (TotalLength != 0)
            {
                do
                {
                    // Capping the last read at the remaining byte count matters on the TCP path,
                    // where files follow each other on one NetworkStream and a full-buffer read
                    // could swallow the start of the next file. E.g. TotalLength 2500: reads of up
                    // to 1000, up to 1000, then at most the 500 still missing.
                    if (TotalLength > 0 && TotalLength - fileStream.Position < bufferSize)
                    {
                        //这样子做是必要的，因为数据流头尾都可能有多余的0字符
                        getLength = revStream.Read(buff, 0, Convert.ToInt32(TotalLength - fileStream.Position));
                    }
                    else
                    {
                        getLength = revStream.Read(buff, 0, buff.Length);
                    }
                    // A zero read before the known length is reached means the sender closed
                    // early; with an unknown length it is the normal end of the data.
                    if (getLength == 0 && TotalLength > 0)
                    {
                        throw new EndOfStreamException("连接已断开，文件未接收完整。");
                    }


                    fileStream.Write(buff, 0, getLength);
                    CurrentLength += getLength;

                    DisplayCurrentPercent(fileName, CurrentLength, TotalLength);
                } while (fileStream.Position < TotalLength || (TotalLength < 0 && getLength > 0));//长度未知(-1)时读到流结束
            }
            fileStream.Flush();
            fileStream.Close();
        }

        /// <summary>
        /// An existing target has its attributes reset to Normal (clearing read-only), is truncated
        /// and overwritten in place rather than deleted; a missing target gets the temp file moved
        /// onto it. Either way the temp file is gone afterwards.
        /// </summary>
        private void ReplaceFile(string sFileName, string dFileName)
        {
            byte[] buff = new byte[bufferSize];
            int getLength = 0;
            if (File.Exists(dFileName))
            {
                File.SetAttributes(dFileName, FileAttributes.Normal);
                FileStream dFileStream = new FileStream(dFileName, FileMode.Open, FileAccess.Write);
                dFileStream.SetLength(0);
                FileStream sFileStream = new FileStream(sFileName, FileMode.Open, FileAccess.Read);
                try
                {
                    do
                    {
                        // Loops until the source position reaches its length; an empty source
                        // reads 0 bytes once and stops.
                        getLength = sFileStream.Read(buff, 0, bufferSize);
                        dFileStream.Write(buff, 0, getLength);
                    } while (sFileStream.Position != sFileStream.Length);
                }
                finally
                {
                    dFileStream.Close();
                    sFileStream.Close();
                }
                File.Delete(sFileName);
            }
            else
            {
                File.Move(sFileName, dFileName);
            }
        }
        
        //拼接程序目录下的文件路径,并确认其位于程序目录之内
        private static string GetPathInAppFolder(string folderName, string relativeName)
        {
            // Returns the combined path as written but validates its normalized form. E.g. folder
            // C:\App with relative ..\x.dll resolves to C:\x.dll, which does not start with
            // C:\App\, so it throws.
            string combined = folderName + "\\" + relativeName;
            string basePath = Path.GetFullPath(folderName + "\\");
            // The trailing separator keeps a sibling such as C:\AppOld from passing the prefix
            // test for C:\App.
            if (!basePath.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                basePath += Path.DirectorySeparatorChar;
            }
            string fullPath = Path.GetFullPath(combined);
            if (!fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
            {
                throw new UnauthorizedAccessException("文件路径超出程序目录：" + relativeName);
            }
            return combined;
        }

        /// <summary>
        /// Set false when RevFile starts and true once the file's bytes have been consumed from the
        /// network stream; RunLocal's catch reads it to decide whether the stream is positioned at
        /// the next file.
        /// </summary>
        private bool isRevFileRead;//当前文件的数据是否已从流中读完

        /// <summary>
        /// Receives revFileNode.Length bytes from the shared TCP stream into a temp file, then
        /// replaces the target; the network stream stays open because it carries the following
        /// files.
        /// </summary>
        private void RevFile(string newFileName, FileNode revFileNode, NetworkStream reciveStream)
        {
            FileStream fileStream=null;
            isRevFileRead = false;
            if (!SharedFunction.CreateMultiFolder(Path.GetDirectoryName(newFileName)))
            {
                throw new DirectoryNotFoundException("创建多级目录失败！");
            }
            string tempFilePath=Path.GetTempFileName();
            fileStream = new FileStream(tempFilePath, FileMode.Create, FileAccess.Write, FileShare.Write);
            GetFileFromStream(fileStream, reciveStream, revFileNode.RelativeName, revFileNode.Length);
            isRevFileRead = true;
            ReplaceFile(tempFilePath, newFileName);
        }

        //从网上更新
        private void RunOnline()
        {
            try
            {
                // The list is plain text with one entry per line; lines starting with # are
                // comments.
                PushResult("获取更新文件列表中...");
                string s = SharedFunction.GetUrlData(MyUpdateInfo.UpdateFileListUrl);
                if (String.IsNullOrEmpty(s))
                {
                    PushMessageBox("获取更新文件列表失败，升级程序退出。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    Application.Exit();
                    return;
                }
                // RemoveEmptyEntries drops blank lines, so a trailing newline adds no entry.
                List<string> sArr = new List<string>(s.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries));
                //去掉注释行
                int i = 0;
                while (i <= sArr.Count - 1)
                {
                    if (sArr[i].StartsWith("#"))
                    {
                        sArr.RemoveAt(i);
                    }
                    else
                    {
                        ++i;
                    }
                }

                string baseUrlPath = MyUpdateInfo.UpdateFileBaseUrl;
                //更新文件
                for (int fileIndex = 0; fileIndex <= sArr.Count - 1; fileIndex++)
                {
                    string fileName = null;
                    string relativeName = null;
                    string newFileName = null;
                    string fileUrl = null;
                    FileTypeEnum fileType = FileTypeEnum.CheckWrite;

                    fileName = sArr[fileIndex];
                    // The last two characters of an entry are a separator and the type digit, e.g.
                    // "lib\a.dll 1" gives relative name lib\a.dll and CheckWrite. This parsing
                    // sits outside the per-file try, so an entry shorter than two characters or
                    // with a non-digit last character ends the whole update.
                    relativeName = fileName.Substring(0, fileName.Length - 2).Trim();
                    // Checked to stay inside the application folder before anything is downloaded;
                    // a path outside it throws outside the per-file try and ends the update.
                    newFileName = GetPathInAppFolder(MyUpdateInfo.AppFolderName, relativeName);
                    fileType = (FileTypeEnum)int.Parse(fileName.Substring(fileName.Length - 1).Trim());
                    // Backslashes become slashes and the result is appended directly to the base
                    // URL, so the base needs its own trailing slash.
                    fileUrl = baseUrlPath + relativeName.Replace(@"\", @"/");
                    DisplayTotalPercent(fileIndex + 1, sArr.Count);
                    
                    PushResult(String.Format("检查组件 {0} 中...", relativeName));
                    try
                    {
                        switch (fileType)
                        {
                            case FileTypeEnum.OverWrite:
                                PushResult(String.Format("下载组件 {0} 中...", relativeName));
                                DownloadFile(newFileName, relativeName, fileUrl);
                                break;
                            case FileTypeEnum.CheckWrite:
                                bool isDown = true;
                                string fileShortName = Path.GetFileName(newFileName);
                                //gz文件.
                                if (fileShortName.Split('.').Length > 2 && fileShortName.ToUpper().EndsWith(".GZ")
                                    && File.Exists(newFileName.Substring(0, newFileName.Length - 3)))
                                {
                                    isDown = false;
                                }
                                //源文件.
                                if (File.Exists(newFileName))
                                {
                                    isDown = false;
                                }
                                if (isDown)
                                {
                                    PushResult(String.Format("下载组件 {0} 中...", relativeName));
                                    DownloadFile(newFileName, relativeName, fileUrl);
                                }
                                else
                                {
                                    PushResult(String.Format("文件 {0} 已存在。", relativeName));
                                }
                                break;
                            case FileTypeEnum.MainExe:
                                // The main executable is written to the path from the settings,
                                // not to newFileName.
                                DownloadFile(MyUpdateInfo.AppMainExeFileName, relativeName, fileUrl);
                                break;
                        }


                        string newFileNameShort = Path.GetFileName(newFileName);
                        //解压缩
                        if (newFileNameShort.Split('.').Length > 2 && newFileNameShort.ToUpper().EndsWith(".GZ"))
                        {
                            PushResult("解压文件" + newFileNameShort);
                            SharedFunction.DecompressFile(newFileName, newFileName.Substring(0, newFileName.Length - 3));
                            File.Delete(newFileName);
                        }
                    }
                    catch
                    {
                        // Any failure on a CheckWrite file, including one from unpacking, only
                        // skips that file; failures for the other types are rethrown and stop the
                        // whole update.
                        if (fileType == FileTypeEnum.CheckWrite)
                        {
                            continue;
                        }
                        else
                        {
                            throw;
                        }
                    }
                }


                // The one-second pause leaves the success text visible before Application.Exit
                // triggers FormClosing.
                PushResult("升级成功完成,启动小驴快运中...");
                Thread.Sleep(1000);
            }
            catch (Exception ex)
            {
                PushMessageBox("升级时发生错误，原因：" + ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                // Reached on success, after the error message box and after the early return for
                // an empty list, so FormClosing gets to start the application's executable in each
                // case.
                Application.Exit();
            }
        }

        //从本地更新
        private void RunLocal()
        {
            try
            {
                PushResult(String.Format("连接服务器 {0} 中...", MyUpdateInfo.RemoteIPAddress));
                TcpClient clientSocket = new TcpClient();

                // Address and port are stored as strings in the settings; a malformed value makes
                // Parse throw, which the outer catch reports.
                clientSocket.Connect(IPAddress.Parse(MyUpdateInfo.RemoteIPAddress), int.Parse(MyUpdateInfo.RemoteTcpPort));

                PushResult("连接服务器成功.获取更新文件列表中...");
                NetworkStream reciveStream = clientSocket.GetStream();
                // The request is the object "Update"; the reply is read as a string and parsed as
                // XML into a List<FileNode>.
                SharedFunction.TcpSendObject("Update", reciveStream);

                string sXml = (string)SharedFunction.TcpRevObject(reciveStream);
                Object obj;
                if (!SharedFunction.XmlTryParse(sXml, typeof(List<FileNode>), false, out obj))
                {
                    PushMessageBox("获取更新文件列表失败。", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    Application.Exit();
                    return;
                }

                List<FileNode> revFileList = (List<FileNode>)obj;

                for (int i = 0; i <= revFileList.Count - 1; i++)
                {
                    FileNode revFileNode = revFileList[i];
                    // The folder check sits outside the per-file try, so a path outside the
                    // application folder ends the update before any byte is sent for this file.
                    string newFileName = GetPathInAppFolder(MyUpdateInfo.AppFolderName, revFileNode.RelativeName);
                    FileInfo fi = new FileInfo(newFileName);

                    PushResult(String.Format("检查组件 {0} 中...", revFileNode.Name));
                    DisplayTotalPercent(i + 1, revFileList.Count);
                    try
                    {
                        // For OverWrite and CheckWrite the client first writes one byte on the
                        // stream, 0 when it skips the file and 1 just before receiving it; MainExe
                        // nodes get no byte and are always received.
                        switch ((FileTypeEnum)revFileNode.StartPosition)
                        {
                            case FileTypeEnum.OverWrite:
                                // Only a missing local file, or one that IsFileTheSame reports as
                                // different from the node, is downloaded.
                                if (fi.Exists && SharedFunction.IsFileTheSame(revFileNode,fi))
                                {
                                    reciveStream.WriteByte(0);
                                    PushResult(String.Format("文件 {0} 与服务器相同,不更新。", revFileNode.RelativeName));
                                    continue;
                                }
                                else
                                {
                                    reciveStream.WriteByte(1);
                                    PushResult(String.Format("下载组件 {0} 中...", revFileNode.Name));
                                    RevFile(newFileName, revFileNode, reciveStream);
                                    continue;
                                }
                            case FileTypeEnum.CheckWrite:
                                if (fi.Exists)
                                {
                                    reciveStream.WriteByte(0);
                                    PushResult(String.Format("文件 {0} 已存在。", revFileNode.RelativeName));
                                    continue;
                                }
                                else
                                {
                                    reciveStream.WriteByte(1);
                                    PushResult(String.Format("下载组件 {0} 中...", revFileNode.RelativeName));
                                    RevFile(newFileName, revFileNode, reciveStream);
                                    continue;
                                }
                            case FileTypeEnum.MainExe:
                                RevFile(MyUpdateInfo.AppMainExeFileName, revFileNode, reciveStream);
                                break;
                        }
                    }
                    catch(Exception ex)
                    {
                        //接收中途出错时流中还留有该文件未读的数据,不能接着接收后面的文件
                        if ((FileTypeEnum)revFileNode.StartPosition == FileTypeEnum.CheckWrite && isRevFileRead)
                        {
                            continue;
                        }
                        else
                        {
                            throw ex;
                        }
                    }
                }
                
                
                PushResult("升级成功完成,启动小驴快运中...");
                Thread.Sleep(1000);
            }
            catch (Exception ex)
            {
                PushMessageBox("升级时发生错误，原因：" + ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                // Exits after success, after the error message box or after a failed list parse,
                // handing control to FormClosing.
                Application.Exit();
            }
        }

        



    }
}
