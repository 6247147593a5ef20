' Manages the list of files and folders this program shares, which lives in the main form as
' SharedPathList (top-level paths) and the two node dictionaries keyed by full path. Paths come
' from the file and folder dialogs, drag-and-drop, or the saved SharedPathList at construction.
' Each batch goes to WhenDropDownThread on its own thread, which builds FileNode or FolderNode
' objects, updates the list view and image lists through OnFormThread, and records the nodes under
' a lock on SharedPathList. In background mode the same thread only brings the shared collections
' in line with what still exists on disk. Deleting removes the selected entries from the list and
' all three collections.
Namespace FileSend
Public Class frmMyResource
    Inherits FileSend.MyForm

    Private faForm As frmMain

    Sub New(ByVal fatherForm As frmMain, Optional ByVal IsBackground As Boolean = False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.faForm = fatherForm


        ' Background mode checks every saved path on one thread and creates no handle, so
        ' OnFormThread runs the list changes directly on that thread.
        If IsBackground Then
            Dim _thread As New Threading.Thread(AddressOf WhenDropDownThread)
            _thread.Start(Me.faForm.SharedPathList.ToArray)
        Else
            Dim _forViewThread As Threading.Thread
            Dim oneFile As String
            ' The "Folder" key is the image that directory rows use when they are added.
            Me.ilFileLarge.Images.Add("Folder", getLargeFolderIcon)
            Me.ilFileSmall.Images.Add("Folder", getSmallFolderIcon)
            ' The threads change the list and the icons through Invoke, which needs the window
            ' handle before the form is shown; they get a copy of the paths because they remove
            ' missing ones from SharedPathList.
            Me.CreateHandle()
            ' Each saved path gets its own thread, so measuring one large folder does not hold
            ' back the other rows.
            For Each oneFile In Me.faForm.SharedPathList.ToArray
                _forViewThread = New Threading.Thread(AddressOf WhenDropDownThread)
                _forViewThread.Start(New String() {oneFile})
            Next
        End If
    End Sub

    Private Sub btnAddFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFile.Click
        Dim ofDialog As New OpenFileDialog
        Dim _thread As Threading.Thread

        ' All chosen files go to a single worker thread as one array.
        ofDialog.Multiselect = True
        If ofDialog.ShowDialog = DialogResult.OK Then
            _thread = New Threading.Thread(AddressOf WhenDropDownThread)
            _thread.Start(ofDialog.FileNames)
        End If
    End Sub

    Private Sub btnAddFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFolder.Click
        Dim fbDialog As New FolderBrowserDialog

        fbDialog.ShowNewFolderButton = False
        If fbDialog.ShowDialog = DialogResult.OK Then
            Dim _thread As Threading.Thread

            _thread = New Threading.Thread(AddressOf WhenDropDownThread)
            _thread.Start(New String() {fbDialog.SelectedPath})
        End If
    End Sub

    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        Dim selectedItemCol As ListView.SelectedListViewItemCollection = Me.lvResources.SelectedItems
        Dim selectedItem As ListViewItem
        For Each selectedItem In selectedItemCol
            ' Column 2 holds the type label written by AddItemToList, and Name holds the full path
            ' the item was keyed by.
            Dim selectedItemType As String = selectedItem.SubItems(2).Text
            ' This takes the same lock the worker threads use, so a delete cannot interleave with
            ' a thread that is adding nodes.
            SyncLock Me.faForm.SharedPathList
                If selectedItemType = "文件" Then
                    Me.faForm.SharedFileNodes.Remove(selectedItem.Name)
                ElseIf selectedItemType = "目录" Then
                    Me.faForm.SharedFolderNodes.Remove(selectedItem.Name)
                End If
                Me.faForm.SharedPathList.Remove(selectedItem.Name)
            End SyncLock
            Me.lvResources.Items.Remove(selectedItem)
        Next

    End Sub

    ''' <summary>
    ''' obj must be a String array of paths, or Nothing. Paths already in the list are skipped, and
    ''' paths that no longer exist are removed from all three collections. The three collections are
    ''' changed under a lock on SharedPathList, as several of these threads run at once; the list
    ''' and its icons are changed on the form's thread once the form has a handle.
    ''' </summary>
    Private Sub WhenDropDownThread(ByVal obj As Object)
        Dim files() As String = CType(obj, String())
        Dim i As Integer
        Dim fileInfo As IO.FileInfo
        Dim directoryInfo As IO.DirectoryInfo
        Dim fileNode As FileSend.FileSysNode.FileNode
        Dim folderNode As FileSend.FileSysNode.FolderNode

        If files Is Nothing Then
            Exit Sub
        End If
        For i = 0 To files.Length - 1
            If IO.File.Exists(files(i)) Then
                ' The list is keyed by full path, so a path already shown is skipped rather than
                ' added twice.
                If Me.lvResources.Items.IndexOfKey(files(i)) >= 0 Then
                    Continue For
                End If
                fileInfo = New IO.FileInfo(files(i))
                fileNode = New FileSend.FileSysNode.FileNode(fileInfo, fileInfo.Directory, True)
                ' Both sizes use icon index 0 of the file and are read here, off the form thread.
                Dim smallIcon As Icon = getSmallIconFromFIle(fileInfo.FullName, 0)
                Dim largeIcon As Icon = getLargeIconFromFIle(fileInfo.FullName, 0)
                Dim strIco As String = "default"
                ' A file with no extension uses the shared "default" image. Other files use their
                ' extension as the key, so every ".txt" shares one image. Because the key is not
                ' lower-cased, ".TXT" gets a separate image. Files ending in .exe or .lnk are
                ' keyed by full path, so each one keeps its own icon, e.g. "C:\t\tool.exe".
                If fileInfo.Extension = "" Then
                    OnFormThread(Sub()
                                     ' The existence check runs inside the form-thread delegate,
                                     ' so two threads with the same key cannot both add it. Only
                                     ' the small list is checked, and both lists are added to
                                     ' together, which keeps them in step.
                                     If Not Me.ilFileSmall.Images.ContainsKey("default") Then
                                         Me.ilFileSmall.Images.Add("default", smallIcon)
                                         Me.ilFileLarge.Images.Add("default", largeIcon)
                                     End If
                                 End Sub)
                    strIco = "default"
                ElseIf fileInfo.Extension.ToLower <> ".exe" And fileInfo.Extension.ToLower <> ".lnk" Then
                    '如果不是exe文件的话，用扩展名参加图标列表
                    OnFormThread(Sub()
                                     If Not Me.ilFileSmall.Images.ContainsKey(fileInfo.Extension) Then
                                         Me.ilFileSmall.Images.Add(fileInfo.Extension, smallIcon)
                                         Me.ilFileLarge.Images.Add(fileInfo.Extension, largeIcon)
                                     End If
                                 End Sub)
                    strIco = fileInfo.Extension
                Else
                    OnFormThread(Sub()
                                     If Not Me.ilFileSmall.Images.ContainsKey(fileInfo.FullName) Then
                                         Me.ilFileSmall.Images.Add(fileInfo.FullName, smallIcon)
                                         Me.ilFileLarge.Images.Add(fileInfo.FullName, largeIcon)
                                     End If
                                 End Sub)
                    strIco = fileInfo.FullName
                End If
                ' The row's key is the full path, and the size column comes from the file length.
                OnFormThread(Sub() AddItemToList(Me.lvResources, fileInfo.FullName, fileInfo.Name, strIco, fileInfo.Length))
                SyncLock Me.faForm.SharedPathList
                    ' An older node for the same path is dropped first, so Add always gets a free
                    ' key and the newest node wins.
                    If Me.faForm.SharedFileNodes.ContainsKey(files(i)) Then
                        Me.faForm.SharedFileNodes.Remove(files(i))
                    End If
                    Me.faForm.SharedFileNodes.Add(fileNode.FullName, fileNode)
                    If Not Me.faForm.SharedPathList.Contains(files(i)) Then
                        'SharedPathList只添加顶级共享
                        Me.faForm.SharedPathList.Add(files(i))
                    End If
                End SyncLock
            ElseIf IO.Directory.Exists(files(i)) Then
                ' The FolderNode is built between these two debug messages.
                frmMain.PushDebugMessage("从本地读取共享文件夹信息中 " & files(i))
                If Me.lvResources.Items.IndexOfKey(files(i)) >= 0 Then
                    Continue For
                End If
                directoryInfo = New IO.DirectoryInfo(files(i))
                Dim lvItem As ListViewItem = Nothing
                ' The row is added first with a size of -1, and its size column shows a
                ' placeholder until the folder length has been computed.
                OnFormThread(Sub()
                                 lvItem = AddItemToList(Me.lvResources, directoryInfo.FullName, directoryInfo.Name, "Folder", -1)
                                 lvItem.SubItems(1).Text = "读取信息"
                             End Sub)
                folderNode = New FileSend.FileSysNode.FolderNode(directoryInfo, True)
                frmMain.PushDebugMessage("从本地读取共享文件夹信息完毕 " & files(i))
                ' The size is filled in only if the row was created and the form has a handle to
                ' invoke on.
                If lvItem IsNot Nothing And Me.IsHandleCreated Then
                    OnFormThread(Sub() lvItem.SubItems(1).Text = FileSysNode.FileSystem.getFileLengthLevel(folderNode.getLength, 2))
                End If
                SyncLock Me.faForm.SharedPathList
                    If Me.faForm.SharedFolderNodes.ContainsKey(files(i)) Then
                        Me.faForm.SharedFolderNodes.Remove(files(i))
                    End If
                    Me.faForm.SharedFolderNodes.Add(folderNode.FullName, folderNode)
                    If Not Me.faForm.SharedPathList.Contains(files(i)) Then
                        Me.faForm.SharedPathList.Add(files(i))
                    End If
                End SyncLock
            Else
                '文件或目录不存在 只删除
                SyncLock Me.faForm.SharedPathList
                    ' A path that exists neither as a file nor as a directory is purged from all
                    ' three collections and gets no list row.
                    If Me.faForm.SharedFileNodes.ContainsKey(files(i)) Then
                        Me.faForm.SharedFileNodes.Remove(files(i))
                    End If
                    If Me.faForm.SharedFolderNodes.ContainsKey(files(i)) Then
                        Me.faForm.SharedFolderNodes.Remove(files(i))
                    End If
                    If Me.faForm.SharedPathList.Contains(files(i)) Then
                        Me.faForm.SharedPathList.Remove(files(i))
                    End If
                End SyncLock
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs a change of the list or its icons on the form's thread, or here while the form has no
    ''' handle (the background check is never shown).
    ''' </summary>
    Private Sub OnFormThread(ByVal change As MethodInvoker)
        If Me.InvokeRequired Then
            Me.Invoke(change)
        Else
            change()
        End If
    End Sub

    Private Function AddItemToList(ByVal lvFiles As ListView, ByVal key As String, ByVal text As String, ByVal imageKey As String, ByVal sLength As Long) As ListViewItem
        ' Items(key) returns the first item with that name, or Nothing.
        Dim temp As ListViewItem = lvFiles.Items(key)
        '判断是否已经存在
        If temp IsNot Nothing Then
            ' The earlier row stays visible but loses its key, so later lookups by key find the
            ' new row instead.
            temp.Name = ""
        End If

        Dim fileItem As ListViewItem = lvFiles.Items.Add(key, text, imageKey)

        fileItem.SubItems.Add(FileSysNode.FileSystem.getFileLengthLevel(sLength, 2))
        Dim strType As String
        ' The type is decided by checking the disk again, so any path that is not an existing file
        ' is labelled as a directory.
        If IO.File.Exists(key) Then
            strType = "文件"
        Else
            strType = "目录"
        End If
        fileItem.SubItems.Add(strType)

        Return fileItem
    End Function

    Private Sub frmMyResource_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Only drags that carry file paths are accepted, and everything else shows the no-drop
        ' cursor.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub frmMyResource_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        ' FileDrop data is the array of dropped paths. It is handed to a worker thread so the drop
        ' returns at once.
        Dim files() As String = DirectCast(e.Data.GetData(DataFormats.FileDrop, False), String())
        Dim _thread As Threading.Thread

        _thread = New Threading.Thread(AddressOf WhenDropDownThread)
        _thread.Start(files)
    End Sub

    '通过Listview的选择更新删除按钮的
    Private Sub lvResources_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvResources.SelectedIndexChanged
        ' Delete is enabled only while at least one row is selected.
        If Me.lvResources.SelectedItems.Count > 0 Then
            Me.btnDel.Enabled = True
        Else
            Me.btnDel.Enabled = False
        End If
    End Sub
End Class
End Namespace
