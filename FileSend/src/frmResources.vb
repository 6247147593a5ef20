' Lists the files and folders other users share, and lets the user download them or browse a
' shared folder. Loading the form or pressing refresh starts a background thread that copies the
' main form's user list and sends each user a "GetSharedResource" command, each on its own thread.
' PushNode takes a table of file or folder nodes with the sender's address and adds one list item
' per node, keyed "ip|key". Folder nodes are also kept in htFolderResources under that same key so
' btnView can hand them to frmView.
Namespace FileSend
Public Class frmResources
    Inherits MyForm

    Friend faForm As frmMain
    ''' <summary>
    ''' Maps the "ip|key" item names used in lvResources to FolderNode objects; refreshing clears
    ''' the list but not this table.
    ''' </summary>
    Private htFolderResources As New Hashtable


    Sub New(ByVal fatherForm As frmMain)
        InitializeComponent()
        faForm = fatherForm
        ' PushNode gives every folder item this "Folder" image key.
        ilFileLarge.Images.Add("Folder", getLargeFolderIcon())
        ilFileSmall.Images.Add("Folder", getSmallFolderIcon())
    End Sub
    '向Resource Window压入一个节点
    Public Sub PushNode(ByVal htNode As Hashtable, ByVal ipAddress As String, ByVal type As String)
        ' Only the "文件" (file) and "目录" (folder) types are handled; any other type adds nothing.
        Select Case type
            Case "文件"
                For Each key As String In htNode.Keys
                    Dim fNode As FileSysNode.FileNode = htNode(key)
                    Dim SmallIcon, LargeIcon As Icon
                    SmallIcon = getSmallIconFromFIle(fNode.FullName, 0)
                    LargeIcon = getLargeIconFromFIle(fNode.FullName, 0)
                    Dim ImageKey As String = "default"
                    ' Files with no extension share one "default" image, and other extensions
                    ' share one image per extension, set by the first file seen. Each .exe path
                    ' gets its own image, taken from the node's own icons rather than the ones
                    ' just read. Only the small list's keys are checked, which works because both
                    ' lists always get the same key together.
                    If fNode.Extension = "" Then
                        If Not ilFileSmall.Images.ContainsKey("default") Then
                            ilFileSmall.Images.Add("default", SmallIcon)
                            ilFileLarge.Images.Add("default", LargeIcon)
                        End If
                        ImageKey = "default"
                    ElseIf fNode.Extension <> ".exe" Then
                        If Not ilFileSmall.Images.ContainsKey(fNode.Extension) Then
                            ilFileSmall.Images.Add(fNode.Extension, SmallIcon)
                            ilFileLarge.Images.Add(fNode.Extension, LargeIcon)
                        End If
                        ImageKey = fNode.Extension
                    Else
                        If Not ilFileSmall.Images.ContainsKey(fNode.FullName) Then
                            ilFileSmall.Images.Add(fNode.FullName, fNode.smallIcon)
                            ilFileLarge.Images.Add(fNode.FullName, fNode.largeIcon)
                        End If
                        ImageKey = fNode.FullName
                    End If

                    Dim resKey As String = ipAddress & "|" & key
                    ' Removing first means a repeated push from the same peer replaces the item
                    ' instead of duplicating it.
                    If lvResources.Items.ContainsKey(resKey) Then
                        lvResources.Items.RemoveByKey(resKey)
                    End If
                    AddItemToList(lvResources, resKey, fNode.Name, ImageKey, fNode.Length, ipAddress, type)
                Next

            Case "目录"
                For Each key As String In htNode.Keys
                    Dim resKey As String = ipAddress & "|" & key
                    Dim dfNode As FileSysNode.FolderNode = htNode(key)
                    If lvResources.Items.ContainsKey(resKey) Then
                        lvResources.Items.RemoveByKey(resKey)
                    End If
                    AddItemToList(lvResources, resKey, dfNode.Name, "Folder", dfNode.getLength, ipAddress, type)
                    If htFolderResources.ContainsKey(resKey) Then
                        htFolderResources.Remove(resKey)
                    End If
                    htFolderResources.Add(resKey, dfNode)
                Next
        End Select


    End Sub
    '压入节点函数Helper
    Private Function AddItemToList(ByVal lvFiles As ListView, _
        ByVal key As String, ByVal text As String, ByVal imageKey As String, _
       ByVal sLength As Long, ByVal ipAddress As String, ByVal resType As String) As ListViewItem

        ' Blanking the name of any item that still has this key leaves the new item as the only
        ' one found by that key.
        Dim oldItem As ListViewItem = lvFiles.Items(key)
        If Not oldItem Is Nothing Then
            oldItem.Name = ""
        End If
        Dim lvItem As ListViewItem = _
            lvFiles.Items.Add(key, text, imageKey)

        ' Column order matters: SubItems(1) is the size text, (2) the type and (3) the IP. The
        ' double-click, selection and download handlers read these by index.
        lvItem.SubItems.Add(FileSysNode.FileSystem.getFileLengthLevel(sLength, 2))
        lvItem.SubItems.Add(resType)
        lvItem.SubItems.Add(ipAddress)

        Return lvItem
    End Function

    Private Sub btnRefrush_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefrush.Click
        ' Clearing first means the list is rebuilt only from fresh answers.
        lvResources.Items.Clear()
        RefrushResource()
    End Sub

    '遍历文件共享Window用户列表,发送取得共享资源命令
    Private Sub RefrushResource()
        ' Runs off the UI thread so waiting on the main form's Invoke and starting the sends does
        ' not block this form.
        Dim th As New Threading.Thread(AddressOf _RefrushResource)
        th.Start()

    End Sub

    Private Sub _RefrushResource()
        ' Users are keyed by IP in lvUsers, and their SubItems(3) holds the port.
        ' The list is copied on the main form's thread, which adds and removes users meanwhile.
        For Each lvi As ListViewItem In faForm.Invoke(New Func(Of ArrayList)(Function() New ArrayList(faForm.lvUsers.Items)))
            Dim ipAddress As String = lvi.Name
            Dim port As Integer = Integer.Parse(lvi.SubItems(3).Text)
            ' One thread per user, so a slow or unreachable peer does not hold up the others; each
            ' failure is caught and logged separately.
            Dim newTh As New Threading.Thread(AddressOf SendRefrushCmdThread)
            newTh.Start(New Net.IPEndPoint(Net.IPAddress.Parse(ipAddress), port))
        Next
    End Sub
    Private Sub SendRefrushCmdThread(ByVal obj As Object)
        Try
            Dim newPt As Net.IPEndPoint = obj
            FileSysNode.FileSystem.TcpSendCmd("GetSharedResource", newPt)
        Catch ex As Exception
            frmMain.PushDebugMessage("Error From frmResources.SendRefrushCmdThread.原因:" & ex.Message)
            Exit Sub
        End Try
    End Sub

    Private Sub frmResources_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        RefrushResource()
    End Sub

    Private Sub lvResources_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvResources.MouseDoubleClick
        If lvResources.SelectedItems.Count > 0 Then
            ' SubItems(2) is the type column written by AddItemToList.
            Select Case lvResources.SelectedItems(0).SubItems(2).Text
                Case "目录"
                    btnView_Click(sender, e)
                Case "文件"
                    btnDownload_Click(sender, e)
            End Select
        End If
    End Sub

    Private Sub lvResources_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvResources.SelectedIndexChanged
        If lvResources.SelectedItems.Count > 0 Then
            btnDownload.Enabled = True
        Else
            btnDownload.Enabled = False
            btnView.Enabled = False
        End If
        ' View needs exactly one selected item, and it must be a folder; Download accepts any
        ' selection.
        If lvResources.SelectedItems.Count = 1 AndAlso lvResources.SelectedItems(0).SubItems(2).Text = "目录" Then
            btnView.Enabled = True
        Else
            btnView.Enabled = False

        End If
    End Sub

    Private Sub btnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownload.Click
        Dim fileNames As String = String.Empty
        Dim downloadCount As Integer = 0
        For Each lvi As ListViewItem In lvResources.SelectedItems()
            Try
                Dim ipName() As String = lvi.Name.Split("|"c)
                Dim fSize As String = lvi.SubItems(1).Text
                Dim rType As String = lvi.SubItems(2).Text
                Dim fromIP As String = ipName(0)
                Dim fileName As String = ipName(1)
                ' The port comes from the current user list. If that user is gone, the lookup
                ' fails, and the exception skips this item, leaving it uncounted and unnamed.
                Dim rPort As Integer = Integer.Parse(faForm.lvUsers.Items(fromIP).SubItems(3).Text)
                DownloadResource(fromIP, rPort, rType, fileName)
                fileNames &= Environment.NewLine & fileName & " ," & fSize
                downloadCount += 1
            Catch ex As Exception
                frmMain.PushDebugMessage("Error From frmResources.btnDownload.原因:" & ex.Message)
            End Try
        Next

        ' The count is of requests started, not finished, because DownloadResource only launches a
        ' thread. In the format, {1} is the count, {0} a newline, and {2} the names, each already
        ' preceded by a newline.
        faForm.NotifyIcon.ShowBalloonTip( _
            1000, "已向好友发送资源下载请求", String.Format( _
            "下载资源数:{1}{0}资源:{2}", Environment.NewLine, downloadCount.ToString, fileNames), _
            ToolTipIcon.Info)
    End Sub
    Friend Sub DownloadResource(ByVal newIP As String, ByVal newPort As Integer, _
     ByVal newType As String, ByVal fileName As String)
        ' The thread start takes one object, so the arguments are packed into an array that
        ' _DownloadResource unpacks in the same order.
        Dim downloadTh As New Threading.Thread(AddressOf _DownloadResource)
        downloadTh.Start(New Object() {newIP, newPort, newType, fileName})
    End Sub
    Friend Sub _DownloadResource(ByVal obj As Object)
        Dim objs() As Object = obj
        Dim ipAddress As String = objs(0)
        Dim port As Integer = objs(1)
        Dim resType As String = objs(2)
        Dim fileName As String = objs(3)
        Dim newPt As New Net.IPEndPoint(Net.IPAddress.Parse(ipAddress), port)
        Dim client As New Net.Sockets.TcpClient()

        Try
            ' If the connection fails, the error is logged and nothing is sent.
            client.Connect(newPt)
        Catch ex As Exception
            frmMain.PushDebugMessage("Error From frmResources._DownloadResource.原因:" & ex.Message)
            Exit Sub
        End Try
        Dim clientStream As Net.Sockets.NetworkStream = client.GetStream()
        Dim requestCmd As String = String.Empty
        ' An unrecognised type leaves requestCmd empty, and that empty command is still sent.
        Select Case resType
            Case "文件"
                requestCmd = "GetFile"
            Case "目录"
                requestCmd = "GetFolder"
        End Select

        ' The command must go before the name. The connection is closed right after both are sent,
        ' so no reply is read on it.
        FileSysNode.FileSystem.TcpSendObject(requestCmd, clientStream)        '发送下载命令
        FileSysNode.FileSystem.TcpSendObject(fileName, clientStream)      '发送文件下载名
        client.Close()

    End Sub

    Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnView.Click
        ' Uses the first selected item. The button allows only a single folder, and a double-click
        ' reaches here only when the first selected item is a folder.
        Dim ipName() As String = lvResources.SelectedItems(0).Name.Split("|"c)
        Dim fromIP As String = ipName(0)
        Dim fromPort As Integer = Integer.Parse(faForm.lvUsers.Items(fromIP).SubItems(3).Text)
        ' Looks up the folder node by the item's name; a Hashtable returns Nothing for a missing
        ' key.
        Dim newFrmView As New frmView(htFolderResources(lvResources.SelectedItems(0).Name), Me, _
                                      fromIP, fromPort)
        newFrmView.Show()
    End Sub

End Class
End Namespace
