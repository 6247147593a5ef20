Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml.Serialization

Namespace FileSend
''' <summary>
''' 自我升级. The updater FileSendUpdate.exe does the work: it is given an UpdateInfo XML file, ends
''' this program, fetches the files from a peer (RemoteIPAddress/RemoteTcpPort) or from the
''' official server's file list (UpdateFileListUrl), and starts the program again with -DEL.
''' A peer serves it the "Update" command: the list of its files as XML, then each file.
''' </summary>
Public Class SelfUpdateThread
    ''' <summary>
    ''' Run sends Remote mode to UpdateRemote and every other mode to RunUpdater, so Self and Online
    ''' share one path and differ only in the fields RunUpdater writes into the UpdateInfo.
    ''' </summary>
    Public Enum UpdateModeEnum
        Self    '从其他用户处升级
        Remote  '为其他用户的升级程序提供文件
        Online  '从官方服务器升级
    End Enum

    Private MyMode As UpdateModeEnum
    ''' <summary>
    ''' Only the Self and Online constructors set this, and RunUpdater uses it to save settings and
    ''' read the server URL. Remote mode never reads it.
    ''' </summary>
    Private faForm As frmMain
    Private remoteIPEP As IPEndPoint
    Private newVersion As String
    ''' <summary>
    ''' A peer connection accepted elsewhere. UpdateRemote writes the file list and the file bytes
    ''' onto it and does not close it.
    ''' </summary>
    Private remoteNs As NetworkStream

    '升级程序释放到临时目录, 使程序目录中的文件可以被替换
    Private Shared ReadOnly UpdateExeFileName As String = Path.Combine(Path.GetTempPath(), "FileSendUpdate.exe")

    ''' <summary>
    ''' Online mode needs no peer details. RunUpdater fills in the server list URL and base URL from
    ''' faForm instead.
    ''' </summary>
    Public Sub New(ByVal fatherForm As frmMain)
        MyMode = UpdateModeEnum.Online
        faForm = fatherForm
    End Sub

    ''' <summary>
    ''' RunUpdater writes the version into AppNewVersion and the endpoint's address and port, as
    ''' strings, into RemoteIPAddress and RemoteTcpPort.
    ''' </summary>
    Public Sub New(ByVal remoteEP As IPEndPoint, ByVal version As String, ByVal fatherForm As frmMain)
        MyMode = UpdateModeEnum.Self
        remoteIPEP = remoteEP
        newVersion = version
        faForm = fatherForm
    End Sub

    Public Sub New(ByVal ns As NetworkStream)
        MyMode = UpdateModeEnum.Remote
        remoteNs = ns
    End Sub

    ''' <summary>
    ''' 释放升级程序
    ''' </summary>
    Public Shared Sub InitUpdate()
        Try
            ' Overwrite is True so a copy left by an earlier run is replaced. A failed copy is
            ' only logged, and RunUpdater's Process.Start then fails if no file exists at the temp
            ' path. Run's catch logs that error too.
            File.Copy(Path.Combine(Application.StartupPath, "FileSendUpdate.exe"), UpdateExeFileName, True)
        Catch ex As Exception
            frmMain.PushDebugMessage("Error From SelfUpdateThread.InitUpdate." & ex.Message)
        End Try
    End Sub

    Public Sub Start()
        Dim t As New Threading.Thread(AddressOf Run)
        ' Only Remote threads are background threads, so serving a peer never keeps the process
        ' alive. A thread that launches the updater runs to completion even if the forms close
        ' meanwhile.
        t.IsBackground = MyMode = UpdateModeEnum.Remote
        t.Start()
    End Sub

    Public Sub Run()
        Try
            ' Any exception from either path, including a network error while serving a peer, ends
            ' the thread with a debug message only.
            Select Case MyMode
                Case UpdateModeEnum.Remote
                    UpdateRemote()
                Case Else
                    RunUpdater()
            End Select
        Catch ex As Exception
            frmMain.PushDebugMessage("Error From SelfUpdateThread.Run." & ex.Message)
        End Try
    End Sub

    Private Sub RunUpdater()
        ' Settings are saved first because the updater ends this process before replacing its
        ' files.
        faForm.SaveSetting()
        Dim info As New FileSendUpdate.UpdateInfo
        info.AppName = "小驴快运"
        ' The updater is given this process ID so it can end this process.
        info.AppProcessID = Process.GetCurrentProcess().Id
        info.AppVersion = My.Application.Info.Version.ToString
        info.AppFolderName = Application.StartupPath
        info.AppExecuteFileName = Application.ExecutablePath
        info.AppMainExeFileName = Application.ExecutablePath
        If MyMode = UpdateModeEnum.Self Then
            info.AppNewVersion = newVersion
            info.RemoteIPAddress = remoteIPEP.Address.ToString
            info.RemoteTcpPort = remoteIPEP.Port.ToString
        Else
            info.AppNewVersion = "最新版本"
            info.UpdateFileListUrl = faForm.UpdateServerUrl & "FileList.txt"
            info.UpdateFileBaseUrl = faForm.UpdateServerUrl
        End If
        ' GetTempFileName creates an empty file with a unique name, and WriteAllText then
        ' overwrites it with the XML.
        Dim infoFileName As String = Path.GetTempFileName()
        ' The bytes are written in the same Default encoding that ToXmlString names in the XML
        ' declaration, so the updater decodes what the declaration says.
        File.WriteAllText(infoFileName, ToXmlString(info), Text.Encoding.Default)
        ' The path is wrapped in quotes so a temp path that contains spaces reaches the updater as
        ' a single argument.
        Process.Start(UpdateExeFileName, """" & infoFileName & """")
    End Sub

    ''' <summary>
    ''' XML of obj in the system's default encoding, without a byte order mark
    ''' </summary>
    Public Shared Function ToXmlString(ByVal obj As Object) As String
        Dim ms As New MemoryStream
        ' The writer emits an XML declaration that names this encoding, and when the encoding has
        ' a preamble it writes one.
        Dim xw As New Xml.XmlTextWriter(ms, Text.Encoding.Default)
        Dim xs As New XmlSerializer(obj.GetType())
        xs.Serialize(xw, obj)
        ' The bytes are decoded with the same encoding. A UTF-8 preamble decodes to U+FEFF at the
        ' start of the string, and TrimStart removes it so the text begins at the declaration.
        Return Text.Encoding.Default.GetString(ms.ToArray()).TrimStart(ChrW(&HFEFF))
    End Function

    ''' <summary>
    ''' 升级文件列表: 主程序, 程序目录中的其他程序与库(覆盖), Sound 目录中的声音(没有时才写)
    ''' </summary>
    Public Shared Function ReadUpdateFileList() As List(Of FileSendUpdate.UpdateFileNode)
        ' The order of this list is also the order in which UpdateRemote sends files:
        ' program-folder exe and dll files, then Sound files, then the main exe last.
        Dim rtn As New List(Of FileSendUpdate.UpdateFileNode)
        Dim appFolder As New DirectoryInfo(Application.StartupPath)
        For Each fi As FileInfo In appFolder.GetFiles()
            ' The running executable is skipped here and added at the end as MainExe instead.
            If fi.FullName = Application.ExecutablePath Then Continue For
            ' Both sides are lower-cased, so ".EXE" and ".Dll" also count. GetFiles reads only the
            ' top level, so subfolders of the program folder are not listed.
            If fi.Extension.ToLower = ".exe" OrElse fi.Extension.ToLower = ".dll" Then
                rtn.Add(New FileSendUpdate.UpdateFileNode(fi, "", appFolder, FileSendUpdate.UpdateFileNode.FileTypeEnum.OverWrite))
            End If
        Next
        Dim soundFolder As New DirectoryInfo(Path.Combine(Application.StartupPath, "Sound"))
        If soundFolder.Exists Then
            For Each fi As FileInfo In soundFolder.GetFiles()
                ' These nodes get the program folder as their base, as the exe and dll nodes do,
                ' not soundFolder.
                rtn.Add(New FileSendUpdate.UpdateFileNode(fi, "", appFolder, FileSendUpdate.UpdateFileNode.FileTypeEnum.CheckWrite))
            Next
        End If
        Dim exeInfo As New FileInfo(Application.ExecutablePath)
        rtn.Add(New FileSendUpdate.UpdateFileNode(exeInfo, "", exeInfo.Directory, FileSendUpdate.UpdateFileNode.FileTypeEnum.MainExe))
        Return rtn
    End Function

    ''' <summary>
    ''' 为升级程序提供文件: 文件列表(升级程序的 FileNode 列表的 XML, StartPosition 为文件类型),
    ''' 然后覆盖和没有时才写的文件各等一个应答字节(1 为要), 主程序直接发送.
    ''' </summary>
    Private Sub UpdateRemote()
        Dim updateList As List(Of FileSendUpdate.UpdateFileNode) = ReadUpdateFileList()
        Dim sendList As New List(Of FileSendUpdate.FileNode)
        For Each ufn As FileSendUpdate.UpdateFileNode In updateList
            Dim fn As New FileSendUpdate.FileNode
            fn.FullName = ufn.FullName
            fn.Name = ufn.Name
            fn.DirectoryName = ufn.DirectoryName
            fn.Length = ufn.Length
            fn.RelativeName = ufn.RelativeName
            fn.RelativePath = ufn.RelativePath
            fn.Extension = ufn.Extension
            fn.Attributes = ufn.Attributes
            ' The updater's FileNode has no file-type field, so the type enum travels as the
            ' number in StartPosition.
            fn.StartPosition = ufn.FileType
            fn.MD5 = ufn.MD5
            sendList.Add(fn)
        Next
        ' The whole list goes out as one XML string before any file bytes.
        FileSysNode.FileSystem.TcpSendObject(ToXmlString(sendList), remoteNs)
        For Each ufn As FileSendUpdate.UpdateFileNode In updateList
            If ufn.FileType <> FileSendUpdate.UpdateFileNode.FileTypeEnum.MainExe Then
                ' Every non-main file waits for a single answer byte. Any value other than 1,
                ' including -1 when the peer closes the stream, skips the file.
                If remoteNs.ReadByte() <> 1 Then Continue For
            End If
            Using fs As New FileStream(ufn.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
                ' The bytes are copied raw with no length prefix, so the receiver must use Length
                ' from the list to know where each file ends.
                fs.CopyTo(remoteNs)
            End Using
            frmMain.PushDebugMessage("升级文件已发送:" & ufn.RelativeName)
        Next
    End Sub
End Class
End Namespace
