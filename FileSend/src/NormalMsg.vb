Namespace FileSend
''' <summary>
''' Serializable user message. revTime is stored as text, not a DateTime.
''' </summary>
<Serializable()> _
Public Class NormalMsg
    ''' <summary>
    ''' 接收者
    ''' </summary>
    Public toPeople As String
    ''' <summary>
    ''' 发送者
    ''' </summary>
    Public fromPeople As String
    ''' <summary>
    ''' 消息内容
    ''' </summary>
    Public msgContent As String
    ''' <summary>
    ''' 发送时间
    ''' </summary>
    Public revTime As String
End Class
End Namespace
