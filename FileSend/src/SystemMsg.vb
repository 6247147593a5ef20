' Serializable container for a system message's text and its msgUrl string.
Namespace FileSend
<Serializable()> _
Public Class SystemMsg
    ''' <summary>
    ''' 消息内容
    ''' </summary>
    Public msgContent As String
    Public msgUrl As String
End Class
End Namespace
