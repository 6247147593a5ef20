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

    Friend WithEvents cmsSendStyle As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 按Enter键发送消息ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 按CtrlEnter键发送消息ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnOpenSavePath As System.Windows.Forms.ToolStripButton
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nsSpeed As FileSend.MyNetSpeed

#Region "Fields"


    ''' <summary>
    ''' Each call inverts the window caption once between active and inactive look. Steady flashing
    ''' needs repeated calls, and a final call with False restores the normal caption.
    ''' </summary>
    Public Declare Function FlashWindow Lib "User32.dll" (ByVal hwnd As IntPtr, ByVal bInvert As Boolean) As Boolean

    Public faForm As frmMain                                                'FileSend主窗体
    Public selfName As String                                               '本机用户名
    Public remoteIPEndPoint As IPEndPoint                                           '远程IP
    Public remoteName As String                                             '远程主机用户名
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
    Public LastRevWriteStatusTime As DateTime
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

End Class
End Namespace
