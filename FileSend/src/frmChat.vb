Imports System.Net.Sockets
Imports System.Net
Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmChat
    Inherits MyForm

    ''' <summary>
    ''' The designer registers non-control components here (timers, image lists, tooltips). Dispose
    ''' below releases them when the form is disposed.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Unlike the fields below, these are Private and not WithEvents. No Handles clause can bind to
    ''' their events.
    ''' </summary>
    Private tcOther As System.Windows.Forms.TabControl
    Private tpHeadIcon As System.Windows.Forms.TabPage

    ''' <summary>
    ''' Shown below btnSendKey, it holds the two send-key choices that SendStyle_Click keeps
    ''' mutually exclusive.
    ''' </summary>
    Friend WithEvents cmsSendStyle As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 按Enter键发送消息ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 按CtrlEnter键发送消息ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnOpenSavePath As System.Windows.Forms.ToolStripButton
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' SetNetworkQuality fills this from NetworkQualityThread every 30 seconds.
    ''' </summary>
    Friend WithEvents nsSpeed As FileSend.MyNetSpeed

#Region "Fields"


    ''' <summary>
    ''' Each call inverts the window caption once between active and inactive look. Steady flashing
    ''' needs repeated calls, and a final call with False restores the normal caption.
    ''' </summary>
    Public Declare Function FlashWindow Lib "User32.dll" (ByVal hwnd As IntPtr, ByVal bInvert As Boolean) As Boolean

    Public faForm As frmMain                                                'FileSend主窗体
    Public selfName As String                                               '本机用户名
    ''' <summary>
    ''' UpdateRemoteInfo changes its Port in place, and its address string is this window's key in
    ''' faForm.OpenedChatForms.
    ''' </summary>
    Public remoteIPEndPoint As IPEndPoint                                           '远程IP
    Public remoteName As String                                             '远程主机用户名
    ''' <summary>
    ''' Receive threads get this as a string, send threads as the Version itself.
    ''' </summary>
    Public remoteVersion As Version                                         '远程主机FileSend版本         
    ''' <summary>
    ''' These tables are only declared here and stay Nothing until assigned. Touching one earlier
    ''' throws NullReferenceException. Hashtable is untyped, so each read must cast its value back
    ''' to the type that was stored.
    ''' </summary>
    Public htSendFileSockets As Hashtable                                   '发送文件集合
    Public htReciveFileSockets As Hashtable                                 '接受文件集合
    Public htRunningRevSockets As Hashtable                                 '正在接受的文件集合
    Public htRunningSendSockets As Hashtable                                '正在发送的文件集合
    ''' <summary>
    ''' Keyed like the list items' names. Each value is a Control that ResetPBPosition lays over the
    ''' item's progress column.
    ''' </summary>
    Public htSendProgressBars As Hashtable                                  '发送进度条集合
    Public htRevProgressBars As Hashtable                                   '接受进度条集合

    ''' <summary>
    ''' A Public Const is shared by all instances and fixed at compile time. Every sender and
    ''' receiver here uses this same size, so it cannot be changed for a single transfer.
    ''' </summary>
    Public Const bufferSize As Integer = 1000    '接收发送服务器端缓冲区
    '未读取的消息
    Private UnReadMsgCount As Integer
    '未读取的文件
    Private UnReadFileCount As Integer
    Private preSelectionStart As Integer
    Private preTextLength As Integer
    ''' <summary>
    ''' An unassigned DateTime is DateTime.MinValue, so the time elapsed since it is huge until the
    ''' first assignment.
    ''' </summary>
    Private LastSendWriteStatusTime As DateTime
    ''' <summary>
    ''' PushMessage resets this to MinValue, and tmrWriteStatus_Tick shows the typing note while
    ''' fewer than 4 seconds have passed since it.
    ''' </summary>
    Public LastRevWriteStatusTime As DateTime
    ''' <summary>
    ''' btnFormShake_Click compares against this to allow one outgoing shake per 10 seconds.
    ''' </summary>
    Private LastSendFormShakeTime As DateTime
#End Region

    ''' <summary>
    ''' The debugger steps over this method instead of stopping inside it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base form release its handle and controls even when a component
        ' throws while being disposed.
        Try
            ' The flag is False on the finalizer path, where other managed objects may already be
            ' finalized and must not be touched. components is Nothing when the designer
            ' registered no component.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This must run after the form's own cleanup and exactly once per Dispose call.
            ' Calling it twice over is harmless, because the base class ignores repeated disposal.
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "构造"
    Public Delegate Sub AddMyProcessBarDelegate(ByVal value As Control)
    Public Delegate Sub AddPictureBoxDelegate(ByVal value As Control)
    Public Delegate Sub AddLabelDelegate(ByVal value As Control)
    ''' <summary>
    ''' The delegates below let worker threads reach form members through Invoke, which runs them on
    ''' the form's thread.
    ''' </summary>
    Private Delegate Sub PushResultDelegate(ByVal msg As String, ByVal msgColor As Color)
    Private Delegate Sub ResetPBPositionDelegate(ByVal lv As ListView, ByVal htBars As Hashtable)
    Private Delegate Function AddFileItemDelegate(ByVal lv As ListView, ByVal key As String, ByVal text As String, ByVal imageKey As String, ByVal sLength As Long) As ListViewItem
    Private Delegate Function GetImageKeyDelegate(ByVal fileName As String) As String
    Private Delegate Sub SetNetworkQualityDelegate(ByVal quality As Integer)

    ''' <summary>
    ''' The six tables are created before InitializeComponent, so they exist before any handler or
    ''' transfer thread can use them.
    ''' </summary>
    Public Sub New(ByVal fatherForm As frmMain, ByVal remoteEP As IPEndPoint, ByVal userName As String, ByVal remoteVer As Version, ByVal personalNote As String)
        htSendFileSockets = New Hashtable
        htReciveFileSockets = New Hashtable
        htRunningRevSockets = New Hashtable
        htRunningSendSockets = New Hashtable
        htSendProgressBars = New Hashtable
        htRevProgressBars = New Hashtable
        InitializeComponent()
        rtbSend.AllowDrop = True
        rtbRecive.AllowDrop = True
        faForm = fatherForm
        remoteIPEndPoint = remoteEP
        remoteName = userName
        remoteVersion = remoteVer
        selfName = faForm.lblUserName.Text
        Me.Text = String.Format("与 {0} 聊天", remoteName)
        lblSelfUser.Text = selfName
        lblOpUser.Text = remoteName
        lblPersonalNote.Text = personalNote
        lblRemoteIPAddress.Text = remoteEP.Address.ToString
        lblPort.Text = remoteEP.Port.ToString
        pbSelfUser.Image = faForm.pbUser.Image
        cbSaveDir.Text = faForm.DefaultSavePath
        ' The "Folder" key is the image AddFileItem uses for folder entries in both list views.
        ilFileLarge.Images.Add("Folder", getLargeFolderIcon)
        ilFileSmall.Images.Add("Folder", getSmallFolderIcon)
        btnDirSelect.Image = getSmallOpenFolderIcon.ToBitmap
        For Each ff As FontFamily In FontFamily.Families
            cbFontName.Items.Add(ff.Name)
        Next
        ' The sizes are boxed Integers, so SelectedItem must also be given an Integer to find a
        ' match.
        cbFontSize.Items.AddRange(New Object() {8, 9, 10, 11, 12, 14, 16, 18, 20, 24, 28, 36})
        ' Each SelectedItem assignment fires SendFontChanged. After this line the size is still
        ' Nothing, so the handler returns. After the next line both are set, and rtbSend.Font is
        ' rebuilt with the button styles, which start out Regular.
        cbFontName.SelectedItem = rtbSend.Font.FontFamily.Name
        ' CInt rounds the point size to the nearest whole number, so 9.75 selects 10. A size
        ' missing from the list, such as 13, leaves no size selected.
        cbFontSize.SelectedItem = CInt(rtbSend.Font.Size)
        按Enter键发送消息ToolStripMenuItem.Checked = faForm.IsClickEnterSendMessage
        按CtrlEnter键发送消息ToolStripMenuItem.Checked = Not faForm.IsClickEnterSendMessage
    End Sub

    ''' <summary>
    ''' 把窗体放在屏幕工作区中的随机位置, 使多个窗口不完全重叠
    ''' </summary>
    Public Shared Sub SetWndRndPostion(ByVal frm As Form)
        Dim wa As Rectangle = Screen.PrimaryScreen.WorkingArea
        Dim rnd As New Random
        frm.StartPosition = FormStartPosition.Manual
        ' Math.Max keeps the upper bound at least 1, so a form wider than the work area gets
        ' Next(0, 1) = 0 and sits at the left edge. For a 1920-pixel area and an 800-pixel form,
        ' Left falls in 0..1119.
        frm.Left = wa.Left + rnd.Next(0, Math.Max(1, wa.Width - frm.Width))
        frm.Top = wa.Top + rnd.Next(0, Math.Max(1, wa.Height - frm.Height))
    End Sub

    Public Sub UpdateRemoteInfo(ByVal userName As String, ByVal personalNote As String, ByVal port As Integer)
        remoteName = userName
        lblOpUser.Text = userName
        lblPersonalNote.Text = personalNote
        ' The IPEndPoint object itself is changed, so later connections use the new port. The
        ' address, and with it the OpenedChatForms key, stays the same.
        remoteIPEndPoint.Port = port
        lblPort.Text = port.ToString
    End Sub

    Private Sub frmChat_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetWndRndPostion(Me)
        lvResult.Columns(0).Width = lvResult.Width - 21
        ' A background thread, so it never keeps the application alive after the forms close.
        Dim t As New Threading.Thread(AddressOf NetworkQualityThread)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub frmChat_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        UnReadMsgCount = 0
        UnReadFileCount = 0
        ' FlashWindow with False restores the caption that tmrWriteStatus_Tick kept inverting
        ' while messages were unread.
        If frmMain.IsRunOnWindows Then FlashWindow(Me.Handle, False)
        rtbSend.Focus()
    End Sub

    Private Sub frmChat_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The Count check covers Resize events that arrive before the column exists. Minimized and
        ' maximized sizes do not change the width.
        If Me.WindowState = FormWindowState.Normal AndAlso lvResult.Columns.Count > 0 Then
            lvResult.Columns(0).Width = lvResult.Width - 21
        End If
    End Sub

    Public Function HasTask() As Boolean
        ' Only the socket tables are counted, so an item that has no socket in either table does
        ' not count as a task.
        Return htReciveFileSockets.Count + htSendFileSockets.Count <> 0
    End Function

    Private Sub frmChat_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' When faForm.IsForceClose is set, the question is skipped and the transfers are closed
        ' anyway.
        If HasTask() AndAlso Not faForm.IsForceClose Then
            If MsgBox("还有文件正在传输，是否关闭？", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "确认关闭") <> MsgBoxResult.Yes Then
                e.Cancel = True
                Exit Sub
            End If
        End If
        '关闭所有正在传输的连接
        Dim socketList As New List(Of Socket)
        ' The sockets are copied into a list first, so the Hashtables are not being enumerated
        ' while the closes run.
        For Each tmpSocket As Socket In htReciveFileSockets.Values
            socketList.Add(tmpSocket)
        Next
        For Each tmpSocket As Socket In htSendFileSockets.Values
            socketList.Add(tmpSocket)
        Next
        For Each tmpSocket As Socket In socketList
            tmpSocket.Close()
        Next
    End Sub

    Private Sub frmChat_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The window is keyed by address string, so there is one chat window per remote address
        ' whatever the port.
        faForm.OpenedChatForms.Remove(remoteIPEndPoint.Address.ToString)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' 网络质量: 连接对方 TCP 端口所用的时间(0-5)
    ''' </summary>
    Private Sub NetworkQualityThread()
        Do
            ' The loop runs at least once. Invoke throws once the form's handle is gone, which
            ' ends the loop. After a close, the thread can still sleep for up to 30 seconds before
            ' it notices.
            Dim q As Integer = FileSysNode.FileSystem.GetNetworkQuality(remoteIPEndPoint.Address.ToString, remoteIPEndPoint.Port)
            Try
                Me.Invoke(New SetNetworkQualityDelegate(AddressOf SetNetworkQuality), q)
            Catch ex As Exception
                Exit Do
            End Try
            Threading.Thread.Sleep(30000)
        Loop Until Me.IsDisposed
    End Sub

    Private Sub SetNetworkQuality(ByVal quality As Integer)
        nsSpeed.Value = quality
        ttInfo.SetToolTip(nsSpeed, String.Format("网络质量: {0}/{1}", quality, nsSpeed.MaxValue))
    End Sub
#End Region

#Region "聊天"
    Private Sub SendObjectThread(ByVal obj As Object)
        Try
            ' Every object gets its own new TCP connection, which is closed as soon as the object
            ' is written.
            Dim tc As New TcpClient
            tc.Connect(remoteIPEndPoint)
            FileSysNode.FileSystem.TcpSendObject(obj, tc.GetStream())
            tc.Close()
        Catch ex As Exception
            ' PushResult marshals to the form thread itself, so this works from a worker thread,
            ' and it does nothing once the handle is gone.
            PushResult("发送失败:" & ex.Message, Color.Red)
        End Try
    End Sub

    Private Sub SendObject(ByVal obj As Object)
        Dim t As New Threading.Thread(AddressOf SendObjectThread)
        t.IsBackground = True
        ' Start(obj) passes the message to SendObjectThread's Object parameter.
        t.Start(obj)
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        If rtbSend.TextLength = 0 Then
            ttInfo.Show("发送内容不能为空。", btnSend, 0, -20, 1500)
            Exit Sub
        End If
        '字体与颜色写进内容, 对方按发送方的样式显示
        rtbSend.SelectAll()
        rtbSend.SelectionFont = rtbSend.Font
        rtbSend.SelectionColor = rtbSend.ForeColor
        Dim msg As New NormalMsg
        msg.fromPeople = selfName
        msg.toPeople = remoteName
        msg.msgContent = rtbSend.Rtf
        msg.revTime = Now.ToString
        ' The message is shown in green before the network send has even started. A failed send
        ' appears only as a red log line.
        AppendMessage(selfName, msg.revTime, Color.Green, msg.msgContent)
        ' Clear leaves TextLength at 0, so the TextChanged it raises sends no "Writing".
        rtbSend.Clear()
        SendObject(msg)
        rtbSend.Focus()
    End Sub

    Private Sub AppendMessage(ByVal userName As String, ByVal time As String, ByVal headColor As Color, ByVal content As String)
        ' A zero-length selection at the end makes each SelectedText assignment below append.
        rtbRecive.Select(rtbRecive.TextLength, 0)
        rtbRecive.SelectionFont = rtbRecive.Font
        rtbRecive.SelectionColor = headColor
        rtbRecive.SelectedText = String.Format("{0}  {1}{2}", userName, time, Environment.NewLine)
        rtbRecive.Select(rtbRecive.TextLength, 0)
        Dim rtb As New RichTextBox
        Try
            ' The Rtf setter throws ArgumentException for content that is not RTF, and then the
            ' content is shown as plain text.
            rtb.Rtf = content
        Catch ex As ArgumentException
            rtb.Text = content
        End Try
        If frmMain.IsRunOnWindows Then
            rtbRecive.SelectedRtf = rtb.Rtf
        Else
            'Mono lays out text inserted after SelectedRtf over the lines before it: the content
            'goes in as text, in the font and colour of its first character
            rtb.Select(0, Math.Min(1, rtb.TextLength))
            rtbRecive.SelectionFont = rtb.SelectionFont
            rtbRecive.SelectionColor = rtb.SelectionColor
            ' Trailing line feeds are cut and one NewLine is added, so "hi" followed by two line
            ' feeds becomes "hi" plus a single line break.
            rtbRecive.SelectedText = rtb.Text.TrimEnd(ControlChars.Lf) & Environment.NewLine
        End If
        rtbRecive.Select(rtbRecive.TextLength, 0)
        rtbRecive.ScrollToCaret()
    End Sub

    Public Sub InsertSystemMessage(ByVal msg As String)
        rtbRecive.Select(rtbRecive.TextLength, 0)
        rtbRecive.SelectionColor = Color.Gray
        rtbRecive.SelectedText = String.Format("{0}  {1}{2}", FileSysNode.FileSystem.getNowTime(), msg, Environment.NewLine)
        rtbRecive.ScrollToCaret()
    End Sub

    Public Sub PushMessage(ByVal msg As NormalMsg)
        ' Setting MinValue makes the next timer tick drop the typing note at once.
        LastRevWriteStatusTime = DateTime.MinValue
        AppendMessage(msg.fromPeople, msg.revTime, Color.Blue, msg.msgContent)
        ' Messages that arrive while the window lacks focus count as unread until
        ' frmChat_Activated zeroes the count.
        If Not Me.ContainsFocus Then UnReadMsgCount += 1
        Try
            ' The relative path is resolved against the current directory. Playback errors are
            ' swallowed so a sound failure never stops the message from being shown.
            If IO.File.Exists("Sound\Message.wav") Then My.Computer.Audio.Play("Sound\Message.wav", AudioPlayMode.Background)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub PushSystemMessage(ByVal msg As SystemMsg)
        InsertSystemMessage(msg.msgContent & If(String.IsNullOrEmpty(msg.msgUrl), "", " " & msg.msgUrl))
    End Sub

    Private Sub rtbSend_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbSend.KeyDown
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' In Enter mode a plain Enter sends, and Shift+Enter or Ctrl+Enter fall through as a new
        ' line. In Ctrl mode only Ctrl+Enter sends. SuppressKeyPress stops the line break from
        ' reaching the box.
        If (faForm.IsClickEnterSendMessage AndAlso Not e.Control AndAlso Not e.Shift) OrElse _
           (Not faForm.IsClickEnterSendMessage AndAlso e.Control) Then
            e.SuppressKeyPress = True
            btnSend_Click(sender, e)
        End If
    End Sub

    Private Sub btnSendKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSendKey.Click
        cmsSendStyle.Show(btnSendKey, 0, btnSendKey.Height)
    End Sub

    Private Sub SendStyle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 按Enter键发送消息ToolStripMenuItem.Click, 按CtrlEnter键发送消息ToolStripMenuItem.Click
        ' sender is compared by reference, so any item other than the Enter item selects
        ' Ctrl+Enter mode.
        faForm.IsClickEnterSendMessage = sender Is 按Enter键发送消息ToolStripMenuItem
        按Enter键发送消息ToolStripMenuItem.Checked = faForm.IsClickEnterSendMessage
        按CtrlEnter键发送消息ToolStripMenuItem.Checked = Not faForm.IsClickEnterSendMessage
    End Sub

    ''' <summary>
    ''' 正在输入: 最多每 3 秒告诉对方一次; 对方的状态在标题上显示 4 秒
    ''' </summary>
    Private Sub rtbSend_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rtbSend.TextChanged
        ' Typing steadily for 10 seconds sends "Writing" at about 0, 3.x, 6.x and 9.x seconds.
        ' Emptying the box sends nothing.
        If rtbSend.TextLength > 0 AndAlso (Now - LastSendWriteStatusTime).TotalSeconds > 3 Then
            LastSendWriteStatusTime = Now
            SendObject("Writing")
        End If
    End Sub

    Private Sub tmrWriteStatus_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrWriteStatus.Tick
        Dim title As String = String.Format("与 {0} 聊天", remoteName)
        ' A "Writing" received 2 seconds ago shows the note, and one received 5 seconds ago does
        ' not.
        If (Now - LastRevWriteStatusTime).TotalSeconds < 4 Then title &= " (对方正在输入...)"
        If UnReadMsgCount + UnReadFileCount > 0 Then
            title = String.Format("({0}条新消息 {1}个文件) ", UnReadMsgCount, UnReadFileCount) & title
            ' Each tick inverts the caption once, so it blinks at the timer interval until
            ' activation clears the counts.
            If frmMain.IsRunOnWindows Then FlashWindow(Me.Handle, True)
        End If
        ' The caption is only written when it differs, so an unchanged title is not reset on every
        ' tick.
        If Me.Text <> title Then Me.Text = title
    End Sub

    Private Sub SendFontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFontName.SelectedIndexChanged, cbFontSize.SelectedIndexChanged, btnBold.CheckedChanged, btnItalic.CheckedChanged, btnUnderline.CheckedChanged
        ' During construction one combo box is still empty, and no font can be built yet.
        If cbFontName.SelectedItem Is Nothing OrElse cbFontSize.SelectedItem Is Nothing Then Exit Sub
        Dim style As FontStyle = FontStyle.Regular
        If btnBold.Checked Then style = style Or FontStyle.Bold
        If btnItalic.Checked Then style = style Or FontStyle.Italic
        If btnUnderline.Checked Then style = style Or FontStyle.Underline
        Try
            ' A family that lacks the requested style makes the Font constructor throw
            ' ArgumentException. The old font then stays and a red log line explains why.
            rtbSend.Font = New Font(CStr(cbFontName.SelectedItem), CSng(cbFontSize.SelectedItem), style)
        Catch ex As ArgumentException
            PushResult(String.Format("字体 {0} 不支持该样式。", cbFontName.SelectedItem), Color.Red)
        End Try
    End Sub

    Private Sub btnFontColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFontColor.Click
        Dim cd As New ColorDialog
        cd.Color = rtbSend.ForeColor
        If cd.ShowDialog = Windows.Forms.DialogResult.OK Then
            rtbSend.ForeColor = cd.Color
        End If
    End Sub

    Private Sub btnFace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFace.Click
        ' The face picker is owned by this form and gets a reference to it.
        Dim ff As New frmFace(Me)
        ff.Show(Me)
    End Sub

    Public Shared Function CaptureScreen() As Bitmap
        Dim bounds As Rectangle = Screen.PrimaryScreen.Bounds
        ' Only the primary screen is captured, and other monitors are left out.
        Dim bmp As New Bitmap(bounds.Width, bounds.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' 截屏: 隐藏本窗口, 截取整个屏幕, 经剪贴板(与表情一样)粘贴到发送框
    ''' </summary>
    Private Sub btnPrintScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintScreen.Click
        Me.Hide()
        ' DoEvents and the 300 ms pause give the screen time to repaint without this window before
        ' the capture.
        Application.DoEvents()
        Threading.Thread.Sleep(300)
        Dim bmp As Bitmap = CaptureScreen()
        Me.Show()
        ' The bitmap replaces whatever was on the clipboard, and Paste then inserts it into the
        ' send box.
        Clipboard.SetDataObject(bmp)
        rtbSend.Paste()
    End Sub

    Private Sub Shake()
        Dim p As Point = Me.Location
        For i As Integer = 0 To 11
            ' Twelve steps of 30 ms take about 360 ms. X flips by ±6 every step and Y every two
            ' steps: i=0 gives (+6,+6), 1 gives (-6,+6), 2 gives (+6,-6), 3 gives (-6,-6).
            Me.Location = New Point(p.X + If(i Mod 2 = 0, 6, -6), p.Y + If(i Mod 4 < 2, 6, -6))
            Application.DoEvents()
            Threading.Thread.Sleep(30)
        Next
        ' The window goes back to the exact starting point after the last step.
        Me.Location = p
    End Sub

    Public Sub ShakeSelf()
        ' Show and Activate bring a hidden or background window forward before it shakes.
        Me.Show()
        Me.Activate()
        InsertSystemMessage("对方向您发送了一个窗口振动。")
        Shake()
    End Sub

    Private Sub btnFormShake_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFormShake.Click
        ' The field starts at MinValue, so the first shake is always allowed.
        If (Now - LastSendFormShakeTime).TotalSeconds < 10 Then
            InsertSystemMessage("您发送窗口振动过于频繁,请稍候再发。")
            Exit Sub
        End If
        LastSendFormShakeTime = Now
        SendObject("Shake")
        InsertSystemMessage("您发送了一个窗口振动。")
        Shake()
    End Sub

    Private Sub SaveRichText(ByVal rtb As RichTextBox)
        Dim sfd As New SaveFileDialog
        sfd.Filter = "RTF 文档(*.rtf)|*.rtf|文本文件(*.txt)|*.txt"
        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' FilterIndex counts from 1: index 1 is the RTF filter and index 2 saves plain text.
            rtb.SaveFile(sfd.FileName, If(sfd.FilterIndex = 1, RichTextBoxStreamType.RichText, RichTextBoxStreamType.PlainText))
        End If
    End Sub

    Private Sub 剪切ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 剪切ToolStripMenuItem.Click
        rtbSend.Cut()
    End Sub

    Private Sub 复制CToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 复制CToolStripMenuItem.Click
        rtbSend.Copy()
    End Sub

    Private Sub 粘贴PToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 粘贴PToolStripMenuItem.Click
        rtbSend.Paste()
    End Sub

    Private Sub 另存为SendToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 另存为SendToolStripMenuItem.Click
        SaveRichText(rtbSend)
    End Sub

    Private Sub 复制CToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 复制CToolStripMenuItem1.Click
        rtbRecive.Copy()
    End Sub

    Private Sub 全选AToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 全选AToolStripMenuItem.Click
        rtbRecive.SelectAll()
    End Sub

    Private Sub 另存为RevToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 另存为RevToolStripMenuItem.Click
        SaveRichText(rtbRecive)
    End Sub

    Private Sub cmsSendText_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsSendText.Opening
        剪切ToolStripMenuItem.Enabled = rtbSend.SelectionLength > 0
        复制CToolStripMenuItem.Enabled = rtbSend.SelectionLength > 0
        粘贴PToolStripMenuItem.Enabled = Clipboard.ContainsText() OrElse Clipboard.ContainsImage()
        另存为SendToolStripMenuItem.Enabled = rtbSend.TextLength > 0
    End Sub

    Private Sub cmsRevText_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsRevText.Opening
        复制CToolStripMenuItem1.Enabled = rtbRecive.SelectionLength > 0
        另存为RevToolStripMenuItem.Enabled = rtbRecive.TextLength > 0
    End Sub

    ''' <summary>
    ''' 聊天记录只可选择与复制
    ''' </summary>
    Private Sub rtbRecive_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbRecive.KeyDown
        Select Case e.KeyCode
            ' Navigation and modifier keys pass through, so the caret can move and selections can
            ' be made.
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down, Keys.Home, Keys.End, Keys.PageUp, Keys.PageDown, Keys.ShiftKey, Keys.ControlKey
            Case Keys.A, Keys.C, Keys.Insert
                ' With Ctrl held, A selects all and C or Insert copies. Without Ctrl these keys
                ' are blocked.
                e.SuppressKeyPress = Not e.Control
            Case Else
                ' Everything else, such as typing, Delete, Ctrl+V or Ctrl+X, is blocked, and
                ' SuppressKeyPress also marks the key as handled.
                e.SuppressKeyPress = True
        End Select
    End Sub

    Private Sub rtbRecive_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles rtbRecive.LinkClicked
        If frmMain.IsRunOnWindows Then
            Process.Start(e.LinkText)
        Else
            ' Other platforms hand the link to xdg-open.
            Process.Start("xdg-open", e.LinkText)
        End If
    End Sub

    Private Sub tcChat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcChat.SelectedIndexChanged
        If tcChat.SelectedTab Is tpChat Then rtbSend.Focus()
    End Sub

    ''' <summary>
    ''' 远程协助: 用 Windows 远程协助向对方提供帮助
    ''' </summary>
    Private Sub btnRemoteHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoteHelp.Click
        ' Elsewhere the button does nothing.
        If frmMain.IsRunOnWindows Then Process.Start("msra.exe", "/offerRA " & remoteIPEndPoint.Address.ToString)
    End Sub
#End Region

#Region "文件"
    ''' <summary>
    ''' 日志页: 红色为错误, 其他为信息. 可在其他线程中调用.
    ''' </summary>
    Public Sub PushResult(ByVal msg As String, ByVal msgColor As Color)
        ' Without a handle there is no thread to Invoke on, so log lines from before the handle
        ' exists or after it is destroyed are dropped.
        If Not Me.IsHandleCreated Then Exit Sub
        If Me.InvokeRequired Then
            ' Invoke is synchronous, so the worker waits until the line has been added.
            Me.Invoke(New PushResultDelegate(AddressOf PushResult), msg, msgColor)
            Exit Sub
        End If
        ' Only Color.Red gets the "Error" icon. Every other colour, such as DarkGreen, gets
        ' "Info".
        Dim lvi As ListViewItem = lvResult.Items.Add(FileSysNode.FileSystem.getNowTime() & " " & msg, If(msgColor = Color.Red, "Error", "Info"))
        lvi.ForeColor = msgColor
        lvi.EnsureVisible()
    End Sub

    ''' <summary>
    ''' 文件图标的键: 扩展名(无扩展名为 default), exe 与 lnk 文件为全路径
    ''' </summary>
    Private Function GetImageKey(ByVal fileName As String) As String
        Dim ext As String = IO.Path.GetExtension(fileName)
        Dim key As String = ext
        ' "a.txt" and "b.txt" share the ".txt" key, and a name without an extension uses
        ' "default".
        If ext = "" Then
            key = "default"
        ElseIf ext = ".exe" OrElse ext = ".lnk" Then
            ' Each exe or lnk file can have its own icon, so its full path is the key.
            key = fileName
        End If
        ' Icons are loaded only once per key, and both image lists always get the same key.
        If Not ilFileSmall.Images.ContainsKey(key) Then
            ilFileSmall.Images.Add(key, getSmallIconFromFIle(fileName, 0))
            ilFileLarge.Images.Add(key, getLargeIconFromFIle(fileName, 0))
        End If
        Return key
    End Function

    ''' <summary>
    ''' 文件列表项: 名称, 大小, 状态, 进度(进度条), 速度, 剩余时间. 以全路径为键, 完成的项键前加 "*".
    ''' </summary>
    Private Function AddFileItem(ByVal lv As ListView, ByVal key As String, ByVal text As String, ByVal imageKey As String, ByVal sLength As Long) As ListViewItem
        ' The key becomes the item's Name, which ContainsKey, Items(key) and the socket tables
        ' look up.
        Dim lvi As ListViewItem = lv.Items.Add(key, text, imageKey)
        lvi.ForeColor = FileSysNode.InfoColor.WaitColor
        ' The sub-items are size, status, an empty progress cell for the overlaid bar, speed, and
        ' remaining time.
        lvi.SubItems.AddRange(New String() {FileSysNode.FileSystem.getFileLengthLevel(sLength, 2), "等待接收", "", "0 B/s", ""})
        Return lvi
    End Function

    ''' <summary>
    ''' 对方发来的文件或文件夹: 加入接收列表, 接收线程等待用户接受或拒绝
    ''' </summary>
    Public Sub PushNewFile(ByVal fileObj As Object, ByVal newTcpClient As TcpClient)
        Dim rft As ReciveFileThread
        If TypeOf fileObj Is FileSysNode.FileNode Then
            Dim fn As FileSysNode.FileNode = CType(fileObj, FileSysNode.FileNode)
            AddFileItem(lvRevFiles, fn.FullName, fn.Name, GetImageKey(fn.Name), fn.Length)
            ' The receive thread takes the peer's version as a string.
            rft = New ReciveFileThread(fn, Me, htReciveFileSockets, htRunningRevSockets, newTcpClient, remoteVersion.ToString)
        Else
            Dim fo As FileSysNode.FolderNode = CType(fileObj, FileSysNode.FolderNode)
            AddFileItem(lvRevFiles, fo.FullName, fo.Name, "Folder", fo.getLength)
            rft = New ReciveFileThread(fo, Me, htReciveFileSockets, htRunningRevSockets, newTcpClient, remoteVersion.ToString)
        End If
        rft.Start()
        tcChat.SelectTab(tpRevFile)
        ' Files that arrive while the window lacks focus count toward the unread prefix in the
        ' title.
        If Not Me.ContainsFocus Then UnReadFileCount += 1
    End Sub

    Private Sub SendFiles(ByVal files() As String)
        tcChat.SelectTab(tpSendFile)
        Dim t As New Threading.Thread(AddressOf SendFilesThread)
        t.IsBackground = True
        t.Start(files)
    End Sub

    ''' <summary>
    ''' 读取文件(夹)信息可能较慢, 在线程中进行; 列表项在窗体线程中加入
    ''' </summary>
    Private Sub SendFilesThread(ByVal obj As Object)
        For Each fileName As String In CType(obj, String())
            Dim sft As SendFileThread
            ' A finished item's key starts with "*", so the same path can be sent again once its
            ' earlier transfer has finished.
            If lvSendFiles.Items.ContainsKey(fileName) Then
                PushResult(String.Format("{0} 已在发送列表中。", fileName), Color.Red)
                Continue For
            End If
            If IO.File.Exists(fileName) Then
                Dim fi As New IO.FileInfo(fileName)
                Dim fn As New FileSysNode.FileNode(fi, fi.Directory)
                ' The icon lookup and the list change run on the form thread, and Invoke returns
                ' the key as an Object.
                Dim imageKey As String = CStr(Me.Invoke(New GetImageKeyDelegate(AddressOf GetImageKey), fi.FullName))
                Me.Invoke(New AddFileItemDelegate(AddressOf AddFileItem), lvSendFiles, fi.FullName, fi.Name, imageKey, fi.Length)
                sft = New SendFileThread(fn, Me, htSendFileSockets, htRunningSendSockets, remoteVersion)
            ElseIf IO.Directory.Exists(fileName) Then
                PushResult("从本地读取文件夹信息中 " & fileName, Color.DarkGreen)
                Dim fo As New FileSysNode.FolderNode(New IO.DirectoryInfo(fileName), True)
                ' A folder that holds no file bytes is refused with a red log line.
                If fo.getLength = 0 Then
                    PushResult(String.Format("文件夹 {0} 中无任何文件!", fileName), Color.Red)
                    Continue For
                End If
                Me.Invoke(New AddFileItemDelegate(AddressOf AddFileItem), lvSendFiles, fo.FullName, fo.Name, "Folder", fo.getLength)
                sft = New SendFileThread(fo, Me, htSendFileSockets, htRunningSendSockets, remoteVersion)
            Else
                ' A path that is neither a file nor a folder is skipped without a message.
                Continue For
            End If
            sft.Start()
        Next
    End Sub

    Private Sub 文件ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 文件ToolStripMenuItem.Click
        Dim ofd As New OpenFileDialog
        ofd.Multiselect = True
        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then SendFiles(ofd.FileNames)
    End Sub

    Private Sub 文件夹ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 文件夹ToolStripMenuItem.Click
        Dim fbd As New FolderBrowserDialog
        fbd.ShowNewFolderButton = False
        If fbd.ShowDialog = Windows.Forms.DialogResult.OK Then SendFiles(New String() {fbd.SelectedPath})
    End Sub

    Private Sub frmChat_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter, rtbSend.DragEnter, rtbRecive.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub frmChat_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop, rtbSend.DragDrop, rtbRecive.DragDrop
        ' FileDrop data is a String array of the dropped paths.
        SendFiles(CType(e.Data.GetData(DataFormats.FileDrop, False), String()))
    End Sub

    ''' <summary>
    ''' 进度条盖在各项的第四列上; 列表滚动、改变列宽或重新排列后重新放置
    ''' </summary>
    Public Sub ResetPBPosition(ByVal lv As ListView, ByVal htBars As Hashtable)
        ' The method exits for a disposed list, or when it is called from another thread before
        ' the list has a handle, where Invoke would throw.
        If lv.IsDisposed OrElse lv.InvokeRequired AndAlso Not lv.IsHandleCreated Then Exit Sub
        If lv.InvokeRequired Then
            lv.Invoke(New ResetPBPositionDelegate(AddressOf ResetPBPosition), lv, htBars)
            Exit Sub
        End If
        ' The keys are copied first so the loop walks a fixed set even if the table changes.
        For Each key As String In New ArrayList(htBars.Keys)
            Dim bar As Control = CType(htBars(key), Control)
            ' Items(key) gives Nothing when no item has that name, for example after ClearFinished
            ' removed it.
            Dim lvi As ListViewItem = lv.Items(key)
            ' The bars only make sense in Details view, where column 3 exists on screen.
            If lvi Is Nothing OrElse lv.View <> View.Details Then
                bar.Visible = False
            Else
                Dim b As Rectangle = lvi.SubItems(3).Bounds
                ' The column width is used rather than the cell width. The +1 and -3 leave a
                ' margin, so cell bounds (100, 40, 80, 17) give a bar at (100, 41, width, 14).
                bar.SetBounds(b.Left, b.Top + 1, lv.Columns(3).Width, b.Height - 3)
                bar.Visible = True
            End If
        Next
    End Sub

    Private Sub lvSendFiles_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSendFiles.HorizonScorlling, lvSendFiles.VerticalScorlling, lvSendFiles.ColumnWidthChanged, lvSendFiles.Resize
        ResetPBPosition(lvSendFiles, htSendProgressBars)
    End Sub

    Private Sub lvRevFiles_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvRevFiles.HorizonScorlling, lvRevFiles.VerticalScorlling, lvRevFiles.ColumnWidthChanged, lvRevFiles.Resize
        ResetPBPosition(lvRevFiles, htRevProgressBars)
    End Sub

    Private Sub SetView(ByVal lv As ListView, ByVal items As ToolStripItemCollection, ByVal clickedItem As ToolStripItem, ByVal htBars As Hashtable)
        ' The order must match the dropdown items, because the clicked item's index picks the
        ' view.
        Dim views() As View = {View.LargeIcon, View.SmallIcon, View.Details, View.List, View.Tile}
        lv.View = views(items.IndexOf(clickedItem))
        ResetPBPosition(lv, htBars)
    End Sub

    Private Sub tsddBtnLookSend_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsddBtnLookSend.DropDownItemClicked
        SetView(lvSendFiles, tsddBtnLookSend.DropDownItems, e.ClickedItem, htSendProgressBars)
    End Sub

    Private Sub tsddBtnLookRev_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsddBtnLookRev.DropDownItemClicked
        SetView(lvRevFiles, tsddBtnLookRev.DropDownItems, e.ClickedItem, htRevProgressBars)
    End Sub

    '完成的项(键前有 "*")
    Private Sub ClearFinished(ByVal lv As ListView, ByVal htBars As Hashtable)
        ' The items are copied first, so removing them does not disturb the loop.
        For Each lvi As ListViewItem In New ArrayList(lv.Items)
            If lvi.Name.StartsWith("*") Then lv.Items.Remove(lvi)
        Next
        ResetPBPosition(lv, htBars)
    End Sub

    Private Sub btnClearSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearSend.Click
        ClearFinished(lvSendFiles, htSendProgressBars)
    End Sub

    Private Sub btnClearRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearRev.Click
        ClearFinished(lvRevFiles, htRevProgressBars)
    End Sub

    Private Sub lvSendFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSendFiles.SelectedIndexChanged
        btnPlaySend.Enabled = False
        btnPauseSend.Enabled = False
        btnStopSend.Enabled = False
        For Each lvi As ListViewItem In lvSendFiles.SelectedItems
            ' Stop needs a live socket, while Play and Pause go only by the status text.
            If htSendFileSockets.ContainsKey(lvi.Name) Then btnStopSend.Enabled = True
            If lvi.SubItems(2).Text = "暂停" Then btnPlaySend.Enabled = True
            If lvi.SubItems(2).Text = "上传中" Then btnPauseSend.Enabled = True
        Next
    End Sub

    ''' <summary>
    ''' 暂停的项(等待色)使发送线程停在写数据的循环中, 直到继续或停止
    ''' </summary>
    Private Sub btnPlaySend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlaySend.Click, lvSendFiles.MouseDoubleClick
        For Each lvi As ListViewItem In lvSendFiles.SelectedItems
            ' Resuming changes only the colour and status text, and the send thread reads that
            ' state from the item.
            If lvi.SubItems(2).Text = "暂停" Then
                lvi.ForeColor = FileSysNode.InfoColor.AcceptColor
                lvi.SubItems(2).Text = "上传中"
            End If
        Next
        lvSendFiles_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub btnPauseSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPauseSend.Click
        For Each lvi As ListViewItem In lvSendFiles.SelectedItems
            If lvi.SubItems(2).Text = "上传中" Then
                lvi.ForeColor = FileSysNode.InfoColor.WaitColor
                lvi.SubItems(2).Text = "暂停"
            End If
        Next
        lvSendFiles_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub btnStopSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopSend.Click
        For Each lvi As ListViewItem In lvSendFiles.SelectedItems
            ' The Hashtable gives Nothing for an item with no socket, which is then skipped.
            Dim sck As Socket = CType(htSendFileSockets(lvi.Name), Socket)
            If sck IsNot Nothing Then sck.Close()
        Next
        lvSendFiles_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub lvRevFiles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvRevFiles.SelectedIndexChanged
        btnPlayRev.Enabled = False
        btnPauseRev.Enabled = False
        btnStopRev.Enabled = False
        For Each lvi As ListViewItem In lvRevFiles.SelectedItems
            ' Waiting or paused items can start or stop, and active, queued or checking items can
            ' pause or stop.
            Select Case lvi.SubItems(2).Text
                Case "等待接收", "暂停"
                    btnPlayRev.Enabled = True
                    btnStopRev.Enabled = True
                Case "下载中", "排队中", "检查断点"
                    btnPauseRev.Enabled = True
                    btnStopRev.Enabled = True
            End Select
        Next
    End Sub

    Private Sub btnPlayRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlayRev.Click
        For Each lvi As ListViewItem In lvRevFiles.SelectedItems
            ' Acceptance is the item's colour changing from WaitColor to AcceptColor. Finished
            ' items marked with "*" are left alone.
            If lvi.ForeColor = FileSysNode.InfoColor.WaitColor AndAlso Not lvi.Name.StartsWith("*") Then
                lvi.ForeColor = FileSysNode.InfoColor.AcceptColor
            End If
        Next
        lvRevFiles_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub btnPauseRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPauseRev.Click
        For Each lvi As ListViewItem In lvRevFiles.SelectedItems
            ' Only "下载中" items are paused, even though the button is also enabled for queued and
            ' checking items.
            If lvi.SubItems(2).Text = "下载中" Then lvi.ForeColor = FileSysNode.InfoColor.WaitColor
        Next
        lvRevFiles_SelectedIndexChanged(sender, e)
    End Sub

    ''' <summary>
    ''' 等待中的项被拒绝, 正在接收的项断开连接
    ''' </summary>
    Private Sub btnStopRev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopRev.Click
        For Each lvi As ListViewItem In lvRevFiles.SelectedItems
            If lvi.SubItems(2).Text = "等待接收" Then
                ' A waiting item is refused only by setting its colour, and its socket is not
                ' closed here.
                lvi.ForeColor = FileSysNode.InfoColor.RefuseColor
            ElseIf htReciveFileSockets.ContainsKey(lvi.Name) Then
                CType(htReciveFileSockets(lvi.Name), Socket).Close()
            End If
        Next
        lvRevFiles_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub lvRevFiles_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvRevFiles.MouseDoubleClick
        btnPlayRev_Click(sender, e)
    End Sub

    Private Sub AcceptOrRefuseAll(ByVal newColor As Color)
        For Each lvi As ListViewItem In lvRevFiles.Items
            ' Only items still waiting and still in WaitColor change, so earlier single choices
            ' are kept.
            If lvi.SubItems(2).Text = "等待接收" AndAlso lvi.ForeColor = FileSysNode.InfoColor.WaitColor Then lvi.ForeColor = newColor
        Next
    End Sub

    Private Sub btnAcceptAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAcceptAll.Click
        AcceptOrRefuseAll(FileSysNode.InfoColor.AcceptColor)
    End Sub

    Private Sub btnRefuseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefuseAll.Click
        AcceptOrRefuseAll(FileSysNode.InfoColor.RefuseColor)
    End Sub

    Private Sub btnOpenSavePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenSavePath.Click
        Try
            Process.Start(cbSaveDir.Text)
        Catch ex As Exception
            PushResult(String.Format("无法打开目录 {0}: {1}", cbSaveDir.Text, ex.Message), Color.Red)
        End Try
    End Sub

    Private Sub btnDirSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDirSelect.Click
        Dim fbd As New FolderBrowserDialog
        fbd.SelectedPath = cbSaveDir.Text
        If fbd.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' A new path is placed at the top of the history unless it is already there.
            If Not cbSaveDir.Items.Contains(fbd.SelectedPath) Then cbSaveDir.Items.Insert(0, fbd.SelectedPath)
            cbSaveDir.Text = fbd.SelectedPath
            faForm.DefaultSavePath = fbd.SelectedPath
        End If
    End Sub

    Private Sub cbSaveDir_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSaveDir.Validated
        ' Validated runs when focus leaves the box, so typed paths also become the default save
        ' path.
        If Not cbSaveDir.Items.Contains(cbSaveDir.Text) Then cbSaveDir.Items.Insert(0, cbSaveDir.Text)
        faForm.DefaultSavePath = cbSaveDir.Text
    End Sub

    Private Sub cbSaveDir_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbSaveDir.SelectedIndexChanged
        If cbSaveDir.SelectedIndex = cbSaveDir.Items.Count - 1 Then
            '最后一项为 <清空历史记录>
            Do While cbSaveDir.Items.Count > 1
                cbSaveDir.Items.RemoveAt(0)
            Loop
            ' Setting -1 raises this event again, but -1 is not Count - 1 (which is 0), so the
            ' handler does not loop.
            cbSaveDir.SelectedIndex = -1
            cbSaveDir.Text = faForm.DefaultSavePath
        End If
    End Sub

    Private Sub btnClearResult_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearResult.Click
        lvResult.Items.Clear()
    End Sub

    Private Sub btnSaveResult_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveResult.Click
        Dim sfd As New SaveFileDialog
        sfd.Filter = "日志文件(*.log)|*.log"
        If sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim lines As New List(Of String)
            For Each lvi As ListViewItem In lvResult.Items
                lines.Add(lvi.Text)
            Next
            ' Only each item's text, timestamp plus message, is written, and the colours are lost.
            IO.File.WriteAllLines(sfd.FileName, lines.ToArray())
        End If
    End Sub
#End Region

End Class
End Namespace
