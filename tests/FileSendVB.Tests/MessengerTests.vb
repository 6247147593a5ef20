Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports FileSend
Imports Xunit

Namespace FileSendVB.Tests
''' <summary>
''' The VB messenger: its start and a message from a peer (played on loopback by the program's own
''' wire format), and the rules of the ini, the wire, the skin files and the shared resources.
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

    <Fact()> _
    Public Sub StartedMainFormTakesAPeersMessageIntoAChatWindow()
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
        Finally
            fm.IsForceClose = True
            fm.Close()
        End Try
        ' the settings are written at exit
        Assert.Equal(Environment.UserName, ReadIni("User", "Name", frmMain.SettingFileName))
    End Sub

    <Fact()> _
    Public Sub IniKeepsValuesCutsLongOnesAndHasNothingForMissingKeys()
        Dim ini As String = Path.Combine(NewFolder(), "t.ini")
        WriteIni("Sec", "Key", "value 值", ini)
        WriteIni("Sec", "Long", New String("x"c, 300), ini)
        Assert.Equal("value 值", ReadIni("sec", "KEY", ini))
        Assert.Equal(254, ReadIni("Sec", "Long", ini).Length)
        Assert.Equal("", ReadIni("Sec", "None", ini))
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
End Class
End Namespace
