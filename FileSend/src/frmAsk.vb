' Shows a modal choice dialog. The constructor adds one radio button per option inside gbSelect,
' preselects the last one and resizes the form to fit. Clicking a button stores its index in
' SelectIndex, cbNoAsk is mirrored into IsNoAsk, and OK or Cancel sets DialogResult, so the caller
' reads these fields after the dialog closes.
Namespace FileSend
Public Class frmAsk
    Public IsNoAsk As Boolean = False
    Public SelectIndex As Integer
    Private faForm As frmMain

    Public Sub New(ByVal title As String, ByVal context As String, ByVal ops() As String, ByVal fatherForm As frmMain)

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        If ops.Length < 1 Then
            ' With no options, the title, icon and selection are never set, and SelectIndex keeps
            ' its default of 0.
            Return
        End If
        Me.Text = title
        Me.lblContext.Text = context
        Me.faForm = fatherForm
        Me.Icon = Me.faForm.Icon

        Dim opi As AskItem = Nothing
        For i As Integer = 0 To ops.Length - 1
            opi = New AskItem(ops(i), i, Me)
        Next
        ' Setting Checked in code does not raise Click, so SelectIndex is assigned directly.
        opi.rbItem.Checked = True
        SelectIndex = opi.i
        ' Grows the form by the gap between the last button's bottom edge plus a 5-pixel margin
        ' and the group box's current height.
        Me.Height += opi.rbItem.Top + opi.rbItem.Height + 5 - gbSelect.Height
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Class AskItem
        Public WithEvents rbItem As RadioButton
        Private faForm As frmAsk
        Public i As Integer

        Public Sub New(ByVal Text As String, ByVal index As Integer, ByVal fatherForm As frmAsk)
            Me.rbItem = New RadioButton
            Me.rbItem.Text = Text
            Me.i = index
            Me.faForm = fatherForm
            Me.rbItem.Left = 10
            ' Stacks the buttons one pixel apart, so index 2 sits at 2*(Height+1)+10.
            Me.rbItem.Top = Me.i * (Me.rbItem.Height + 1) + 10
            Me.faForm.gbSelect.Controls.Add(Me.rbItem)
        End Sub

        Private Sub rbItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbItem.Click
            Me.faForm.SelectIndex = Me.i
        End Sub
    End Class

    Private Sub cbNoAsk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbNoAsk.CheckedChanged
        Me.IsNoAsk = Me.cbNoAsk.Checked
    End Sub
End Class
End Namespace
