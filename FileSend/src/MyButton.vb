Namespace FileSend
''' <summary>
''' The round button of the VB forms: FileSend.MyControls.MyButton under its VB name, with the
''' designer's ButtonText and ButtonColor.
''' </summary>
Public Class MyButton
    Inherits FileSend.MyControls.MyButton

    Public Property ButtonText() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            Me.Text = value
        End Set
    End Property

    Public Property ButtonColor() As Color
        Get
            Return Me.BackColor
        End Get
        Set(ByVal value As Color)
            Me.BackColor = value
        End Set
    End Property
End Class
End Namespace
