/*
 * Receives one file or a whole folder tree from a remote user on a worker thread, writing it under
 * the chat form's save folder and resuming from partial files on disk. Run registers the instance,
 * then steps through a handshake with the sender: it sends a control command, exchanges the
 * serialized node over the NetworkStream, and waits in WaitStateChange until another thread
 * changes the public MyState. While data arrives, DisplayProgress on a second thread reads the
 * length counters that RevFile updates. Success, cancel and error each end in Stop, which removes
 * the list row and closes file streams.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Net.Sockets;
using System.IO;
using System.Windows.Forms;
using FileSend.Forms;

namespace FileSend.Threads
{
    public class RevFileThread
    {
        /// <summary>
        /// Largest chunk read from the socket at once; RevFile also caps the last read of each file
        /// to the bytes still missing.
        /// </summary>
        private const int bufferSize = 1000;
        private ChatForm faForm = null;
        private UserNode faUN = null;
        /// <summary>
        /// Exactly one of rootFileNode and rootFolderNode is set, by the chosen constructor;
        /// IsFileThread tests which, and ThreadKey and ThreadName follow that choice.
        /// </summary>
        private FileNode rootFileNode = null;
        private FolderNode rootFolderNode = null;
        private NetworkStream remoteStream = null;
        private string baseFolder = null;
        /// <summary>
        /// Byte total of the whole transfer, set in Run before receiving; DisplayProgress loops
        /// until CurrentLength reaches it.
        /// </summary>
        public long TotalLength = 0;
        /// <summary>
        /// Bytes present so far: resumed bytes already on disk plus bytes received. Written by the
        /// receive thread and read by the progress thread.
        /// </summary>
        public long CurrentLength = 0;
        /// <summary>
        /// Sum of the resumed start positions; subtracted in the speed calculation so bytes that
        /// never crossed the network don't inflate the rate.
        /// </summary>
        public long BreakPointLength = 0;

        /// <summary>
        /// Stages of the transfer: Wait and CheckBreakPoint are handshake stages, Reving covers the
        /// data phase, and the other values end the transfer.
        /// </summary>
        public enum ThreadStateEnum
        {
            Wait,
            Reving,
            CheckBreakPoint,
            RemoteCancel,
            SelfCancel,
            Error,
            Success
        }

        /// <summary>
        /// Public so other code can advance the handshake or cancel; WaitStateChange,
        /// DisplayProgress and RevFile each poll it.
        /// </summary>
        public ThreadStateEnum MyState = ThreadStateEnum.Wait;

        private bool IsFileThread
        {
            get { return !(this.rootFileNode == null); }
        }

        /// <summary>
        /// Full name of the root node, sent as the last field of every control command so the
        /// sender can match it to its transfer.
        /// </summary>
        private string ThreadKey
        {
            get
            {
                if (IsFileThread)
                {
                    return this.rootFileNode.FullName;
                }
                else
                {
                    return this.rootFolderNode.FullName;
                }
            }
        }

        /// <summary>
        /// Short name; joined with the user's UID it forms the key in the parent form's receive
        /// list.
        /// </summary>
        private string ThreadName
        {
            get
            {
                if (IsFileThread)
                {
                    return this.rootFileNode.Name;
                }
                else
                {
                    return this.rootFolderNode.Name;
                }
            }
        }

        private ListViewItem newLvi;

        /// <summary>
        /// One receive buffer, reused for every chunk of every file in this transfer.
        /// </summary>
        private byte[] newBytes = new byte[bufferSize];

        /// <summary>
        /// The root node is assigned before InitThread because that call starts Run at once, and
        /// Run reads IsFileThread immediately.
        /// </summary>
        public RevFileThread(ChatForm fatherForm, UserNode fatherNode, ListViewItem newLvi, NetworkStream ns, FileNode rootFileNode)
        {
            this.rootFileNode = rootFileNode;
            InitThread(fatherForm, fatherNode, ns, newLvi);
        }

        public RevFileThread(ChatForm fatherForm, UserNode fatherNode, ListViewItem newLvi, NetworkStream ns, FolderNode rootFolderNode)
        {
            this.rootFolderNode = rootFolderNode;
            InitThread(fatherForm, fatherNode, ns, newLvi);
        }

        /// <summary>
        /// Stores the UI and network references, captures the save folder, then starts Run on a new
        /// thread, so the constructor returns while the handshake is still waiting.
        /// </summary>
        private void InitThread(ChatForm fatherForm, UserNode fatherNode, NetworkStream ns, ListViewItem newLvi)
        {
            this.faForm = fatherForm;
            this.faUN = fatherNode;
            this.remoteStream = ns;
            this.newLvi = newLvi;
            this.baseFolder = faForm.SaveFolderPath;
            Thread t = new Thread(new ThreadStart(Run));
            t.Start();
        }

        /// <summary>
        /// Called on success, on failure and on both cancel paths, sometimes more than once.
        /// List-view changes are marshalled to the UI thread, and any exception from that is
        /// dropped, so the streams are still closed afterwards.
        /// </summary>
        public void Stop()
        {
            if (SharedFunction.IsFormExist(this.faForm))
            {
                try
                {
                    this.faForm.Invoke(new StopDelegate(_Stop));
                }
                catch (Exception)
                {
                }
            }
            // Closes the single file's stream or, for a folder, every file stream in the tree;
            // CloseFile skips streams that are already closed.
            if (IsFileThread)
            {
                CloseFile(this.rootFileNode, this.rootFileNode.FullName);
            }
            else
            {
                FolderNode.TraversalFileNodeDelegate traversalFileRevNodeMethod = new FolderNode.TraversalFileNodeDelegate(CloseFile);
                this.rootFolderNode.TraversalFileNode(traversalFileRevNodeMethod, this.rootFolderNode.FullName);
            }
        }

        private delegate void StopDelegate();
        /// <summary>
        /// Runs on the UI thread through Invoke; hides the transfer group box once neither the
        /// receive list nor the send list has rows left.
        /// </summary>
        private void _Stop()
        {
            this.newLvi.ListView.Items.Remove(newLvi);
            if (this.faForm.lvRevFile.Items.Count + this.faForm.lvSendFile.Items.Count == 0)
            {
                this.faForm.ShowSendFileGroupBox(false);
            }
        }

        #region 显示进度
        /// <summary>
        /// Runs on its own thread. Once a second it writes percent and total size to column 1 and
        /// the speed to column 2, and it checks the state every 100 ms.
        /// </summary>
        private void DisplayProgress()
        {
            DateTime refreshTime = DateTime.Now;
            long oldLength = 0;
            do
            {
                TimeSpan ts = DateTime.Now - refreshTime;
                if (ts.TotalSeconds > 1)
                {
                    // For 512 KB received out of 2048 KB the text starts with 25%. If TotalLength
                    // is 0, the first pass skips the update because less than a second has passed,
                    // and the loop condition 0 < 0 ends the loop.
                    string v = ((this.CurrentLength * 100.0f) / this.TotalLength).ToString("N0") + "% | " + SharedFunction.getFileLengthLevel(this.TotalLength, 2);
                    this.faForm.ChangeListViewItemText(this.newLvi, v, 1);

                    // Speed counts only bytes received since the last refresh: with 1000 resumed
                    // bytes, CurrentLength 4000 and oldLength 1000, 2000 bytes over 1.25 s gives
                    // 1600 B/s.
                    long lRevSpeed = System.Convert.ToInt64((CurrentLength - BreakPointLength - oldLength) / (DateTime.Now - refreshTime).TotalSeconds);
                    this.faForm.ChangeListViewItemText(this.newLvi, SharedFunction.getFileLengthLevel(lRevSpeed, 2) + "/s", 2);
                    refreshTime = DateTime.Now;
                    oldLength = CurrentLength - BreakPointLength;
                }

                // Cancel states end the loop here and run the matching handler; Error, set in
                // Run's catch, ends it through the loop condition instead.
                if (this.MyState == ThreadStateEnum.SelfCancel)
                {
                    WhenSelfCancel();
                    return;
                }
                else if (this.MyState == ThreadStateEnum.RemoteCancel)
                {
                    WhenRemoteCancel();
                    return;
                }
                else
                {
                    Thread.Sleep(100);
                }
            }
            while (CurrentLength < TotalLength && this.MyState != ThreadStateEnum.Error);
        }

        /// <summary>
        /// Tells the sender that the receiver cancelled, but only while the user is online. It then
        /// reports the rejection in the chat and tears down through Stop.
        /// </summary>
        private void WhenSelfCancel()
        {
            if (this.faUN.IsUserOnline())
            {
                SharedFunction.SendFileSendControlCmd(this.faUN.MyIPEndPoint, new string[] { "FileSend", "RevCancel", this.ThreadKey });
            }

            if (SharedFunction.IsFormExist(this.faForm))
            {
                if (IsFileThread)
                {
                    this.faForm.InsertSystemMessage(string.Format("您拒绝接收文件“{0}”({1})，文件传输失败。", this.rootFileNode.Name, SharedFunction.getFileLengthLevel(this.rootFileNode.Length, 2)), ChatForm.InfoIcon.CriticalError);
                }
                else
                {
                    this.faForm.InsertSystemMessage(string.Format("您拒绝接收文件夹“{0}”({1})，文件传输失败。", this.rootFolderNode.Name, SharedFunction.getFileLengthLevel(this.rootFolderNode.getLength(), 2)), ChatForm.InfoIcon.CriticalError);
                }
            }
            Stop();
        }

        /// <summary>
        /// Same as WhenSelfCancel, except nothing is sent, because the sender started this cancel.
        /// </summary>
        private void WhenRemoteCancel()
        {
            if (SharedFunction.IsFormExist(this.faForm))
            {
                if (IsFileThread)
                {
                    this.faForm.InsertSystemMessage(string.Format("对方取消了文件“{0}”({1})的发送。", this.rootFileNode.Name, SharedFunction.getFileLengthLevel(this.rootFileNode.Length, 2)), ChatForm.InfoIcon.CriticalError);
                }
                else
                {
                    this.faForm.InsertSystemMessage(string.Format("对方取消了文件夹“{0}”({1})的发送。", this.rootFolderNode.Name, SharedFunction.getFileLengthLevel(this.rootFolderNode.getLength(), 2)), ChatForm.InfoIcon.CriticalError);
                }
            }
            Stop();
        }
        #endregion

        #region 文件操作
        /// <summary>
        /// Throws unless path resolves inside the save folder. A separator is appended to the
        /// trimmed root, so base D:\Recv doesn't match D:\RecvOld\a. Dot segments are resolved
        /// first, so D:\Recv\..\x becomes D:\x and is rejected.
        /// </summary>
        private void EnsureInBaseFolder(string path)
        {
            string root = Path.GetFullPath(this.baseFolder).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            string full = Path.GetFullPath(path);
            if (!full.StartsWith(root, StringComparison.OrdinalIgnoreCase))
            {
                throw new IOException(string.Format("路径“{0}”不在保存文件夹内", path));
            }
        }

        /// <summary>
        /// Looks for a partial copy to resume from. A non-empty file no longer than expected sets
        /// StartPosition to its length and stores its MD5. A longer file is deleted and the node's
        /// start position is left as it was. An empty file gives no breakpoint.
        /// </summary>
        private void CheckBreakPoint(FileNode tmpFileNode, string newFileName)
        {
            EnsureInBaseFolder(newFileName);
            if (File.Exists(newFileName))
            {
                FileInfo fi = new FileInfo(newFileName);
                if (fi.Length > 0)
                {
                    if (fi.Length > tmpFileNode.Length)
                    {
                        File.Delete(newFileName);
                        return;
                    }
                    // Both values reach the sender inside the node that Run sends with
                    // TcpSendObject.
                    tmpFileNode.MD5 = SharedFunction.GetFileMD5(newFileName);
                    tmpFileNode.StartPosition = fi.Length;
                }
            }
        }

        /// <summary>
        /// Copies the sender's timestamps and attributes onto the received file; Run calls it only
        /// after the file's stream is closed.
        /// </summary>
        private void SetFileAttrib(FileNode tmpFileNode, string newFileName)
        {
            EnsureInBaseFolder(newFileName);
            FileInfo fi = new FileInfo(newFileName);
            fi.CreationTime = tmpFileNode.CreationTime;
            fi.LastAccessTime = tmpFileNode.LastAccessTime;
            fi.LastWriteTime = tmpFileNode.LastWriteTime;
            fi.Attributes = tmpFileNode.Attributes;
        }
        #endregion

        #region 文件夹操作
        /// <summary>
        /// Builds the folder path from the parent path plus the node's name, the same way
        /// CreateFolder does, and copies the sender's times and attributes onto it.
        /// </summary>
        private void SetFolderAttrib(FolderNode tmpFolderNode, string fatherFolderName)
        {
            EnsureInBaseFolder(fatherFolderName + "\\" + tmpFolderNode.Name);
            DirectoryInfo di = new DirectoryInfo(fatherFolderName + "\\" + tmpFolderNode.Name);
            di.CreationTime = tmpFolderNode.CreationTime;
            di.LastAccessTime = tmpFolderNode.LastAccessTime;
            di.LastWriteTime = tmpFolderNode.LastWriteTime;
            di.Attributes = tmpFolderNode.Attributes;
            return;
        }
        #endregion

        #region 主功能函数
        /// <summary>
        /// Runs on the sender's confirmed node. If that node resumes from 0, any existing file is
        /// removed, with its attributes reset first so a read-only flag doesn't block the delete.
        /// </summary>
        private void CheckIsFileRight(FileNode tmpFileNode, string newFileName)
        {
            EnsureInBaseFolder(newFileName);
            if (tmpFileNode.StartPosition == 0 && File.Exists(newFileName))
            {
                File.SetAttributes(newFileName, FileAttributes.Normal);
                File.Delete(newFileName);
            }
        }

        /// <summary>
        /// Throws for any file of 4294967296 bytes or more, while 4294967295 passes. Run calls it
        /// only when the save drive is FAT32. Only the first character of the path is used, as the
        /// drive name in the message.
        /// </summary>
        private void CheckIsFileUp4GB(FileNode tmpFileNode, string newFileName)
        {
            if (tmpFileNode.Length >= 4294967296)
            {
                DriveInfo di = new DriveInfo(newFileName.Substring(0, 1));
                throw new IOException(string.Format("驱动器{0}的文件系统为FAT32，不支持大于4GB的文件", di.Name));
            }
        }

        /// <summary>
        /// Opens the target stream at the position where receiving continues. From 0, any old file
        /// is replaced and missing folders are created; otherwise the partial file is opened in
        /// place. A file longer than expected is cut to the expected length. The stream is kept on
        /// the node for RevFile and CloseFile.
        /// </summary>
        private void CreateOpenFile(FileNode tmpFileNode, string newFileName)
        {
            EnsureInBaseFolder(newFileName);
            if (File.Exists(newFileName))
            {
                // Clears read-only and similar attributes so the delete or the open for writing
                // below can succeed.
                File.SetAttributes(newFileName, FileAttributes.Normal);
            }
            FileStream fs;
            if (tmpFileNode.StartPosition == 0)
            {
                if (File.Exists(newFileName))
                {
                    File.Delete(newFileName);
                }
                SharedFunction.CreateMultiFolder(Path.GetDirectoryName(newFileName));
                fs = File.Create(newFileName);
            }
            else
            {
                fs = new FileStream(newFileName, FileMode.OpenOrCreate);
            }

            if (fs.Length > tmpFileNode.Length)
            {
                fs.SetLength(tmpFileNode.Length);
            }
            // With a 1000-byte partial file and StartPosition 1000, writing resumes at byte 1000.
            fs.Position = tmpFileNode.StartPosition;
            tmpFileNode.MyFileStream = fs;
        }

        /// <summary>
        /// Creates the folder and any missing parents below the given parent path.
        /// </summary>
        private void CreateFolder(FolderNode tmpFolderNode, string fatherFolderName)
        {
            EnsureInBaseFolder(fatherFolderName + "\\" + tmpFolderNode.Name);
            SharedFunction.CreateMultiFolder(fatherFolderName + "\\" + tmpFolderNode.Name);
            return;
        }

        /// <summary>
        /// Errors are swallowed because this also runs during teardown; a closed stream reports
        /// CanRead false, so repeat calls do nothing.
        /// </summary>
        private void CloseFile(FileNode tmpFileNode, string newFileName)
        {
            try
            {
                if (tmpFileNode.MyFileStream != null && tmpFileNode.MyFileStream.CanRead)
                {
                    tmpFileNode.MyFileStream.Flush();
                    tmpFileNode.MyFileStream.Close();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Checks every 100 ms until another thread moves MyState away from startState. While
        /// waiting, a lost user, an unreadable stream or a closed form sets RemoteCancel and
        /// throws. A move to a cancel state runs its handler and throws to abort Run; any other new
        /// state returns.
        /// </summary>
        private void WaitStateChange(ThreadStateEnum startState)
        {
            do
            {
                if (!(this.faUN.IsUserOnline() && this.remoteStream.CanRead && SharedFunction.IsFormExist(this.faForm)))
                {
                    this.MyState = ThreadStateEnum.RemoteCancel;
                    throw new Exception("对方已下线");
                }
                Thread.Sleep(100);
            }
            while (this.MyState == startState);

            if (this.MyState == ThreadStateEnum.SelfCancel)
            {
                WhenSelfCancel();
                throw new Exception("用户终止");
            }
            else if (this.MyState == ThreadStateEnum.RemoteCancel)
            {
                WhenRemoteCancel();
                throw new Exception("对方终止");
            }
        }

        /// <summary>
        /// Drives the whole transfer on the worker thread. Each stage sends RevAccept and then
        /// waits for the state to move on before the next stage, so the order of sends, node
        /// exchanges and waits must stay in step with the sender.
        /// </summary>
        private void Run()
        {
            try
            {
                // Registers this instance under UID plus name. If this throws, the finally block
                // still runs but removes an entry only when it is this instance.
                lock (faForm.faForm.htRevFileList) //同步线程资源锁
                {
                    faForm.faForm.htRevFileList.Add(this.faUN.UID + this.ThreadName, this);
                }
                // Five-second limits make a stalled socket throw inside RevFile instead of
                // blocking the thread indefinitely.
                this.remoteStream.WriteTimeout = 5000;
                this.remoteStream.ReadTimeout = 5000;

                #region 跟发送方交互，等待接收信号
                WaitStateChange(ThreadStateEnum.Wait); //等待用户界面选择“同意”或者“拒绝”

                // Resets to Wait so the next WaitStateChange waits for a fresh change rather than
                // the one just seen.
                this.MyState = ThreadStateEnum.Wait; //修改状态
                //发送接受信号
                SharedFunction.SendFileSendControlCmd(this.faUN.MyIPEndPoint, new string[] { "FileSend", "RevAccept", this.ThreadKey });
                // Read again so a save folder chosen while accepting replaces the one captured at
                // construction.
                this.baseFolder = faForm.SaveFolderPath; //更新路径
                if (!this.remoteStream.CanRead)
                {
                    throw new Exception("连接已断开");
                }
                #endregion

                //进度条线程
                Thread t = new Thread(new ThreadStart(DisplayProgress));
                //检测文件系统是否为FAT32的标志
                bool canHoldOver4GB = true;
                // The drive comes from the first character of the save path, e.g. D for D:\Recv.
                DriveInfo di = new DriveInfo(this.baseFolder.Substring(0, 1));
                if (di.DriveFormat == "FAT32")
                {
                    //如果为FAT32，则其下属的所有文件的尺寸都不能超过4GB，否则创建文件时会报错
                    canHoldOver4GB = false;
                }

                if (IsFileThread)
                {
                    #region FileNode接收逻辑
                    TotalLength = this.rootFileNode.Length; //总大小
                    if (!canHoldOver4GB)
                    {
                        CheckIsFileUp4GB(this.rootFileNode, this.baseFolder + this.rootFileNode.RelativeName);
                    }
                    // A single file is saved directly in the save folder under its own name.
                    string newFileName = this.baseFolder + "\\" + this.rootFileNode.Name; //存储区域全路径
                    WaitStateChange(ThreadStateEnum.Wait); //等待用户界面选择“同意”或者“拒绝”
                    #region 检查断点
                    // The state is set before the node goes out, so the following wait returns on
                    // the sender's next answer.
                    this.MyState = ThreadStateEnum.CheckBreakPoint; //修改状态
                    this.faForm.ChangeListViewItemText(newLvi, "检查断点中(Self)", 2);
                    if (File.Exists(newFileName)) //计算断点
                    {
                        CheckBreakPoint(this.rootFileNode, newFileName);
                    }
                    //发送断点续传检查完毕信号
                    SharedFunction.SendFileSendControlCmd(this.faUN.MyIPEndPoint, new string[] { "FileSend", "RevAccept", this.ThreadKey });
                    //发送文件信息
                    SharedFunction.TcpSendObject(this.rootFileNode, this.remoteStream);

                    this.faForm.ChangeListViewItemText(newLvi, "检查断点中(Remote)", 2);
                    //等待断点续传检查完毕信号
                    WaitStateChange(ThreadStateEnum.CheckBreakPoint);
                    //接受发送方确认文件信息
                    this.MyState = ThreadStateEnum.Wait; //修改状态
                    // The sender's reply replaces the local node, so its StartPosition and length
                    // decide what CheckIsFileRight and CreateOpenFile do.
                    FileNode revFileNode = (FileNode)SharedFunction.TcpRevObject(this.remoteStream);
                    if (revFileNode == null)
                    {
                        throw new NullReferenceException("未收到发送方的确认文件信息");
                    }
                    this.rootFileNode = revFileNode;
                    #endregion
                    #region 创建子文件夹和子文件
                    this.faForm.ChangeListViewItemText(newLvi, "初始化中(Self)", 2);
                    //清除不必要的文件
                    CheckIsFileRight(this.rootFileNode, newFileName);
                    this.faForm.ChangeListViewItemText(newLvi, "预创建文件中", 2);
                    //创建穿件文件
                    CreateOpenFile(this.rootFileNode, newFileName);
                    #endregion
                    this.faForm.ChangeListViewItemText(newLvi, "初始化中(Remote)", 2);
                    //发送发生文件完毕信号
                    SharedFunction.SendFileSendControlCmd(this.faUN.MyIPEndPoint, new string[] { "FileSend", "RevAccept", this.ThreadKey });
                    // Last wait before data; the file bytes arrive once the state moves on.
                    WaitStateChange(ThreadStateEnum.Wait);
                    //接受文件
                    this.MyState = ThreadStateEnum.Reving; //修改状态

                    t.Start(); //显示进度条

                    // Reads exactly the missing bytes into the stream that CreateOpenFile opened.
                    RevFile(this.rootFileNode, this.remoteStream, newFileName);
                    CloseFile(this.rootFileNode, this.rootFileNode.FullName);
                    this.faForm.ChangeListViewItemText(newLvi, "设置属性", 2);
                    //设置文件属性
                    SetFileAttrib(this.rootFileNode, newFileName);
                    #endregion
                }
                else
                {
                    #region FolderNode接收逻辑
                    // Sum of all files in the tree.
                    TotalLength = this.rootFolderNode.getLength(); //总大小
                    //存储文件夹的全路径
                    string fatherSaveName = this.baseFolder;
                    if (!canHoldOver4GB)
                    {
                        FolderNode.TraversalFileNodeDelegate travelsalCheckIsFileUp4GBMethod = new FolderNode.TraversalFileNodeDelegate(CheckIsFileUp4GB);
                        this.rootFolderNode.TraversalFileNode(travelsalCheckIsFileUp4GBMethod, fatherSaveName);
                    }

                    WaitStateChange(ThreadStateEnum.Wait); //等待用户界面选择“同意”或者“拒绝”
                    #region 检查断点
                    //检查断点
                    this.faForm.ChangeListViewItemText(newLvi, "检查断点中(Self)", 2);
                    // Breakpoints are searched only if the save folder exists.
                    if (Directory.Exists(fatherSaveName))
                    {
                        FolderNode.TraversalFileNodeDelegate travelsalCheckBreakPointMethod = new FolderNode.TraversalFileNodeDelegate(CheckBreakPoint);
                        this.rootFolderNode.TraversalFileNode(travelsalCheckBreakPointMethod, fatherSaveName);
                    }
                    // Here the state changes after the local check, whereas the file branch sets
                    // it before; both set it before sending the node.
                    this.MyState = ThreadStateEnum.CheckBreakPoint; //修改状态
                    //断点续传检查完毕
                    SharedFunction.SendFileSendControlCmd(this.faUN.MyIPEndPoint, new string[] { "FileSend", "RevAccept", this.ThreadKey });
                    //发送文件信息
                    SharedFunction.TcpSendObject(this.rootFolderNode, this.remoteStream);
                    this.faForm.ChangeListViewItemText(newLvi, "检查断点中(Remote)", 2);

                    //等待断点续传检查完毕
                    WaitStateChange(ThreadStateEnum.CheckBreakPoint);
                    //接受发送方确认文件信息
                    this.MyState = ThreadStateEnum.Wait; //修改状态
                    FolderNode revFolderNode = (FolderNode)SharedFunction.TcpRevObject(this.remoteStream);
                    if (revFolderNode == null)
                    {
                        throw new NullReferenceException("未收到发送方的确认文件夹信息");
                    }
                    // From here on, every traversal uses the sender's tree.
                    this.rootFolderNode = revFolderNode;
                    #endregion
                    #region 创建文件夹和文件
                    this.faForm.ChangeListViewItemText(newLvi, "初始化中(Self)", 2);
                    //清楚不必要的文件
                    FolderNode.TraversalFileNodeDelegate traversalCheckIsFileRightMethod = new FolderNode.TraversalFileNodeDelegate(CheckIsFileRight);
                    this.rootFolderNode.TraversalFileNode(traversalCheckIsFileRightMethod, fatherSaveName);

                    this.faForm.ChangeListViewItemText(newLvi, "创建文件夹中", 2);
                    //遍历文件夹，创建所有的子文件夹
                    FolderNode.TraversalFolderNodeDelegate traversalCreateFolderMethod = new FolderNode.TraversalFolderNodeDelegate(CreateFolder);
                    // Folders are created from baseFolder before the files, so every directory
                    // exists when CreateOpenFile opens files inside it.
                    this.rootFolderNode.TraversalFolderNode(traversalCreateFolderMethod, this.baseFolder);

                    this.faForm.ChangeListViewItemText(newLvi, "创建文件中", 2);
                    //遍历文件夹，穿件所有的子文件
                    FolderNode.TraversalFileNodeDelegate traversalCreateFileMethod = new FolderNode.TraversalFileNodeDelegate(CreateOpenFile);
                    this.rootFolderNode.TraversalFileNode(traversalCreateFileMethod, fatherSaveName);
                    #endregion
                    // Files are received one after another in this order. The stream has no
                    // markers between files, so this order must match the order in which the
                    // sender writes them.
                    List<FileNode> fileArray = new List<FileNode>();
                    //建立文件发送顺序；
                    this.rootFolderNode.getFileOrder(fileArray);
                    SharedFunction.SendFileSendControlCmd(this.faUN.MyIPEndPoint, new string[] { "FileSend", "RevAccept", this.ThreadKey });
                    this.faForm.ChangeListViewItemText(newLvi, "初始化中(Remote)", 2);
                    WaitStateChange(ThreadStateEnum.Wait);
                    this.MyState = ThreadStateEnum.Reving; //修改状态

                    t.Start(); //显示进度条
                    //遍历文件
                    for (int i = 0; i <= fileArray.Count - 1; i++)
                    {
                        // Each file's path is the save folder plus its relative name.
                        RevFile(fileArray[i], this.remoteStream, fatherSaveName + "\\" + fileArray[i].RelativeName);
                    }

                    // Closes every stream before attributes are set.
                    FolderNode.TraversalFileNodeDelegate traversalFileRevNodeMethod = new FolderNode.TraversalFileNodeDelegate(CloseFile);
                    this.rootFolderNode.TraversalFileNode(traversalFileRevNodeMethod, this.rootFolderNode.FullName);

                    this.faForm.ChangeListViewItemText(newLvi, "设置文件属性", 2);
                    //设置文件属性
                    FolderNode.TraversalFileNodeDelegate traversalSetFileAttribMethod = new FolderNode.TraversalFileNodeDelegate(SetFileAttrib);
                    this.rootFolderNode.TraversalFileNode(traversalSetFileAttribMethod, fatherSaveName);

                    this.faForm.ChangeListViewItemText(newLvi, "设置文件夹属性", 2);
                    //设置文件夹属性
                    FolderNode.TraversalFolderNodeDelegate traversalSetFolderAttribMethod = new FolderNode.TraversalFolderNodeDelegate(SetFolderAttrib);
                    // Folder attributes are applied last, after all files inside them have been
                    // written and closed.
                    this.rootFolderNode.TraversalFolderNode(traversalSetFolderAttribMethod, this.baseFolder);
                    //结束
                    #endregion
                }
                // Reached only when every stage has finished; tells the sender, then removes the
                // row and closes streams.
                SharedFunction.SendFileSendControlCmd(this.faUN.MyIPEndPoint, new string[] { "FileSend", "RevSuccess", this.ThreadKey });

                Stop(); //关闭当前的界面
                if (SharedFunction.IsFormExist(this.faForm))
                {
                    if (IsFileThread)
                    {
                        this.faForm.InsertSystemMessage(string.Format("成功接收文件“{0}”({1})。", this.rootFileNode.Name, SharedFunction.getFileLengthLevel(this.rootFileNode.Length, 2)), ChatForm.InfoIcon.Complete_OK);
                    }
                    else
                    {
                        this.faForm.InsertSystemMessage(string.Format("成功接收文件夹“{0}”({1})。", this.rootFolderNode.Name, SharedFunction.getFileLengthLevel(this.rootFolderNode.getLength(), 2)), ChatForm.InfoIcon.Complete_OK);
                    }
                }

                #region 完成声音提示
                //完成声音提示
                SharedFunction.PlayWavFile("Sound\\DownloadComplete.wav");
                #endregion
            }
            catch (Exception ex)
            {
                // Cancels were already reported by their handlers, so only other failures are
                // reported here and sent to the sender as RevError.
                Stop(); //关闭当前的界面

                if (this.MyState != ThreadStateEnum.SelfCancel && this.MyState != ThreadStateEnum.RemoteCancel)
                {
                    // Error also ends the DisplayProgress loop if that thread was started.
                    this.MyState = ThreadStateEnum.Error; //结束进度条线程
                    if (IsFileThread)
                    {
                        this.faForm.InsertSystemMessage(string.Format("接收文件“{0}”({1})时出错，原因：{2}。", this.rootFileNode.Name, SharedFunction.getFileLengthLevel(this.rootFileNode.Length, 2), ex.Message), ChatForm.InfoIcon.CriticalError);
                    }
                    else
                    {
                        this.faForm.InsertSystemMessage(string.Format("接收文件夹“{0}”({1})时出错，原因：{2}。", this.rootFolderNode.Name, SharedFunction.getFileLengthLevel(this.rootFolderNode.getLength(), 2), ex.Message), ChatForm.InfoIcon.CriticalError);
                    }
                    #region 错误处理
                    try
                    {
                        // A failed notification is ignored so the finally block still runs.
                        SharedFunction.SendFileSendControlCmd(this.faUN.MyIPEndPoint, new string[] { "FileSend", "RevError", this.ThreadKey });
                    }
                    catch { }
                    #endregion
                }
            }
            finally
            {
                lock (faForm.faForm.htRevFileList) //同步线程资源锁
                {
                    // Removes the entry only while it still points to this instance, so a newer
                    // transfer under the same key keeps its entry.
                    if (faForm.faForm.htRevFileList[this.faUN.UID + this.ThreadName] == this)
                    {
                        faForm.faForm.htRevFileList.Remove(this.faUN.UID + this.ThreadName);
                    }
                }
            }
        }

        /// <summary>
        /// Fills the file from the socket until its stream position reaches the expected length.
        /// Resumed bytes are added to CurrentLength and BreakPointLength first, so progress starts
        /// at the breakpoint.
        /// </summary>
        private void RevFile(FileNode tmpFileNode, NetworkStream revStream, string newFileName)
        {
            long len = tmpFileNode.Length;
            int revLen = 0;
            FileStream fs = (FileStream)tmpFileNode.MyFileStream;
            CurrentLength += tmpFileNode.StartPosition;
            BreakPointLength += tmpFileNode.StartPosition;

            try
            {
                if (len != 0)
                {
                    // Already complete from an earlier attempt, so nothing is read from the socket
                    // for this file.
                    if (tmpFileNode.StartPosition == tmpFileNode.Length)
                    {
                        return;
                    }
                    do
                    {
                        // The last read is capped to the missing bytes so the next file's data
                        // stays in the stream: a 2500-byte file at position 2000 reads at most
                        // 500.
                        if ((len - fs.Position) < bufferSize)
                        {
                            revLen = revStream.Read(newBytes, 0, Convert.ToInt32(len - fs.Position));
                        }
                        else
                        {
                            revLen = revStream.Read(newBytes, 0, newBytes.Length);
                        }
                        // A read of 0 bytes means the remote end closed the connection.
                        if (revLen == 0)
                        {
                            throw new IOException("连接断开");
                        }

                        fs.Write(newBytes, 0, revLen);
                        CurrentLength += revLen;

                        // Any state other than Reving, such as a cancel, aborts in the middle of
                        // the file.
                        if (MyState != ThreadStateEnum.Reving)
                        {
                            throw new IOException("用户终止");
                        }
                    }
                    while (fs.Position < len);
                }
            }
            catch (Exception ex)
            {
                // Closes this file's stream and rethrows so Run's catch reports the failure.
                if (fs != null)
                {
                    fs.Close();
                }
                throw ex;
            }           
        }

        private void RevFolder(FolderNode tmpFolderNode)
        {

        }
        #endregion
    }
}
