Imports System.Drawing

Namespace FileSend.FileSysNode

    ''' <summary>
    ''' 记录信息时标题使用的颜色常量
    ''' </summary>
    ''' <remarks></remarks>
    Public Class InfoColor

        ''' <summary>
        ''' 等待状态
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared WaitColor As Color = Color.Gray
        ''' <summary>
        ''' 已接受
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared AcceptColor As Color = Color.Black
        ''' <summary>
        ''' 被拒绝
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared RefuseColor As Color = Color.Red
        ''' <summary>
        ''' 成功
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared SuccessColor As Color = Color.DarkGreen
        ''' <summary>
        ''' 失败
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ErrorColor As Color = Color.Red

    End Class

End Namespace
