/*
 * Sends one file or a whole folder tree to a remote user over TCP on a background thread, resuming
 * from a verified breakpoint and showing progress in a chat form's list view. Run drives a
 * handshake: it registers itself in the parent form's send table, connects, sends a "FileSend"
 * marker and the root node, then alternates between sending control commands through
 * SharedFunction.SendFileSendControlCmd and blocking in WaitStateChange. MyState is public, and
 * each wait ends only when it leaves its start state, either through a disconnect detected here or
 * through a change made from outside. Once resume offsets are agreed, the file streams are opened,
 * DisplayProgress starts on a second thread and SendFile streams the bytes. MyState, CurrentLength
 * and TotalLength are shared by the worker thread, the progress thread and outside callers, and
 * every ending path goes through Stop.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;
using System.Net.Sockets;
using System.IO;
using FileSend.Forms;

namespace FileSend.Threads
{
    public class SendFileThread
    {
        #region 变量区域
        /// <summary>
        /// Chunk size for each read and write in SendFile; it is static so that the newBytes field
        /// initializer can use it.
        /// </summary>
        static int bufferSize = 1000;
        ChatForm faForm;
        UserNode faUN;
        FileNode rootFileNode;//根文件节点，如果是发送单个文件，则赋值为文件，如果是发送文件夹，则为null
        FolderNode rootFolderNode;//根文件夹节点，如果是发送单个文件，则为null
        TcpClient sendTcpClient;
        public long TotalLength;//总计字节数
        public long CurrentLength;//当前已完成字节数
        /// <summary>
        /// Filled by SendFile with the sum of every file's StartPosition, so DisplayProgress can
        /// leave resumed bytes out of the speed figure.
        /// </summary>
        public long BreakPointLength;//断点大小
        /// <summary>
        /// Read by the progress thread and by the Run waits; a new instance starts in Wait, which
        /// is the state the first handshake wait polls on.
        /// </summary>
        public ThreadStateEnum MyState = ThreadStateEnum.Wait;

        //GUI展示用
        ListViewItem newLvi;
        /// <summary>
        /// Which constructor was used decides the mode, since only one of the two root fields is
        /// ever assigned.
        /// </summary>
        private bool IsFileThread { get { return rootFileNode != null; } }
        /// <summary>
        /// The root's full path identifies this transfer in control commands to the peer, while
        /// ThreadName is combined with the user UID as the key in the send table.
        /// </summary>
        private string ThreadKey { get { return IsFileThread ? rootFileNode.FullName : rootFolderNode.FullName; } }
        private string ThreadName { get { return IsFileThread ? rootFileNode.Name : rootFolderNode.Name; } }

        #endregion

        #region 初始化与启动函数
        //构造线程对象
        public SendFileThread(ChatForm fatherForm, UserNode fatherNode, ListViewItem newLvi, FileNode rootFileNode)
        {
            this.rootFileNode = rootFileNode;
            InitThread(fatherForm, fatherNode, newLvi);
        }
        public SendFileThread(ChatForm fatherForm, UserNode fatherNode, ListViewItem newLvi, FolderNode rootFolderNode)
        {
            this.rootFolderNode = rootFolderNode;
            InitThread(fatherForm, fatherNode, newLvi);
        }
        private void InitThread(ChatForm fatherForm, UserNode fatherNode, ListViewItem newLvi)
        {
            this.faForm = fatherForm;
            this.faUN = fatherNode;
            this.newLvi = newLvi;
        }
        //线程开始函数
        public void Start()
        {
            // Run executes on its own thread, so Start returns at once.
            Thread thread = new Thread(new ThreadStart(Run));//创建线程
            thread.Start();
        }
        //线程终止函数
        public void Stop()
        {
            //删除GUI上的数据
            if (SharedFunction.IsFormExist(faForm))
            {
                try
                {
                    // The row removal must run on the UI thread; an exception from Invoke is
                    // swallowed so that the stream cleanup below still runs.
                    faForm.Invoke((StopDelegate)_Stop);
                }
                catch (Exception) { }
            }

            //关闭打开文件的流
            if (IsFileThread)
                CloseFile(rootFileNode, rootFileNode.FullName);
            else
            {
                // For a folder, CloseFile is applied to every file node through the folder's
                // traversal, with the root path passed as the second argument.
                FolderNode.TraversalFileNodeDelegate closeFileMethod = new FolderNode.TraversalFileNodeDelegate(CloseFile);
                rootFolderNode.TraversalFileNode(closeFileMethod, rootFolderNode.FullName);
            }
        }
        private delegate void StopDelegate();
        private void _Stop()
        {
            // Removes this transfer's row, and hides the transfer group box only when both the
            // receive and send lists are now empty.
            newLvi.ListView.Items.Remove(newLvi);
            if (faForm.lvRevFile.Items.Count + faForm.lvSendFile.Items.Count == 0)
                faForm.ShowSendFileGroupBox(false);
        }
        /// <summary>
        /// Runs on ShowThread and polls every 100 ms, refreshing the display about once per second.
        /// Example: TotalLength 20000, BreakPointLength 4000, CurrentLength 10000 after 1.1 s with
        /// timespanLength 0 gives "50%" in column 1 and 6000/1.1 ≈ 5454 bytes/s in column 2;
        /// timespanLength then becomes 6000, so the next speed counts only new bytes.
        /// </summary>
        private void DisplayProgress()
        {
            DateTime timestamp = DateTime.Now;
            long timespanLength = 0;
            do
            {
                TimeSpan ts = DateTime.Now - timestamp;
                if (ts.TotalSeconds > 1)
                {
                    string progress = string.Format("{0}% | {1}", (CurrentLength * 100f / TotalLength).ToString("N0"), SharedFunction.getFileLengthLevel(TotalLength, 2));
                    faForm.ChangeListViewItemText(newLvi, progress, 1);
                    long speed = Convert.ToInt64((CurrentLength - BreakPointLength - timespanLength) / (DateTime.Now - timestamp).TotalSeconds);
                    faForm.ChangeListViewItemText(newLvi, SharedFunction.getFileLengthLevel(speed, 2) + "/s", 2);
                    timestamp = DateTime.Now;
                    timespanLength = CurrentLength - BreakPointLength;
                }

                // On a cancel, this progress thread sends the notification and calls Stop itself,
                // then exits. In all other cases the loop ends when CurrentLength reaches
                // TotalLength, which Run's finally block forces even after an error.
                if (MyState == ThreadStateEnum.SelfCancel)
                {
                    WhenSelfCancel();
                    return;
                }
                if (MyState == ThreadStateEnum.RemoteCancel)
                {
                    WhenRemoteCancel();
                    return;
                }
                Thread.Sleep(100);
            } while (CurrentLength < TotalLength || MyState == ThreadStateEnum.SelfCancel);
        }

        //当用户取消时调用的函数
        private void WhenSelfCancel()
        {
            // The peer is told about the cancel, keyed by ThreadKey, only while it is still
            // online; the local message and Stop happen either way.
            if (faUN.IsUserOnline())
                SharedFunction.SendFileSendControlCmd(faUN.MyIPEndPoint, new string[] { "FileSend", "SendCancel", ThreadKey });
            if (SharedFunction.IsFormExist(faForm))
            {
                if (IsFileThread)
                    faForm.InsertSystemMessage(string.Format("您取消了文件“{0}”({1})的发送。",
                        rootFileNode.Name, SharedFunction.getFileLengthLevel(rootFileNode.Length, 2)), ChatForm.InfoIcon.CriticalError);
                else
                    faForm.InsertSystemMessage(string.Format("您取消了文件夹“{0}”({1})的发送。",
                        rootFolderNode.Name, SharedFunction.getFileLengthLevel(rootFolderNode.getLength(), 2)), ChatForm.InfoIcon.CriticalError);
            }
            Stop();
        }

        //当对方取消传输时调用的函数
        private void WhenRemoteCancel()
        {
            // No command goes back to the peer here, because the cancel came from its side; only
            // the local message is shown before Stop.
            if (SharedFunction.IsFormExist(faForm))
            {
                if (IsFileThread)
                    faForm.InsertSystemMessage(string.Format("对方拒绝接收文件“{0}”({1})，文件传输失败。",
                        rootFileNode.Name, SharedFunction.getFileLengthLevel(rootFileNode.Length, 2)), ChatForm.InfoIcon.CriticalError);
                else
                    faForm.InsertSystemMessage(string.Format("对方拒绝接收文件夹“{0}”({1})，文件传输失败。",
                        rootFolderNode.Name, SharedFunction.getFileLengthLevel(rootFolderNode.getLength(), 2)), ChatForm.InfoIcon.CriticalError);
            }
            Stop();
        }
        #endregion

        #region 数据处理函数
        #region 断点区域
        //检查指定文件与根文件结点中给的MD5验证码
        private void CheckBreakPoint(FileNode tmpFileNode, string newFileName)
        {
            //验证tmpFileNode的MD5
            if (!String.IsNullOrEmpty(tmpFileNode.MD5))
            {
                // Recomputes the MD5 for the node's file at its StartPosition, and resets
                // StartPosition to 0 when it does not match the stored MD5. Nodes without an MD5
                // are left as they are.
                string tmpMD5 = SharedFunction.GetFileMD5(tmpFileNode.FullName, tmpFileNode.StartPosition);
                if (tmpMD5 == tmpFileNode.MD5)
                    return;
                else
                    tmpFileNode.StartPosition = 0;
            }
        }

        //按对方给出的断点与MD5验证本地文件节点，验证通过则采用对方的断点
        private void ApplyBreakPoint(FileNode localNode, FileNode remoteNode)
        {
            // Resets to 0 first, so any failed check below means the whole file is sent again.
            // Example: if the local length is 5000 and the remote StartPosition is 6000, the range
            // check rejects it and sending starts at 0.
            localNode.StartPosition = 0;
            if (String.IsNullOrEmpty(remoteNode.MD5) || remoteNode.Name != localNode.Name
                || remoteNode.StartPosition < 0 || remoteNode.StartPosition > localNode.Length)
                return;
            // The remote offset is adopted only when the MD5 that GetFileMD5 computes locally at
            // that offset equals the MD5 the peer reported.
            if (SharedFunction.GetFileMD5(localNode.FullName, remoteNode.StartPosition) == remoteNode.MD5)
                localNode.StartPosition = remoteNode.StartPosition;
        }

        //打开文件节点的数据流
        private void OpenFileNodeStream(FileNode tmpFileNode, string newFileName)
        {
            // Opened read-only and positioned at StartPosition so that SendFile continues from the
            // agreed offset. The stream is kept on the node for SendFile and CloseFile.
            FileStream tmpFileStream = new FileStream(tmpFileNode.FullName, FileMode.Open, FileAccess.Read);//获得文件对象
            tmpFileStream.Position = tmpFileNode.StartPosition;
            tmpFileNode.MyFileStream = tmpFileStream;
        }

        //关闭指定文件节点的文件流
        private void CloseFile(FileNode tmpFileNode, string newFileName)
        {
            try
            {
                // Closes only a stream that exists and is still readable, and ignores any error,
                // so Stop can run on nodes whose streams were never opened.
                if (tmpFileNode.MyFileStream != null && tmpFileNode.MyFileStream.CanRead)
                    tmpFileNode.MyFileStream.Close();//关闭打开的数据流
            }
            catch { }
        }
        #endregion

        /// <summary>
        /// Polls every 100 ms while MyState equals startState, forcing RemoteCancel if the user
        /// goes offline, the socket drops or the form is gone. A cancel runs its handler and then
        /// throws; Error throws; any other new state returns normally, and that is how Run moves to
        /// its next step. Each exception reaches Run's catch block.
        /// </summary>
        private void WaitStateChange(ThreadStateEnum startState)
        {
            do
            {
                //检查sendTcpClient是否断开连接
                if (!faUN.IsUserOnline() || !sendTcpClient.Connected || !SharedFunction.IsFormExist(faForm))
                    MyState = ThreadStateEnum.RemoteCancel;//如果断开则设置状态为Canceled
                Thread.Sleep(100);
            } while (MyState == startState);

            if (MyState == ThreadStateEnum.SelfCancel)
            {
                WhenSelfCancel();
                throw new Exception("用户终止");
            }
            if (MyState == ThreadStateEnum.RemoteCancel)
            {
                WhenRemoteCancel();
                throw new Exception("对方终止");
            }
            if (MyState == ThreadStateEnum.Error)
                throw new Exception("接收方出错");
        }
        //线程运行函数
        private void Run()
        {
            try
            {
                #region 发送union数据
                // The entry is keyed by UID plus root name; the finally block removes it again.
                lock (faForm.faForm.htSendFileList)
                    faForm.faForm.htSendFileList.Add(faUN.UID + ThreadName, this);//顾名思义，把它放到发送文件表
                sendTcpClient = new TcpClient();
                sendTcpClient.Connect(faUN.MyIPEndPoint);
                if (!sendTcpClient.Connected)
                    return;
                NetworkStream SendStream = sendTcpClient.GetStream();
                // Network reads and writes give up after 5 seconds, and the resulting exceptions
                // end the transfer through Run's catch block.
                SendStream.WriteTimeout = 5000;
                SendStream.ReadTimeout = 5000;
                // The progress thread is created here but started only once MyState is Sending.
                Thread ShowThread = new Thread(new ThreadStart(DisplayProgress));
                #endregion

                //发送自己的文件/文件夹信息
                SharedFunction.TcpSendObject("FileSend", SendStream);
                // The marker is followed by the root node, so the peer gets the whole file or
                // folder description before any handshake step.
                if (IsFileThread)
                    SharedFunction.TcpSendObject(rootFileNode, SendStream);
                else
                    SharedFunction.TcpSendObject(rootFolderNode, SendStream);

                //wait对方等待,中间如果出现错误则执行catch
                WaitStateChange(ThreadStateEnum.Wait);

                //开始接受数据
                MyState = ThreadStateEnum.Wait;//等待对方的BreakPoint数据
                faForm.ChangeListViewItemText(newLvi, "检查断点中(Remote)", 2);
                SharedFunction.SendFileSendControlCmd(faUN.MyIPEndPoint, new string[] { "FileSend", "SendCheckFinish", ThreadKey });
                WaitStateChange(ThreadStateEnum.Wait);

                //接受对方的数据
                MyState = ThreadStateEnum.Wait;//等待对方发送文件/文件夹节点数据
                faForm.ChangeListViewItemText(newLvi, "接收文件信息中", 2);
                // The peer's node carries its breakpoint and MD5, and this code uses it to decide
                // where sending resumes.
                object RemoteFileNode = SharedFunction.TcpRevObject(SendStream);
                if (RemoteFileNode == null)
                    throw new Exception("等待对方文件信息超时，可能对方接收文件时出错");
                #region Send File Operation
                if (IsFileThread)//如果单文件发送
                {
                    // The total includes any resumed bytes, because SendFile also adds
                    // StartPosition to CurrentLength, so the percentage covers the whole file.
                    TotalLength = rootFileNode.Length;//更新总长
                    FileNode RemoteFN = (FileNode)RemoteFileNode;
                    if (!String.IsNullOrEmpty(RemoteFN.MD5))
                    {
                        // Resuming is attempted only when the peer sent an MD5, and, on Windows,
                        // only when cryptdll.dll exists in the system folder.
                        if (!SharedFunction.IsRunOnWindows() || File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.System) + "\\cryptdll.dll"))
                        {
                            #region Item 00 检查断点
                            faForm.ChangeListViewItemText(newLvi, "检查断点中(Self)", 2);
                            ApplyBreakPoint(rootFileNode, RemoteFN);//检查(用来得到断点大小)，并更新本地根文件节点的StartPosition
                            #endregion
                        }
                        else
                            faForm.InsertSystemMessage("未找到组件“cryptdll.dll”，断点续传功能失效。", ChatForm.InfoIcon.Warning);
                    }

                    #region Item 01 检查完毕
                    SharedFunction.SendFileSendControlCmd(faUN.MyIPEndPoint, new string[] { "FileSend", "SendCheckFinish", ThreadKey });//给对方发“我已经检查完毕”的消息
                    // The node is sent again, now carrying the StartPosition chosen by
                    // ApplyBreakPoint.
                    SharedFunction.TcpSendObject(rootFileNode, SendStream);//发送本地文件信息给对方
                    #endregion

                    faForm.ChangeListViewItemText(newLvi, "初始化中(Remote)", 2);
                    WaitStateChange(ThreadStateEnum.Wait);

                    //从本地文件初始更新
                    faForm.ChangeListViewItemText(newLvi, "初始化中(Self)", 2);
                    OpenFileNodeStream(rootFileNode, rootFileNode.FullName);//根据更新后的MD5验证码,StartPosition值，打开文件流
                    #region Item 02 比对完毕后对方开始发送
                    // The state becomes Sending before the progress thread starts and before
                    // SendFile runs, because SendFile aborts on the first chunk whenever the state
                    // is not Sending.
                    MyState = ThreadStateEnum.Sending;
                    ShowThread.Start();//显示线程开始
                    SharedFunction.SendFileSendControlCmd(faUN.MyIPEndPoint, new string[] { "FileSend", "SendCheckFinish", ThreadKey });//向对方发送可以开始发送了
                    SendFile(rootFileNode, SendStream);//开始发送单个文件内容
                    #endregion
                }
                else//如果是文件夹发送
                {
                    TotalLength = rootFolderNode.getLength();//更新总长
                    FolderNode RemoteFN = (FolderNode)RemoteFileNode;
                    #region Item 00 检查断点
                    faForm.ChangeListViewItemText(newLvi, "检查断点中(Self)", 2);
                    if (!SharedFunction.IsRunOnWindows() || File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.System) + "\\cryptdll.dll"))
                    {
                        // Both trees are flattened with getFileOrder and paired by index, but only
                        // when their file counts match; ApplyBreakPoint then rejects any pair
                        // whose names differ.
                        List<FileNode> localFiles = new List<FileNode>();
                        rootFolderNode.getFileOrder(localFiles);
                        List<FileNode> remoteFiles = new List<FileNode>();
                        RemoteFN.getFileOrder(remoteFiles);
                        if (localFiles.Count == remoteFiles.Count)
                        {
                            for (int i = 0; i <= localFiles.Count - 1; i++)
                                ApplyBreakPoint(localFiles[i], remoteFiles[i]);//检查并更新所有本地文件节点的StartPosition
                        }
                    }
                    else
                        faForm.InsertSystemMessage("未找到组件“cryptdll.dll”，断点续传功能失效。", ChatForm.InfoIcon.Warning);
                    #endregion

                    #region Item 01 检查完毕
                    SharedFunction.SendFileSendControlCmd(faUN.MyIPEndPoint, new string[] { "FileSend", "SendCheckFinish", ThreadKey });//给对方发“我已经检查完毕”的消息
                    SharedFunction.TcpSendObject(rootFolderNode, SendStream);//发送本地文件信息给对方
                    #endregion

                    faForm.ChangeListViewItemText(newLvi, "初始化中(Remote)", 2);
                    WaitStateChange(ThreadStateEnum.Wait);

                    //从本地文件夹初始更新
                    faForm.ChangeListViewItemText(newLvi, "初始化中(Self)", 2);
                    FolderNode.TraversalFileNodeDelegate openFileStreamMethod = new FolderNode.TraversalFileNodeDelegate(OpenFileNodeStream);
                    // Opens a stream for every file in the tree, each positioned at its own
                    // StartPosition.
                    rootFolderNode.TraversalFileNode(openFileStreamMethod, rootFolderNode.FullName);//遍历打开所有文件的流
                    List<FileNode> tmpOrderList = new List<FileNode>();
                    // This is the same order used for pairing breakpoints, so the files go out in
                    // the sequence both sides compared.
                    rootFolderNode.getFileOrder(tmpOrderList);
                    #region Item 02 比对完毕后对方开始发送
                    MyState = ThreadStateEnum.Sending;
                    ShowThread.Start();//显示线程开始
                    SharedFunction.SendFileSendControlCmd(faUN.MyIPEndPoint, new string[] { "FileSend", "SendCheckFinish", ThreadKey });//向对方发送可以开始发送了
                    for (int i = 0; i <= tmpOrderList.Count - 1; i++)
                        SendFile(tmpOrderList[i], SendStream);//按顺序遍历文件流发送
                    #endregion
                }
                #endregion

                faForm.ChangeListViewItemText(newLvi, "完成中..", 2);
                #region Item 03 检查对方是否true
                // If the state is not already Success, the sender waits for the peer's final
                // verdict, and an Error or cancel at this point throws into the catch block.
                if (MyState != ThreadStateEnum.Success)
                {
                    MyState = ThreadStateEnum.Wait;
                    WaitStateChange(ThreadStateEnum.Wait);
                }
                #endregion

                // The network stream is closed and Stop clears the row and the file streams before
                // the success message is shown.
                SendStream.Close();
                Stop();
                //发送成功
                if (SharedFunction.IsFormExist(faForm))
                {
                    if (IsFileThread)
                        faForm.InsertSystemMessage(string.Format("成功发送文件“{0}”({1})。",
                            rootFileNode.Name, SharedFunction.getFileLengthLevel(rootFileNode.Length, 2)), ChatForm.InfoIcon.Complete_OK);
                    else
                        faForm.InsertSystemMessage(string.Format("成功发送文件夹“{0}”({1})。",
                            rootFolderNode.Name, SharedFunction.getFileLengthLevel(rootFolderNode.getLength(), 2)), ChatForm.InfoIcon.Complete_OK);
                }
            }
            catch (Exception ex)
            {
                // Stop always runs here. An error message is added only for a failure in the
                // Sending or Error state, because the cancel paths have already posted their own
                // messages.
                Stop();
                //如果错误发生在发送的时候提示，其他情况可能是因为对方拒绝接收所以没有给提示（在WaitStateChange中做出了提示）
                if (MyState == ThreadStateEnum.Sending || MyState == ThreadStateEnum.Error)
                {
                    if (IsFileThread)
                        faForm.InsertSystemMessage(string.Format("发送文件“{0}”({1})时出错，原因：{2}。",
                            rootFileNode.Name, SharedFunction.getFileLengthLevel(rootFileNode.Length, 2), ex.Message), ChatForm.InfoIcon.CriticalError);
                    else
                        faForm.InsertSystemMessage(string.Format("发送文件夹“{0}”({1})时出错，原因：{2}。",
                            rootFolderNode.Name, SharedFunction.getFileLengthLevel(rootFolderNode.getLength(), 2), ex.Message), ChatForm.InfoIcon.CriticalError);
                }
            }
            finally
            {
                // Forcing CurrentLength to TotalLength ends the DisplayProgress loop. The table
                // entry is removed only if it still points to this instance, so a later transfer
                // with the same key is left in place.
                CurrentLength = TotalLength;
                lock (faForm.faForm.htSendFileList)
                    if (faForm.faForm.htSendFileList[faUN.UID + ThreadName] == this)
                        faForm.faForm.htSendFileList.Remove(faUN.UID + ThreadName);//从列表中删除记录
            }
        }

        //发送文件方法
        private void SendFile(FileNode tmpFileNode, NetworkStream SendStream)
        {
            try
            {
                // Adds the file's StartPosition to the totals before the completion check, so a
                // fully resumed file still counts. Example: with Length 2500 and StartPosition 0,
                // the reads are 1000, 1000 and 500, and the loop stops at position 2500. A state
                // change away from Sending aborts after the current chunk, and the exception is
                // rethrown to Run.
                int len = 0;//每次读去字节数
                FileStream tmpFS = (FileStream)tmpFileNode.MyFileStream;//获得文件流
                CurrentLength += tmpFileNode.StartPosition;//当前已完成长度加上断点长度
                BreakPointLength += tmpFileNode.StartPosition;
                if (tmpFileNode.StartPosition == tmpFileNode.Length)//如果文件已经完成
                    return;//不执行下面循环

                do
                {
                    len = tmpFS.Read(newBytes, 0, bufferSize);//读取文件
                    SendStream.Write(newBytes, 0, len);//写文件
                    CurrentLength += len;

                    if (MyState != ThreadStateEnum.Sending)//判断线程是否继续进行
                        throw new IOException("用户终止");

                } while (tmpFS.Position < tmpFileNode.Length);
            }
            catch { throw; }
        }
        #endregion

        #region 自定义类型
        /// <summary>
        /// Run and WaitStateChange react to Wait, SelfCancel, RemoteCancel, Error and Success, and
        /// SendFile reacts to Sending.
        /// </summary>
        public enum ThreadStateEnum
        {
            Wait = 0x00,
            Sending = 0x01,
            CheckBreakPoint = 0x02,
            Refuse = 0x03,
            RemoteCancel = 0x04,
            SelfCancel = 0x05,
            Error = 0x06,
            Success = 0x07
        }
        #endregion

        /// <summary>
        /// A single buffer per instance is reused for every chunk of every file.
        /// </summary>
        byte[] newBytes = new byte[bufferSize];
    }
}
