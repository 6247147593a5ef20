' Registers global hot keys for a window and routes their presses to frmMain. initHotKey must run
' first: it swaps the window's procedure for keyWndproc and keeps the old one. keyWndproc hands
' each WM_HOTKEY id to frmMain.WhenHotKeyPressDown and passes every message on to that old
' procedure. AddHotKey and DelHotKey wrap the user32 calls and return 0 off Windows.
Namespace FileSend
Module mdlRegHotKey
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" _
        (ByVal hwnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As SubClassProcDelegate) As Integer
    Private Declare Function SetWindowLongPr Lib "user32" Alias "SetWindowLongA" _
        (ByVal hwnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As IntPtr) As Integer
    Private Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" _
        (ByVal lpPrevWndFunc As Integer, ByVal hwnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function RegisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Integer
    Private Declare Function UnregisterHotKey Lib "user32" (ByVal hwnd As IntPtr, ByVal id As Integer) As Integer
    Private Const WM_HOTKEY As Integer = &H312
    Private Const GWL_WNDPROC = (-4)
    Public Delegate Function SubClassProcDelegate(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private preWinProc As Integer
    ''' <summary>
    ''' Held in a module field so the delegate given to native code is not garbage collected while
    ''' the window still calls it.
    ''' </summary>
    Private adsKeyWndproc As SubClassProcDelegate
    Private IsWinAddress As Boolean

    Public Sub initHotKey(ByVal hwnd As IntPtr)
        adsKeyWndproc = AddressOf keyWndproc
        preWinProc = SetWindowLong(hwnd, GWL_WNDPROC, adsKeyWndproc)
    End Sub
    Public Enum fskeyMod
        MOD_NONE = &H0
        ''' <summary>
        ''' Flags combine with Or: MOD_CONTROL Or MOD_SHIFT is &amp;H6.
        ''' </summary>
        MOD_ALT = &H1
        MOD_CONTROL = &H2
        MOD_SHIFT = &H4
        MOD_WIN = &H8
    End Enum
    Public Function AddHotKey(ByVal hwnd As IntPtr, ByVal keyID As Integer, ByVal modifiers As fskeyMod, ByVal KeyCode As Integer) As Integer
        If Not frmMain.IsRunOnWindows Then Return 0
        ' RegisterHotKey returns nonzero on success and 0 when the id or key combination cannot be
        ' registered.
        Return RegisterHotKey(hwnd, keyID, CInt(modifiers), KeyCode)
    End Function
    Public Function DelHotKey(ByVal hwnd As IntPtr, ByVal keyID As Integer) As Integer
        If Not frmMain.IsRunOnWindows Then Return 0
        Return UnregisterHotKey(hwnd, keyID)
    End Function
    Public Function keyWndproc(ByVal hwnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        Select Case Msg
            ' For WM_HOTKEY, wParam carries the keyID that was passed to AddHotKey.
            Case WM_HOTKEY
                '热键消息
                frmMain.WhenHotKeyPressDown(wParam)
        End Select

        Return CallWindowProc(preWinProc, hwnd, Msg, wParam, lParam)

    End Function
End Module
End Namespace
