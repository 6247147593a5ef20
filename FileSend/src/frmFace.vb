' Shows a popup grid of face pictures above the chat form's send box; clicking one pastes it into
' the send box and closes the popup. On load the form sizes and places itself, then a worker
' thread reads each subfolder of the Face folder beside the program, adding one tab per folder and
' one clickable picture per readable file, handing each control addition to the UI thread through
' Invoke. The 25-pixel cell size is shared by picture placement, the drawn grid lines and every
' height calculation. The chat form's face button stays checked while the popup is open.
Imports System.Threading
Imports System.IO
Namespace FileSend
Public Class frmFace

    Public Sub New(ByVal fatherForm As frmChat)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        faForm = fatherForm
        faForm.btnFace.Checked = True

        ControlBox = False
    End Sub

    Private Const picWidth As Integer = 25
    Private Const picHeight As Integer = 25
    Public faForm As frmChat
    Public wCount As Integer
    Public hCount As Integer

    Class FaceNode
        Private faFaceForm As frmFace
        Private faTabPage As TabPage
        Public WithEvents picFace As PictureBox

        ''' <summary>
        ''' The spare RichTextBox pastes in whatever was on the clipboard first and copies it back
        ''' afterwards, so the user's clipboard is restored after the face image passes through it.
        ''' </summary>
        Private Sub picFace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picFace.Click
            Dim rt As New RichTextBox
            rt.Paste()

            Clipboard.SetDataObject(picFace.Image)
            faFaceForm.faForm.rtbSend.Paste()

            rt.SelectAll()
            rt.Copy()

            faFaceForm.Close()
        End Sub

        Public Sub New(ByVal fatherForm As frmFace, ByVal fatherTabPage As TabPage, _
        ByVal index As Integer, ByVal picImage As Image)
            faFaceForm = fatherForm
            faTabPage = fatherTabPage

            picFace = New PictureBox
            picFace.Width = picWidth - 1
            picFace.Height = picHeight - 1

            ' Cells fill row by row: with wCount 6, index 8 gets column 2 and row 1, so Left 50
            ' and Top 25; the 24-pixel picture leaves a 1-pixel gap for the grid lines.
            picFace.Left = (index Mod faFaceForm.wCount) * picWidth
            picFace.Top = (index \ faFaceForm.wCount) * picHeight

            picFace.Cursor = Cursors.Hand
            picFace.SizeMode = PictureBoxSizeMode.StretchImage

            picFace.Image = picImage
            ' This constructor runs on the AddTab worker thread, so the PictureBox is added to the
            ' tab page through the form's Invoke.
            fatherForm.Invoke(New frmChat.AddPictureBoxDelegate(AddressOf faTabPage.Controls.Add), New Object() {picFace})
        End Sub
    End Class

    Private Sub frmFace_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) _
    Handles MyBase.FormClosed
        faForm.btnFace.Checked = False
    End Sub

    Private Sub frmFace_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' wCount must be set here, before AddTab starts, because FaceNode divides by it to place
        ' each picture.
        wCount = Me.Width \ picWidth
        hCount = Me.Height \ picHeight

        '计算窗口高
        Me.Height = (140 \ wCount + 1) * picHeight + 20

        '计算菜单起始位置
        Dim pt As Point = faForm.PointToScreen( _
        New Point(faForm.tpChat.Left + faForm.tcChat.Left, _
        faForm.tpChat.Top + faForm.tcChat.Top + _
        faForm.rtbRecive.Top + faForm.rtbRecive.Height) _
        )
        ' pt is the screen point at the bottom of the received-text box; the popup's bottom edge
        ' is placed one toolbar height below it. The height above fits 140 faces: with wCount 8 it
        ' is (17 + 1) * 25 + 20 = 470.
        Me.Top = pt.Y - Me.Height + faForm.tsTextStyle.Height
        Me.Left = pt.X + 10
        Dim t As New Thread(AddressOf AddTab)
        t.Start()
    End Sub

    Private Delegate Sub AddTabDelegate(ByVal key As String, ByVal text As String)

    ''' <summary>
    ''' One tab for each folder under Face, named after it, holding the folder's pictures.
    ''' </summary>
    Private Sub AddTab()
        Dim faceDir As New DirectoryInfo(Path.Combine(Application.StartupPath, "Face"))
        If Not faceDir.Exists Then
            DrawNoFaceString()
            Exit Sub
        End If
        For Each di As DirectoryInfo In faceDir.GetDirectories()
            ' The folder name is both key and caption, and AddFace looks up the tab by that key.
            Invoke(New AddTabDelegate(AddressOf tcFaces.TabPages.Add), New Object() {di.Name, di.Name})
            AddFace(di)
        Next
    End Sub

    Private Sub AddFace(ByVal dirInfo As DirectoryInfo)
        Try
            Dim i As Integer = 0
            For Each f As FileInfo In dirInfo.GetFiles
                Try
                    ' A file that is not an image throws here and is skipped without advancing i,
                    ' so the grid has no holes.
                    Dim pic As Image = Image.FromFile(f.FullName)
                    Dim fac As New FaceNode(Me, tcFaces.TabPages(dirInfo.Name), i, pic)
                    i += 1
                    Application.DoEvents()
                Catch ex As Exception
                    frmMain.PushDebugMessage("Error From frmFace.AddFace")
                End Try
            Next
        Catch ex As Exception
            frmMain.PushDebugMessage("Error From frmFace.AddFace")
        End Try
    End Sub

    Private Sub DrawNoFaceString()
        ' The label replaces the tab control, covering the whole form, and states the missing
        ' folder path.
        Controls.Remove(tcFaces)

        Dim lb As New Label
        With lb
            .AutoSize = False
            .Left = 0
            .Top = 0
            .Width = Width
            .Height = Height
            .TextAlign = ContentAlignment.MiddleCenter
            .ForeColor = Color.Red
            .Text = String.Format("未找到表情文件夹 {0}\Face", Application.StartupPath)
        End With

        Invoke(New frmChat.AddLabelDelegate(AddressOf Controls.Add), New Object() {lb})
    End Sub

    Private IsClosing As Boolean
    Private Sub frmFace_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus, tcFaces.LostFocus
        ' Under Mono, Close itself takes the focus away again and would come back here.
        If IsClosing Then Exit Sub
        IsClosing = True
        Me.Close()
    End Sub

    Private Sub frmFace_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        DrawLines()
    End Sub

    Private Sub DrawLines()
        If tcFaces.SelectedTab Is Nothing Then
            Exit Sub
        End If

        ' Drawing on the tab's surface does not persist, so it is repeated on each form paint and
        ' tab change.
        Dim g As Graphics = tcFaces.SelectedTab.CreateGraphics
        Dim p As New Pen(Color.LightBlue)

        ' Lines sit one pixel above each row and column start, in the gaps FaceNode leaves.
        For i As Integer = 0 To hCount
            g.DrawLine(p, 0, i * picHeight - 1, Width, i * picHeight - 1)
        Next
        For i As Integer = 0 To wCount
            g.DrawLine(p, i * picWidth - 1, 0, i * picWidth - 1, Height)
        Next
        p.Dispose()
        g.Dispose()
    End Sub

    Private Sub tcFaces_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles tcFaces.SelectedIndexChanged
        Dim di As New DirectoryInfo(IO.Path.Combine(Application.StartupPath, "Face\" & tcFaces.SelectedTab.Text))
        ' The form only grows: 30 files with wCount 8 need (3 + 1) * 25 + 20 = 120 pixels.
        Dim h As Integer = (di.GetFiles.Length \ wCount + 1) * picHeight + 20
        If h > Height Then Height = h

        DrawLines()
    End Sub

End Class
End Namespace
