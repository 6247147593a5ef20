Namespace FileSend
''' <summary>
''' The progress bar of the VB forms and transfer threads: FileSend.MyControls.MyProgressBar under
''' its VB name.
''' </summary>
Public Class MyProgressBar
    Inherits FileSend.MyControls.MyProgressBar
End Class
End Namespace
