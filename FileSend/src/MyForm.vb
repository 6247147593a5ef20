Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.Serialization.Formatters.Binary

Namespace FileSend
''' <summary>
''' The skinned window of the VB forms: FileSend.MyControls.MyForm under its VB name, with the skin
''' files (Skin\*.gz) the settings dialog lists, previews and loads.
''' </summary>
Public Class MyForm
    Inherits FileSend.MyControls.MyForm

    Private Declare Function _ReleaseDC Lib "user32" Alias "ReleaseDC" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    'libgdiplus 的 Graphics.GetHdc 给出的 hdc 就是该 Graphics 本身
    Private Declare Function GdipReleaseDC Lib "gdiplus" (ByVal graphics As IntPtr, ByVal hDC As IntPtr) As Integer

    ''' <summary>
    ''' Skin file content: a gzip of the BinaryFormatter image of this class.
    ''' </summary>
    <Serializable()> _
    Public Class SkinDataClass
        Public AuthorName As String
        Public TopicImage As Image

        ''' <summary>
        ''' Nothing when the file cannot be read or is not a skin.
        ''' </summary>
        Public Shared Function FromSkinFile(ByVal fileName As String) As SkinDataClass
            Try
                Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Using gz As New GZipStream(fs, CompressionMode.Decompress)
                        Return TryCast(New BinaryFormatter().Deserialize(gz), SkinDataClass)
                    End Using
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class

    Private Shared IsLockRefrush As Boolean

    Public Shared Function LoadSkinFromFile(ByVal fileName As String) As Boolean
        Dim SkinData As SkinDataClass = SkinDataClass.FromSkinFile(fileName)
        If SkinData Is Nothing OrElse SkinData.TopicImage Is Nothing Then
            Return False
        End If
        topicImage = SkinData.TopicImage
        RefrushAllForms()
        Return True
    End Function

    Public Shared Sub LockFormRefrush()
        IsLockRefrush = True
    End Sub

    Public Shared Sub UnLockFormRefrush()
        IsLockRefrush = False
    End Sub

    Public Shared Sub RefrushAllForms()
        If IsLockRefrush Then Exit Sub
        For Each frm As Form In Application.OpenForms
            If TypeOf frm Is FileSend.MyControls.MyForm Then frm.Invalidate(True)
        Next
    End Sub

    Protected Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
        If Not frmMain.IsRunOnWindows Then Return If(GdipReleaseDC(hDC, hDC) = 0, 1, 0)
        Return _ReleaseDC(hWnd, hDC)
    End Function
End Class
End Namespace
