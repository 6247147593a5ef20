' Records one file's metadata for an update list: name, size, directory, attributes, a path
' relative to a root folder, the target update path and how the file should be handled. The class
' is serializable, and an MD5 hash is filled in only for files marked OverWrite.
Imports System.IO

Namespace FileSendUpdate
<Serializable()> Public Class UpdateFileNode

    Public FullName As String
    Public Name As String
    Public DirectoryName As String
    Public Length As Long
    Public RelativeName As String
    Public RelativePath As String
    Public Extension As String
    Public Attributes As FileAttributes
    Public FileType As FileTypeEnum
    Public UpdatePath As String
    Public MD5 As String


    Public Sub New(ByVal fi As System.IO.FileInfo, ByVal sUpdatePath As String, ByVal rootFolder As DirectoryInfo, ByVal eFileType As FileTypeEnum)

        FullName = fi.FullName
        Name = fi.Name
        Length = fi.Length
        DirectoryName = fi.DirectoryName
        ' With no root, or a drive root, the first two characters are cut off, so "C:\app\a.dll"
        ' becomes "\app\a.dll".
        If rootFolder Is Nothing Then
            RelativeName = FullName.Substring(2)
            RelativePath = DirectoryName.Substring(2)
        Else
            If rootFolder.Parent Is Nothing Then
                RelativeName = FullName.Substring(2)
                RelativePath = DirectoryName.Substring(2)
            Else
                ' Removes the root's path text wherever it appears. For example, root "D:\pub" and
                ' file "D:\pub\bin\a.dll" give "\bin\a.dll".
                RelativeName = FullName.Replace(rootFolder.FullName, "")
                RelativePath = DirectoryName.Replace(rootFolder.FullName, "")
            End If
        End If
        Extension = fi.Extension
        Attributes = fi.Attributes
        FileType = eFileType
        UpdatePath = sUpdatePath
        ' For CheckWrite and MainExe files, MD5 stays Nothing.
        If FileType = UpdateFileNode.FileTypeEnum.OverWrite Then
            MD5 = MainForm.GetFileMD5(fi.FullName)
        End If

    End Sub

    Public Enum FileTypeEnum
        OverWrite
        CheckWrite
        MainExe
    End Enum

End Class
End Namespace
