' Receives a file or a folder tree from a connected peer over one TCP stream and writes it under a
' chosen save directory. The state of one list-view item drives it: the UI sets its ForeColor to
' wait, accept or refuse, and the transfer sets success or error. Run serves the chat window: it
' waits for the user, queues for a slot in the shared active table, shows a progress bar fed by a
' DisplayProcess thread, calls RevFolder and RevFile, and reports the outcome as a final byte.
' RunFileSR serves frmFileSR with no queue or bar and uses WatchPauseFileSR for pausing. RevFile
' writes each file to a ".tmp" file that is renamed when complete, after a resume handshake if the
' peer supports it. Start must be called after construction to begin the worker thread.
Imports System.Threading
Imports System.IO

Namespace FileSend
Partial Public Class ReciveFileThread
    Private sForm As frmChat
    ''' <summary>
    ''' Shared table of receive sockets keyed by threadName. Run and RunFileSR add their socket at
    ''' the start and remove it at the end, and WatchPauseFileSR keeps running only while the key is
    ''' present.
    ''' </summary>
    Private htSockets As Hashtable
    ''' <summary>
    ''' Sockets of transfers that currently hold a download slot, set only by the chat constructors.
    ''' The queue loops in Run and DisplayProcess check the count against frmMain.MaxTasksCount and
    ''' claim a slot under a SyncLock on this table.
    ''' </summary>
    Private htActiveSockets As Hashtable
    Public remoteTcpClient As System.Net.Sockets.TcpClient
    Public remoteVersion As Version
    Public basePath As String
    ''' <summary>
    ''' rootNode is set only for folder transfers and revFileNode only for file transfers; RevType
    ''' tells which one is valid.
    ''' </summary>
    Public rootNode As FileSysNode.FolderNode
    Public revFileNode As FileSysNode.FileNode
    Private RevType As FileSysNode.TransType

    ''' <summary>
    ''' Key into both socket tables, the progress-bar table and the list items, taken from the
    ''' node's FullName.
    ''' </summary>
    Private threadName As String

    Private trdRev As Thread '接收线程
    ''' <summary>
    ''' Set from the peer's version. When False, RevFile skips the whole handshake and goes straight
    ''' to reading data.
    ''' </summary>
    Private IsSupport断点续传 As Boolean
    ''' <summary>
    ''' True while RevFile compares existing data with the peer, so DisplayProcess shows a checking
    ''' status instead of downloading.
    ''' </summary>
    Private IsChecking断点 As Boolean
    ''' <summary>
    ''' Set just before DisplayProcess starts; the average speed and remaining time are measured
    ''' from here.
    ''' </summary>
    Private StartTime As Date
    ''' <summary>
    ''' Set by DisplayProcess or WatchPauseFileSR and read by RevFile between reads; while it is
    ''' True the data loop sleeps and stops reading the socket.
    ''' </summary>
    Private IsPause As Boolean = False

    ''' <summary>
    ''' Chat-window constructor for a folder. TotalLength is the tree's total byte count from
    ''' getLength, which the final check in Run compares with cPosition.
    ''' </summary>
    Public Sub New(ByVal ToRevFolder As FileSysNode.FolderNode, ByVal chatForm As frmChat, ByVal RevFileSocketsHashTable As Hashtable, ByVal htRunningRevSockets As Hashtable, ByVal cTcpClient As System.Net.Sockets.TcpClient, ByVal remoteVer As String)
        rootNode = ToRevFolder
        RevType = FileSysNode.TransType.Folder
        threadName = rootNode.FullName
        TotalLength = rootNode.getLength()
        initRev(chatForm, RevFileSocketsHashTable, htRunningRevSockets, cTcpClient, remoteVer)

    End Sub

    ''' <summary>
    ''' Chat-window constructor for one file; TotalLength is that file's length.
    ''' </summary>
    Public Sub New(ByVal ToRevFile As FileSysNode.FileNode, ByVal chatForm As frmChat, ByVal RevFileSocketsHashTable As Hashtable, ByVal htRunningRevSockets As Hashtable, ByVal cTcpClient As System.Net.Sockets.TcpClient, ByVal remoteVer As String)
        revFileNode = ToRevFile
        RevType = FileSysNode.TransType.File
        threadName = revFileNode.FullName
        TotalLength = revFileNode.Length
        initRev(chatForm, RevFileSocketsHashTable, htRunningRevSockets, cTcpClient, remoteVer)

    End Sub

    ''' <summary>
    ''' Shared setup for the chat constructors. The list item must already exist in lvRevFiles under
    ''' the key threadName, because it is looked up here and every later step reads it. The thread
    ''' is created here but not started.
    ''' </summary>
    Private Sub initRev(ByVal chatForm As frmChat, ByVal RevFileSocketsHashTable As Hashtable, ByVal htRunningSockets As Hashtable, ByVal cTcpClient As System.Net.Sockets.TcpClient, ByVal remoteVer As String)
        sForm = chatForm
        basePath = sForm.cbSaveDir.Text
        htSockets = RevFileSocketsHashTable
        htActiveSockets = htRunningSockets
        remoteTcpClient = cTcpClient
        remoteVersion = New Version(remoteVer)
        If remoteVersion >= New Version("2.1.3.0") Then
            IsSupport断点续传 = True
        Else
            IsSupport断点续传 = False
        End If
        newListViewItem = sForm.lvRevFiles.Items(threadName)
        trdRev = New Thread(AddressOf Me.Run)

    End Sub

    ''' <summary>
    ''' A Thread can be started only once, so checking for Unstarted lets Start be called again
    ''' without a ThreadStateException.
    ''' </summary>
    Public Sub Start()
        If Not trdRev Is Nothing AndAlso trdRev.ThreadState = ThreadState.Unstarted Then
            trdRev.Start()
        End If

    End Sub

    Private WithEvents RevProgressBar As MyProgressBar
    ''' <summary>
    ''' Bytes accounted for so far, including files found already complete and resumed parts of .tmp
    ''' files. The receive thread writes it; DisplayProcess reads it, and it is compared with
    ''' TotalLength at the end.
    ''' </summary>
    Private cPosition As Long = 0
    Private TotalLength As Long
    ''' <summary>
    ''' Bytes already on disk before this session. They are subtracted from cPosition so the average
    ''' speed counts only what arrived now.
    ''' </summary>
    Private BreakPointLength As Long = 0
    ''' <summary>
    ''' Runs on its own thread beside the receive thread and polls every 100 ms. About once a second
    ''' it refreshes the bar, speed and remaining time, and it carries out pause and resume requests
    ''' seen in the item's color. It ends when cPosition reaches TotalLength, when the receive
    ''' thread leaves the running or sleeping states, or when the connection drops while paused.
    ''' </summary>
    Private Sub DisplayProcess()
        Dim LastTime As Date = Now
        Dim LastLength As Long = 0
        Dim RevLength As Long
        Dim speed As Double
        Dim RemainTime As TimeSpan

        Do
            If (Now - LastTime).TotalSeconds > 1 Then  '1秒计算一下速度
                ' Percentage of the whole transfer: 250 of 1000 bytes gives 25.
                RevProgressBar.Value = Convert.ToInt32(cPosition * 100 / TotalLength)
                ' Rate over the last interval: 600 bytes now, 400 at the last update and 2 seconds
                ' apart give (600 - 400) / 2 = 100 bytes per second.
                RevLength = Convert.ToUInt32((cPosition - LastLength) / (Now - LastTime).TotalSeconds)
                newListViewItem.SubItems(4).Text = FileSysNode.FileSystem.getFileLengthLevel(RevLength, 1) & "/s"
                If cPosition > 0 Then
                    ' Session average that excludes bytes already on disk. With BreakPointLength
                    ' 1000 and cPosition 3000 after 10 seconds the speed is 200 bytes/s, and a
                    ' total of 5000 leaves (5000 - 3000) / 200 = 10 seconds.
                    speed = (cPosition - BreakPointLength) / (Now - StartTime).TotalSeconds
                    ' With nothing received yet in this session there is no speed and so no time left.
                    If speed > 0 Then
                        RemainTime = TimeSpan.FromSeconds((TotalLength - cPosition) / speed)
                        ' For a TimeSpan under one day, the first eight characters are hh:mm:ss,
                        ' which drops the fraction.
                        newListViewItem.SubItems(5).Text = RemainTime.ToString.Substring(0, 8)
                    End If
                End If
                LastTime = Now
                LastLength = cPosition
            End If

            ' Pausing gives up the slot in htActiveSockets so a queued transfer can start, and
            ' IsPause halts RevFile until the user accepts again.
            If newListViewItem.ForeColor = FileSysNode.InfoColor.WaitColor Then
                newListViewItem.SubItems(2).Text = "暂停"
                IsPause = True
                SyncLock htActiveSockets
                    htActiveSockets.Remove(threadName) 'Push前将激活的线程数减1
                End SyncLock
                While True
                    ' Resuming uses the same queue as Run: wait under the lock until fewer than
                    ' MaxTasksCount slots are taken, then claim one. A dropped connection leaves
                    ' the queue without a slot.
                    If newListViewItem.ForeColor = FileSysNode.InfoColor.AcceptColor Then
                        newListViewItem.SubItems(2).Text = "排队中"
                        Dim iActiveCount As Integer = 0
                        Do
                            SyncLock htActiveSockets
                                iActiveCount = htActiveSockets.Count
                                If iActiveCount < frmMain.MaxTasksCount Then
                                    htActiveSockets.Add(threadName, remoteTcpClient.Client) 'Push前将激活的线程数加1
                                    Exit Do
                                Else
                                    frmMain.PushDebugMessage("同时激活的线程数:" & iActiveCount)
                                End If

                            End SyncLock
                            If Not remoteTcpClient.Client.Connected Then
                                Exit Do
                            End If
                            Thread.Sleep(100)
                        Loop
                        newListViewItem.SubItems(2).Text = "下载中"
                        IsPause = False
                        Exit While
                    Else
                        ' If the connection drops while paused, IsPause is cleared so RevFile
                        ' leaves its wait, and the display loop ends.
                        If Not remoteTcpClient.Connected Then
                            IsPause = False
                            Exit Do
                        End If
                        Thread.Sleep(100)
                    End If
                End While
            End If

            ' Once the receive thread has finished or stopped on an error, there is nothing left
            ' to show and the loop ends.
            Select Case trdRev.ThreadState
                Case ThreadState.Running, ThreadState.WaitSleepJoin
                    ' Status text is set here only for peers with resume support and only while
                    ' this transfer holds a slot.
                    If IsSupport断点续传 Then
                        If htActiveSockets.ContainsKey(threadName) Then
                            If IsChecking断点 Then
                                newListViewItem.SubItems(2).Text = "检查断点"
                            Else
                                newListViewItem.SubItems(2).Text = "下载中"
                            End If
                        End If
                    End If

                Case Else
                    frmMain.PushDebugMessage("trdRev.ThreadState:" & trdRev.ThreadState.ToString())
                    Exit Do
            End Select
            Thread.Sleep(100)
        Loop While cPosition < TotalLength

        ' Final average speed after the loop; any exception from the arithmetic or conversion is
        ' only logged.
        Try
            newListViewItem.SubItems(4).Text = FileSysNode.FileSystem.getFileLengthLevel(Convert.ToUInt32((cPosition - (BreakPointLength)) / (Now - StartTime).TotalSeconds), 1) & "/s"
        Catch ex As Exception
            frmMain.PushDebugMessage("Error.From RevFileThread.Display")
        End Try


    End Sub

    ''' <summary>
    ''' The row for this transfer. Its ForeColor is the state shared with the UI, and SubItems 2, 3,
    ''' 4 and 5 hold the status, progress, speed and remaining time.
    ''' </summary>
    Dim newListViewItem As ListViewItem

    ''' <summary>
    ''' Receives one file into newFileName &amp; ".tmp" and renames it once all bytes have arrived.
    ''' With resume support it first asks the sender whether a complete file of the right length
    ''' exists, sending its MD5, and then whether a partial .tmp exists, sending its length and MD5.
    ''' Each 1 it writes is followed by reading a reply byte. These writes and reads must stay in
    ''' step with the sender. Any failure closes the file and rethrows.
    ''' </summary>
    Private Sub RevFile(ByVal newFileName As String, ByVal revFileNode As FileSysNode.FileNode, ByVal reciveStream As System.Net.Sockets.NetworkStream)
        Dim fs As FileStream = Nothing
        Dim fileLength As Long = revFileNode.Length
        Dim readLength As Integer
        ' This check runs before any folder is created, so a RelativeName that resolves outside
        ' basePath stops the transfer with an IOException.
        EnsureUnderBasePath(newFileName)
        If Not FileSysNode.FileSystem.CreateMultiFolder(Path.GetDirectoryName(newFileName)) Then
            RevPushResult("创建目录失败!", Color.Red)
            Throw New IOException("创建目录失败!")
        Else
            RevPushResult(String.Format("检查\接收文件 {0} 中 文件大小:{1}", _
                                        revFileNode.RelativeName, _
                                        FileSysNode.FileSystem.getFileLengthLevel(fileLength, 2)), Color.Blue)
        End If
        '续传判断
        Dim tmpFileInfo As New FileInfo(newFileName & ".tmp")
        If IsSupport断点续传 Then
            Dim oldFileInfo As New FileInfo(newFileName)
            ' A file of the right length is checked by MD5 with the peer. Reply 1 counts its whole
            ' length as received and skips it; any other reply deletes it and falls through to the
            ' .tmp check.
            If oldFileInfo.Exists AndAlso oldFileInfo.Length = revFileNode.Length Then '续传, 检查该文件是否正确下载完
                Me.IsChecking断点 = True
                reciveStream.WriteByte(1)
                Dim fileMD5 As String = FileSysNode.FileSystem.GetFileMD5(newFileName)
                FileSysNode.FileSystem.TcpSendObject(fileMD5, reciveStream)
                readLength = reciveStream.ReadByte
                If readLength = 1 Then
                    cPosition += revFileNode.Length
                    BreakPointLength += revFileNode.Length
                    frmMain.PushDebugMessage(String.Format("文件 {0} 已正确存在.", revFileNode.RelativeName))
                    RevPushResult(String.Format("文件 {0} 已正确存在.", revFileNode.RelativeName), Color.Blue)
                    Exit Sub
                Else
                    oldFileInfo.Delete()
                    RevPushResult(String.Format("文件 {0} 不正确,重新下载.", revFileNode.RelativeName), Color.Black)
                End If

            Else
                ' A 0 tells the peer there is no complete copy. A wrong-length file is deleted so
                ' that File.Move later has a free target.
                reciveStream.WriteByte(0)
                If oldFileInfo.Exists Then
                    oldFileInfo.Delete()
                End If
            End If
            ' Resuming from a partial .tmp sends its length and the MD5 of that many bytes. On
            ' reply 1 the file is appended after the existing bytes, which are counted in
            ' cPosition and BreakPointLength.
            If tmpFileInfo.Exists AndAlso tmpFileInfo.Length > 0 Then   '断点续传.
                Me.IsChecking断点 = True
                reciveStream.WriteByte(1)
                FileSysNode.FileSystem.TcpSendObject(tmpFileInfo.Length, reciveStream)
                Dim tmpFileMd5 As String = FileSysNode.FileSystem.GetFileMD5(newFileName & ".tmp", tmpFileInfo.Length)
                frmMain.PushDebugMessage("ReciveFileThread tmpFileMD5:" & tmpFileMd5)
                FileSysNode.FileSystem.TcpSendObject(tmpFileMd5, reciveStream)
                readLength = reciveStream.ReadByte
                fs = New FileStream(newFileName & ".tmp", FileMode.OpenOrCreate, FileAccess.Write, FileShare.Write, frmMain.DiskCache * 1024 * 1024)
                If readLength = 1 Then
                    RevPushResult(String.Format("文件 {0} 从断点 {1} 处开始续传.", revFileNode.RelativeName, tmpFileInfo.Length), Color.DarkGreen)
                    ' A new FileStream starts at position 0, so seeking fs.Length from Current
                    ' lands at the end: a 1200-byte .tmp continues at byte 1200.
                    fs.Seek(fs.Length, SeekOrigin.Current)
                    cPosition += fs.Length
                    BreakPointLength += tmpFileInfo.Length
                End If

            Else
                ' A 0 tells the peer to send the file from the start.
                reciveStream.WriteByte(0)
                If tmpFileInfo.Exists Then
                    RevPushResult(String.Format("文件 {0} 不正确,重新下载.", revFileNode.RelativeName), Color.Black)
                End If

            End If
            Me.IsChecking断点 = False
        End If
        If fs Is Nothing Then
            ' Without a resume, the .tmp is opened here, and one longer than the file is cut to
            ' the file's length. The buffer is frmMain.DiskCache megabytes.
            fs = New FileStream(newFileName & ".tmp", FileMode.OpenOrCreate, FileAccess.Write, FileShare.Write, frmMain.DiskCache * 1024 * 1024)
            If fs.Length > revFileNode.Length Then
                fs.SetLength(revFileNode.Length)
            End If
        End If
        Try
            ' A zero-length file has no data to read, so only the empty .tmp is renamed.
            If Not fileLength = 0 Then  '兼容某些文件长度为0的特殊情况
                Dim bytearrary(999) As Byte
                ' A read that waits more than 10 seconds throws an IOException, which ends the
                ' transfer as an error.
                reciveStream.ReadTimeout = 10000
                Do
                    ' Reads ask for at most 1000 bytes and never past this file's end, so the next
                    ' file's bytes stay in the stream. A 2500-byte file asks for 1000, 1000, then
                    ' 500; resumed at 1200 it asks for 1000, then 300. A read may return fewer
                    ' bytes, so the loop runs until fs.Position reaches fileLength.
                    If fileLength - fs.Position < 1000 Then
                        readLength = reciveStream.Read(bytearrary, 0, Convert.ToInt32(fileLength - (fs.Position)))
                    Else
                        '读出数据
                        readLength = reciveStream.Read(bytearrary, 0, bytearrary.Length)
                    End If
                    ' Read returns 0 only when the peer has closed the connection.
                    If readLength = 0 Then
                        Throw New IOException("连接中断")
                    End If
                    '写入文件
                    fs.Write(bytearrary, 0, readLength)
                    cPosition += readLength
                    ' The loop stops here, between blocks, while another thread keeps IsPause set.
                    If IsPause Then
                        While IsPause
                            Thread.Sleep(100)
                        End While
                    End If
                Loop While fs.Position < fileLength
            End If
            fs.Flush()
            fs.Close()
            ' The rename happens only after every byte is written and the stream is closed.
            File.Move(newFileName & ".tmp", newFileName)
            frmMain.PushDebugMessage(String.Format("文件 {0} 下载完成 文件大小:{1}", _
            revFileNode.RelativeName, _
            FileSysNode.FileSystem.getFileLengthLevel(fileLength, 2)))

        Catch ex As Exception
            If Not fs Is Nothing Then
                fs.Close()
            End If
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Throws unless fullName, after GetFullPath resolves any "." and ".." parts, starts with the
    ''' save directory, ignoring case. The trailing separator stops a sibling such as C:\Save2 from
    ''' matching a base of C:\Save.
    ''' </summary>
    Private Sub EnsureUnderBasePath(ByVal fullName As String)
        Dim baseFull As String = Path.GetFullPath(Me.basePath & "\")
        If Not baseFull.EndsWith(Path.DirectorySeparatorChar) Then
            baseFull &= Path.DirectorySeparatorChar
        End If
        If Not Path.GetFullPath(fullName).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("路径超出保存目录: " & fullName)
        End If
    End Sub

    ''' <summary>
    ''' Recreates the folder tree under baseDir. Folders with sub-folders are handled by recursing
    ''' into them, and only folders without sub-folders go to CreateMultiFolder, each after an
    ''' EnsureUnderBasePath check. No files are received here.
    ''' </summary>
    Private Sub RevFolder(ByVal newFolderNode As FileSysNode.FolderNode, ByVal baseDir As String)
        For subCounter As Integer = 0 To newFolderNode.subFolders.Count - 1
            EnsureUnderBasePath(baseDir & newFolderNode.subFolders(subCounter).Name & "\")
            If newFolderNode.subFolders(subCounter).subFolders.Count = 0 Then
                FileSysNode.FileSystem.CreateMultiFolder(baseDir & newFolderNode.subFolders(subCounter).Name & "\")
            Else
                RevFolder(newFolderNode.subFolders(subCounter), baseDir & newFolderNode.subFolders(subCounter).Name & "\")
            End If
        Next

    End Sub

    ''' <summary>
    ''' Main worker for the chat window. It waits for the user's decision, checks free space, queues
    ''' for a slot, sends 1 to start, and shows the bar and DisplayProcess. It then receives the
    ''' file, or each file of the folder, and sends 1 or 0 depending on whether cPosition equals
    ''' TotalLength. Errors turn the item to the error color, and Finally releases this transfer's
    ''' entries, the stream and the bar.
    ''' </summary>
    Private Sub Run()
        Dim reciveStream As Net.Sockets.NetworkStream = remoteTcpClient.GetStream
        Try
            Dim iActiveCount As Integer
            Dim IsSpaceEnough As Boolean
            Dim IsFileExist As Boolean
            Dim IsModified As Boolean = False

            ' Hashtable.Add throws on a duplicate key, so a second transfer with the same
            ' threadName ends here as an error.
            htSockets.Add(threadName, remoteTcpClient.Client) 'Push前将Socket加入HashTable
            IsFileExist = False
            IsSpaceEnough = True
            Dim driver As IO.DriveInfo
            ' Waits while the item is in the wait color, then checks the drive. If the user
            ' accepted but space is short, a message is shown and the item goes back to the wait
            ' color, so the loop waits for a new choice.
            Do
                '以下为弹出对话框、等待用户选择接受或拒绝 
                Do Until Not newListViewItem.ForeColor = FileSysNode.InfoColor.WaitColor
                    Thread.Sleep(100)
                    If Not remoteTcpClient.Client.Connected Then
                        Throw New Exception("连接中断")
                    End If
                Loop
                '以下为警告文件(夹)已存在.
                IsFileExist = Not (RevType = FileSysNode.TransType.File AndAlso _
                               (File.Exists(basePath & revFileNode.RelativeName) Or _
                                File.Exists(basePath & revFileNode.RelativeName & ".tmp")) _
                            ) Or _
                            (RevType = FileSysNode.TransType.Folder AndAlso _
                             (File.Exists(basePath & "\" & rootNode.Name & "\")) _
                            )
                '以下为警告空间不足.
                Dim dir As New IO.DirectoryInfo(sForm.cbSaveDir.Text)
                ' Free space on the root drive of the current save directory is compared with the
                ' file length or the folder's total length.
                driver = New IO.DriveInfo(dir.Root.Name)
                Select Case Me.RevType
                    Case FileSysNode.TransType.File
                        IsSpaceEnough = driver.AvailableFreeSpace > revFileNode.Length
                    Case FileSysNode.TransType.Folder
                        IsSpaceEnough = (driver.AvailableFreeSpace) > rootNode.getLength
                End Select
                ' A refusal or any color other than accept leaves the loop at once and is handled
                ' by the Select below.
                If Not newListViewItem.ForeColor = FileSysNode.InfoColor.AcceptColor Then
                    Exit Do
                End If
                If IsFileExist AndAlso Not IsSpaceEnough Then
                    MsgBox(String.Format("{0} 剩余空间为 {1}，不足以接收文件/文件夹，请重新选择保存目录！", _
                                         driver.Name, _
                                         FileSysNode.FileSystem.getFileLengthLevel(driver.AvailableFreeSpace, 2)), _
                           MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation)
                    newListViewItem.ForeColor = FileSysNode.InfoColor.WaitColor
                End If
            Loop While (IsModified Or Not IsSpaceEnough) And IsFileExist

            ' A refusal sends 0 to the peer; a color other than accept or refuse is treated as an
            ' error.
            Select Case newListViewItem.ForeColor
                Case FileSysNode.InfoColor.AcceptColor
                Case FileSysNode.InfoColor.RefuseColor
                    reciveStream.WriteByte(0)
                    newListViewItem.SubItems(2).Text = "已拒绝"
                    Exit Sub
                Case Else
                    Throw New Exception("列表项颜色出错")
            End Select
            '开始下载
            '等待可用的平行下载数
            iActiveCount = 0
            newListViewItem.SubItems(2).Text = "排队中"
            ' The count is read and the slot claimed inside one SyncLock, so two waiting transfers
            ' cannot both take the last free slot. Exit Do inside the SyncLock still releases the
            ' lock.
            Do
                SyncLock htActiveSockets
                    iActiveCount = htActiveSockets.Count
                    If iActiveCount < frmMain.MaxTasksCount Then
                        htActiveSockets.Add(threadName, remoteTcpClient.Client) 'Push前将激活的线程数加1
                        Exit Do
                    End If
                End SyncLock
                If Not remoteTcpClient.Client.Connected Then
                    Throw New Exception("连接中断")
                End If
                Thread.Sleep(100)
            Loop
            newListViewItem.SubItems(2).Text = "下载中"
            ' The accepting 1 is written only once a slot is held; a refusal wrote 0 above
            ' instead.
            reciveStream.WriteByte(1) '发送确认byte
            '准备下载
            frmMain.PushDebugMessage("开始下载文件/文件夹")
            ' 5242880 is 5 × 1024 × 1024, a 5 MiB socket receive buffer.
            remoteTcpClient.ReceiveBufferSize = 5242880
            '-创建进度条
            RevProgressBar = New MyProgressBar
            RevProgressBar.ShowProgressText = True
            Dim BarLeft As Integer = 0
            Dim i As Integer
            ' The widths of columns 0 to 2 add up to the bar's left edge, which places it over
            ' column 3 of this row.
            For i = 0 To 2
                BarLeft += sForm.lvRevFiles.Columns(i).Width
            Next
            RevProgressBar.Left = BarLeft   '- 进度条放在第四列
            RevProgressBar.Top = newListViewItem.Bounds.Top + 1
            RevProgressBar.Width = sForm.lvRevFiles.Columns(3).Width
            RevProgressBar.Height = newListViewItem.Bounds.Height - 3
            ' Controls must be added on the form's thread, hence Invoke; the bar is also recorded
            ' in htRevProgressBars under threadName.
            sForm.Invoke(New frmChat.AddMyProcessBarDelegate(AddressOf sForm.lvRevFiles.Controls.Add), RevProgressBar)
            sForm.htRevProgressBars.Add(threadName, RevProgressBar)
            '-----------------------------------
            StartTime = Now
            Dim trdDisplay As New Threading.Thread(AddressOf DisplayProcess)

            ' StartTime is set before DisplayProcess starts because its speed figures divide by
            ' the time since StartTime.
            trdDisplay.Start()

            newListViewItem.SubItems(2).Text = "下载中"
            newListViewItem.ForeColor = FileSysNode.InfoColor.AcceptColor
            ' The save directory is read again because the low-space message asks the user to
            ' choose another one.
            Me.basePath = sForm.cbSaveDir.Text
            Select Case Me.RevType
                Case FileSysNode.TransType.File
                    Dim FullName As String = Me.basePath & Me.revFileNode.RelativeName
                    EnsureUnderBasePath(FullName)
                    ' If the target exists, Yes goes on into RevFile, which checks with the peer
                    ' whether the file can be skipped or resumed. No or Cancel throws and ends the
                    ' transfer as an error.
                    If File.Exists(FullName) Then
                        '文件存在
                        If MsgBox(String.Format("文件 {0} 已存在，是否检查断点并续传？", FullName), _
                               MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question) _
                                = MsgBoxResult.Yes Then
                        Else
                            Throw New IOException("文件已存在.")
                        End If
                    End If
                    RevFile(FullName, Me.revFileNode, reciveStream)
                    File.SetAttributes(FullName, Me.revFileNode.Attributes)

                Case FileSysNode.TransType.Folder
                    Dim FullName As String = Me.basePath & "\" & rootNode.Name & "\"
                    EnsureUnderBasePath(FullName)
                    If Directory.Exists(FullName) Then
                        If MsgBox(String.Format("文件夹 {0} 已存在，是否检查断点并续传？", FullName), _
                               MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question) _
                                = MsgBoxResult.Yes Then
                        Else
                            Throw New IOException("文件夹已存在.")
                        End If
                    Else
                        FileSysNode.FileSystem.CreateMultiFolder(FullName)
                    End If
                    RevFolder(rootNode, FullName)
                    Dim revFileList As New List(Of FileSysNode.FileNode)
                    ' All files share one stream and are read back to back by exact length, so the
                    ' order getFileOrder returns must match the order in which the sender sends
                    ' them.
                    rootNode.getFileOrder(revFileList)
                    For i = 0 To revFileList.Count - 1
                        Dim NewFileName As String = Me.basePath & revFileList(i).RelativeName
                        RevFile(NewFileName, revFileList(i), reciveStream)
                        File.SetAttributes(NewFileName, revFileList(i).Attributes)
                    Next
                    RevPushResult(String.Format("文件夹 {0} 接收完毕!", rootNode.Name), Color.Blue)
            End Select
            ' cPosition also counts skipped and resumed bytes, so a transfer finished partly from
            ' disk still matches TotalLength. The final 1 or 0 reports the result to the peer.
            If cPosition = TotalLength Then  '文件大小完全相符才算接收成功
                newListViewItem.ForeColor = FileSysNode.InfoColor.SuccessColor

                Try
                    ' The sound is optional; a missing file or failed playback does not change the
                    ' result.
                    If File.Exists("Sound\DownloadComplete.wav") Then My.Computer.Audio.Play("Sound\DownloadComplete.wav", AudioPlayMode.Background)
                Catch ex As Exception
                End Try
                reciveStream.WriteByte(1)

            Else
                newListViewItem.ForeColor = FileSysNode.InfoColor.ErrorColor
                RevPushResult(String.Format("文件(夹) {0} 接收出错!", threadName), Color.Red)
                reciveStream.WriteByte(0)


            End If
        Catch ex As Exception
            ' Any failure ends here, including a declined overwrite or a duplicate threadName; the
            ' peer gets no final byte, and Finally closes the stream.
            newListViewItem.ForeColor = FileSysNode.InfoColor.ErrorColor

            RevPushResult(ex.Message, Color.Red)
            RevPushResult(String.Format("文件(夹) {0} 接收出错!", threadName), Color.Red)
        Finally
            ' Only this transfer's own entries are removed: a second transfer of the same name fails
            ' at the Add above and leaves the running one's socket and slot in place.
            If htSockets(threadName) Is remoteTcpClient.Client Then htSockets.Remove(threadName)
            If htActiveSockets(threadName) Is remoteTcpClient.Client Then htActiveSockets.Remove(threadName)
            ' With "*" in front of its Name, a later key lookup by threadName, as in initRev, no
            ' longer finds this finished row.
            newListViewItem.Name = "*" & newListViewItem.Name
            ' When at most one slot is taken, the row is moved to the end of the list on the
            ' form's thread, and then ResetPBPosition is called for the list and the bar table.
            If htActiveSockets.Count <= 1 Then
                SyncLock sForm.lvRevFiles
                    ' The list is changed on the form's own thread only.
                    If sForm.IsHandleCreated Then sForm.Invoke(New MethodInvoker(Sub()
                                                                                     sForm.lvRevFiles.Items.Remove(newListViewItem)
                                                                                     sForm.lvRevFiles.Items.Add(newListViewItem)
                                                                                 End Sub))
                    sForm.ResetPBPosition(sForm.lvRevFiles, sForm.htRevProgressBars)
                End SyncLock

            End If

            reciveStream.Close()
            ' The bar is removed on the form's thread, disposed, and dropped from
            ' htRevProgressBars.
            If Not RevProgressBar Is Nothing Then
                If sForm.IsHandleCreated Then sForm.Invoke(New frmChat.AddMyProcessBarDelegate(AddressOf sForm.lvRevFiles.Controls.Remove), RevProgressBar)
                RevProgressBar.Dispose()
                sForm.htRevProgressBars.Remove(threadName)
            End If
            ' Only success and error get a final status text; a refusal keeps the text it was
            ' given earlier.
            Select Case newListViewItem.ForeColor
                Case FileSysNode.InfoColor.SuccessColor
                    newListViewItem.SubItems(2).Text = "完成"
                Case FileSysNode.InfoColor.ErrorColor
                    newListViewItem.SubItems(2).Text = "错误"
            End Select
        End Try
    End Sub

    ''' <summary>
    ''' The bar covers the row's progress cell, so clicking it selects that row.
    ''' </summary>
    Private Sub RevProgressBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RevProgressBar.Click
        newListViewItem.ListView.Focus()
        newListViewItem.Selected = True
    End Sub
#Region "日志与 frmFileSR"
    ''' <summary>
    ''' Set only by the frmFileSR constructors, which leave sForm as Nothing; RevPushResult uses
    ''' this to pick the form.
    ''' </summary>
    Private fsrForm As frmFileSR

    ''' <summary>
    ''' Messages go to the chat form when one was given. Otherwise they go to frmFileSR through
    ''' Invoke, and only if its handle exists.
    ''' </summary>
    Private Sub RevPushResult(ByVal msg As String, ByVal msgColor As Color)
        If sForm IsNot Nothing Then
            sForm.PushResult(msg, msgColor)
        Else
            If fsrForm.IsHandleCreated Then fsrForm.Invoke(New frmFileSR.PushResultDelegate(AddressOf fsrForm.PushResult), msg, msgColor)
        End If
    End Sub

    ''' <summary>
    ''' frmFileSR constructor for a folder. No active-slot table is passed, so this path never
    ''' queues.
    ''' </summary>
    Public Sub New(ByVal ToRevFolder As FileSysNode.FolderNode, ByVal FileSRForm As frmFileSR, ByVal RevFileSocketsHashTable As Hashtable, ByVal cTcpClient As System.Net.Sockets.TcpClient)
        rootNode = ToRevFolder
        RevType = FileSysNode.TransType.Folder
        threadName = rootNode.FullName
        TotalLength = rootNode.getLength()
        InitFileSR(FileSRForm, RevFileSocketsHashTable, cTcpClient)
    End Sub

    Public Sub New(ByVal ToRevFile As FileSysNode.FileNode, ByVal FileSRForm As frmFileSR, ByVal RevFileSocketsHashTable As Hashtable, ByVal cTcpClient As System.Net.Sockets.TcpClient)
        revFileNode = ToRevFile
        RevType = FileSysNode.TransType.File
        threadName = revFileNode.FullName
        TotalLength = revFileNode.Length
        InitFileSR(FileSRForm, RevFileSocketsHashTable, cTcpClient)
    End Sub

    ''' <summary>
    ''' The remote version comes from SendFileThread.GetRemoteVersion instead of a string. The list
    ''' item must exist in lvFiles under threadName, and the thread runs RunFileSR instead of Run.
    ''' </summary>
    Private Sub InitFileSR(ByVal FileSRForm As frmFileSR, ByVal RevFileSocketsHashTable As Hashtable, ByVal cTcpClient As System.Net.Sockets.TcpClient)
        fsrForm = FileSRForm
        htSockets = RevFileSocketsHashTable
        remoteTcpClient = cTcpClient
        remoteVersion = SendFileThread.GetRemoteVersion(FileSRForm)
        IsSupport断点续传 = remoteVersion >= New Version("2.1.3.0")
        newListViewItem = fsrForm.lvFiles.Items(threadName)
        trdRev = New Thread(AddressOf RunFileSR)
    End Sub

    ''' <summary>
    ''' frmFileSR 中的接收: 等用户接受或拒绝(列表项颜色), 接收到保存目录, 没有排队与进度条.
    ''' 暂停(等待色)使 RevFile 停在读数据的循环中.
    ''' </summary>
    Private Sub RunFileSR()
        Dim reciveStream As Net.Sockets.NetworkStream = remoteTcpClient.GetStream
        Try
            htSockets.Add(threadName, remoteTcpClient.Client)
            ' After the wait, any color other than accept counts as a refusal and sends 0.
            Do While newListViewItem.ForeColor = FileSysNode.InfoColor.WaitColor
                Thread.Sleep(100)
                If Not remoteTcpClient.Client.Connected Then Throw New Exception("连接中断")
            Loop
            If newListViewItem.ForeColor <> FileSysNode.InfoColor.AcceptColor Then
                reciveStream.WriteByte(0)
                newListViewItem.SubItems(2).Text = "已拒绝"
                Exit Sub
            End If
            reciveStream.WriteByte(1)
            ' The watcher is a background thread, so it does not keep the process alive; it ends
            ' once Finally removes threadName from htSockets.
            Dim trdPause As New Thread(AddressOf WatchPauseFileSR)
            trdPause.IsBackground = True
            trdPause.Start()
            basePath = fsrForm.txtSaveDir.Text
            Select Case RevType
                Case FileSysNode.TransType.File
                    Dim FullName As String = basePath & revFileNode.RelativeName
                    ' The File case relies on the EnsureUnderBasePath check inside RevFile; the
                    ' Folder case checks the root path before creating it.
                    RevFile(FullName, revFileNode, reciveStream)
                    File.SetAttributes(FullName, revFileNode.Attributes)
                Case FileSysNode.TransType.Folder
                    Dim FullName As String = basePath & "\" & rootNode.Name & "\"
                    EnsureUnderBasePath(FullName)
                    FileSysNode.FileSystem.CreateMultiFolder(FullName)
                    RevFolder(rootNode, FullName)
                    Dim revFileList As New List(Of FileSysNode.FileNode)
                    rootNode.getFileOrder(revFileList)
                    For Each fn As FileSysNode.FileNode In revFileList
                        RevFile(basePath & fn.RelativeName, fn, reciveStream)
                        File.SetAttributes(basePath & fn.RelativeName, fn.Attributes)
                    Next
            End Select
            ' The same final check and result byte as in Run.
            If cPosition = TotalLength Then
                newListViewItem.ForeColor = FileSysNode.InfoColor.SuccessColor
                reciveStream.WriteByte(1)
            Else
                newListViewItem.ForeColor = FileSysNode.InfoColor.ErrorColor
                reciveStream.WriteByte(0)
            End If
        Catch ex As Exception
            newListViewItem.ForeColor = FileSysNode.InfoColor.ErrorColor
            RevPushResult(ex.Message, Color.Red)
            RevPushResult(String.Format("文件(夹) {0} 接收出错!", threadName), Color.Red)
        Finally
            ' Removing the key also ends WatchPauseFileSR, which then clears IsPause.
            htSockets.Remove(threadName)
            reciveStream.Close()
            Select Case newListViewItem.ForeColor
                Case FileSysNode.InfoColor.SuccessColor
                    newListViewItem.SubItems(2).Text = "完成"
                    newListViewItem.SubItems(3).Text = "100%"
                Case FileSysNode.InfoColor.ErrorColor
                    ' A status that already shows the refusal is kept instead of being replaced by
                    ' the error text.
                    If newListViewItem.SubItems(2).Text <> "已拒绝" Then newListViewItem.SubItems(2).Text = "错误"
            End Select
        End Try
    End Sub

    ''' <summary>
    ''' Polls the item's color every 100 ms and copies it into IsPause, which RevFile's data loop
    ''' reads: the wait color pauses the transfer and any other color resumes it.
    ''' </summary>
    Private Sub WatchPauseFileSR()
        Do While htSockets.ContainsKey(threadName)
            IsPause = newListViewItem.ForeColor = FileSysNode.InfoColor.WaitColor
            Thread.Sleep(100)
        Loop
        IsPause = False
    End Sub
#End Region
End Class
End Namespace
