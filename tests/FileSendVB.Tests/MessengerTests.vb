Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports FileSend
Imports Xunit

Namespace FileSendVB.Tests
''' <summary>
''' The VB messenger: its start and a message from a peer (played on loopback by the program's own
''' wire format), fonts and files in its chat window, its settings window, and the rules of the wire
''' and the shared resources; its hotkey settings and my resources.
''' </summary>
Public Class MessengerTests
    Shared Sub New()
        ' frmMain keeps its settings under ApplicationData, which Mono takes from XDG_CONFIG_HOME
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", NewFolder())
    End Sub

    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "fsvb-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Function PumpUntil(ByVal done As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim endTime As DateTime = Now.AddMilliseconds(ms)
        Do Until done()
            If Now > endTime Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ' a file dropped on a control, as the user drops it
    Private Shared Sub DropFile(ByVal target As Control, ByVal fileName As String)
        GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {fileName}), 0, 0, 0, DragDropEffects.All, DragDropEffects.All)})
    End Sub

    ' a button of the chat window's file lists, pressed as the user does
    Private Shared Sub Press(ByVal cf As frmChat, ByVal lvi As ListViewItem, ByVal strip As String, ByVal button As String)
        lvi.ListView.SelectedItems.Clear()
        lvi.Selected = True
        Dim item As ToolStripItem = CType(cf.Controls.Find(strip, True)(0), ToolStrip).Items(button)
        Assert.True(item.Enabled, button)
        item.PerformClick()
    End Sub

    ' one started frmMain a run: a closed one's UDP listener lives on and takes the next one's broadcast
    <Fact()> _
    Public Sub StartedMainFormChatsSendsFilesAndKeepsItsSettings()
        Dim fm As New frmMain
        fm.Show()
        Dim port As Integer = fm.getTcpListenerPort()
        ' the peer as UDP discovery lists it: the program itself on loopback
        fm.lvUsers.Items.Add("127.0.0.1", "Peer", "127.0.0.1").SubItems.AddRange(New String() {"", "127.0.0.1", port.ToString, "2.1.3.0"})
        Dim msg As New NormalMsg
        msg.fromPeople = "Peer"
        msg.msgContent = "{\rtf1 hello vb\par}"
        msg.revTime = Now.ToString
        Dim sender As New Thread(Sub()
                                     Dim tc As New TcpClient("127.0.0.1", port)
                                     FileSysNode.FileSystem.TcpSendObject(msg, tc.GetStream())
                                     tc.Close()
                                 End Sub)
        sender.Start()
        Try
            Assert.True(PumpUntil(Function() fm.OpenedChatForms.ContainsKey("127.0.0.1") AndAlso fm.OpenedChatForms("127.0.0.1").rtbRecive.Text.Contains("hello vb"), 10000))
            Assert.StartsWith("Peer  ", fm.OpenedChatForms("127.0.0.1").rtbRecive.Text)
            Dim cf As frmChat = fm.OpenedChatForms("127.0.0.1")
            cf.btnBold.Checked = True
            cf.btnUnderline.Checked = True
            Assert.Equal(Drawing.FontStyle.Bold Or Drawing.FontStyle.Underline, cf.rtbSend.Font.Style)
            ' a file dropped on the send box goes to the peer and is accepted there
            Dim big As String = Path.Combine(NewFolder(), "big.bin")
            Using fs As New FileStream(big, FileMode.Create)
                fs.SetLength(64L * 1048576)
            End Using
            cf.cbSaveDir.Text = NewFolder()
            DropFile(cf.rtbSend, big)
            Assert.True(PumpUntil(Function() cf.lvRevFiles.Items.ContainsKey(big), 10000))
            Dim rev As ListViewItem = cf.lvRevFiles.Items(big)
            Dim snd As ListViewItem = cf.lvSendFiles.Items(big)
            Press(cf, rev, "tsControlRev", "btnPlayRev")
            Assert.True(PumpUntil(Function() snd.SubItems(2).Text = "上传中", 10000))
            ' the send paused: the file does not arrive; the receive paused; the send played again fills the
            ' paused receive, which is stopped: both rows end
            Press(cf, snd, "tsControlSend", "btnPauseSend")
            Assert.False(PumpUntil(Function() rev.SubItems(2).Text = "完成", 1000))
            Press(cf, rev, "tsControlRev", "btnPauseRev")
            Assert.True(PumpUntil(Function() rev.SubItems(2).Text = "暂停", 5000))
            Press(cf, snd, "tsControlSend", "btnPlaySend")
            Thread.Sleep(300)
            Press(cf, rev, "tsControlRev", "btnStopRev")
            Assert.True(PumpUntil(Function() rev.SubItems(2).Text = "错误" AndAlso snd.SubItems(2).Text = "错误", 10000))
            ' the chat window closed during a transfer ends it quietly; a new window then sends a file whole
            Dim big2 As String = Path.Combine(NewFolder(), "big2.bin")
            File.Copy(big, big2)
            DropFile(cf.rtbSend, big2)
            Assert.True(PumpUntil(Function() cf.lvRevFiles.Items.ContainsKey(big2), 10000))
            Press(cf, cf.lvRevFiles.Items(big2), "tsControlRev", "btnPlayRev")
            Assert.True(PumpUntil(Function() cf.lvSendFiles.Items(big2).SubItems(2).Text = "上传中", 10000))
            Press(cf, cf.lvSendFiles.Items(big2), "tsControlSend", "btnPauseSend")
            fm.BeginInvoke(New MethodInvoker(Sub() Application.OpenForms.OfType(Of Form)().Single(Function(f) f.Text = "确认关闭").DialogResult = DialogResult.Yes))
            cf.Close()
            Assert.True(cf.IsDisposed)
            PumpUntil(Function() False, 2000)
            Dim small As String = Path.Combine(NewFolder(), "small.bin")
            File.WriteAllBytes(small, Guid.NewGuid().ToByteArray())
            cf = fm.ShowChatForm("127.0.0.1", True)
            cf.cbSaveDir.Text = NewFolder()
            DropFile(cf.rtbSend, small)
            Assert.True(PumpUntil(Function() cf.lvRevFiles.Items.ContainsKey(small), 10000))
            Press(cf, cf.lvRevFiles.Items(small), "tsControlRev", "btnPlayRev")
            Assert.True(PumpUntil(Function() File.Exists(Path.Combine(cf.cbSaveDir.Text, "small.bin")), 10000))
            Assert.Equal(File.ReadAllBytes(small), File.ReadAllBytes(Path.Combine(cf.cbSaveDir.Text, "small.bin")))
            ' a folder sent again: its big files are checked as already there (no new bytes for seconds), and
            ' sub/d.bin, whose .tmp holds other bytes, is sent whole, not resumed after them
            Dim folder As String = Path.Combine(NewFolder(), "resume")
            cf.cbSaveDir.Text = NewFolder()
            For Each dir As String In New String() {folder, Path.Combine(cf.cbSaveDir.Text, "resume")}
                Directory.CreateDirectory(Path.Combine(dir, "sub"))
                For Each name As String In New String() {"b.bin", "c.bin", "e.bin"}
                    Using fs As New FileStream(Path.Combine(dir, name), FileMode.Create)
                        fs.SetLength(64L * 1048576)
                    End Using
                Next
            Next
            File.WriteAllBytes(Path.Combine(folder, "sub", "d.bin"), Enumerable.Range(0, 3000).Select(Function(n) CByte(n Mod 251)).ToArray())
            File.WriteAllBytes(Path.Combine(cf.cbSaveDir.Text, "resume", "sub", "d.bin.tmp"), New Byte(999) {})
            DropFile(cf.rtbSend, folder)
            Assert.True(PumpUntil(Function() cf.lvRevFiles.Items.ContainsKey(folder), 10000))
            rev = cf.lvRevFiles.Items(folder)
            snd = cf.lvSendFiles.Items(folder)
            Press(cf, rev, "tsControlRev", "btnPlayRev")
            ' 文件夹已存在，是否检查断点并续传？ Yes
            Assert.True(PumpUntil(Function() Application.OpenForms.OfType(Of Form)().Any(Function(f) f.Modal), 10000))
            Dim ask As Form = Application.OpenForms.OfType(Of Form)().First(Function(f) f.Modal)
            ask.BeginInvoke(New MethodInvoker(Sub() ask.DialogResult = DialogResult.Yes))
            Assert.True(PumpUntil(Function() rev.SubItems(2).Text = "完成" AndAlso snd.SubItems(2).Text = "完成", 30000))
            Assert.Equal(File.ReadAllBytes(Path.Combine(folder, "sub", "d.bin")), File.ReadAllBytes(Path.Combine(cf.cbSaveDir.Text, "resume", "sub", "d.bin")))
            ' 共享资源: a file asked for from a peer that has gone, beside one from a peer that is there, which arrives
            Dim gone As New TcpListener(Net.IPAddress.Loopback, 0)
            gone.Start()
            fm.lvUsers.Items.Add("127.0.0.2", "Gone", "127.0.0.2").SubItems.AddRange(New String() {"", "127.0.0.2", CType(gone.LocalEndpoint, Net.IPEndPoint).Port.ToString, "2.1.3.0"})
            gone.Stop()
            Dim sharedFile As String = Path.Combine(NewFolder(), "shared.txt")
            File.WriteAllText(sharedFile, "shared")
            fm.SharedFileNodes.Add(sharedFile, New FileSysNode.FileNode(New FileInfo(sharedFile), New DirectoryInfo(Path.GetDirectoryName(sharedFile))))
            CType(fm.Controls.Find("tsMain", True)(0), ToolStrip).Items("btnResources").PerformClick()
            Dim rf As frmResources = Application.OpenForms.OfType(Of frmResources)().Single()
            Assert.True(PumpUntil(Function() rf.lvResources.Items.ContainsKey("127.0.0.1|" & sharedFile), 10000))
            Dim ht As New Hashtable
            ht(sharedFile) = fm.SharedFileNodes(sharedFile)
            rf.PushNode(ht, "127.0.0.2", "文件")
            rf.lvResources.Items("127.0.0.1|" & sharedFile).Selected = True
            rf.lvResources.Items("127.0.0.2|" & sharedFile).Selected = True
            rf.btnDownload.PerformClick()
            Assert.True(PumpUntil(Function() cf.lvRevFiles.Items.ContainsKey(sharedFile), 10000))
            PumpUntil(Function() False, 1000)
            rf.Close()
            ' 设置 used in the dialog's own loop; then a collection finds no Graphics left locked
            fm.BeginInvoke(New MethodInvoker(Sub()
                                                 Dim fs As frmSetting = Application.OpenForms.OfType(Of frmSetting)().Single()
                                                 fs.txtNickName.Text = "改名"
                                                 fs.nudMaxTaskCount.Value = 5
                                                 fs.btnOK.PerformClick()
                                             End Sub))
            fm.btnSetting.PerformClick()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Finally
            fm.IsForceClose = True
            fm.Close()
        End Try
        ' the settings are written at exit
        Assert.Equal("改名", ReadIni("User", "Name", frmMain.SettingFileName))
        Assert.Equal("5", ReadIni("FileSend", "MaxTasksCount", frmMain.SettingFileName))
    End Sub

    <Fact()> _
    Public Sub ObjectsAnnouncedOver100MBAreRefusedAndTheConnectionClosed()
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim tc As New TcpClient("127.0.0.1", CType(listener.LocalEndpoint, Net.IPEndPoint).Port)
        tc.ReceiveTimeout = 5000
        Dim server As TcpClient = listener.AcceptTcpClient()
        tc.GetStream().Write(BitConverter.GetBytes(100L * 1048576 + 1), 0, 8)
        Assert.Null(FileSysNode.FileSystem.TcpRevObject(server.GetStream()))
        Assert.Equal(0, tc.GetStream().Read(New Byte(0) {}, 0, 1))
        listener.Stop()
    End Sub

    <Fact()> _
    Public Sub ObjectsOfATypeNoPeerSendsAreReadAsNothing()
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim tc As New TcpClient("127.0.0.1", CType(listener.LocalEndpoint, Net.IPEndPoint).Port)
        Dim server As TcpClient = listener.AcceptTcpClient()
        Dim sender As New Thread(Sub() FileSysNode.FileSystem.TcpSendObject(New Version(1, 2), tc.GetStream()))
        sender.Start()
        Assert.Null(FileSysNode.FileSystem.TcpRevObject(server.GetStream()))
        listener.Stop()
    End Sub

    <Fact()> _
    Public Sub OnlySharedFilesAndFilesInSharedFoldersMayBeRequested()
        Dim sharedDir As String = Path.Combine(NewFolder(), "share")
        Directory.CreateDirectory(sharedDir)
        Dim fm As New frmMain
        fm.SharedFolderNodes.Add(sharedDir, New FileSysNode.FolderNode(New DirectoryInfo(sharedDir), True))
        Assert.True(fm.IsShared(Path.Combine(sharedDir, "a.txt")))
        Assert.False(fm.IsShared(Path.Combine(Path.Combine(sharedDir, ".."), "secret.txt")))
        Assert.False(fm.IsShared(Path.Combine(sharedDir & "2", "b.txt")))
        fm.Dispose()
    End Sub

    ' a key released in a hotkey box, as the user releases it (under Mono the key data carries the held modifiers)
    Private Shared Sub KeyUp(ByVal target As Control, ByVal keyData As Keys)
        GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {New KeyEventArgs(keyData)})
    End Sub

    ' 设置 opened from frmMain, changed by the given steps and closed with OK
    Private Shared Sub SettingsOK(ByVal fm As frmMain, ByVal steps As Action(Of frmSetting))
        Dim ui As New Control
        Dim h As IntPtr = ui.Handle ' BeginInvoke needs a handle; the unshown frmMain has none
        ui.BeginInvoke(New MethodInvoker(Sub()
                                             Dim fs As frmSetting = Application.OpenForms.OfType(Of frmSetting)().Single()
                                             steps(fs)
                                             fs.btnOK.PerformClick()
                                         End Sub))
        fm.btnSetting.PerformClick()
        ui.Dispose()
    End Sub

    <Fact()> _
    Public Sub CustomHotkeysKeepTheirOwnModifiersAndSurviveOK()
        ' frmMain is not shown: a shown one's UDP listener outlives it (one a run); its Load would set toRegObject
        Dim fm As New frmMain
        fm.toRegObject = fm
        Try
            SettingsOK(fm, Sub(fs)
                               fs.rbShowMainFormUser.Checked = True
                               KeyUp(fs.txtShowMainFormHotKey, Keys.F Or Keys.Control Or Keys.Alt)
                               fs.rbCutScreenUser.Checked = True
                               KeyUp(fs.txtCutScreenHotKey, Keys.P Or Keys.Shift)
                           End Sub)
            Assert.Equal(CInt(Keys.F), fm.ShowMainFormHotKey)
            Assert.Equal(fskeyMod.MOD_CONTROL + fskeyMod.MOD_ALT, fm.ShowMainFormHotKeyM)
            Assert.Equal(CInt(Keys.P), fm.CutScreenHotKey)
            Assert.Equal(CInt(fskeyMod.MOD_SHIFT), fm.CutScreenHotKeyM)
            ' reopened and closed with OK, nothing retyped
            SettingsOK(fm, Sub(fs)
                           End Sub)
            Assert.Equal("Ctrl + Alt + F", fm.ShowMainFormHotKeyStr)
            Assert.Equal(CInt(Keys.F), fm.ShowMainFormHotKey)
            Assert.Equal(fskeyMod.MOD_CONTROL + fskeyMod.MOD_ALT, fm.ShowMainFormHotKeyM)
            Assert.Equal(CInt(Keys.P), fm.CutScreenHotKey)
            Assert.Equal(CInt(fskeyMod.MOD_SHIFT), fm.CutScreenHotKeyM)
        Finally
            fm.Dispose()
        End Try
    End Sub

    <Fact()> _
    Public Sub MyResourcesListsEverySharedPathAndDropsAMissingOne()
        Dim dir As String = NewFolder()
        Dim missing As String = Path.Combine(dir, "gone.txt")
        Dim fm As New frmMain
        Try
            ' a shared file deleted since the start, then many shared paths, each read by its own thread
            fm.SharedPathList.Add(missing)
            For i As Integer = 1 To 60
                Dim f As String = Path.Combine(dir, "f" & i & ".txt")
                File.WriteAllText(f, "file " & i)
                fm.SharedPathList.Add(f)
            Next
            For i As Integer = 1 To 5
                Dim d As String = Path.Combine(dir, "d" & i)
                Directory.CreateDirectory(d)
                File.WriteAllText(Path.Combine(d, "in.txt"), "in " & i)
                fm.SharedPathList.Add(d)
            Next
            fm.btnMyResource.PerformClick()
            Dim fmr As frmMyResource = Application.OpenForms.OfType(Of frmMyResource)().Single()
            Assert.True(PumpUntil(Function() fm.SharedFileNodes.Count = 60 AndAlso fm.SharedFolderNodes.Count = 5 AndAlso fmr.lvResources.Items.Count = 65, 10000), _
                        String.Format("{0} {1} {2}", fm.SharedFileNodes.Count, fm.SharedFolderNodes.Count, fmr.lvResources.Items.Count))
            Assert.False(fm.SharedPathList.Contains(missing))
            Assert.Equal(65, fm.SharedPathList.Count)
            fmr.Close()
        Finally
            fm.Dispose()
        End Try
    End Sub
End Class
End Namespace
