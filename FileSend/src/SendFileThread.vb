Imports System.Net
Imports System.Net.Sockets
Imports System.IO

Namespace FileSend
Partial Public Class SendFileThread
#Region "变量定义"
    ''' <summary>
    ''' Chat window that owns the send list. When it is Nothing (the IPEndPoint and frmFileSR
    ''' constructors), Run skips the progress bar, the display thread and the list cleanup, and
    ''' SendFile never pauses.
    ''' </summary>
    Private sForm As frmChat
    ''' <summary>
    ''' Table of sockets keyed by threadName. Run adds the entry before connecting. The pause loop
    ''' in SendFile reads it to check Connected.
    ''' </summary>
    Private htSockets As Hashtable
    ''' <summary>
    ''' Sockets whose transfer the receiver accepted. Run fills it under SyncLock. DisplayProcess
    ''' updates the status text only while this thread's key is present.
    ''' </summary>
    Private htActiveSockets As Hashtable
    ''' <summary>
    ''' The constructor sets exactly one of rootNode and sendFileNode, and sendType records which,
    ''' choosing the branches in Run.
    ''' </summary>
    Private rootNode As FileSysNode.FolderNode
    Private sendFileNode As FileSysNode.FileNode
    Private sendType As FileSysNode.TransType
    Private remoteIPEP As IPEndPoint
    Private remoteVersion As Version
    ''' <summary>
    ''' Full path of the file or folder. It is the key into the list view items and into every
    ''' socket and progress-bar table.
    ''' </summary>
    Private threadName As String
    Private trdSend As Threading.Thread
    '增加底层支持断点续传
    Private IsSupport断点续传 As Boolean
    ''' <summary>
    ''' True while SendFile exchanges resume checks, so that DisplayProcess shows the checking
    ''' status instead of uploading.
    ''' </summary>
    Private IsChecking断点 As Boolean
    ''' <summary>
    ''' Set in Run just before the display thread starts. Average speed and remaining time are
    ''' measured from it.
    ''' </summary>
    Private StartTime As Date
#End Region
#Region "构造函数"
    ''' <summary>
    ''' The four constructors differ only in the source (folder or file) and in where the endpoint
    ''' comes from. The chat-form overloads take it from the form in initThread. The others take it
    ''' directly and pass Nothing for the form and the tables.
    ''' </summary>
    Public Sub New(ByVal ToSendFolder As FileSysNode.FolderNode, ByVal chatForm As frmChat, ByVal SendFileSocketsHashTable As Hashtable, ByVal htRunningSendSockets As Hashtable, ByVal remoteVer As Version)
        rootNode = ToSendFolder
        sendType = FileSysNode.TransType.Folder
        threadName = rootNode.FullName
        TotalLength = rootNode.getLength
        initThread(chatForm, SendFileSocketsHashTable, htRunningSendSockets, remoteVer)
    End Sub
    Public Sub New(ByVal ToSendFile As FileSysNode.FileNode, ByVal chatForm As frmChat, ByVal SendFileSocketsHashTable As Hashtable, ByVal htRunningSendSockets As Hashtable, ByVal remoteVer As Version)
        sendFileNode = ToSendFile
        sendType = FileSysNode.TransType.File
        threadName = sendFileNode.FullName
        TotalLength = sendFileNode.Length
        initThread(chatForm, SendFileSocketsHashTable, htRunningSendSockets, remoteVer)
    End Sub
    Public Sub New(ByVal ToSendFile As FileSysNode.FileNode, ByVal remoteIPEndPoint As IPEndPoint, ByVal remoteVer As Version)
        sendFileNode = ToSendFile
        sendType = FileSysNode.TransType.File
        threadName = sendFileNode.FullName
        TotalLength = sendFileNode.Length
        remoteIPEP = remoteIPEndPoint
        initThread(Nothing, Nothing, Nothing, remoteVer)
    End Sub
    Public Sub New(ByVal ToSendFolder As FileSysNode.FolderNode, ByVal remoteIPEndPoint As IPEndPoint, ByVal remoteVer As Version)
        rootNode = ToSendFolder
        sendType = FileSysNode.TransType.Folder
        threadName = rootNode.FullName
        TotalLength = rootNode.getLength
        remoteIPEP = remoteIPEndPoint
        initThread(Nothing, Nothing, Nothing, remoteVer)
    End Sub
#End Region
#Region "函数定义"
    ''' <summary>
    ''' Shared setup for all constructors. It creates the worker thread but does not start it, so
    ''' Start must be called afterwards. With a chat form, the form's endpoint is used and the list
    ''' item is looked up by threadName.
    ''' </summary>
    Public Sub initThread(ByVal chatForm As frmChat, ByVal SendFileSocketsHashTable As Hashtable, ByVal htRunningSendSockets As Hashtable, ByVal remoteVer As Version)
        sForm = chatForm
        htSockets = SendFileSocketsHashTable
        htActiveSockets = htRunningSendSockets
        If Not sForm Is Nothing Then
            newListViewItem = sForm.lvSendFiles.Items(threadName)
            remoteIPEP = sForm.remoteIPEndPoint
        End If
        remoteVersion = remoteVer
        'in version 2.1.3.0 and later it support break point resume transfer
        If remoteVer >= New System.Version("2.1.3.0") Then
            IsSupport断点续传 = True
        Else
            IsSupport断点续传 = False
        End If
        trdSend = New Threading.Thread(AddressOf Run)
    End Sub
    ''' <summary>
    ''' Starts the worker only once. A second call, or a call after it finished, is ignored because
    ''' the state is no longer Unstarted.
    ''' </summary>
    Public Sub Start()
        If Not trdSend Is Nothing AndAlso trdSend.ThreadState = Threading.ThreadState.Unstarted Then
            trdSend.Start()
        End If
    End Sub
    ''' <summary>
    ''' Runs on its own thread started by Run. It polls every 100 ms and refreshes the bar, speed
    ''' and remaining time at most about once a second. It ends when cPosition reaches TotalLength
    ''' or when the send thread leaves Running/WaitSleepJoin.
    ''' </summary>
    Private Sub DisplayProcess()
        Dim LastFinishLength As Long
        Dim LastShowTime As DateTime = Now
        LastFinishLength = 0
        Do
            If (Now - LastShowTime).TotalSeconds > 1 Then '如果上次显示的时间超过了1秒 则重新显示
                ' Percent of the whole job: 250 MB done of 1000 MB sets the bar to 25.
                SendProgressBar.Value = Convert.ToInt32(cPosition * 100 / (Me.TotalLength)) '刷新进度条
                ' Instant speed is the bytes sent since the last refresh divided by the elapsed
                ' seconds, e.g. 3,000,000 bytes in 1.5 s shows 2,000,000 per second.
                Dim current As Long = Convert.ToUInt32((cPosition - LastFinishLength) / (Now - LastShowTime).TotalSeconds) '速度
                newListViewItem.SubItems(4).Text = FileSysNode.FileSystem.getFileLengthLevel(current, 1) + "/s"  '速度

                If cPosition > 0 Then
                    ' Average speed excludes BreakPointLength, the bytes skipped for identical
                    ' files or resume offsets, because they were not sent in this session.
                    Dim dSpeed As Double = (Me.cPosition - Me.BreakPointLength) / ((Now - StartTime).TotalSeconds) '计算下载速度
                    If dSpeed > 0 Then '断点前的部分不算速度, 本次还没有发送时没有剩余时间
                        ' Remaining seconds = (TotalLength - cPosition) / dSpeed. With 600 MB left
                        ' at 2 MB/s that is 300 s, and the first eight characters of the TimeSpan
                        ' text give 00:05:00.
                        Dim ts As New TimeSpan(0, 0, Convert.ToInt32((TotalLength - cPosition) / dSpeed))
                        newListViewItem.SubItems(5).Text = ts.ToString.Substring(0, 8) '剩余时间 = (总的长度-已完成的长度)/速度
                    End If
                End If

                LastShowTime = Now
                LastFinishLength = Me.cPosition
            End If
            ' Any state other than running or sleeping means Run has finished, so the loop exits
            ' even if cPosition never reached TotalLength.
            Select Case trdSend.ThreadState
                Case Threading.ThreadState.Running, Threading.ThreadState.WaitSleepJoin
                    If IsSupport断点续传 AndAlso htActiveSockets.ContainsKey(threadName) Then
                        ' The status comes from IsChecking断点 first, then from the item colour: the
                        ' wait colour means paused, otherwise uploading.
                        If Me.IsChecking断点 Then newListViewItem.SubItems(2).Text = "检查断点" Else newListViewItem.SubItems(2).Text = If(newListViewItem.ForeColor = FileSysNode.InfoColor.WaitColor, "暂停", "上传中")
                    End If
                Case Else
                    frmMain.PushDebugMessage("trdSend.ThreadState:" & trdSend.ThreadState.ToString)
                    Exit Do
            End Select
            Threading.Thread.Sleep(100)
        Loop While Me.cPosition < TotalLength
        Try
            ' Final average speed over the session. The Try catches the OverflowException that
            ' Convert.ToUInt32 throws for negative or too large values.
            newListViewItem.SubItems(4).Text = FileSysNode.FileSystem.getFileLengthLevel(Convert.ToUInt32((cPosition - Me.BreakPointLength) / (Now - StartTime).TotalSeconds), 1) + "/s"  '速度
        Catch ex As Exception
            frmMain.PushDebugMessage("Error.From SendFileThread.Display")
        End Try
    End Sub
    ''' <summary>
    ''' Sends one file's bytes over the shared stream. When resume is supported, two optional checks
    ''' driven by bytes from the receiver come first: a whole-file MD5 match skips the file, and a
    ''' prefix MD5 match seeks past the part already received. Skipped bytes are added to cPosition
    ''' and BreakPointLength so the progress display stays consistent.
    ''' </summary>
    Private Sub SendFile(ByVal cFileNode As FileSysNode.FileNode, ByVal SendStream As NetworkStream)
        Dim FileBuffer(999) As Byte
        SendPushResult(String.Format("检查\发送文件 {0} 中,大小:{1}", cFileNode.RelativeName, FileSysNode.FileSystem.getFileLengthLevel(cFileNode.Length, 2)), Color.Blue)
        ' The FileStream buffer is frmMain.DiskCache megabytes; the loop below still reads
        ' 1000-byte chunks.
        Dim myFileStream As New FileStream(cFileNode.FullName, FileMode.Open, FileAccess.Read, FileShare.Read, frmMain.DiskCache * 1024 * 1024)
        Dim TransLength As Integer
        If Me.IsSupport断点续传 Then
            ' First handshake byte: 1 means the receiver follows with an MD5 string to compare
            ' against the whole local file.
            TransLength = SendStream.ReadByte
            If TransLength = 1 Then    '加入断点校验，减小断点续传误传错传的情况
                Me.IsChecking断点 = True
                Dim revFileMD5 As String
                revFileMD5 = CType(FileSysNode.FileSystem.TcpRevObject(SendStream), String)
                Dim selfFileMD5 As String = FileSysNode.FileSystem.GetFileMD5(cFileNode.FullName)
                If revFileMD5 = selfFileMD5 Then
                    SendStream.WriteByte(1) '如果对方要发送的文件已经存在而且正确，那么就告诉对方不用发送了
                    ' The whole file counts as done and as skipped, so it raises the percentage
                    ' but not the speed.
                    cPosition += cFileNode.Length
                    Me.BreakPointLength += cFileNode.Length
                    frmMain.PushDebugMessage(String.Format("文件 {0} 已正确存在.", cFileNode.RelativeName))
                    SendPushResult(String.Format("文件 {0} 已正确存在.", cFileNode.RelativeName), Color.Blue)
                    myFileStream.Close()
                    Exit Sub
                Else
                    SendStream.WriteByte(0)
                End If
            End If
            ' Second handshake byte, read only when the full-file check did not end the method. A
            ' value of 1 means the receiver follows with a length and the MD5 of that many leading
            ' bytes.
            TransLength = SendStream.ReadByte
            If TransLength = 1 Then
                Me.IsChecking断点 = True
                Dim revFileLength As Int64
                Dim selfFileMD5 As String
                Dim revFileMD5 As String
                revFileLength = CType(FileSysNode.FileSystem.TcpRevObject(SendStream), Int64)
                revFileMD5 = CType(FileSysNode.FileSystem.TcpRevObject(SendStream), String)
                ' Hashes only the first revFileLength bytes of the local file. For example, with
                ' 40,000,000 bytes already received and matching hashes, sending starts at offset
                ' 40,000,000.
                selfFileMD5 = FileSysNode.FileSystem.GetFileMD5(cFileNode.FullName, revFileLength)
                frmMain.PushDebugMessage("SendFileThread revFileMD5:" & revFileMD5 & "   |  selfFileMD5:" & selfFileMD5)
                If revFileMD5 = selfFileMD5 Then
                    frmMain.PushDebugMessage(String.Format("文件 {0} 从 {1} 处断点续传", cFileNode.RelativeName, revFileLength))
                    SendPushResult(String.Format("文件 {0} 从断点 {1} 处开始续传.", cFileNode.RelativeName, revFileLength), Color.DarkGreen)
                    SendStream.WriteByte(1)   '加入断点校验，减小断点续传误传错传的情况
                    myFileStream.Seek(revFileLength, SeekOrigin.Begin)
                    cPosition += revFileLength
                    Me.BreakPointLength += revFileLength
                Else
                    ' A mismatch answers 0, and the file is sent from the start.
                    SendStream.WriteByte(0)
                End If
            End If
            Me.IsChecking断点 = False
        End If
        ' The loop ends on the first read shorter than 1000 bytes. For a 2500-byte file that is
        ' the third read, of 500 bytes. A file of exactly 2000 bytes ends with a zero-length read
        ' and write.
        Do
            TransLength = myFileStream.Read(FileBuffer, 0, 1000)
            SendStream.Write(FileBuffer, 0, TransLength)
            cPosition += TransLength
            '暂停(等待色)时停在这里, 直到继续或停止(关闭连接)
            Do While sForm IsNot Nothing AndAlso newListViewItem.ForeColor = FileSysNode.InfoColor.WaitColor AndAlso CType(htSockets(threadName), Socket).Connected
                Threading.Thread.Sleep(100)
            Loop
        Loop While TransLength = 1000
        frmMain.PushDebugMessage(String.Format("文件 {0} 发送完毕,大小:{1}", cFileNode.RelativeName, FileSysNode.FileSystem.getFileLengthLevel(cFileNode.Length, 2)))
        myFileStream.Close()
    End Sub
    Private Sub Run()
        Dim Client As New TcpClient
        Dim TransLength As Integer
        Try
            If Not htSockets Is Nothing Then
                ' Registered before Connect, keyed by threadName. Hashtable.Add throws if the key
                ' is already present, which lands in the Catch.
                htSockets.Add(threadName, Client.Client)
            End If
            Client.Connect(remoteIPEP)

            If Client.Connected Then
                Dim rStream As NetworkStream = Client.GetStream()
                frmMain.PushDebugMessage("开始发送文件/文件夹信息.")
                Select Case Me.sendType
                    Case FileSysNode.TransType.File
                        FileSysNode.FileSystem.TcpSendObject(sendFileNode, rStream)
                    Case FileSysNode.TransType.Folder
                        FileSysNode.FileSystem.TcpSendObject(rootNode, rStream)
                End Select
                frmMain.PushDebugMessage("发送文件/文件夹信息完成.")
                ' Receiver's answer to the header: 1 accepts. Any other value, including -1 at end
                ' of stream, counts as a refusal.
                TransLength = rStream.ReadByte
                If Not sForm Is Nothing Then
                    If TransLength = 1 Then
                        newListViewItem.ForeColor = FileSysNode.InfoColor.AcceptColor
                        newListViewItem.SubItems(2).Text = "上传中"
                    Else
                        newListViewItem.ForeColor = FileSysNode.InfoColor.RefuseColor
                        newListViewItem.SubItems(2).Text = "被拒绝"
                    End If
                End If
                ' The refusal is thrown so that Catch marks the item as an error and Finally still
                ' cleans up.
                If TransLength <> 1 Then
                    Throw New System.Exception("被拒绝")
                End If
                If Not sForm Is Nothing Then
                    SyncLock htActiveSockets
                        htActiveSockets.Add(threadName, Client.Client)
                    End SyncLock
                    SendProgressBar = New MyProgressBar
                    SendProgressBar.ShowProgressText = True
                    Dim width As Integer = 0
                    ' The bar sits over column 3: its left edge is the sum of the widths of
                    ' columns 0 to 2.
                    For i As Integer = 0 To 2
                        width += sForm.lvSendFiles.Columns(i).Width
                    Next
                    SendProgressBar.Left = width
                    SendProgressBar.Top = newListViewItem.Bounds.Top + 1
                    SendProgressBar.Width = sForm.lvSendFiles.Columns(3).Width
                    SendProgressBar.Height = newListViewItem.Bounds.Height - 3

                    ' Added through Invoke because the list view belongs to the form's thread.
                    sForm.Invoke(New frmChat.AddMyProcessBarDelegate(AddressOf sForm.lvSendFiles.Controls.Add), SendProgressBar)
                    sForm.htSendProgressBars.Add(threadName, SendProgressBar)

                    Me.StartTime = Now
                    Dim trdDisplay As New Threading.Thread(AddressOf DisplayProcess)
                    trdDisplay.Start()
                End If

                frmMain.PushDebugMessage("开始发送文件/文件夹内容")
                Client.SendBufferSize = 1024 * 1024 * 5
                Select Case Me.sendType
                    Case FileSysNode.TransType.File
                        Me.SendFile(sendFileNode, rStream)
                    Case FileSysNode.TransType.Folder
                        Dim myfl As New List(Of FileSysNode.FileNode)
                        ' getFileOrder fills myfl with the folder's files. They are sent back to
                        ' back on one stream in that order, each with its own handshake.
                        rootNode.getFileOrder(myfl)
                        For i As Integer = 0 To myfl.Count - 1
                            SendFile(myfl(i), rStream)
                        Next
                        SendPushResult(String.Format("文件夹 {0} 发送完毕！", rootNode.Name), Color.Blue)
                End Select
                frmMain.PushDebugMessage("所有文件/文件夹发送完毕")
                ' Final status byte after all content: 1 means the receiver reported success.
                TransLength = rStream.ReadByte
                If Not sForm Is Nothing Then
                    If TransLength = 1 Then
                        newListViewItem.ForeColor = FileSysNode.InfoColor.SuccessColor
                    Else
                        newListViewItem.ForeColor = FileSysNode.InfoColor.ErrorColor
                        SendPushResult(String.Format("接收方报告文件(夹) {0} 发送错误！", threadName), Color.Red)
                    End If
                End If
                rStream.Close()
            End If
        Catch ex As Exception
            If Not newListViewItem Is Nothing Then
                newListViewItem.ForeColor = FileSysNode.InfoColor.ErrorColor
            End If
            SendPushResult(ex.Message, Color.Red)
            SendPushResult(String.Format("文件(夹) {0} 发送错误！", threadName), Color.Red)
        Finally
            ' Cleanup for the chat-form case only. Sends from frmFileSR clean up in RunFileSR.
            If Not sForm Is Nothing Then
                htSockets.Remove(threadName)
                htActiveSockets.Remove(threadName)

                ' The * prefix changes the item's key, so Items(threadName) no longer returns this
                ' finished row.
                newListViewItem.Name = "*" + newListViewItem.Name
                ' When at most one transfer remains active, the row is moved to the end of the
                ' list inside Invoke and the remaining progress bars are repositioned.
                If htActiveSockets.Count <= 1 Then
                    SyncLock sForm.lvSendFiles.Items
                        '列表只在窗口的线程中改动
                        If sForm.IsHandleCreated Then sForm.Invoke(New MethodInvoker(Sub()
                                                                                         sForm.lvSendFiles.Items.Remove(newListViewItem)
                                                                                         sForm.lvSendFiles.Items.Add(newListViewItem)
                                                                                     End Sub))
                        sForm.ResetPBPosition(sForm.lvSendFiles, sForm.htSendProgressBars)
                    End SyncLock
                End If
                If Not SendProgressBar Is Nothing Then
                    If sForm.IsHandleCreated Then sForm.Invoke(New frmChat.AddMyProcessBarDelegate(AddressOf sForm.lvSendFiles.Controls.Remove), SendProgressBar)
                    SendProgressBar.Dispose()
                    sForm.htSendProgressBars.Remove(threadName)
                End If
                Select Case newListViewItem.ForeColor
                    Case FileSysNode.InfoColor.SuccessColor
                        newListViewItem.SubItems(2).Text = "完成"
                    Case FileSysNode.InfoColor.ErrorColor
                        newListViewItem.SubItems(2).Text = "错误"
                End Select
            End If
            Client.Close()

        End Try
    End Sub
#End Region
#Region "计划任务"
    Private WithEvents SendProgressBar As MyProgressBar
    Private cPosition As Int64 = 0 '当前已完成的长度
    Private TotalLength As Int64 '总的长度
    ''' <summary>
    ''' Row of the send list for this transfer, found by threadName. Its ForeColor doubles as the
    ''' transfer state (wait, accept, refuse, success, error), and other code reads it.
    ''' </summary>
    Private newListViewItem As ListViewItem
    ''' <summary>
    ''' Bytes counted in cPosition that were not sent in this session (identical files and resume
    ''' offsets). DisplayProcess subtracts them when computing speed.
    ''' </summary>
    Private BreakPointLength As Int64 = 0
#End Region
    ''' <summary>
    ''' Clicking the bar selects its row, since the bar covers that row's cell.
    ''' </summary>
    Private Sub SendProgressBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendProgressBar.Click
        newListViewItem.ListView.Focus()
        newListViewItem.Selected = True

    End Sub
#Region "日志与 frmFileSR"
    Private fsrForm As frmFileSR

    ''' <summary>
    ''' Messages go to the chat form if there is one. Otherwise they go to frmFileSR through Invoke
    ''' when its handle exists, and failing that to the debug log.
    ''' </summary>
    Private Sub SendPushResult(ByVal msg As String, ByVal msgColor As Color)
        If sForm IsNot Nothing Then
            sForm.PushResult(msg, msgColor)
        ElseIf fsrForm IsNot Nothing Then
            If fsrForm.IsHandleCreated Then fsrForm.Invoke(New frmFileSR.PushResultDelegate(AddressOf fsrForm.PushResult), msg, msgColor)
        Else
            frmMain.PushDebugMessage(msg)
        End If
    End Sub

    ''' <summary>
    ''' These overloads reuse the endpoint constructors. InitFileSR then replaces the worker thread
    ''' so that it runs RunFileSR. sForm stays Nothing, so no progress display or active-socket
    ''' table is used.
    ''' </summary>
    Public Sub New(ByVal ToSendFile As FileSysNode.FileNode, ByVal FileSRForm As frmFileSR, ByVal SendFileSocketsHashTable As Hashtable)
        Me.New(ToSendFile, FileSRForm.remoteIPEndPoint, GetRemoteVersion(FileSRForm))
        InitFileSR(FileSRForm, SendFileSocketsHashTable)
    End Sub

    Public Sub New(ByVal ToSendFolder As FileSysNode.FolderNode, ByVal FileSRForm As frmFileSR, ByVal SendFileSocketsHashTable As Hashtable)
        Me.New(ToSendFolder, FileSRForm.remoteIPEndPoint, GetRemoteVersion(FileSRForm))
        InitFileSR(FileSRForm, SendFileSocketsHashTable)
    End Sub

    ''' <summary>
    ''' 对方的版本(主面板用户列表的第五列)
    ''' </summary>
    Friend Shared Function GetRemoteVersion(ByVal FileSRForm As frmFileSR) As Version
        ' Reads the version text from the fifth column of the user-list row keyed by the remote
        ' IP. A missing row or text that is not a version makes this throw.
        Return New Version(FileSRForm.faForm.lvUsers.Items(FileSRForm.remoteIPEndPoint.Address.ToString).SubItems(4).Text)
    End Function

    Private Sub InitFileSR(ByVal FileSRForm As frmFileSR, ByVal SendFileSocketsHashTable As Hashtable)
        fsrForm = FileSRForm
        htSockets = SendFileSocketsHashTable
        newListViewItem = fsrForm.lvFiles.Items(threadName)
        trdSend = New Threading.Thread(AddressOf RunFileSR)
    End Sub

    ''' <summary>
    ''' frmFileSR 的列表只显示结果: Run 发送(没有聊天窗口时不显示进度), 然后从任务表中移去
    ''' </summary>
    Private Sub RunFileSR()
        ' Run handles its own exceptions, so the row is updated afterwards. Anything not marked as
        ' an error is shown as complete at 100%.
        Run()
        htSockets.Remove(threadName)
        If newListViewItem.ForeColor = FileSysNode.InfoColor.ErrorColor Then
            newListViewItem.SubItems(2).Text = "错误"
        Else
            newListViewItem.ForeColor = FileSysNode.InfoColor.SuccessColor
            newListViewItem.SubItems(2).Text = "完成"
            newListViewItem.SubItems(3).Text = "100%"
        End If
    End Sub
#End Region
End Class
End Namespace
