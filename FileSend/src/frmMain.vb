Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace FileSend
''' <summary>
''' 小驴快运主面板: the own user, the peers found by UDP broadcast (lvUsers, keyed by IP, SubItems(3)
''' the peer's TCP port, SubItems(4) its version), the TCP listener that takes the peers' messages,
''' files and commands, the settings (an ini file) and the debug log.
''' </summary>
Public Class frmMain

#Region "设置"
    ''' <summary>
    ''' Stored in the ini as an integer and cast from frmAsk.SelectIndex. The member order therefore
    ''' has to match the dialog's option order (0 最小化至托盘, 1 退出程序) and the numbers already saved.
    ''' </summary>
    Public Enum WhenClickClose
        Minimize
        Exit_
        Ask
    End Enum

    ''' <summary>
    ''' Chooses which coordinate FloatStep sets: 垂直方向 moves Top, any other value moves Left.
    ''' </summary>
    Public Enum FloatOutStyle
        水平方向
        垂直方向
    End Enum

    '最多同时下载的任务数(1-20), 磁盘缓存(MB, 2-16)
    Public Shared MaxTasksCount As Integer = 3
    Public Shared DiskCache As Integer = 2
    ''' <summary>
    ''' When True and UpdateServerUrl is not empty, Load starts CheckUpdateThread. It is Shared, so
    ''' other forms can read it without an instance.
    ''' </summary>
    Public Shared IsNoticeUpdate As Boolean = True
    ''' <summary>
    ''' Decides whether double-clicking a user in lvUsers opens the file send form (True) or the
    ''' chat form (False).
    ''' </summary>
    Public Shared IsDefaultOpenFileSendForm As Boolean = False
    ''' <summary>
    ''' With Ask, every user close shows frmAsk. Choosing the dialog's no-ask option overwrites this
    ''' value, and SaveSetting stores it as an integer.
    ''' </summary>
    Public Shared WhenClickCloseButton As WhenClickClose = WhenClickClose.Ask

    ''' <summary>
    ''' Read from the ini in ReadSetting; when the key is missing or empty it falls back to the
    ''' user's My Documents folder.
    ''' </summary>
    Public DefaultSavePath As String
    Public IsSerachOnlineUser As Boolean = False
    ''' <summary>
    ''' Holds exact IP address strings. UDP packets from a listed address are dropped before any
    ''' user is added, and TCP connections from it are closed without reading anything.
    ''' </summary>
    Public IPBlackList As New List(Of String)
    ''' <summary>
    ''' "Default" makes RegHotKeys use Ctrl+Alt+X and ignore ShowMainFormHotKey and
    ''' ShowMainFormHotKeyM. Any other text makes it register the stored key code with the stored
    ''' modifier.
    ''' </summary>
    Public ShowMainFormHotKeyStr As String = "Default"
    Public ShowMainFormHotKey As Integer
    Public ShowMainFormHotKeyM As Integer
    ''' <summary>
    ''' Same rule as the show-main-form hotkey: "Default" registers Ctrl+Alt+S as hotkey 1;
    ''' otherwise CutScreenHotKey and CutScreenHotKeyM are used.
    ''' </summary>
    Public CutScreenHotKeyStr As String = "Default"
    Public CutScreenHotKey As Integer
    Public CutScreenHotKeyM As Integer
    Public IsClickEnterSendMessage As Boolean = True
    ''' <summary>
    ''' Either "Default" or a file name under the Skin folder next to the executable. Load resets it
    ''' to "Default" when loading that file fails.
    ''' </summary>
    Public SkinFileName As String = "Default"
    ''' <summary>
    ''' Own avatar. SendIconThread sends it to peers and SaveSetting writes it to HeadIconFileName
    ''' as PNG.
    ''' </summary>
    Public UserHeadIconFile As Image
    ''' <summary>
    ''' Size of the fallback avatar that ReadSetting scales from the form icon when no saved PNG
    ''' exists.
    ''' </summary>
    Public UserHeadIconSize As New Size(48, 48)
    '升级服务器地址(其下有 Version.txt 与 FileList.txt), 空串表示没有官方服务器
    Public UpdateServerUrl As String = String.Empty

    '共享资源: SharedPathList 只记顶级共享的路径, 两个表以全路径为键
    Public SharedPathList As New List(Of String)
    ''' <summary>
    ''' Keyed by full path. IsShared checks these two tables, and SendSharedResource copies them
    ''' into Hashtables for a requesting peer.
    ''' </summary>
    Public SharedFileNodes As New Dictionary(Of String, FileSysNode.FileNode)
    Public SharedFolderNodes As New Dictionary(Of String, FileSysNode.FolderNode)

    ''' <summary>
    ''' Per-user roaming application data folder. SaveSetting creates it before writing, so the
    ''' first save also works.
    ''' </summary>
    Public Shared ReadOnly SettingFolderPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "FileSendVB")
    Public Shared ReadOnly SettingFileName As String = Path.Combine(SettingFolderPath, "Setting.ini")
    Public Shared ReadOnly HeadIconFileName As String = Path.Combine(SettingFolderPath, "HeadIcon.png")
#End Region

#Region "变量"
    ''' <summary>
    ''' Every instance binds this fixed port and broadcasts to it. A second instance on the same
    ''' machine therefore fails to bind and closes from Load.
    ''' </summary>
    Public Const UdpPort As Integer = 13144
    ''' <summary>
    ''' Set once the application is really exiting. FormClosing then skips the minimize/ask path,
    ''' and the listener loops stop on their next socket error instead of retrying.
    ''' </summary>
    Public IsForceClose As Boolean = False
    Public MyPublicIP As String = String.Empty
    ''' <summary>
    ''' Keyed by the peer's IP string, the same key lvUsers and ilUserIcons use. ShowChatForm adds
    ''' entries, so there is at most one chat form per peer.
    ''' </summary>
    Public OpenedChatForms As New Dictionary(Of String, frmChat)
    ''' <summary>
    ''' Keyed by peer IP like OpenedChatForms. ShowFileSendForm adds entries.
    ''' </summary>
    Public OpenedFileSendForms As New Dictionary(Of String, frmFileSR)
    '接收热键消息的窗口
    Public toRegObject As Form
    ''' <summary>
    ''' Bound to port 0, so the OS picks a free port on each launch. Peers learn that port only from
    ''' the TcpPort field of the UDP packets.
    ''' </summary>
    Private tcpListener As TcpListener
    ''' <summary>
    ''' Bound to UdpPort. It both receives peers' packets and sends this instance's broadcasts and
    ''' direct answers.
    ''' </summary>
    Private udpClient As UdpClient
    ''' <summary>
    ''' Set when the form instance is created; OnlineTimeSpan is measured from it.
    ''' </summary>
    Private StartTime As DateTime = Now
    ''' <summary>
    ''' Shared so the Shared PushDebugMessage can reach it from any thread.
    ''' </summary>
    Private Shared DebugForm As frmDebug
    Private ResourcesForm As frmResources
    ''' <summary>
    ''' btnUpdate_Click replaces it with a new form on every click.
    ''' </summary>
    Private SelectUpdateServerForm As frmSelectUpdateServer

    ''' <summary>
    ''' Time since the form was created; for example, created at 10:00 and read at 11:30 it gives
    ''' 1:30:00.
    ''' </summary>
    Public ReadOnly Property OnlineTimeSpan() As TimeSpan
        Get
            Return Now - StartTime
        End Get
    End Property
#End Region

    ''' <summary>
    ''' UDP上线、应答、下线消息(BinaryFormatter)
    ''' </summary>
    <Serializable()> _
    Public Class SelfInfoClass
        ''' <summary>
        ''' Online asks every listener to reply to the sender with Answer. Answer gets no reply,
        ''' which ends the exchange. Offline removes the sender from the list.
        ''' </summary>
        Public Enum UDPType
            Online
            Answer
            Offline
        End Enum
        Public Type As UDPType
        Public UserName As String
        Public PersonalNote As String
        ''' <summary>
        ''' Port of the sender's TCP listener. Together with the packet's source IP it forms the
        ''' endpoint for every later TCP connection to that peer.
        ''' </summary>
        Public TcpPort As Integer
        ''' <summary>
        ''' The sender's assembly version as text. ShowChatForm and SendResource parse it with New
        ''' Version, so it must be in a parsable form such as 1.2.3.4.
        ''' </summary>
        Public Version As String
    End Class

    ''' <summary>
    ''' The form runs as its default instance, which frmSetting reads as frmMain.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        ' Must run before any window is created so controls get visual styles.
        Application.EnableVisualStyles()
        ' Runs the message loop on the default instance. The loop ends when this form closes or
        ' when FormClosed calls Application.Exit.
        Application.Run(My.Forms.frmMain)
    End Sub

    ''' <summary>
    ''' Any platform other than Unix counts as Windows here; the result gates registering and
    ''' unregistering hotkeys on a window handle.
    ''' </summary>
    Public Shared Function IsRunOnWindows() As Boolean
        Return Environment.OSVersion.Platform <> PlatformID.Unix
    End Function

    ''' <summary>
    ''' 向调试窗口输出信息(窗口未打开时丢弃)
    ''' </summary>
    Public Shared Sub PushDebugMessage(ByVal msg As String)
        ' Copies the field to a local so a replacement of DebugForm between the check and the call
        ' cannot swap the target.
        Dim df As frmDebug = DebugForm
        If df IsNot Nothing AndAlso Not df.IsDisposed Then
            Try
                ' Errors from the debug window are swallowed, so logging never throws into the
                ' network threads that call it.
                df.PushMsg(FileSysNode.FileSystem.getNowTime() & " " & msg)
            Catch ex As Exception
            End Try
        End If
    End Sub

#Region "启动与退出"
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Turns off the WinForms cross-thread check, so controls touched from the worker threads
        ' started here do not throw. Calls that must run on the UI thread still go through Invoke.
        Control.CheckForIllegalCrossThreadCalls = False
        ' args(0) is the executable path, so "-DEL <path>" makes Length 3.
        Dim args() As String = Environment.GetCommandLineArgs()
        '升级程序结束后带 -DEL 升级程序路径 启动本程序
        If args.Length > 2 AndAlso args(1).ToUpper = "-DEL" Then
            Try
                ' Waits briefly so the exited updater has released its file; a failed delete is
                ' ignored.
                Thread.Sleep(500)
                File.Delete(args(2))
            Catch ex As Exception
            End Try
        End If
        ' Runs before skin, hotkeys and sockets, because all three use values read here
        ' (SkinFileName, hotkey fields, IPBlackList).
        ReadSetting()
        ' OrElse skips LoadSkinFromFile for "Default". A failed load resets the name, so the next
        ' save stores "Default" rather than the broken file name.
        If SkinFileName = "Default" OrElse Not MyForm.LoadSkinFromFile(Application.StartupPath & "\Skin\" & SkinFileName) Then
            SkinFileName = "Default"
            MyForm.LoadDefaultSkin()
        End If
        Me.NotifyIcon.Icon = Me.Icon
        ' The form whose handle receives the WM_HOTKEY messages; RegHotKeys and FormClosed both
        ' use this handle.
        Me.toRegObject = Me
        If IsRunOnWindows() Then
            initHotKey(toRegObject.Handle)
            RegHotKeys()
        End If
        Try
            ' Port 0 means a new OS-chosen port on each run; getTcpListenerPort reads the real
            ' port after Start.
            tcpListener = New TcpListener(IPAddress.Any, 0)
            tcpListener.Start()
            udpClient = New UdpClient(UdpPort)
            udpClient.EnableBroadcast = True
        Catch ex As SocketException
            ' Reached when either socket fails. If the UDP bind fails, udpClient stays Nothing, so
            ' FormClosed skips both the offline broadcast and SaveSetting.
            MessageBox.Show(String.Format("网络端口被占用,程序无法启动。({0})", ex.Message), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            IsForceClose = True
            ' IsForceClose makes FormClosing skip the ask dialog, and Exit Sub keeps the listener
            ' threads from starting on half-made sockets.
            Me.Close()
            Exit Sub
        End Try
        ' Both listener threads start before the Online broadcast, so Answers arriving right after
        ' it, and the avatars peers then send, are received.
        StartThread(AddressOf ListenTcpThread, Nothing)
        StartThread(AddressOf ListenUdpThread, Nothing)
        ' Peers reply with Answer, and AddUser fills lvUsers from those replies.
        BroadcastSelf(SelfInfoClass.UDPType.Online, getTcpListenerPort)
        '后台检查共享资源是否还在
        Dim fmr As New frmMyResource(Me, True)
        ' The update check runs only when notices are enabled and an update server is configured.
        If IsNoticeUpdate AndAlso UpdateServerUrl <> String.Empty Then
            StartThread(AddressOf CheckUpdateThread, Nothing)
        End If
        PushDebugMessage("TCP监听端口:" & getTcpListenerPort())
    End Sub

    ''' <summary>
    ''' Background threads do not keep the process alive once the message loop ends. arg is handed
    ''' to the thread through Start.
    ''' </summary>
    Private Shared Sub StartThread(ByVal start As ParameterizedThreadStart, ByVal arg As Object)
        Dim t As New Thread(start)
        t.IsBackground = True
        t.Start(arg)
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close (X button, Alt+F4) while not forced goes through the choice. Windows
        ' shutdown, the tray exit item and a Load failure go straight to exiting.
        If Not IsForceClose AndAlso e.CloseReason = CloseReason.UserClosing Then
            Dim closeType As WhenClickClose = WhenClickCloseButton
            If closeType = WhenClickClose.Ask Then
                ' The option order matches the enum: index 0 is Minimize, index 1 is Exit_.
                Dim fa As New frmAsk("关闭主面板", "您点击了关闭按钮,您想:", New String() {"最小化至托盘", "退出程序"}, Me)
                ' Anything but OK, such as closing the dialog, keeps the main form open.
                If fa.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                    e.Cancel = True
                    Exit Sub
                End If
                ' For example, SelectIndex 1 becomes Exit_ and falls through to the exit path
                ' below.
                closeType = CType(fa.SelectIndex, WhenClickClose)
                ' Remembering the choice changes the shared field, which SaveSetting writes at
                ' FormClosed.
                If fa.IsNoAsk Then WhenClickCloseButton = closeType
            End If
            ' Minimize hides the form to the tray rather than minimizing it. The tray double-click
            ' or hotkey 0 brings it back through ShowMainForm.
            If closeType = WhenClickClose.Minimize Then
                e.Cancel = True
                Me.Hide()
                Exit Sub
            End If
        End If
        IsForceClose = True
        ' Values are copied into a list first, so a child form that removes its own entry while
        ' closing does not break the enumeration.
        For Each f As Form In New List(Of Form)(OpenedChatForms.Values)
            f.Close()
        Next
        For Each f As Form In New List(Of Form)(OpenedFileSendForms.Values)
            f.Close()
        Next
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Hides the tray icon so it does not linger after the process ends.
        NotifyIcon.Visible = False
        ' udpClient is Nothing only when Load failed; then there is no socket to broadcast on and
        ' settings are not written over.
        If udpClient IsNot Nothing Then
            ' The Offline packet makes peers run RemoveUser for this address.
            BroadcastSelf(SelfInfoClass.UDPType.Offline, getTcpListenerPort)
            SaveSetting()
        End If
        If IsRunOnWindows() Then
            ' Unregisters ids 0 and 1, the two ids RegHotKeys registered.
            DelHotKey(toRegObject.Handle, 0)
            DelHotKey(toRegObject.Handle, 1)
        End If
        ' Ends the message loop for all forms, including those opened from this one.
        Application.Exit()
    End Sub

    Private Sub 退出ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 退出ToolStripMenuItem.Click
        ' Sets IsForceClose before closing, so the tray Exit item bypasses the ask/minimize
        ' choice.
        IsForceClose = True
        Me.Close()
    End Sub

    Private Sub 打开主面板ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 打开主面板ToolStripMenuItem.Click, NotifyIcon.MouseDoubleClick
        ShowMainForm()
    End Sub

    Private Sub ShowMainForm()
        Me.Show()
        ' Show alone does not restore a minimized window, so the state is reset to Normal first.
        If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
        Me.WhenMouseEnter()
        Me.Activate()
    End Sub
#End Region

#Region "ini 设置"
    ''' <summary>
    ''' An empty result, from a missing file, a missing key or a stored empty string, returns the
    ''' default. For example, a DefaultSavePath saved as empty reads back as My Documents.
    ''' </summary>
    Private Function ReadSettingValue(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim s As String = ReadIni(section, key, SettingFileName)
        If s = String.Empty Then Return defaultValue
        Return s
    End Function

    ''' <summary>
    ''' A list is stored as Count plus Item0..Item(Count-1). Blank items are skipped, so Count=3
    ''' with an empty Item1 returns two entries. A non-numeric Count throws from CInt and is caught
    ''' in ReadSetting.
    ''' </summary>
    Private Function ReadSettingList(ByVal section As String) As List(Of String)
        Dim rtn As New List(Of String)
        Dim count As Integer = CInt(ReadSettingValue(section, "Count", "0"))
        For i As Integer = 0 To count - 1
            Dim s As String = ReadIni(section, "Item" & i, SettingFileName)
            If s <> String.Empty Then rtn.Add(s)
        Next
        Return rtn
    End Function

    ''' <summary>
    ''' Only Count and the current items are written. When the list shrinks, old higher ItemN keys
    ''' stay in the file, but ReadSettingList never reads past Count.
    ''' </summary>
    Private Sub WriteSettingList(ByVal section As String, ByVal list As List(Of String))
        WriteIni(section, "Count", list.Count.ToString, SettingFileName)
        For i As Integer = 0 To list.Count - 1
            WriteIni(section, "Item" & i, list(i), SettingFileName)
        Next
    End Sub

    ''' <summary>
    ''' One Try covers all reads. A failed conversion, such as a non-numeric MaxTasksCount, stops at
    ''' that key, leaves every later setting at its field default, and is only logged.
    ''' </summary>
    Public Sub ReadSetting()
        Try
            ' With no saved name, the Windows login name is used.
            lblUserName.Text = ReadSettingValue("User", "Name", Environment.UserName)
            lblPersonalNote.Text = ReadSettingValue("User", "PersonalNote", String.Empty)
            DefaultSavePath = ReadSettingValue("FileSend", "DefaultSavePath", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
            MaxTasksCount = CInt(ReadSettingValue("FileSend", "MaxTasksCount", "3"))
            DiskCache = CInt(ReadSettingValue("FileSend", "DiskCache", "2"))
            IsNoticeUpdate = CBool(ReadSettingValue("Common", "IsNoticeUpdate", "True"))
            IsDefaultOpenFileSendForm = CBool(ReadSettingValue("Common", "IsDefaultOpenFileSendForm", "False"))
            IsSerachOnlineUser = CBool(ReadSettingValue("Common", "IsSerachOnlineUser", "False"))
            ' Stored as an integer, so "1" gives Exit_. CType does not check the range, and any
            ' other number acts like Exit_ in FormClosing because it is neither Ask nor Minimize.
            WhenClickCloseButton = CType(CInt(ReadSettingValue("Common", "WhenClickCloseButton", CInt(WhenClickClose.Ask).ToString)), WhenClickClose)
            Me.TopMost = CBool(ReadSettingValue("Common", "TopMost", "False"))
            ' The file names are appended directly to this value (UpdateServerUrl &
            ' "Version.txt"), so it must end with the path separator.
            UpdateServerUrl = ReadSettingValue("Common", "UpdateServerUrl", String.Empty)
            ShowMainFormHotKeyStr = ReadSettingValue("HotKey", "ShowMainFormHotKeyStr", "Default")
            ShowMainFormHotKey = CInt(ReadSettingValue("HotKey", "ShowMainFormHotKey", "0"))
            ShowMainFormHotKeyM = CInt(ReadSettingValue("HotKey", "ShowMainFormHotKeyM", "0"))
            CutScreenHotKeyStr = ReadSettingValue("HotKey", "CutScreenHotKeyStr", "Default")
            CutScreenHotKey = CInt(ReadSettingValue("HotKey", "CutScreenHotKey", "0"))
            CutScreenHotKeyM = CInt(ReadSettingValue("HotKey", "CutScreenHotKeyM", "0"))
            IsClickEnterSendMessage = CBool(ReadSettingValue("HotKey", "IsClickEnterSendMessage", "True"))
            SkinFileName = ReadSettingValue("Skin", "SkinFileName", "Default")
            IPBlackList = ReadSettingList("BlackList")
            SharedPathList = ReadSettingList("SharedPath")
        Catch ex As Exception
            PushDebugMessage("Error From frmMain.ReadSetting." & ex.Message)
        End Try
        ' This part is outside the Try, so an unreadable PNG throws out of ReadSetting to Load.
        If File.Exists(HeadIconFileName) Then
            Using fs As New FileStream(HeadIconFileName, FileMode.Open, FileAccess.Read)
                ' Image.FromStream needs its stream for the image's lifetime; copying into a new
                ' Bitmap lets the Using block close the file.
                UserHeadIconFile = New Bitmap(Image.FromStream(fs))
            End Using
        Else
            ' With no saved avatar, the form icon is scaled to UserHeadIconSize (48x48).
            UserHeadIconFile = New Bitmap(Me.Icon.ToBitmap, UserHeadIconSize)
        End If
        pbUser.Image = UserHeadIconFile
    End Sub

    ''' <summary>
    ''' One Try covers everything: a failure at one key skips all later keys and the avatar, and is
    ''' only logged.
    ''' </summary>
    Public Sub SaveSetting()
        Try
            ' Creates the settings folder first, so the ini and PNG can be written on the first
            ' run.
            FileSysNode.FileSystem.CreateMultiFolder(SettingFolderPath)
            WriteIni("User", "Name", lblUserName.Text, SettingFileName)
            WriteIni("User", "PersonalNote", lblPersonalNote.Text, SettingFileName)
            WriteIni("FileSend", "DefaultSavePath", DefaultSavePath, SettingFileName)
            WriteIni("FileSend", "MaxTasksCount", MaxTasksCount.ToString, SettingFileName)
            WriteIni("FileSend", "DiskCache", DiskCache.ToString, SettingFileName)
            WriteIni("Common", "IsNoticeUpdate", IsNoticeUpdate.ToString, SettingFileName)
            WriteIni("Common", "IsDefaultOpenFileSendForm", IsDefaultOpenFileSendForm.ToString, SettingFileName)
            WriteIni("Common", "IsSerachOnlineUser", IsSerachOnlineUser.ToString, SettingFileName)
            ' Written as an integer to match the CInt in ReadSetting.
            WriteIni("Common", "WhenClickCloseButton", CInt(WhenClickCloseButton).ToString, SettingFileName)
            WriteIni("Common", "TopMost", Me.TopMost.ToString, SettingFileName)
            WriteIni("Common", "UpdateServerUrl", UpdateServerUrl, SettingFileName)
            WriteIni("HotKey", "ShowMainFormHotKeyStr", ShowMainFormHotKeyStr, SettingFileName)
            WriteIni("HotKey", "ShowMainFormHotKey", ShowMainFormHotKey.ToString, SettingFileName)
            WriteIni("HotKey", "ShowMainFormHotKeyM", ShowMainFormHotKeyM.ToString, SettingFileName)
            WriteIni("HotKey", "CutScreenHotKeyStr", CutScreenHotKeyStr, SettingFileName)
            WriteIni("HotKey", "CutScreenHotKey", CutScreenHotKey.ToString, SettingFileName)
            WriteIni("HotKey", "CutScreenHotKeyM", CutScreenHotKeyM.ToString, SettingFileName)
            WriteIni("HotKey", "IsClickEnterSendMessage", IsClickEnterSendMessage.ToString, SettingFileName)
            WriteIni("Skin", "SkinFileName", SkinFileName, SettingFileName)
            WriteSettingList("BlackList", IPBlackList)
            WriteSettingList("SharedPath", SharedPathList)
            If UserHeadIconFile IsNot Nothing Then
                ' Saved next to the ini, where ReadSetting looks for it on the next start.
                UserHeadIconFile.Save(HeadIconFileName, Imaging.ImageFormat.Png)
            End If
        Catch ex As Exception
            PushDebugMessage("Error From frmMain.SaveSetting." & ex.Message)
        End Try
    End Sub
#End Region

#Region "热键"
    ''' <summary>
    ''' Ids 0 and 1 are the keyIDs that WhenHotKeyPressDown dispatches on and that FormClosed
    ''' unregisters.
    ''' </summary>
    Private Sub RegHotKeys()
        If ShowMainFormHotKeyStr = "Default" Then
            AddHotKey(toRegObject.Handle, 0, fskeyMod.MOD_ALT + fskeyMod.MOD_CONTROL, Keys.X)
        Else
            AddHotKey(toRegObject.Handle, 0, ShowMainFormHotKeyM, ShowMainFormHotKey)
        End If
        If CutScreenHotKeyStr = "Default" Then
            AddHotKey(toRegObject.Handle, 1, fskeyMod.MOD_ALT + fskeyMod.MOD_CONTROL, Keys.S)
        Else
            AddHotKey(toRegObject.Handle, 1, CutScreenHotKeyM, CutScreenHotKey)
        End If
    End Sub

    ''' <summary>
    ''' 0: 显示主面板; 1: 捕捉屏幕到剪贴板
    ''' </summary>
    Public Sub WhenHotKeyPressDown(ByVal keyID As Integer)
        ' Only ids 0 and 1 do anything; other ids are ignored.
        Select Case keyID
            Case 0
                ShowMainForm()
            Case 1
                ' The screen image goes onto the clipboard, and a one-second tray balloon confirms
                ' it.
                Clipboard.SetImage(frmChat.CaptureScreen())
                NotifyIcon.ShowBalloonTip(1000, "捕捉屏幕", "屏幕图像已复制到剪贴板。", ToolTipIcon.Info)
        End Select
    End Sub
#End Region

#Region "UDP 上线/下线"
    ''' <summary>
    ''' After Start this is the real bound port. For example, if the OS assigned 52011, that number
    ''' goes into every SelfInfoClass sent.
    ''' </summary>
    Public Function getTcpListenerPort() As Integer
        Return CType(tcpListener.LocalEndpoint, IPEndPoint).Port
    End Function

    ''' <summary>
    ''' Sends to the limited broadcast address on UdpPort, which reaches instances on the local
    ''' subnet.
    ''' </summary>
    Public Sub BroadcastSelf(ByVal type As SelfInfoClass.UDPType, ByVal tcpPort As Integer)
        SendSelfInfo(type, tcpPort, New IPEndPoint(IPAddress.Broadcast, UdpPort))
    End Sub

    ''' <summary>
    ''' The packet is built from the current labels on every call, so a changed name or note reaches
    ''' peers with the next broadcast or answer. A send failure is only logged.
    ''' </summary>
    Private Sub SendSelfInfo(ByVal type As SelfInfoClass.UDPType, ByVal tcpPort As Integer, ByVal toEP As IPEndPoint)
        Dim info As New SelfInfoClass
        info.Type = type
        info.UserName = lblUserName.Text
        info.PersonalNote = lblPersonalNote.Text
        info.TcpPort = tcpPort
        info.Version = My.Application.Info.Version.ToString
        Dim bytes() As Byte = FileSysNode.FileSystem.ToStream(info).ToArray()
        Try
            udpClient.Send(bytes, bytes.Length, toEP)
        Catch ex As Exception
            PushDebugMessage("Error From frmMain.SendSelfInfo." & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Counts loopback, Any and every DNS address of this host as self. If the DNS lookup fails,
    ''' only loopback and Any match.
    ''' </summary>
    Private Function IsSelfIP(ByVal ip As IPAddress) As Boolean
        If IPAddress.IsLoopback(ip) OrElse ip.Equals(IPAddress.Any) Then Return True
        Try
            For Each a As IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
                If a.Equals(ip) Then Return True
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    Private Sub ListenUdpThread(ByVal obj As Object)
        Do
            ' A fresh endpoint for each packet; Receive fills in the sender's address and port.
            Dim remoteEP As New IPEndPoint(IPAddress.Any, 0)
            Dim bytes() As Byte
            Try
                bytes = udpClient.Receive(remoteEP)
            Catch ex As Exception
                ' A failed receive is retried unless the application is exiting.
                If IsForceClose Then Exit Do
                Continue Do
            End Try
            ' Payloads that do not deserialize to SelfInfoClass become Nothing and are dropped
            ' together with blacklisted senders.
            Dim info As SelfInfoClass = TryCast(FileSysNode.FileSystem.ToObject(New MemoryStream(bytes)), SelfInfoClass)
            If info Is Nothing OrElse IPBlackList.Contains(remoteEP.Address.ToString) Then Continue Do
            ' Drops the echo of this instance's own broadcast. Both the address and the listener
            ' port must match before a packet counts as its own.
            If IsSelfIP(remoteEP.Address) AndAlso info.TcpPort = getTcpListenerPort() Then Continue Do
            PushDebugMessage(String.Format("UDP:{0} {1} {2}", remoteEP.Address, info.Type, info.UserName))
            Select Case info.Type
                Case SelfInfoClass.UDPType.Online
                    ' The reply goes only to the newcomer's endpoint, not to broadcast. Answer
                    ' packets get no reply, so the exchange stops here.
                    SendSelfInfo(SelfInfoClass.UDPType.Answer, getTcpListenerPort, remoteEP)
                    ' Invoke runs AddUser on the UI thread and blocks this thread until it
                    ' returns, so packets are applied in the order they arrive.
                    Me.Invoke(New UserInfoDelegate(AddressOf AddUser), remoteEP.Address.ToString, info)
                Case SelfInfoClass.UDPType.Answer
                    Me.Invoke(New UserInfoDelegate(AddressOf AddUser), remoteEP.Address.ToString, info)
                Case SelfInfoClass.UDPType.Offline
                    Me.Invoke(New UserInfoDelegate(AddressOf RemoveUser), remoteEP.Address.ToString, info)
            End Select
        Loop
    End Sub

    Private Delegate Sub UserInfoDelegate(ByVal ip As String, ByVal info As SelfInfoClass)

    ''' <summary>
    ''' lvUsers items are keyed by IP and use the IP as ImageKey. Their columns are: Text name,
    ''' SubItems(1) note, (2) IP, (3) TCP port, (4) version. A repeated packet updates the existing
    ''' item in place.
    ''' </summary>
    Private Sub AddUser(ByVal ip As String, ByVal info As SelfInfoClass)
        Dim lvi As ListViewItem = lvUsers.Items(ip)
        Dim IsNew As Boolean = lvi Is Nothing
        If IsNew Then
            ' Add(key, text, imageKey) uses the IP as key and image key, so the peer's avatar
            ' shows once SetUserIcon stores it under that key.
            lvi = lvUsers.Items.Add(ip, info.UserName, ip)
            ' Adds four sub-items after the main one, which creates indices 1 to 4 used below.
            lvi.SubItems.AddRange(New String() {"", ip, "", ""})
        End If
        lvi.Text = info.UserName
        lvi.SubItems(1).Text = info.PersonalNote
        ' Port and version are rewritten on every packet, because a restarted peer comes back on a
        ' new OS-chosen port.
        lvi.SubItems(3).Text = info.TcpPort.ToString
        lvi.SubItems(4).Text = info.Version
        If OpenedChatForms.ContainsKey(ip) Then
            ' Open forms get the new details, so they connect to the peer's current port.
            OpenedChatForms(ip).UpdateRemoteInfo(info.UserName, info.PersonalNote, info.TcpPort)
        End If
        If OpenedFileSendForms.ContainsKey(ip) Then
            OpenedFileSendForms(ip).UpdateServePort(info.TcpPort.ToString)
        End If
        If IsNew Then
            ' Only a newly listed peer gets this instance's avatar. Because both sides list each
            ' other as new after an Online/Answer exchange, both avatars are swapped once.
            StartThread(AddressOf SendIconThread, New IPEndPoint(IPAddress.Parse(ip), info.TcpPort))
        End If
    End Sub

    Private Sub RemoveUser(ByVal ip As String, ByVal info As SelfInfoClass)
        ' Only removes the list item. Open forms and the avatar in ilUserIcons are kept, so the
        ' icon shows again if the peer returns.
        If lvUsers.Items.ContainsKey(ip) Then lvUsers.Items.RemoveByKey(ip)
    End Sub

    Private Sub 刷新列表ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 刷新列表ToolStripMenuItem.Click
        ' The list refills from the Answers to this broadcast. Re-added peers count as new and get
        ' this instance's avatar again.
        lvUsers.Items.Clear()
        BroadcastSelf(SelfInfoClass.UDPType.Online, getTcpListenerPort)
    End Sub
#End Region

#Region "头像"
    Public Sub SendIconToAll()
        For Each lvi As ListViewItem In lvUsers.Items
            ' Starts one thread per listed peer, using the item's Name (IP) and the port in
            ' SubItems(3).
            StartThread(AddressOf SendIconThread, New IPEndPoint(IPAddress.Parse(lvi.Name), CInt(lvi.SubItems(3).Text)))
        Next
    End Sub

    ''' <summary>
    ''' Opens a new connection and sends the command string "HeadIcon" and then the image, the order
    ''' the "HeadIcon" branch of HandleTcpClient reads. Errors are only logged.
    ''' </summary>
    Private Sub SendIconThread(ByVal obj As Object)
        Try
            Dim tc As New TcpClient
            tc.Connect(CType(obj, IPEndPoint))
            FileSysNode.FileSystem.TcpSendObject("HeadIcon", tc.GetStream())
            FileSysNode.FileSystem.TcpSendObject(UserHeadIconFile, tc.GetStream())
            tc.Close()
        Catch ex As Exception
            PushDebugMessage("Error From frmMain.SendIconThread." & ex.Message)
        End Try
    End Sub

    Public Sub RefreshSelfIcon()
        For Each cf As frmChat In OpenedChatForms.Values
            ' Copies the current avatar to the own-user picture of each open chat form.
            cf.pbSelfUser.Image = pbUser.Image
        Next
    End Sub

    Private Delegate Sub SetUserIconDelegate(ByVal ip As String, ByVal icon As Image)
    ''' <summary>
    ''' Replaces any stored image under this IP. Setting ImageKey again makes the list item show the
    ''' new image, and an open chat form gets it as well.
    ''' </summary>
    Private Sub SetUserIcon(ByVal ip As String, ByVal icon As Image)
        If ilUserIcons.Images.ContainsKey(ip) Then ilUserIcons.Images.RemoveByKey(ip)
        ilUserIcons.Images.Add(ip, icon)
        If lvUsers.Items.ContainsKey(ip) Then lvUsers.Items(ip).ImageKey = ip
        If OpenedChatForms.ContainsKey(ip) Then OpenedChatForms(ip).pbOpUser.Image = icon
    End Sub
#End Region

#Region "TCP 监听"
    Private Sub ListenTcpThread(ByVal obj As Object)
        Do
            Try
                Dim client As TcpClient = tcpListener.AcceptTcpClient()
                ' Each connection gets its own background thread, so a slow transfer does not
                ' block accepting new ones.
                StartThread(AddressOf HandleTcpClient, client)
            Catch ex As Exception
                ' Accept errors end the loop only while exiting; otherwise they are logged and
                ' accepting continues.
                If IsForceClose Then Exit Do
                PushDebugMessage("Error From frmMain.ListenTcpThread." & ex.Message)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' 每个连接先发一个对象: NormalMsg/SystemMsg 消息, FileNode/FolderNode 文件(连接留给接收线程),
    ''' 或者一个命令字符串(其后可能还有对象).
    ''' </summary>
    Private Sub HandleTcpClient(ByVal obj As Object)
        Dim client As TcpClient = CType(obj, TcpClient)
        ' Set True only for file or folder offers, whose TcpClient is handed to PushFile. In every
        ' other case Finally closes the connection.
        Dim IsKeepConnect As Boolean = False
        Dim remoteIP As String = CType(client.Client.RemoteEndPoint, IPEndPoint).Address.ToString
        Try
            ' Exit Sub inside Try still runs Finally, so a blacklisted connection is closed
            ' without reading.
            If IPBlackList.Contains(remoteIP) Then Exit Sub
            Dim stream As NetworkStream = client.GetStream()
            ' The first object on the connection decides how the rest is handled.
            Dim revObj As Object = FileSysNode.FileSystem.TcpRevObject(stream)
            If TypeOf revObj Is NormalMsg OrElse TypeOf revObj Is SystemMsg Then
                Me.Invoke(New PushObjectDelegate(AddressOf PushMessage), remoteIP, revObj, Nothing)
            ElseIf TypeOf revObj Is FileSysNode.FileNode OrElse TypeOf revObj Is FileSysNode.FolderNode Then
                IsKeepConnect = True
                ' Ownership of client passes to PushFile, which gives it to a form or closes it.
                Me.Invoke(New PushObjectDelegate(AddressOf PushFile), remoteIP, revObj, client)
            ElseIf TypeOf revObj Is String Then
                Select Case CStr(revObj)
                    Case "Shake", "Writing"
                        Me.Invoke(New PushObjectDelegate(AddressOf PushMessage), remoteIP, revObj, Nothing)
                    Case "HeadIcon"
                        ' The second object must be an Image; anything else is ignored.
                        Dim icon As Image = TryCast(FileSysNode.FileSystem.TcpRevObject(stream), Image)
                        If icon IsNot Nothing Then Me.Invoke(New SetUserIconDelegate(AddressOf SetUserIcon), remoteIP, icon)
                    Case "GetSharedResource"
                        ' The reply goes over a new connection to the requester's advertised port;
                        ' this incoming one is closed in Finally.
                        SendSharedResource(remoteIP)
                    Case "SharedResource"
                        ' The two tables are read in the order SendSharedResource writes them:
                        ' files first, then folders. They are shown only while the resources form
                        ' is open.
                        Dim htFiles As Hashtable = TryCast(FileSysNode.FileSystem.TcpRevObject(stream), Hashtable)
                        Dim htFolders As Hashtable = TryCast(FileSysNode.FileSystem.TcpRevObject(stream), Hashtable)
                        Dim rf As frmResources = ResourcesForm
                        If rf IsNot Nothing AndAlso Not rf.IsDisposed AndAlso htFiles IsNot Nothing AndAlso htFolders IsNot Nothing Then
                            rf.Invoke(New PushNodeDelegate(AddressOf rf.PushNode), htFiles, remoteIP, "文件")
                            rf.Invoke(New PushNodeDelegate(AddressOf rf.PushNode), htFolders, remoteIP, "目录")
                        End If
                    Case "GetFile", "GetFolder"
                        ' The second object is the requested path. A non-string becomes Nothing,
                        ' which SendResource rejects.
                        Dim fileName As String = TryCast(FileSysNode.FileSystem.TcpRevObject(stream), String)
                        SendResource(remoteIP, CStr(revObj), fileName)
                    Case "Update"
                        ' Run uses this connection's stream synchronously, so it finishes before
                        ' Finally closes the client.
                        Dim sut As New SelfUpdateThread(stream)
                        sut.Run()
                End Select
            End If
        Catch ex As Exception
            PushDebugMessage("Error From frmMain.HandleTcpClient." & ex.Message)
        Finally
            If Not IsKeepConnect Then client.Close()
        End Try
    End Sub

    Private Delegate Sub PushObjectDelegate(ByVal ip As String, ByVal revObj As Object, ByVal client As TcpClient)
    Private Delegate Sub PushNodeDelegate(ByVal htNode As Hashtable, ByVal ipAddress As String, ByVal type As String)

    ''' <summary>
    ''' Shake and Writing strings go only to an already open chat form. Real messages open a chat
    ''' form when the sender is listed.
    ''' </summary>
    Private Sub PushMessage(ByVal ip As String, ByVal revObj As Object, ByVal client As TcpClient)
        If TypeOf revObj Is String Then
            '窗口振动与正在输入只发给已打开的聊天窗口
            If Not OpenedChatForms.ContainsKey(ip) Then Exit Sub
            If CStr(revObj) = "Shake" Then
                OpenedChatForms(ip).ShakeSelf()
            Else
                ' Stores when the latest typing notice arrived on the chat form.
                OpenedChatForms(ip).LastRevWriteStatusTime = Now
            End If
            Exit Sub
        End If
        ' With IsActivate False a new form is shown without taking focus. An unlisted sender gives
        ' Nothing, and the message is dropped.
        Dim cf As frmChat = ShowChatForm(ip, False)
        If cf Is Nothing Then Exit Sub
        If TypeOf revObj Is NormalMsg Then
            cf.PushMessage(CType(revObj, NormalMsg))
        Else
            cf.PushSystemMessage(CType(revObj, SystemMsg))
        End If
    End Sub

    Private Sub PushFile(ByVal ip As String, ByVal revObj As Object, ByVal client As TcpClient)
        ' An open file send form takes precedence over the chat form for incoming files.
        If OpenedFileSendForms.ContainsKey(ip) Then
            OpenedFileSendForms(ip).PushNewFile(revObj, client)
            Exit Sub
        End If
        Dim cf As frmChat = ShowChatForm(ip, False)
        If cf Is Nothing Then
            ' No form can take the transfer for an unlisted peer, so the connection is closed here
            ' rather than left open.
            client.Close()
        Else
            cf.PushNewFile(revObj, client)
        End If
    End Sub

    ''' <summary>
    ''' 打开(或取得已打开的)与某在线用户的聊天窗口, 用户不在列表中时返回 Nothing
    ''' </summary>
    Public Function ShowChatForm(ByVal ip As String, ByVal IsActivate As Boolean) As frmChat
        Dim cf As frmChat = Nothing
        If OpenedChatForms.ContainsKey(ip) Then
            cf = OpenedChatForms(ip)
        Else
            Dim lvi As ListViewItem = lvUsers.Items(ip)
            If lvi Is Nothing Then Return Nothing
            cf = New frmChat(Me, New IPEndPoint(IPAddress.Parse(ip), CInt(lvi.SubItems(3).Text)), lvi.Text, New Version(lvi.SubItems(4).Text), lvi.SubItems(1).Text)
            ' Copies the peer's avatar if one has already arrived.
            If ilUserIcons.Images.ContainsKey(ip) Then cf.pbOpUser.Image = ilUserIcons.Images(ip)
            OpenedChatForms.Add(ip, cf)
            cf.Show()
        End If
        If IsActivate Then
            cf.Show()
            cf.Activate()
        End If
        Return cf
    End Function

    ''' <summary>
    ''' Unlike ShowChatForm, this always shows and activates the form, new or existing. It returns
    ''' Nothing for an unlisted IP.
    ''' </summary>
    Public Function ShowFileSendForm(ByVal ip As String) As frmFileSR
        Dim fsr As frmFileSR = Nothing
        If OpenedFileSendForms.ContainsKey(ip) Then
            fsr = OpenedFileSendForms(ip)
        Else
            Dim lvi As ListViewItem = lvUsers.Items(ip)
            If lvi Is Nothing Then Return Nothing
            fsr = New frmFileSR(Me, New IPEndPoint(IPAddress.Parse(ip), CInt(lvi.SubItems(3).Text)), lvi.Text)
            OpenedFileSendForms.Add(ip, fsr)
        End If
        fsr.Show()
        fsr.Activate()
        Return fsr
    End Function

    ''' <summary>
    ''' The selected item's Name is the peer's IP key. IsDefaultOpenFileSendForm picks which form
    ''' opens.
    ''' </summary>
    Private Sub lvUsers_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvUsers.MouseDoubleClick
        If lvUsers.SelectedItems.Count = 0 Then Exit Sub
        If IsDefaultOpenFileSendForm Then
            ShowFileSendForm(lvUsers.SelectedItems(0).Name)
        Else
            ShowChatForm(lvUsers.SelectedItems(0).Name, True)
        End If
    End Sub

    Private Sub 发送消息ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 发送消息ToolStripMenuItem.Click
        If lvUsers.SelectedItems.Count = 0 Then Exit Sub
        ShowChatForm(lvUsers.SelectedItems(0).Name, True)
    End Sub

    Private Sub 发送文件ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 发送文件ToolStripMenuItem.Click
        If lvUsers.SelectedItems.Count = 0 Then Exit Sub
        ShowFileSendForm(lvUsers.SelectedItems(0).Name)
    End Sub
#End Region

#Region "共享资源"
    ''' <summary>
    ''' 把自己的共享资源(两个 Hashtable: 文件, 目录)发给请求的用户
    ''' </summary>
    Private Sub SendSharedResource(ByVal ip As String)
        ' Only listed peers get an answer, because their port comes from SubItems(3).
        Dim lvi As ListViewItem = lvUsers.Items(ip)
        If lvi Is Nothing Then Exit Sub
        Dim htFiles As New Hashtable
        Dim htFolders As New Hashtable
        ' Keys are copied into a list first, and each value is read by key into the Hashtables
        ' that are sent.
        For Each key As String In New List(Of String)(SharedFileNodes.Keys)
            htFiles(key) = SharedFileNodes(key)
        Next
        For Each key As String In New List(Of String)(SharedFolderNodes.Keys)
            htFolders(key) = SharedFolderNodes(key)
        Next
        Dim tc As New TcpClient
        tc.Connect(IPAddress.Parse(ip), CInt(lvi.SubItems(3).Text))
        ' The command string, the file table and then the folder table, the order the
        ' "SharedResource" branch reads them. Connect or send errors reach HandleTcpClient's catch
        ' and are logged.
        FileSysNode.FileSystem.TcpSendObject("SharedResource", tc.GetStream())
        FileSysNode.FileSystem.TcpSendObject(htFiles, tc.GetStream())
        FileSysNode.FileSystem.TcpSendObject(htFolders, tc.GetStream())
        tc.Close()
    End Sub

    ''' <summary>
    ''' 是否是共享的文件, 或在共享的文件夹中
    ''' </summary>
    Public Function IsShared(ByVal fullName As String) As Boolean
        ' An exact key match counts first; after that only the SharedFolderNodes keys serve as
        ' parent folders.
        If SharedFileNodes.ContainsKey(fullName) OrElse SharedFolderNodes.ContainsKey(fullName) Then Return True
        For Each folder As String In New List(Of String)(SharedFolderNodes.Keys)
            ' Both paths are normalized and the folder gets one trailing separator before a
            ' case-insensitive prefix test. For example, C:\Share matches C:\Share\a.txt but not
            ' C:\Shared\a.txt, and ".." segments are resolved before comparing.
            If Path.GetFullPath(fullName).StartsWith(Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' 把请求的共享文件(夹)发给用户, 它在对方的接收列表中出现
    ''' </summary>
    Private Sub SendResource(ByVal ip As String, ByVal cmd As String, ByVal fileName As String)
        Dim lvi As ListViewItem = lvUsers.Items(ip)
        ' The request is refused for an unlisted peer, a missing path, or a path that is neither
        ' shared nor inside a shared folder.
        If lvi Is Nothing OrElse fileName Is Nothing OrElse Not IsShared(fileName) Then
            PushDebugMessage("拒绝的资源请求:" & fileName)
            Exit Sub
        End If
        Dim remoteEP As New IPEndPoint(IPAddress.Parse(ip), CInt(lvi.SubItems(3).Text))
        ' Parses the peer's version from SubItems(4) and passes it to SendFileThread along with
        ' the endpoint.
        Dim remoteVer As New Version(lvi.SubItems(4).Text)
        Dim sft As SendFileThread
        ' The command must match the kind of path on disk. GetFile on a directory, or a path that
        ' no longer exists, falls to Exit Sub without sending.
        If cmd = "GetFile" AndAlso File.Exists(fileName) Then
            Dim fi As New FileInfo(fileName)
            sft = New SendFileThread(New FileSysNode.FileNode(fi, fi.Directory, False), remoteEP, remoteVer)
        ElseIf cmd = "GetFolder" AndAlso Directory.Exists(fileName) Then
            sft = New SendFileThread(New FileSysNode.FolderNode(New DirectoryInfo(fileName), True), remoteEP, remoteVer)
        Else
            Exit Sub
        End If
        sft.Start()
    End Sub

    Private Sub btnMyResource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMyResource.Click
        ' Opens a new window on every click.
        Dim fmr As New frmMyResource(Me)
        fmr.Show()
    End Sub

    Private Sub btnResources_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResources.Click
        ' One resources window is reused. HandleTcpClient pushes received listings into it only
        ' while it exists and is not disposed.
        If ResourcesForm Is Nothing OrElse ResourcesForm.IsDisposed Then
            ResourcesForm = New frmResources(Me)
        End If
        ResourcesForm.Show()
        ResourcesForm.Activate()
    End Sub
#End Region

#Region "其他窗口"
    Private Sub btnSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetting.Click, pbUser.DoubleClick
        ' The second argument is True when the settings were opened by double-clicking the avatar.
        Dim fs As New frmSetting(Me, sender Is pbUser)
        fs.ShowDialog(Me)
    End Sub

    Private Sub btnMyNet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMyNet.Click
        Dim fmn As New frmMyNet(Me)
        fmn.Show()
    End Sub

    Private Sub btnDebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDebug.Click
        ' The debug window is reused. PushDebugMessage discards output while it is closed, so
        ' earlier messages are not shown.
        If DebugForm Is Nothing OrElse DebugForm.IsDisposed Then
            DebugForm = New frmDebug
        End If
        DebugForm.Show()
        DebugForm.Activate()
    End Sub

    ''' <summary>
    ''' 把窗体从 fromValue 移到 toValue(垂直方向为 Top, 水平方向为 Left), 用时约 time 毫秒.
    ''' 可在其他线程中调用, 窗体句柄创建后才开始.
    ''' </summary>
    Public Sub FloatShow(ByVal frm As Form, ByVal fromValue As Integer, ByVal toValue As Integer, ByVal style As FloatOutStyle, ByVal time As Integer)
        ' Waits up to about two seconds (201 checks of 10 ms) for the handle. If it never appears,
        ' the first Invoke throws and the animation ends.
        For i As Integer = 0 To 200
            If frm.IsHandleCreated Then Exit For
            Thread.Sleep(10)
        Next
        Const steps As Integer = 15
        For i As Integer = 0 To steps
            ' Multiplying before the integer division keeps precision and makes the last step land
            ' exactly on toValue. For example, 0 to 100 gives 0, 6, 13, ..., 100 over 16
            ' positions.
            Dim v As Integer = fromValue + (toValue - fromValue) * i \ steps
            Try
                frm.Invoke(New FloatStepDelegate(AddressOf FloatStep), frm, v, style)
            Catch ex As Exception
                ' A failed Invoke, such as on a form closed mid-animation, stops the animation
                ' quietly.
                Exit Sub
            End Try
            ' Each step sleeps time\15 ms; for time 300 that is 20 ms, about 320 ms over the 16
            ' positions.
            Thread.Sleep(time \ steps)
        Next
    End Sub

    Private Delegate Sub FloatStepDelegate(ByVal frm As Form, ByVal value As Integer, ByVal style As FloatOutStyle)
    Private Sub FloatStep(ByVal frm As Form, ByVal value As Integer, ByVal style As FloatOutStyle)
        If style = FloatOutStyle.垂直方向 Then
            frm.Top = value
        Else
            frm.Left = value
        End If
    End Sub
#End Region

#Region "升级"
    Private Function GetOfficialVersion() As String
        ' Trailing whitespace and newlines are trimmed so the text can be parsed as a Version.
        Return FileSysNode.FileSystem.GetData(UpdateServerUrl & "Version.txt").Trim()
    End Function

    Private Sub CheckUpdateThread(ByVal obj As Object)
        Try
            Dim webVersion As New Version(GetOfficialVersion())
            If webVersion > My.Application.Info.Version Then
                NotifyIcon.ShowBalloonTip(3000, "发现新版本", String.Format("小驴快运 {0} 已发布,点击主面板上的""升级""进行升级。", webVersion), ToolTipIcon.Info)
            End If
        Catch ex As Exception
            PushDebugMessage("Error From frmMain.CheckUpdateThread." & ex.Message)
        End Try
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        SelectUpdateServerForm = New frmSelectUpdateServer(Me)
        ' Lists every known peer with its endpoint and version as a possible update source.
        For Each lvi As ListViewItem In lvUsers.Items
            SelectUpdateServerForm.PushServer(New IPEndPoint(IPAddress.Parse(lvi.Name), CInt(lvi.SubItems(3).Text)), lvi.SubItems(4).Text)
        Next
        If UpdateServerUrl <> String.Empty Then
            ' The official server entry is added later from a thread, so the window opens without
            ' waiting for the download.
            StartThread(AddressOf GetOfficialVersionThread, SelectUpdateServerForm)
        End If
        SelectUpdateServerForm.Show()
    End Sub

    Private Delegate Sub PushServerDelegate(ByVal remoteIPEP As IPEndPoint, ByVal version As String)
    Private Sub GetOfficialVersionThread(ByVal obj As Object)
        Dim fsus As frmSelectUpdateServer = CType(obj, frmSelectUpdateServer)
        Dim ver As String = GetOfficialVersion()
        ' An empty reply is shown as 无法连接.
        If ver = String.Empty Then ver = "无法连接"
        ' The user may close the window during the download, so the form is checked before calling
        ' Invoke on it.
        If Not fsus.IsDisposed Then
            ' The official entry is pushed with the endpoint IPAddress.Broadcast:80 and the
            ' version text.
            fsus.Invoke(New PushServerDelegate(AddressOf fsus.PushServer), New IPEndPoint(IPAddress.Broadcast, 80), ver)
        End If
    End Sub

    ''' <summary>
    ''' 从官方升级服务器升级
    ''' </summary>
    Public Sub BeginUpdate()
        ' Without a configured server no update starts; the user is told in a message box.
        If UpdateServerUrl = String.Empty Then
            MessageBox.Show("没有设置官方升级服务器。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' InitUpdate is called on the class before the thread object is created and started.
        SelfUpdateThread.InitUpdate()
        Dim sut As New SelfUpdateThread(Me)
        sut.Start()
    End Sub
#End Region
End Class
End Namespace
