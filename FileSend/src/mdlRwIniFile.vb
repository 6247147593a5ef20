' Reads and writes INI file values through the kernel32 profile-string API. ReadIni returns the
' stored value, or an empty string when none is stored. WriteIni either succeeds or throws.
Imports System.IO

Namespace FileSend
Module mdlRwIniFile
#If Not PROFILE_STUB Then
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
#End If
    Friend Function ReadIni(ByVal strSectionName As String, ByVal strKeyName As String, ByVal fileName As String) As String
        ' The value lands in a 255-character null-filled buffer; the API writes at most 254
        ' characters plus a terminator, so longer values come back cut short.
        Dim strIniValue As String = New String(Chr(0), 255)
        Dim strIniDefault As String = ""
        GetPrivateProfileString(strSectionName, strKeyName, strIniDefault, strIniValue, 255, fileName)
        ' Removing the nulls trims the unused tail of the buffer, and a missing key yields the
        ' empty default.
        Return strIniValue.Replace(Chr(0), "")
    End Function
    Friend Function WriteIni(ByVal strSectionName As String, ByVal strKeyName As String, ByVal strValue As String, ByVal fileName As String) As Boolean
        Dim intResult As Integer = WritePrivateProfileString(strSectionName, strKeyName, strValue, fileName)
        ' Failure is reported by this exception; a successful write returns True.
        If intResult = 0 Then
            Throw New IOException("配置文件写入失败。")
        End If
        Return True
    End Function
End Module
End Namespace
