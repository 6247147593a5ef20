' Adds horizontal and vertical scroll events to a list view by watching its window messages.
Namespace FileSend
Public Class MyListView
    Inherits ListView
    '定义事件
    Public Event HorizonScorlling(ByVal sender As Object, ByVal e As EventArgs)
    Public Event VerticalScorlling(ByVal sender As Object, ByVal e As EventArgs)
    Private Const WM_HSCROLL As Integer = &H114
    Private Const WM_VSCROLL As Integer = &H115
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Only WM_HSCROLL and WM_VSCROLL raise events, and their handlers run before the base list
        ' view has processed the scroll.
        Select Case m.Msg
            Case WM_HSCROLL
                RaiseEvent HorizonScorlling(Me, New EventArgs())
            Case WM_VSCROLL
                RaiseEvent VerticalScorlling(Me, New EventArgs())
        End Select
        ' Exceptions from base processing are reported through frmMain.PushDebugMessage and are
        ' not rethrown.
        Try
            MyBase.WndProc(m)
        Catch ex As Exception
            frmMain.PushDebugMessage("Error From MyListView.WndProc.")
        End Try
    End Sub
End Class
End Namespace
