Imports Microsoft.Win32
Imports System.IO

Namespace FileSend
''' <summary>
''' Resolves icons for files and standard folders from shell32's ExtractIconEx, substituting blank
''' bitmap icons when not running on Windows. The file functions first take shell32 icon 0 as a
''' fallback, then choose the source by extension: the executable itself, the DefaultIcon registered
''' for the extension, or the fallback. Every failure path returns the fallback. Extracted handles
''' are cloned into owned icons and then destroyed through DestroyIcons.
''' </summary>
Module mdlGetIconFromFile
    '调用用户的API
    Private Declare Function DrawIcon Lib "user32" (ByVal hdc As Long, ByVal x As Long, ByVal y As Long, ByVal hIcon As Long) As Long
    '调用用户提取图标的API
    Private Declare Function ExtractIconEx Lib "shell32" Alias "ExtractIconEx" (ByVal lpszFile As String, ByVal niconIndex As Integer, ByRef phiconLarge As IntPtr, ByRef phiconSmall As IntPtr, ByVal nIcons As Integer) As Long
    ' Off Windows there is no shell32: every icon is a blank one.
    Private ReadOnly BlankLargeIcon As IntPtr = New Bitmap(32, 32).GetHicon()
    ''' <summary>
    ''' Both blank handles are created once, when the module is first used, and every call shares
    ''' them.
    ''' </summary>
    Private ReadOnly BlankSmallIcon As IntPtr = New Bitmap(16, 16).GetHicon()
    ''' <summary>
    ''' Off Windows both out handles get the blanks and 1 is returned as the icon count; on Windows
    ''' the call goes straight to ExtractIconEx.
    ''' </summary>
    Private Function ExtractIcon(ByVal lpszFile As String, ByVal niconIndex As Integer, ByRef phiconLarge As IntPtr, ByRef phiconSmall As IntPtr, ByVal nIcons As Integer) As Long
        If Not frmMain.IsRunOnWindows Then
            phiconLarge = BlankLargeIcon
            phiconSmall = BlankSmallIcon
            Return 1
        End If
        Return ExtractIconEx(lpszFile, niconIndex, phiconLarge, phiconSmall, nIcons)
    End Function
    '释放内存中图标所占的资源
    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Long
    ''' <summary>
    ''' Icon.FromHandle does not own its handle, so callers hand out a Clone, which owns a copy, and
    ''' then destroy both extracted handles here. Off Windows they are the shared blank ones and stay.
    ''' </summary>
    Private Sub DestroyIcons(ByRef hLarge As IntPtr, ByRef hSmall As IntPtr)
        ' Zero handles are skipped, so only handles that were actually extracted get destroyed.
        If frmMain.IsRunOnWindows Then
            If hLarge <> IntPtr.Zero Then DestroyIcon(hLarge)
            If hSmall <> IntPtr.Zero Then DestroyIcon(hSmall)
        End If
        ' Resetting to zero means a later DestroyIcons on the same variables, such as the one in
        ' Finally, cannot destroy these handles a second time.
        hLarge = IntPtr.Zero
        hSmall = IntPtr.Zero
    End Sub
    '获取全路径的大图标
    Friend Function getLargeIconFromFIle(fileName As String, iconIndex As Integer) As System.Drawing.Icon
        '获取默认图标

        Dim shellPath As String
        shellPath = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.System), "shell32.dll")
        '第二个图标为空白图标
        Dim hl As IntPtr = IntPtr.Zero
        Dim hsh As IntPtr = IntPtr.Zero
        Call ExtractIcon(shellPath, 0, hl, hsh, 1)
        ' The clone is taken before DestroyIcons runs, so the fallback stays valid after its
        ' source handles are gone.
        Dim empty As Icon = Icon.FromHandle(hl).Clone()
        DestroyIcons(hl, hsh)

        ' Compared in lower case, as Windows names extensions in any case.
        Dim extension As String = My.Computer.FileSystem.GetFileInfo(fileName).Extension.ToLower
        Try
            ' No extension and .lnk (the final Else) return the fallback; .exe uses the file
            ' itself; any other extension is looked up in the registry.
            If extension = "" Then
                Return empty
            ElseIf extension <> ".exe" And extension <> ".lnk" Then
                Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.ClassesRoot
                Using extKey As RegistryKey = key.OpenSubKey(extension, False)
                    If extKey IsNot Nothing Then

                        ' The extension key's default value names the type key, whose DefaultIcon
                        ' default value is "path,index". For example, "C:\a.dll,3" gives file C:\a.dll
                        ' and index 3. A missing key or a value with no comma throws, and the Catch
                        ' returns the fallback. Each opened key is closed again.
                        Using typeKey As RegistryKey = key.OpenSubKey(extKey.GetValue("").ToString, False), iconKey As RegistryKey = typeKey.OpenSubKey("DefaultIcon", False)
                            Dim strDefaultIcon As String = iconKey.GetValue("").ToString
                            Dim iconParts() As String = strDefaultIcon.Split(",")
                            fileName = iconParts(0)
                            iconIndex = Integer.Parse(iconParts(1))
                        End Using
                    End If
                End Using
            ElseIf extension = ".exe" Then
                ' A missing executable gets shell32 icon 2 instead.
                If Not File.Exists(fileName) Then
                    fileName = shellPath
                    iconIndex = 2
                End If
            Else
                Return empty
            End If
            ' Extracts one icon from the resolved file and index, whether that came from the
            ' registry, the .exe itself or shell32.
            ExtractIcon(fileName, iconIndex, hl, hsh, 1)
            ' A zero small handle is treated as a failed extraction.
            If hsh = IntPtr.Zero Then
                Return empty
            End If
            ' The clone is made before Finally destroys both extracted handles.
            Return Icon.FromHandle(hl).Clone()
        Catch ex As Exception
            Return empty
        Finally
            DestroyIcons(hl, hsh)
        End Try

    End Function
    '获取全路径的小图标
    Friend Function getSmallIconFromFIle(fileName As String, iconIndex As Integer) As System.Drawing.Icon
        '获取默认图标

        Dim shellPath As String
        shellPath = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.System), "shell32.dll")
        '第二个图标为空白图标
        Dim hl As IntPtr = IntPtr.Zero
        Dim hsh As IntPtr = IntPtr.Zero
        Call ExtractIcon(shellPath, 0, hl, hsh, 1)
        ' Mirrors getLargeIconFromFIle step for step, but the fallback and the result are built
        ' from the small handle.
        Dim empty As Icon = Icon.FromHandle(hsh).Clone()
        DestroyIcons(hl, hsh)

        Dim extension As String = My.Computer.FileSystem.GetFileInfo(fileName).Extension.ToLower
        Try
            If extension = "" Then
                Return empty
            ElseIf extension <> ".exe" And extension <> ".lnk" Then
                Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.ClassesRoot
                Using extKey As RegistryKey = key.OpenSubKey(extension, False)
                    If extKey IsNot Nothing Then

                        ' The same registry walk as in the large variant; the Catch below covers
                        ' missing keys and malformed values.
                        Using typeKey As RegistryKey = key.OpenSubKey(extKey.GetValue("").ToString, False), iconKey As RegistryKey = typeKey.OpenSubKey("DefaultIcon", False)
                            Dim strDefaultIcon As String = iconKey.GetValue("").ToString
                            Dim iconParts() As String = strDefaultIcon.Split(",")
                            fileName = iconParts(0)
                            iconIndex = Integer.Parse(iconParts(1))
                        End Using
                    End If
                End Using
            ElseIf extension = ".exe" Then
                If Not File.Exists(fileName) Then
                    fileName = shellPath
                    iconIndex = 2
                End If
            Else
                Return empty
            End If

            ExtractIcon(fileName, iconIndex, hl, hsh, 1)
            If hsh = IntPtr.Zero Then
                Return empty
            End If
            Return Icon.FromHandle(hsh).Clone()
        Catch ex As Exception
            Return empty
        Finally
            DestroyIcons(hl, hsh)
        End Try
    End Function
    '获取windows默认文件夹图标
    Friend Function getLargeFolderIcon() As System.Drawing.Icon
        Dim shellPath As String
        Dim hLIcon As IntPtr = IntPtr.Zero
        Dim hSIcon As IntPtr = IntPtr.Zero

        shellPath = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.System), "shell32.dll")
        ' Index 3 of shell32 supplies the folder icon; the icon wraps the extracted handle
        ' directly, without Clone or DestroyIcons.
        ExtractIcon(shellPath, 3, hLIcon, hSIcon, 1)

        Return Icon.FromHandle(hLIcon)
    End Function
    '获取小文件夹
    Friend Function getSmallFolderIcon() As System.Drawing.Icon
        Dim shellPath As String
        Dim hLIcon As IntPtr = IntPtr.Zero
        Dim hSIcon As IntPtr = IntPtr.Zero

        shellPath = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.System), "shell32.dll")
        ExtractIcon(shellPath, 3, hLIcon, hSIcon, 1)

        ' Only the small handle is used here.
        Return Icon.FromHandle(hSIcon)
    End Function
    '获取小打开的文件夹
    Friend Function getSmallOpenFolderIcon() As System.Drawing.Icon
        Dim shellPath As String
        Dim hLIcon As IntPtr = IntPtr.Zero
        Dim hSIcon As IntPtr = IntPtr.Zero

        shellPath = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.System), "shell32.dll")
        ' Index 4 of shell32 supplies the open folder icon; only its small handle is returned.
        ExtractIcon(shellPath, 4, hLIcon, hSIcon, 1)

        Return Icon.FromHandle(hSIcon)

    End Function
End Module
End Namespace
