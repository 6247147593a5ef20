' Captures a serializable snapshot of one file's metadata, its name and folder relative to a
' chosen root, and, for viewable .exe files, its icons as bitmaps. The constructor copies fields
' from the FileInfo, derives the relative paths, and asks mdlGetIconFromFile for the first icon of
' executables.
Imports System.IO
Namespace FileSend.FileSysNode
<Serializable()> _
Public Class FileNode
    Public FullName As String
    Public Name As String
    Public DirectoryName As String
    Public Length As Long
    Public RelativeName As String
    Public RelativePath As String
    Public Extension As String
    Public Attributes As FileAttributes
    Public largeIcon As Image
    Public smallIcon As Image
    Public Sub New(ByVal fi As FileInfo, ByVal rootFolder As DirectoryInfo, Optional ByVal IsViewFile As Boolean = True)
        Me.FullName = fi.FullName
        Me.Name = fi.Name
        Me.Length = fi.Length
        Me.DirectoryName = fi.DirectoryName
        ' With no root, or a root that is a drive root, the first two characters are dropped:
        ' "C:\dir\a.txt" gives "\dir\a.txt".
        If rootFolder Is Nothing Then
            Me.RelativeName = Me.FullName.Substring(2)
            Me.RelativePath = Me.DirectoryName.Substring(2)
        Else
            If rootFolder.Parent Is Nothing Then
                Me.RelativeName = Me.FullName.Substring(2)
                Me.RelativePath = Me.DirectoryName.Substring(2)
            Else
                ' Root "C:\data" and file "C:\data\sub\a.txt" give "\sub\a.txt".
                Me.RelativeName = Me.FullName.Replace(rootFolder.FullName, "")
                Me.RelativePath = Me.DirectoryName.Replace(rootFolder.FullName, "")
            End If

        End If
        Me.Extension = fi.Extension
        Me.Attributes = fi.Attributes
        If Me.Extension.ToLower = ".exe" And IsViewFile Then
            '获取文件中的图标，只获取第一个图标
            largeIcon = mdlGetIconFromFile.getLargeIconFromFIle(Me.FullName, 0).ToBitmap
            smallIcon = mdlGetIconFromFile.getSmallIconFromFIle(Me.FullName, 0).ToBitmap
        End If
    End Sub
End Class
End Namespace
