Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports FileSend.FileSysNode

Namespace FileSend
''' <summary>
''' Shows the file transfer window for one remote user. It lists outgoing files and folders dropped
''' onto it and incoming ones handed in through PushNewFile, and starts a SendFileThread or
''' ReciveFileThread for each. Every list item is keyed by its full path, and its sub-items hold
''' size, state text, percent, speed and direction; the button handlers read the state and direction
''' back by index 2 and 5. The two Hashtables are looked up by item key to find transfer sockets:
''' stopping an item, changing the port or closing the form closes them, and HasTask counts them.
''' Dropped paths are scanned on a background thread that passes list and icon changes to the UI
''' thread with Invoke.
''' </summary>
Public Class frmFileSR
    ''' <summary>
    ''' Owning main form, which supplies DefaultSavePath, IsForceClose and the OpenedFileSendForms
    ''' table.
    ''' </summary>
    Public faForm As frmMain
    Public remoteIPEndPoint As System.Net.IPEndPoint
    Public remoteName As String
    ''' <summary>
    ''' Item key to Socket for outgoing transfers; it is handed to each SendFileThread, and
    ''' btnStop_Click looks sockets up in it by the list item's Name.
    ''' </summary>
    Public htSendFileSockets As New Hashtable
    ''' <summary>
    ''' Item key to Socket for incoming transfers, handed to each ReciveFileThread and used the same
    ''' way as the send table.
    ''' </summary>
    Public htReciveFileSockets As New Hashtable
    Public Const bufferSize As Integer = 1000

    ''' <summary>
    ''' Returns Nothing instead of throwing when BinaryFormatter cannot serialize the object, so
    ''' callers must check the result.
    ''' </summary>
    Public Shared Function ToBytes(ByVal infoObj As Object) As Byte()
        Dim bf As BinaryFormatter
        Dim ms As New MemoryStream
        bf = New BinaryFormatter
        Try
            bf.Serialize(ms, infoObj)
        Catch ex As Exception
            Return Nothing
        End Try
        Return ms.ToArray
    End Function

    ''' <summary>
    ''' Any deserialization failure, such as truncated or foreign bytes, yields Nothing rather than
    ''' an exception.
    ''' </summary>
    Public Shared Function ToObject(ByVal infoBytes As Byte()) As Object
        Dim bf As BinaryFormatter
        Dim ms As New MemoryStream(infoBytes)
        bf = New BinaryFormatter
        Try
            Return bf.Deserialize(ms)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The stream comes back positioned at its end after Serialize, so it must be rewound before
    ''' reading; the stream overload of ToObject does that.
    ''' </summary>
    Public Shared Function ToStream(ByVal infoObj As Object) As MemoryStream
        Dim bf As BinaryFormatter
        Dim ms As New MemoryStream
        bf = New BinaryFormatter
        Try
            bf.Serialize(ms, infoObj)
        Catch ex As Exception
            Return Nothing
        End Try
        Return ms
    End Function

    Public Shared Function ToObject(ByVal out As MemoryStream) As Object
        Dim bf As New BinaryFormatter
        Try
            ' Rewinding is required because a stream from ToStream sits at its end; without it
            ' Deserialize finds no data and the method returns Nothing.
            out.Position = 0
            Return bf.Deserialize(out)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub New(ByVal newForm As FileSend.frmMain, ByVal newIPep As System.Net.IPEndPoint, ByVal userName As String)
        InitializeComponent()
        faForm = newForm
        remoteName = userName
        remoteIPEndPoint = newIPep
        ' The remote user's name is put in front of the designer title text.
        Me.Text = "与  " & userName & "  " & Me.Text
        txtRemoteIPAddress.Text = newIPep.Address.ToString
        txtPort.Text = newIPep.Port
        txtSaveDir.Text = newForm.DefaultSavePath
        ' The "Folder" image key registered here is the one AddItemToList uses for every folder
        ' item, sent or received.
        ilFileLarge.Images.Add("Folder", FileSend.mdlGetIconFromFile.getLargeFolderIcon)
        ilFileSmall.Images.Add("Folder", FileSend.mdlGetIconFromFile.getSmallFolderIcon)
        btnDirSelect.Image = FileSend.mdlGetIconFromFile.getSmallOpenFolderIcon.ToBitmap
    End Sub

    ''' <summary>
    ''' 更新发送和接收文件的端口 
    ''' </summary>
    ''' <param name="sPort">要更新的端口号</param>
    ''' <remarks>修改后文件传输断开</remarks>
    Public Sub UpdateServePort(ByVal sPort As String)
        txtPort.Text = sPort
        ' Non-numeric text makes the port 0 (Nothing for Integer); for example "8080" gives 8080
        ' and "abc" gives 0.
        If Integer.TryParse(sPort, Nothing) Then
            remoteIPEndPoint.Port = Integer.Parse(sPort)
        Else
            remoteIPEndPoint.Port = Nothing
        End If
        '关闭所有正在传输的线程
        Dim tpList As New List(Of Socket)
        ' Sockets are gathered into a list first, so they are closed only after enumerating the
        ' Hashtable values has finished.
        For Each tmpSocket As Socket In htReciveFileSockets.Values
            tpList.Add(tmpSocket)
        Next
        For Each tmpSocket As Socket In htSendFileSockets.Values
            tpList.Add(tmpSocket)
        Next
        For Each tmpSocket As Socket In tpList
            tmpSocket.Close()
        Next

    End Sub

    ''' <summary>
    ''' 该用户是否有任务正在进行
    ''' </summary>
    Public Function HasTask() As Boolean
        ' A task counts as running while either socket table has any entry.
        If htReciveFileSockets.Count + htSendFileSockets.Count = 0 Then Return False
        Return True
    End Function

    Private Sub frmFileSR_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Only file-system drops are accepted; other drag data shows the no-drop cursor.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub frmFileSR_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim fList() As String = CType(e.Data.GetData(DataFormats.FileDrop, False), String())
        ' Scanning dropped paths, which for folders reads the whole tree, runs off the UI thread
        ' so the window keeps responding.
        Dim dropThread As Thread = New Thread(New ParameterizedThreadStart(AddressOf WhenDropDownThread))
        dropThread.Start(fList)
    End Sub

    ''' <summary>
    ''' 推送接收的文件或文件夹
    ''' </summary>
    ''' <param name="tmpfileinfo">文件或文件夹对象</param>
    Public Sub PushNewFile(ByVal tmpfileinfo As Object, ByVal newTcpClient As TcpClient)
        If TypeOf tmpfileinfo Is FileSend.FileSysNode.FileNode Then
            Dim newFile As FileSend.FileSysNode.FileNode = CType(tmpfileinfo, FileSend.FileSysNode.FileNode)
            Dim itemKey As String
            '缩略图
            Dim oneSmallIcon As Icon = FileSend.mdlGetIconFromFile.getSmallIconFromFIle(newFile.FullName, 0)
            Dim oneLargeIcon As Icon = FileSend.mdlGetIconFromFile.getLargeIconFromFIle(newFile.FullName, 0)
            ' Image key rule: no extension uses "default", ordinary files share one image per
            ' extension (every ".txt" maps to ".txt"), and .exe files get their own image under
            ' the full name.
            itemKey = "default"
            If newFile.Extension = "" Then
                If Not ilFileSmall.Images.ContainsKey("default") Then
                    ilFileSmall.Images.Add("default", oneSmallIcon)
                    ilFileLarge.Images.Add("default", oneLargeIcon)
                End If
                itemKey = "default"
            ElseIf newFile.Extension <> ".exe" Then
                If Not ilFileSmall.Images.ContainsKey(newFile.Extension) Then
                    ilFileSmall.Images.Add(newFile.Extension, oneSmallIcon)
                    ilFileLarge.Images.Add(newFile.Extension, oneLargeIcon)
                End If
                itemKey = newFile.Extension
            Else
                If Not ilFileSmall.Images.ContainsKey(newFile.FullName) Then
                    ' For executables the icons carried inside the received node are used rather
                    ' than the ones just read from the path.
                    ilFileSmall.Images.Add(newFile.FullName, newFile.smallIcon)
                    ilFileLarge.Images.Add(newFile.FullName, newFile.largeIcon)
                End If
                itemKey = newFile.FullName
            End If

            '添加到显示列表
            AddItemToList(newFile.FullName, newFile.Name, itemKey, "下载", newFile.Length)
            '启动线程,接收文件
            Dim rfThread As ReciveFileThread = New ReciveFileThread(newFile, Me, htReciveFileSockets, newTcpClient)
            ' The receive thread gets the shared receive table and the TcpClient that delivered
            ' this node.
            rfThread.Start()
        ElseIf TypeOf tmpfileinfo Is FileSend.FileSysNode.FolderNode Then
            Dim newFolder As FileSend.FileSysNode.FolderNode = CType(tmpfileinfo, FileSend.FileSysNode.FolderNode)
            ' Folders always use the "Folder" image and show the total length reported by the
            ' node.
            AddItemToList(newFolder.FullName, newFolder.Name, "Folder", "下载", newFolder.getLength)
            Dim rfThread As ReciveFileThread = New ReciveFileThread(newFolder, Me, htReciveFileSockets, newTcpClient)
            rfThread.Start()
        End If

    End Sub

    ''' <summary>
    ''' 日志委托
    ''' </summary>
    ''' <param name="msg">消息</param>
    ''' <param name="msgColor">颜色</param>
    Public Delegate Sub PushResultDelegate(ByVal msg As String, ByVal msgColor As Color)

    ''' <summary>
    ''' 向结果栏添加内容
    ''' </summary>
    ''' <param name="msg">信息</param>
    Public Sub PushResult(ByVal msg As String, ByVal msgColor As Color)
        ' Messages arriving before the window handle exists, or after it is destroyed, are dropped
        ' instead of touching the list.
        If Not Me.IsHandleCreated Then Exit Sub
        Dim nlvi As ListViewItem = lvResult.Items.Add(msg)
        nlvi.ForeColor = msgColor
        nlvi.EnsureVisible()
    End Sub

    ''' <summary>
    ''' 添加一个子项到文件列表
    ''' </summary>
    ''' <param name="key">键值</param>
    ''' <param name="text">主显示项</param>
    ''' <param name="imageKey">图标</param>
    ''' <param name="SRType">发送接收状态</param>
    Private Sub AddItemToList(ByVal key As String, ByVal text As String, ByVal imageKey As String, ByVal SRType As String, ByVal sLength As Long)
        ' Looks up an existing item whose Name equals the key, which is a full path.
        Dim lvi As ListViewItem = lvFiles.Items(key)
        '如果已经存在
        If Not lvi Is Nothing Then
            '先清除所有 读写
            Try
                ' If no socket is stored under the key, Close on Nothing throws and the empty
                ' Catch swallows it, so re-adding still goes ahead.
                CType(htReciveFileSockets.Item(key), Socket).Close()
            Catch ex As Exception
            End Try
            Try
                CType(htSendFileSockets.Item(key), Socket).Close()
            Catch ex As Exception
            End Try
            ' Blanking the old item's Name makes later lookups by key find the new item, while the
            ' old row stays visible.
            lvi.Name = ""
        End If
        lvi = lvFiles.Items.Add(key, text, imageKey)
        lvi.ForeColor = InfoColor.WaitColor
        Dim fnt As Font = New Font("宋体", 12, FontStyle.Regular, GraphicsUnit.Pixel)
        ' Sub-item 1 is the size text formatted by FileSystem.getFileLengthLevel; sub-items 2 to 5
        ' follow as state, percent, speed and direction, the order the button handlers index by.
        lvi.SubItems.Add(FileSysNode.FileSystem.getFileLengthLevel(sLength, 2), _
                      Drawing.Color.DarkGray, _
                      Drawing.Color.Transparent, fnt)
        ' Every new item starts in the waiting state with 0% and 0 KB/s, whether it is sent or
        ' received.
        lvi.SubItems.Add("等待接收", Drawing.Color.DarkGray, Drawing.Color.Transparent, fnt)
        lvi.SubItems.Add("0%", Drawing.Color.DarkGray, Drawing.Color.Transparent, fnt)
        lvi.SubItems.Add("0 KB/s", Drawing.Color.DarkGray, Drawing.Color.Transparent, fnt)
        lvi.SubItems.Add(SRType, Drawing.Color.DarkGray, Drawing.Color.Transparent, fnt)
    End Sub

    Private Sub WhenDropDownThread(ByVal obj As Object)
        Dim fList() As String = CType(obj, String())
        For i As Integer = 0 To fList.Length - 1
            If IO.File.Exists(fList(i)) Then
                Dim fInfo As IO.FileInfo = New IO.FileInfo(fList(i))
                Dim fNode As FileSysNode.FileNode = New FileSend.FileSysNode.FileNode(fInfo, fInfo.Directory)
                ' A path already keyed in the list is refused, so one file cannot be queued twice.
                If lvFiles.Items.IndexOfKey(fInfo.FullName) >= 0 Then
                    MsgBox("该文件已存在于传送列表中!", MsgBoxStyle.Exclamation)
                    Continue For
                End If
                ' Zero-length files are skipped; the message also covers files whose length could
                ' not be read.
                If fInfo.Length = 0 Then
                    MsgBox(String.Format("文件 {0} 为空文件或没有查看的权限!", fInfo.FullName), MsgBoxStyle.Information)
                    Continue For
                End If
                '缩略图
                Dim oneSmallIcon As Icon = FileSend.mdlGetIconFromFile.getSmallIconFromFIle(fInfo.FullName, 0)
                Dim oneLargeIcon As Icon = FileSend.mdlGetIconFromFile.getLargeIconFromFIle(fInfo.FullName, 0)
                '列表与图标只在窗口的线程中改动
                Me.Invoke(New MethodInvoker(Sub()
                    Dim itemKey As String = "default"
                    If fInfo.Extension = "" Then
                        If Not ilFileSmall.Images.ContainsKey("default") Then
                            ilFileSmall.Images.Add("default", oneSmallIcon)
                            ilFileLarge.Images.Add("default", oneLargeIcon)
                        End If
                        itemKey = "default"
                    ElseIf fInfo.Extension <> ".exe" And fInfo.Extension <> ".lnk" Then
                        If Not ilFileSmall.Images.ContainsKey(fInfo.Extension) Then
                            ilFileSmall.Images.Add(fInfo.Extension, oneSmallIcon)
                            ilFileLarge.Images.Add(fInfo.Extension, oneLargeIcon)
                        End If
                        itemKey = fInfo.Extension
                    Else
                        If Not ilFileSmall.Images.ContainsKey(fInfo.FullName) Then
                            ilFileSmall.Images.Add(fInfo.FullName, oneSmallIcon)
                            ilFileLarge.Images.Add(fInfo.FullName, oneLargeIcon)
                        End If
                        itemKey = fInfo.FullName
                    End If

                    AddItemToList(fInfo.FullName, fInfo.Name, itemKey, "上传", fInfo.Length)

                    '启动线程,发送文件
                    Dim sfThread As SendFileThread = New SendFileThread(fNode, Me, htSendFileSockets)
                    ' The send thread gets the shared send table; the list item already exists
                    ' when it starts.
                    sfThread.Start()
                End Sub))
            ElseIf IO.Directory.Exists(fList(i)) Then
                '分析该目录
                Me.Invoke(New PushResultDelegate(AddressOf PushResult), "从本地读取文件夹信息中 " & fList(i), Color.DarkGreen)
                Dim dirFolder As IO.DirectoryInfo = New IO.DirectoryInfo(fList(i))
                ' Builds the folder node recursively; the progress messages around it are posted
                ' through Invoke because PushResult changes a control.
                Dim ufolder As FileSysNode.FolderNode = New FileSysNode.FolderNode(dirFolder, True)
                Me.Invoke(New PushResultDelegate(AddressOf PushResult), "从本地读取文件夹信息完毕 " & fList(i), Color.Blue)
                If lvFiles.Items.IndexOfKey(dirFolder.FullName) >= 0 Then
                    MsgBox(String.Format("文件夹 {0} 已存在于传送列表中!", dirFolder.FullName), MsgBoxStyle.Exclamation)
                    Continue For
                End If
                ' A folder whose files total zero bytes is not queued.
                If ufolder.getLength = 0 Then
                    MsgBox(String.Format("文件夹 {0} 中无任何文件!", dirFolder.FullName), MsgBoxStyle.Exclamation)
                    Continue For
                End If
                ' Adding the item and starting the send thread run together on the UI thread, as
                ' for single files.
                Me.Invoke(New MethodInvoker(Sub()
                    AddItemToList(dirFolder.FullName, dirFolder.Name, "Folder", "上传", ufolder.getLength)
                    Dim sfThread As SendFileThread = New SendFileThread(ufolder, Me, htSendFileSockets)
                    sfThread.Start()
                End Sub))
            End If
        Next
    End Sub

    Private Sub btnDirSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDirSelect.Click
        Dim fDlg As FolderBrowserDialog = New FolderBrowserDialog
        If fDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtSaveDir.Text = fDlg.SelectedPath
            ' The chosen directory is also stored on the main form, so it becomes the default save
            ' path shown by windows opened later.
            faForm.DefaultSavePath = fDlg.SelectedPath
        End If
    End Sub

    Private Sub frmFileSR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Turns off the cross-thread check for all controls in the process, so worker threads that
        ' touch controls directly raise no exception.
        Control.CheckForIllegalCrossThreadCalls = False
        frmChat.SetWndRndPostion(Me)
    End Sub

    Private Sub frmFileSR_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Not applies to the count comparison only, so confirmation is asked only when a socket is
        ' registered and the main form is not forcing the close.
        If Not htReciveFileSockets.Count + htSendFileSockets.Count = 0 And faForm.IsForceClose = False Then
            ' DefaultButton2 makes "No" the default answer, so pressing Enter keeps the window
            ' open.
            If MsgBox("还有任务正在运行，是否关闭？", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "确认关闭") _
            <> MsgBoxResult.Yes Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        '关闭所有正在传输的线程
        Dim tpList As New List(Of Socket)
        ' Closing proceeds by closing every registered socket, taken from a snapshot list as in
        ' UpdateServePort.
        For Each tmpSocket As Socket In htReciveFileSockets.Values
            tpList.Add(tmpSocket)
        Next
        For Each tmpSocket As Socket In htSendFileSockets.Values
            tpList.Add(tmpSocket)
        Next
        For Each tmpSocket As Socket In tpList
            tmpSocket.Close()
        Next
    End Sub

    Private Sub frmFileSR_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        '从打开的对象列表中清除
        faForm.OpenedFileSendForms.Remove(remoteIPEndPoint.Address.ToString)
    End Sub

    Private Sub lvFiles_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvFiles.MouseDoubleClick
        If lvFiles.SelectedItems.Count = 1 Then
            Dim lvi As ListViewItem = lvFiles.SelectedItems(0)
            ' Double-clicking a waiting download only recolors it to AcceptColor; acceptance is
            ' recorded solely as the item's ForeColor.
            If lvi.ForeColor = InfoColor.WaitColor And lvi.SubItems(5).Text = "下载" Then
                lvi.ForeColor = InfoColor.AcceptColor
            End If
        End If
        ' Refreshes the button states for the current selection.
        lvFiles_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub lvFiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvFiles.SelectedIndexChanged
        ' All buttons start disabled and each selected item can only turn some on, so the result
        ' is the union over the selection.
        btnPlay.Enabled = False
        btnPause.Enabled = False
        btnStop.Enabled = False
        If Not lvFiles.SelectedItems.Count = 0 Then
            Dim subItemState As String
            Dim subItemType As String
            ' Example: a paused download plus an uploading item enable Play and Stop, but not
            ' Pause, which only a downloading item enables.
            For i As Integer = 0 To lvFiles.SelectedItems.Count - 1
                Dim enditem As ListViewItem = lvFiles.SelectedItems(i)
                subItemType = enditem.SubItems(5).Text
                subItemState = enditem.SubItems(2).Text

                Select Case subItemType
                    Case "下载"
                        Select Case subItemState
                            Case "等待接收"
                                btnPlay.Enabled = True
                                btnStop.Enabled = True
                            Case "下载中"
                                btnPause.Enabled = True
                                btnStop.Enabled = True
                            Case "暂停"
                                btnPlay.Enabled = True
                                btnStop.Enabled = True
                            Case "完成"
                        End Select
                    Case "上传"
                        Select Case subItemState
                            Case "等待接收"
                                btnStop.Enabled = True
                            Case "上传中"
                                btnStop.Enabled = True
                            Case "完成"
                        End Select
                End Select
            Next
        End If
    End Sub

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        Dim subItemState As String
        Dim subItemType As String
        For i As Integer = 0 To lvFiles.SelectedItems.Count - 1
            Dim enditem As ListViewItem = lvFiles.SelectedItems(i)
            subItemType = enditem.SubItems(5).Text
            subItemState = enditem.SubItems(2).Text

            Select Case subItemType
                Case "下载"
                    Select Case subItemState
                        Case "等待接收", "暂停"
                            ' Resuming sets the accept color and the "下载中" state text; nothing
                            ' else is done here.
                            enditem.ForeColor = InfoColor.AcceptColor
                            enditem.SubItems(2).Text = "下载中"
                    End Select
            End Select
        Next
        ' Re-evaluates the buttons because the state text just changed.
        lvFiles_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub btnPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPause.Click
        Dim subItemState As String
        Dim subItemType As String
        For i As Integer = 0 To lvFiles.SelectedItems.Count - 1
            Dim enditem As ListViewItem = lvFiles.SelectedItems(i)
            subItemType = enditem.SubItems(5).Text
            subItemState = enditem.SubItems(2).Text

            Select Case subItemType
                Case "下载"
                    Select Case subItemState
                        Case "下载中"
                            ' Pausing returns the item to WaitColor with state "暂停"; no socket is
                            ' touched.
                            enditem.ForeColor = InfoColor.WaitColor
                            enditem.SubItems(2).Text = "暂停"
                    End Select
            End Select
        Next
        lvFiles_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        Dim subItemState As String
        Dim subItemType As String
        For i As Integer = 0 To lvFiles.SelectedItems.Count - 1
            Dim enditem As ListViewItem = lvFiles.SelectedItems(i)
            subItemType = enditem.SubItems(5).Text
            subItemState = enditem.SubItems(2).Text

            Select Case subItemType
                Case "下载"
                    Select Case subItemState
                        Case "等待接收", "下载中", "暂停"
                            '取消线程，断开
                            Dim sck As Socket = CType(htReciveFileSockets.Item(enditem.Name), Socket)
                            ' Disconnect before Close ends the connection without allowing the
                            ' socket to be reused.
                            sck.Disconnect(False)
                            sck.Close()
                    End Select
                Case "上传"
                    Select Case subItemState
                        Case "等待接收", "上传中"
                            '取消线程，断开
                            Dim sck As Socket = CType(htSendFileSockets.Item(enditem.Name), Socket)
                            sck.Disconnect(False)
                            sck.Close()
                            ' Only uploads get the "停止" text here; that state matches no case in
                            ' the button logic, so a stopped upload leaves every button disabled.
                            enditem.SubItems(2).Text = "停止"
                    End Select
            End Select
        Next

        lvFiles_SelectedIndexChanged(sender, e)

    End Sub

    Private Sub btnAcceptAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAcceptAll.Click
        For i As Integer = 0 To lvFiles.Items.Count - 1
            Dim enditem As ListViewItem = lvFiles.Items(i)
            ' Only waiting downloads are affected; items already accepted, refused or uploading
            ' keep their color.
            If enditem.ForeColor = InfoColor.WaitColor And enditem.SubItems(5).Text = "下载" Then
                enditem.ForeColor = InfoColor.AcceptColor
            End If
        Next
    End Sub

    Private Sub btnRefuseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefuseAll.Click
        For i As Integer = 0 To lvFiles.Items.Count - 1
            Dim enditem As ListViewItem = lvFiles.Items(i)
            If enditem.ForeColor = InfoColor.WaitColor And enditem.SubItems(5).Text = "下载" Then
                ' Refusal, like acceptance, is recorded only by setting RefuseColor on the item.
                enditem.ForeColor = InfoColor.RefuseColor
            End If
        Next
    End Sub

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Dim tmpItem As ListViewItem
        ' Finished and failed items are gathered first and removed afterwards, so removal does not
        ' shift the indexes the loop is still walking.
        Dim clearList As New List(Of ListViewItem)
        For i As Integer = 0 To lvFiles.Items.Count - 1
            tmpItem = lvFiles.Items(i)
            If tmpItem.ForeColor = InfoColor.SuccessColor Or _
            tmpItem.ForeColor = InfoColor.ErrorColor Then
                clearList.Add(tmpItem)
            End If
        Next
        For Each oneItem As ListViewItem In clearList
            lvFiles.Items.Remove(oneItem)
        Next
        ' The whole result log is cleared, not just entries for the removed items.
        lvResult.Items.Clear()
    End Sub

    Private Sub tsddBtnLook_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsddBtnLook.DropDownItemClicked
        ' The clicked entry is matched by comparing hash codes with the dropdown entries at
        ' positions 0 to 4, so the menu order must stay large icon, small icon, details, list,
        ' tile.
        Dim nItemHash As Integer = e.ClickedItem.GetHashCode
        If nItemHash = tsddBtnLook.DropDownItems(0).GetHashCode Then
            '大图标
            lvFiles.View = View.LargeIcon
        ElseIf nItemHash = tsddBtnLook.DropDownItems(1).GetHashCode Then
            '小图标
            lvFiles.View = View.SmallIcon
        ElseIf nItemHash = tsddBtnLook.DropDownItems(2).GetHashCode Then
            '详细信息
            lvFiles.View = View.Details
        ElseIf nItemHash = tsddBtnLook.DropDownItems(3).GetHashCode Then
            '列表
            lvFiles.View = View.List
        ElseIf nItemHash = tsddBtnLook.DropDownItems(4).GetHashCode Then
            '标题
            lvFiles.View = View.Tile
            ' Growing and shrinking the width by one pixel leaves the size unchanged but raises
            ' two resizes of the list view after switching to tile view.
            lvFiles.Width += 1
            lvFiles.Width -= 1
        End If
    End Sub

    Private Sub frmFileSR_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Normal Then
            ' Keeps the single log column 21 pixels narrower than the list, e.g. 379 for a
            ' 400-pixel list; skipped while minimized or maximized.
            lvResult.Columns(0).Width = lvResult.Width - 21
        End If
    End Sub
End Class
End Namespace
