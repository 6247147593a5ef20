' Shows a folder tree received from a remote peer and lets the user request downloads from it. A
' background thread walks the FolderNode hierarchy and adds each node through Invoke on the UI
' thread, which also advances the progress bar. The tree stays hidden until the whole root has
' been added. A double-click on a file, or the context menu, rebuilds the item's full path and
' hands it, with the peer's address and port, to the parent form's DownloadResource.
Imports FileSend.FileSysNode
Imports System.Windows.Forms

Namespace FileSend
Public Class frmView
    Dim RootNode As FileSysNode.FolderNode
    ''' <summary>
    ''' Owner form, supplying the shared small-icon ImageList and the download method.
    ''' </summary>
    Dim faForm As frmResources
    Dim newIP As String
    Dim newPort As Integer

#Region " 变量 "
    '用于显示进度条长度!值=当前项/文件总数*100
    Dim totalFilesCount As Integer
    ''' <summary>
    ''' Incremented once per file added, on the UI thread only, and divided by totalFilesCount to
    ''' get the progress percentage.
    ''' </summary>
    Dim currentFilesCount As Integer = 0
#End Region

#Region " 初始化 "
    Sub New(ByVal newFN As FileSysNode.FolderNode, ByVal fatherForm As frmResources, ByVal tmpIP As String, ByVal tmpPort As Integer)
        InitializeComponent()

        Me.RootNode = newFN
        Me.faForm = fatherForm
        Me.newIP = tmpIP
        Me.newPort = tmpPort

        ' The tree uses the parent form's ImageList, so icons added during loading are stored
        ' there and shared with it.
        Me.tvResources.ImageList = Me.faForm.ilFileSmall

        ' Kept hidden while nodes are added in the background; the worker makes it visible once
        ' the root folder is finished.
        Me.tvResources.Visible = False
        Dim nodeRoot As TreeNode = Me.tvResources.Nodes.Add(Me.RootNode.Name, Me.RootNode.Name, "Folder")
        ' The worker Invokes on this form, which needs its window handle before it is shown.
        Me.CreateHandle()
        AddNodeToTree(nodeRoot, Me.RootNode)
        ' The designer caption is used as a format template, with {0} replaced by the root
        ' folder's name.
        Me.Text = String.Format(Me.Text, Me.RootNode.Name)
        Me.totalFilesCount = Me.RootNode.getFileCount()
    End Sub
#End Region

#Region " 添加TreeNode的多线程方法 "
    Private Sub AddNodeToTree(ByVal newTreeNode As TreeNode, ByVal newFolderNode As FileSysNode.FolderNode)
        ' Only the first level runs on a new thread; subfolders recurse synchronously on that same
        ' thread.
        Dim t As New Threading.Thread(AddressOf _AddNodeToTree)
        t.Start(New Object() {newTreeNode, newFolderNode})
    End Sub
#End Region

#Region " 添加TreeNode的线程方法 "
    Private Sub _AddNodeToTree(ByVal obj As Object)
        Try
            ' The argument is a two-element array: the TreeNode to fill, then the FolderNode whose
            ' contents go into it.
            Dim objs As Object() = CType(obj, Object())

            Dim CurrentNode As TreeNode = CType(objs(0), TreeNode)
            Dim currentNodeFolder As FileSysNode.FolderNode = CType(objs(1), FileSysNode.FolderNode)
            Application.DoEvents()

            '添加文件
            For Each fi As FileSysNode.FileNode In currentNodeFolder.files
                '不为空串,即不是目录时,如果没有载入该扩展名的小图标,再载入(ContainsKey防止出现多个重名的图标)
                If fi.Extension <> String.Empty And (Not Me.faForm.ilFileSmall.Images.ContainsKey(fi.Extension)) Then
                    ' Icons are cached by extension, so each extension is loaded only once; files
                    ' with no extension use the key String.Empty.
                    Me.faForm.ilFileSmall.Images.Add(fi.Extension, _
                                                     mdlGetIconFromFile.getSmallIconFromFIle(fi.Name, 0))
                End If

                'AddTreeNode(param新加入的节点)
                Dim newFileTn As TreeNode = AddTreeNode(CurrentNode.Nodes, _
                                                        fi.Name, _
                                                        String.Format("{0} (大小:{1})", fi.Name, FileSysNode.FileSystem.getFileLengthLevel(fi.Length, 2)), _
                                                        fi.Extension, _
                                                        True)

                ' Selected and unselected images match, so the icon stays the same when the node
                ' is clicked.
                newFileTn.SelectedImageKey = fi.Extension
            Next

            '添加文件夹
            For Each fo As FileSysNode.FolderNode In currentNodeFolder.subFolders
                Dim newFoloderTn As TreeNode = AddTreeNode(CurrentNode.Nodes, _
                                                           fo.Name, _
                                                           fo.Name, _
                                                           "Folder", _
                                                           False)

                ' The call is direct rather than on a new thread, so each subfolder is fully built
                ' before the loop moves to the next one.
                _AddNodeToTree(New Object() {newFoloderTn, fo})
            Next

            ' Because recursion is synchronous, the root's call finishes last, so this runs once,
            ' after every node is added.
            If currentNodeFolder.Equals(Me.RootNode) Then
                '添加完根目录及其所有下级目录才进行恢复显示
                SetControlVisable(Me.tvResources, True)
                SetControlVisable(Me.lblLoading, False)
                SetControlVisable(Me.pbFiles, False)
            End If

        Catch ex As Exception
            frmMain.PushDebugMessage("Error From frmView._AddNodeToTree.原因:" & ex.Message)
            ' The loading text gives way to the error, so the window does not seem to load forever.
            If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(Sub() Me.lblLoading.Text = "加载失败:" & ex.Message))
        End Try
    End Sub
#End Region

#Region " 添加TreeNode "
    ''' <summary>
    ''' 添加节点
    ''' </summary>
    ''' <param name="imageKey">节点小图标的键值-用于访问ImageList的Images属性</param>
    Private Function AddTreeNode(ByVal tnc As TreeNodeCollection, ByVal key As String, ByVal text As String, ByVal imageKey As String, ByVal IsFile As Boolean) As TreeNode
        ' Invoke blocks the worker until the UI thread has added the node, then returns it so it
        ' can act as the parent for further children.
        Return Me.Invoke(New AddTreeNodeDelegate(AddressOf _AddTreeNode), tnc, key, text, imageKey, IsFile)
    End Function

    Public Delegate Function AddTreeNodeDelegate(ByVal tnc As TreeNodeCollection, ByVal key As String, ByVal text As String, ByVal imageKey As String, ByVal IsFile As Boolean) As TreeNode
    Private Function _AddTreeNode(ByVal tnc As TreeNodeCollection, ByVal key As String, ByVal text As String, ByVal imageKey As String, ByVal IsFile As Boolean) As TreeNode
        '如果是文件,在添加之前累加文件数(小于等于文件夹)
        If IsFile Then
            Me.currentFilesCount += 1
            ' Example: after the 1st of 3 files, 100/3 = 33.33, which CInt rounds to 33; the last
            ' file always gives 100.
            Me.pbFiles.Value = CInt((Me.currentFilesCount * 100) / Me.totalFilesCount)
        End If

        ' The node's key is the bare name, which DownloadResource later reads back through
        ' ctn.Name.
        Return tnc.Add(key, text, imageKey)
    End Function
#End Region

#Region " 设置Visable "
    Private Sub SetControlVisable(ByVal ctn As Control, ByVal cVisable As Boolean)
        Me.Invoke(New SetControlVisableDelegate(AddressOf _SetControlVisable), ctn, cVisable)
    End Sub

    Public Delegate Sub SetControlVisableDelegate(ByVal ctn As Control, ByVal visable As Boolean)
    Private Sub _SetControlVisable(ByVal ctn As Control, ByVal cVisable As Boolean)
        ctn.Visible = cVisable
    End Sub
#End Region

#Region " TreeView的MouseClick事件-右击时弹出菜 "
    Private Sub tvResources_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvResources.MouseClick
        If e.Button = MouseButtons.Right Then
            Dim ctn As TreeNode = Me.tvResources.SelectedNode

            If ctn Is Nothing = False Then
                '鼠标点击时的坐标-非相对TreeView的坐标而是相对窗口的坐标
                Dim clientX As Integer = (Me.PointToClient(MousePosition).X) - Me.tvResources.Left
                ' Uses the top of the selected node, relative to the tree, rather than the mouse Y
                ' position, so the menu opens at the row.
                Dim clientY As Integer = ctn.Bounds.Y

                ' Shows the menu only when that row lies within the tree's visible height.
                If (clientY >= 0) And (clientY <= tvResources.Height) Then
                    '弹出快捷菜单-文件下载选项
                    '设置相对tvResources的坐标:MousePosition.X和Y
                    Me.cmsDownload.Show(Me.tvResources, clientX, clientY)
                End If
            End If
        End If
    End Sub
#End Region

#Region " 下载资源 "
    Private Sub tvResources_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvResources.MouseDoubleClick
        If e.Button = MouseButtons.Left Then
            Dim ctn As TreeNode = Me.tvResources.SelectedNode

            If ctn Is Nothing = False Then
                ' Only file nodes download on double-click; folders keep their normal expand
                ' behaviour.
                If ctn.ImageKey = "Folder" = False Then
                    '双击文件就判段是否为可传送文件且存在-调用下载方法发送下载请求
                    '现在只判断是否为可传送文件,所以只发单个FileNode!
                    DownloadResource()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' 下载选中的文件或文件夹
    ''' </summary>
    Private Sub DownloadResource()
        Dim ctn As TreeNode = Me.tvResources.SelectedNode

        If ctn Is Nothing = False Then
            Dim sDir As String
            Dim resType As String
            If ctn.ImageKey = "Folder" Then
                resType = "目录"
            Else
                resType = "文件"
            End If

            '如果选择的节点是Nodes(Root Node),下载整个目录;否则获取相对目录,展开后下载
            If Me.tvResources.Nodes.Contains(ctn) Then
                sDir = Me.RootNode.FullName
            Else
                ' Example: with root name Docs and FullName D:\Docs, a node a.txt whose parent
                ' path is Docs\Sub gives Substring(4) = \Sub, so sDir becomes D:\Docs\Sub\a.txt.
                sDir = Me.RootNode.FullName & ctn.Parent.FullPath.Substring(Me.RootNode.Name.Length) & "\" & ctn.Name
            End If

            '调用frmResource的下载资源方法
            Me.faForm.DownloadResource(Me.newIP, Me.newPort, resType, sDir)

            '显示一个提示-一下载了几个资源
            faForm.faForm.NotifyIcon.ShowBalloonTip(1000, _
                                                    "已向好友发送资源下载请求", _
                                                    String.Format("下载资源数:{1}{0}资源:{2}", Environment.NewLine, 1, sDir), _
                                                    ToolTipIcon.Info)
            frmMain.PushDebugMessage(sDir)
        End If
    End Sub

    ''' <summary>
    ''' The context-menu item downloads either a file or a folder, unlike the double-click handler.
    ''' </summary>
    Private Sub 下载DToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 下载DToolStripMenuItem.Click
        DownloadResource()
    End Sub
#End Region
End Class
End Namespace
