Imports System.IO

Namespace FileSend.FileSysNode

    ''' <summary>
    ''' 文件夹节点
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class FolderNode
        Public Name As String
        Public FullName As String
        Public Parent As System.IO.DirectoryInfo
        Public Attributes As FileAttributes
        ''' <summary>
        ''' These lists are filled only by AddNodes. A node built with IsRoot False stays empty
        ''' until its parent's AddNodes call populates it.
        ''' </summary>
        Public subFolders As New List(Of FolderNode)
        Public files As New List(Of FileNode)
        ''' <summary>
        ''' Copies the directory's metadata. Only a root node (IsRoot True) walks the whole subtree
        ''' at construction.
        ''' </summary>
        Public Sub New(ByVal di As DirectoryInfo, ByVal IsRoot As Boolean)
            FullName = di.FullName
            Name = di.Name
            Attributes = di.Attributes
            Parent = di.Parent
            If IsRoot Then
                AddNodes(Me, di)
            End If
        End Sub
        ''' <summary>
        ''' 递归添加节点
        ''' </summary>
        ''' <param name="cFolderNode"></param>
        ''' <param name="FolderInfo"></param>
        ''' <remarks></remarks>
        Private Sub AddNodes(ByVal cFolderNode As FolderNode, ByVal FolderInfo As DirectoryInfo)
            Try
                Dim currentFolders() As System.IO.DirectoryInfo = FolderInfo.GetDirectories()

                Dim CurrentFiles() As System.IO.FileInfo = FolderInfo.GetFiles()

                For n = 0 To CurrentFiles.Length - 1
                    Try
                        ' Opening and closing the file checks that it is readable. Files that
                        ' cannot be opened are skipped silently and left out of the tree.
                        CurrentFiles(n).OpenRead().Close()
                        ' Each FileNode receives Me.Parent. Recursion always runs on the root
                        ' instance, so every file at any depth gets the root directory's parent.
                        Dim tmpFileNode As New FileNode(CurrentFiles(n), Me.Parent, False)
                        cFolderNode.files.Add(tmpFileNode)
                    Catch ex As Exception

                    End Try
                Next

                For n = 0 To currentFolders.Length - 1
                    Dim fnObj As New FolderNode(currentFolders(n), False)
                    cFolderNode.subFolders.Add(fnObj)
                    ' The subfolder is created non-root and filled by this recursive call. Each
                    ' level has its own Try, so an error inside one subfolder only leaves that
                    ' subfolder incomplete.
                    AddNodes(fnObj, currentFolders(n))
                Next
            Catch ex As Exception
                frmMain.PushDebugMessage("Error From FolderNode.AddNodes." & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' 获取文件夹下的总文件大小
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getLength() As Long
            ' Total bytes of all files in this folder and every subfolder below it, summed
            ' recursively.
            Dim rtn As Long = 0

            For n = 0 To subFolders.Count - 1
                rtn = rtn + subFolders(n).getLength()
            Next
            For n = 0 To files.Count - 1
                rtn = rtn + files(n).Length
            Next

            Return rtn
        End Function
        ''' <summary>
        ''' 获取文件序列
        ''' </summary>
        ''' <param name="rtnOrder"></param>
        ''' <remarks></remarks>
        Public Sub getFileOrder(ByVal rtnOrder As List(Of FileNode))
            ' Appends to the caller's list depth-first. A folder's own files come before the
            ' contents of its subfolders, in listing order.
            For n = 0 To files.Count - 1
                rtnOrder.Add(files(n))
            Next
            For n = 0 To subFolders.Count - 1
                subFolders(n).getFileOrder(rtnOrder)
            Next
        End Sub
        ''' <summary>
        ''' 获取总的文件个数
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getFileCount() As Integer
            ' Counts the files in this folder and in all nested subfolders.
            Dim Count As Integer = 0

            For n = 0 To files.Count - 1
                Count = Count + 1
            Next
            For n = 0 To subFolders.Count - 1
                Count = Count + subFolders(n).getFileCount()
            Next

            Return Count
        End Function
    End Class

End Namespace
