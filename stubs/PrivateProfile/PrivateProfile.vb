' Stand-in for kernel32's GetPrivateProfileStringA and WritePrivateProfileStringA, which
' mdlRwIniFile declares and which Mono does not have. Compiled into the VB messenger off Windows
' only (App.vbproj defines PROFILE_STUB there). The ini file: "[section]" lines, then "key=value"
' lines; section and key names match without regard to case; the file is read and written in the
' system's default encoding, as the ANSI functions do.
Imports System.IO

Namespace FileSend
Module PrivateProfile
    Private ReadOnly FileLock As New Object

    ''' <summary>
    ''' Finds the line index of key in section (-1 when missing), and the index after the section's
    ''' last line (-1 when the section is missing).
    ''' </summary>
    Private Function FindKey(ByVal lines As List(Of String), ByVal section As String, ByVal key As String, ByRef sectionEnd As Integer) As Integer
        Dim inSection As Boolean = False
        sectionEnd = -1
        For i As Integer = 0 To lines.Count - 1
            Dim line As String = lines(i).Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim(), section, StringComparison.OrdinalIgnoreCase)
                If inSection Then sectionEnd = i + 1
            ElseIf inSection Then
                If line <> String.Empty Then sectionEnd = i + 1
                Dim eq As Integer = line.IndexOf("="c)
                If eq > 0 AndAlso String.Equals(line.Substring(0, eq).Trim(), key, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next
        Return -1
    End Function

    Private Function ReadLines(ByVal fileName As String) As List(Of String)
        If Not File.Exists(fileName) Then Return New List(Of String)
        Return New List(Of String)(File.ReadAllLines(fileName, Text.Encoding.Default))
    End Function

    ''' <summary>
    ''' Copies the value (or lpDefault when the key is missing) into lpReturnedString, cut to
    ''' nSize - 1 characters and followed by a NUL; returns the number of characters copied.
    ''' </summary>
    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim value As String = lpDefault
        SyncLock FileLock
            Dim lines As List(Of String) = ReadLines(lpFileName)
            Dim sectionEnd As Integer
            Dim i As Integer = FindKey(lines, lpApplicationName, lpKeyName, sectionEnd)
            If i >= 0 Then value = lines(i).Substring(lines(i).IndexOf("="c) + 1).Trim()
        End SyncLock
        If value Is Nothing Then value = String.Empty
        If value.Length > nSize - 1 Then value = value.Substring(0, nSize - 1)
        lpReturnedString = value & New String(Chr(0), Math.Max(1, lpReturnedString.Length - value.Length))
        Return value.Length
    End Function

    ''' <summary>
    ''' Sets key=value in section, adding the section or key when missing; a Nothing value deletes
    ''' the key. Returns 0 when the file cannot be written.
    ''' </summary>
    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Try
            SyncLock FileLock
                Dim lines As List(Of String) = ReadLines(lpFileName)
                Dim sectionEnd As Integer
                Dim i As Integer = FindKey(lines, lpApplicationName, lpKeyName, sectionEnd)
                If lpString Is Nothing Then
                    If i >= 0 Then lines.RemoveAt(i)
                ElseIf i >= 0 Then
                    lines(i) = lpKeyName & "=" & lpString
                ElseIf sectionEnd >= 0 Then
                    lines.Insert(sectionEnd, lpKeyName & "=" & lpString)
                Else
                    lines.Add("[" & lpApplicationName & "]")
                    lines.Add(lpKeyName & "=" & lpString)
                End If
                File.WriteAllLines(lpFileName, lines.ToArray(), Text.Encoding.Default)
            End SyncLock
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function
End Module
End Namespace
