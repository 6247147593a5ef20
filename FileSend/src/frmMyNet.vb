' Shows this machine's network details as a small panel that slides up from the bottom-right of
' the screen. RegetInfo builds one text block from the main form's public IP, every address the
' local host resolves to and the main form's TCP listener port. The Paint handler draws that text.
' The constructor must store the main form before calling RegetInfo. It then hands the slide-in
' animation to the main form's FloatShow on a separate thread.
Namespace FileSend
Public Class frmMyNet
    Inherits MyForm

    Private faForm As frmMain

    Public Sub New(ByVal fatherForm As frmMain)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.faForm = fatherForm
        ' RegetInfo reads faForm, so it has to run after the assignment above.
        Me.RegetInfo()
        Dim floadshowThread As Threading.Thread
        Dim screenRec As Rectangle = My.Computer.Screen.WorkingArea

        ' Right-aligns the form and puts its top on the bottom edge of the working area, so it
        ' starts out of view.
        Me.Left = screenRec.Width - Me.Width
        Me.Top = screenRec.Height
        floadshowThread = New Threading.Thread(AddressOf Me.FloatOutThread)
        floadshowThread.Start()

    End Sub

    Private Sub FloatOutThread()
        Dim screenRec As Rectangle = My.Computer.Screen.WorkingArea

        ' Moves the form vertically from the working-area bottom to one form height above it, e.g.
        ' from 1040 to 740 for a 300-pixel form on a 1040-pixel area.
        Me.faForm.FloatShow(Me, screenRec.Height, screenRec.Height - Me.Height, frmMain.FloatOutStyle.垂直方向, 150)
    End Sub

    Private netState As String = String.Empty

    Public Sub RegetInfo()

        netState = String.Empty
        '获取本地公网ip地址
        netState &= String.Format("{0}公网IP:{0}{1}{0}", Environment.NewLine, Me.faForm.MyPublicIP)
        ' An extra blank line is added only when a public IP is known.
        If Me.faForm.MyPublicIP <> String.Empty Then
            netState &= Environment.NewLine
        End If
        '获取本地局域网IP地址
        Dim addressList As Net.IPAddress() = Net.Dns.GetHostAddresses("")
        Dim addressOne As Net.IPAddress
        netState &= "本地IP:" & Environment.NewLine
        For Each addressOne In addressList
            netState &= addressOne.ToString & Environment.NewLine
        Next

        netState &= String.Format("{0}TCP监听端口:{0}{1}", Environment.NewLine, Me.faForm.getTcpListenerPort.ToString)

    End Sub


    Private Sub frmMyNet_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The text box starts below MyForm.topicHeight so the text stays clear of the title strip,
        ' and it wraps within the client width.
        e.Graphics.DrawString(Me.netState, Me.Font, Brushes.Black, New Rectangle(0, MyForm.topicHeight, Me.ClientSize.Width, Me.ClientSize.Height - MyForm.topicHeight))
    End Sub
End Class
End Namespace
