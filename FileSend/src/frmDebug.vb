' Gathers debug messages from any thread into a list box, keeping the newest entry selected, and
' lets the user clear the list or save each entry as one line of a chosen log file.
Namespace FileSend
Public Class frmDebug
    Public Delegate Sub PushMsgDelegate(ByVal msg As String)
    Public Sub PushMsg(ByVal msg As String)
        If Me.Created Then
            ' Invoke runs the add on the UI thread and blocks the caller until it finishes;
            ' messages pushed before the form is created are dropped.
            Me.Invoke(New PushMsgDelegate(AddressOf _PushMsg), New Object() {msg})
        End If
    End Sub
    Private Sub _PushMsg(ByVal msg As String)
        Me.lbMsg.Items.Add(msg)
        ' Selecting the last index scrolls the newest message into view.
        Me.lbMsg.SelectedIndex = Me.lbMsg.Items.Count - 1
    End Sub
    Private Sub btnClearResult_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearResult.Click
        Me.lbMsg.Items.Clear()
    End Sub

    Private Sub btnSaveResult_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveResult.Click
        Dim sfd As New SaveFileDialog
        sfd.Filter = "日志文件(*.log)|*.log"
        If sfd.ShowDialog = DialogResult.OK Then
            ' FileMode.Create overwrites an existing file.
            Dim fs As Global.System.IO.FileStream = New Global.System.IO.FileStream(sfd.FileName, Global.System.IO.FileMode.Create, Global.System.IO.FileAccess.Write, Global.System.IO.FileShare.Write)
            Dim sw As Global.System.IO.StreamWriter = New Global.System.IO.StreamWriter(fs)
            For i As Integer = 0 To Me.lbMsg.Items.Count - 1
                sw.WriteLine(Me.lbMsg.Items(i))
            Next
            sw.Flush()
            fs.Close()
        End If
    End Sub
End Class
End Namespace
