' Lists update servers in a list view and starts an update from the row the user picks. The owning
' main form calls PushServer to add servers, keyed by address string. Selecting a row enables OK,
' and double-clicking a row does the same as OK. OK either starts a SelfUpdateThread for the row's
' address, port and version, or hands off to the main form's BeginUpdate, then closes.
Imports System.Net

Namespace FileSend
Public Class frmSelectUpdateServer
    Private faForm As frmMain

    Public Sub New(ByVal fatherFomr As frmMain)
        InitializeComponent()
        Me.faForm = fatherFomr
    End Sub
    Public Sub PushServer(ByVal remoteIPEP As IPEndPoint, ByVal version As String)
        ' The key is the address alone, so a second endpoint with a known address but a different
        ' port is ignored.
        If Not Me.lvServers.Items.ContainsKey(remoteIPEP.Address.ToString) Then
            Dim lvi As ListViewItem
            If remoteIPEP.Address.ToString = IPAddress.Broadcast.ToString And _
            remoteIPEP.Port = 80 Then
                ' A broadcast endpoint on port 80 is not added as a row; its version is written
                ' into the first row, which must already exist.
                lvi = Me.lvServers.Items(0)
                lvi.SubItems(2).Text = version
            Else
                lvi = Me.lvServers.Items.Add(remoteIPEP.Address.ToString, remoteIPEP.Address.ToString, remoteIPEP.Address.ToString)
                lvi.SubItems.Add(remoteIPEP.Port.ToString)
                lvi.SubItems.Add(version)
            End If
        End If
    End Sub

    Private Sub lvServers_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvServers.MouseDoubleClick
        ' Guards btnOK_Click, which reads SelectedItems(0) without checking.
        If Me.lvServers.SelectedItems.Count <> 0 Then
            btnOK_Click(sender, New EventArgs)
        End If
    End Sub

    Private Sub lvServers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvServers.SelectedIndexChanged
        If Me.lvServers.SelectedItems.Count = 0 Then
            Me.btnOK.Enabled = False
        Else
            Me.btnOK.Enabled = True
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim selectedServerItem As ListViewItem = Me.lvServers.SelectedItems(0)
        Dim serverIP As String = selectedServerItem.Text
        Dim tResult As Boolean
        Dim ipaResult As IPAddress = Nothing
        ' The first column's text picks the path: an IP address starts a thread update, and any
        ' other text falls back to the main form's BeginUpdate.
        tResult = IPAddress.TryParse(serverIP, ipaResult)
        If tResult Then
            Dim remoteIPEP As System.Net.IPEndPoint = New Net.IPEndPoint(Net.IPAddress.Parse(selectedServerItem.Text), Integer.Parse(selectedServerItem.SubItems(1).Text))
            Dim version As String = selectedServerItem.SubItems(2).Text
            ' InitUpdate is called before the thread is built and started.
            SelfUpdateThread.InitUpdate()
            Dim updateThrd As SelfUpdateThread = New SelfUpdateThread(remoteIPEP, version, Me.faForm)
            updateThrd.Start()
        Else
            faForm.BeginUpdate()
        End If
        Me.Close()
    End Sub
End Class
End Namespace
