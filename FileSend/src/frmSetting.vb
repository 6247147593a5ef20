' Shows the application's settings in a dialog, lets the user edit them, and writes them back to
' the main form on Apply or OK. The constructor copies values from the main form (`faForm`) and
' from shared members of `frmMain` into the controls. `btnApply_Click` copies them back,
' re-registers the two global hotkeys, reloads the global skin and updates the autorun registry
' value. Hotkey capture in the two hotkey text boxes runs through the Click, KeyDown and KeyUp
' handlers, which share the per-box key, modifier and "captured" fields. Skin previews borrow the
' global skin state in `MyForm` and must restore it before refreshing is unlocked.
Imports Microsoft.Win32
Imports System.IO
Imports System.Net

Namespace FileSend
Public Class frmSetting
    Inherits FileSend.MyForm

    ''' <summary>
    ''' Main form that this dialog reads settings from and writes them back to; every read and write
    ''' goes through this reference or through shared members of `frmMain`.
    ''' </summary>
    Public faForm As frmMain
    ''' <summary>
    ''' Pending head icon. It starts as the main form's icon, is replaced by
    ''' `btnChangeHeadIcon_Click` with a copy scaled to `UserHeadIconSize`, and is compared with the
    ''' main form's icon in Apply.
    ''' </summary>
    Public UserHeadIconFile As Image
    ''' <summary>
    ''' Run key path, opened under `HKEY_LOCAL_MACHINE`; a value under it holds the command line
    ''' that Windows starts at logon.
    ''' </summary>
    Const autoRunKeyPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"

    ''' <summary>
    ''' `ChangeUserInfo` opens the dialog on the user-info tab instead of the designer's default
    ''' tab.
    ''' </summary>
    Public Sub New(ByVal fatherForm As frmMain, Optional ByVal ChangeUserInfo As Boolean = False)

        ' 调用设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。
        faForm = fatherForm

        txtDefaultSaveDir.Text = faForm.DefaultSavePath
        nudMaxTaskCount.Value = frmMain.MaxTasksCount
        nudDiskCache.Value = frmMain.DiskCache
        If frmMain.IsNoticeUpdate Then
            rbNoticeUpdate.Checked = True
        Else
            rbNoUpdate.Checked = True
        End If

        If frmMain.IsDefaultOpenFileSendForm Then
            rbOpenFileSendForm.Checked = True
        Else
            rbOpenChatForm.Checked = True
        End If

        If faForm.IsSerachOnlineUser Then
            cbIsSearchOnlineUser.Checked = True
        Else
            cbIsSearchOnlineUser.Checked = False
        End If

        lbBlackList.Items.AddRange(faForm.IPBlackList.ToArray)

        Select Case frmMain.WhenClickCloseButton
            Case frmMain.WhenClickClose.Minimize
                rbWhenClickCloseMinmize.Checked = True
            Case frmMain.WhenClickClose.Exit_
                rbWhenClickCloseExit.Checked = True
            Case frmMain.WhenClickClose.Ask
                rbWhenClickCloseAsk.Checked = True
        End Select
        cbTopMost.Checked = faForm.TopMost

        ' "Default" marks the built-in hotkey. Any other string is shown as the custom hotkey
        ' text, and its saved key and modifiers stand until a new combination is typed.
        If faForm.ShowMainFormHotKeyStr = "Default" Then
            rbShowMainformDefault.Checked = True
        Else
            rbShowMainFormUser.Checked = True
            txtShowMainFormHotKey.Text = faForm.ShowMainFormHotKeyStr
            ShowMainFormHotKey = faForm.ShowMainFormHotKey
            ShowMainFormHotKeyM = faForm.ShowMainFormHotKeyM
        End If

        If faForm.CutScreenHotKeyStr = "Default" Then
            rbCutScreenDefault.Checked = True
        Else
            rbCutScreenUser.Checked = True
            txtCutScreenHotKey.Text = faForm.CutScreenHotKeyStr
            CutScreenHotKey = faForm.CutScreenHotKey
            CutScreenHotKeyM = faForm.CutScreenHotKeyM
        End If

        If faForm.IsClickEnterSendMessage Then
            rbSendMessageEnter.Checked = True
        Else
            rbSendMessageEnter.Checked = False
        End If

        txtNickName.Text = frmMain.lblUserName.Text
        txtPersonalNote.Text = frmMain.lblPersonalNote.Text
        pbHeadIcon.Image = frmMain.pbUser.Image
        With faForm
            ' Whole days only; the rest is shown as hours. For example, 1.75 days gives 1 and 18.
            lblOnlineTimeSpan.Text = _
                String.Format("{0}天 {1}时 {2}分 {3}秒", _
                              .OnlineTimeSpan.Days, _
                              .OnlineTimeSpan.Hours, _
                              .OnlineTimeSpan.Minutes, _
                              .OnlineTimeSpan.Seconds)
        End With

        If ChangeUserInfo Then
            tcSetting.SelectTab(tpUserInfo)
        End If

        ' The folder button gets the system's small open-folder icon instead of a designer image.
        btnDirSelect.Image = getSmallOpenFolderIcon.ToBitmap

        UserHeadIconFile = faForm.UserHeadIconFile
        ' Only `*.gz` files in the `Skin` folder beside the executable are listed, and only those
        ' that `SkinDataClass.FromSkinFile` can parse; invalid files are skipped without a
        ' message.
        Dim SkinDir As New DirectoryInfo(Application.StartupPath & "\Skin")
        If SkinDir.Exists Then
            Dim fis() As FileInfo = SkinDir.GetFiles("*.gz")
            For Each fi As FileInfo In fis
                If MyForm.SkinDataClass.FromSkinFile(fi.FullName) IsNot Nothing Then
                    lbSkins.Items.Add(fi.Name)
                End If
            Next
        End If
        ' `IndexOf` returns -1 when the saved skin name is not in the list, which leaves nothing
        ' selected. Setting the index raises `SelectedIndexChanged` and so builds the first
        ' preview.
        lbSkins.SelectedIndex = lbSkins.Items.IndexOf(faForm.SkinFileName)

        Dim autoRunStr As String = String.Empty
        ' The Run value is read only when `IsRunOnWindows` is set; otherwise `autoRunStr` stays
        ' empty and the box starts unchecked.
        If frmMain.IsRunOnWindows Then
            Dim subKey As RegistryKey = My.Computer.Registry.LocalMachine
            subKey = subKey.OpenSubKey(autoRunKeyPath, False)
            autoRunStr = subKey.GetValue("小驴快运")
        End If
        ' Autorun counts as on only when the value is exactly the current executable path followed
        ' by " -Setup". A value that points at another install location leaves the box unchecked.
        If autoRunStr <> String.Empty AndAlso autoRunStr = Application.ExecutablePath & " -Setup" Then
            cbAutoRun.Checked = True
        Else
            cbAutoRun.Checked = False
        End If
        ' The initial state is kept in `Tag` so that Apply writes the registry only when the user
        ' actually toggles the box.
        cbAutoRun.Tag = cbAutoRun.Checked

        ' Tab pages are given the form's back colour so that skinned forms show no default page
        ' colour.
        For Each tp As TabPage In tcSetting.TabPages
            tp.BackColor = Me.BackColor
        Next
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' OK is Apply followed by Close, so both buttons share one write-back path.
        btnApply_Click(sender, e)
        Me.Close()
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ' An empty or whitespace nickname, or one containing a backslash, stops Apply before
        ' anything is written. The user is sent back to the nickname box.
        If txtNickName.Text.Trim = String.Empty Then
            MessageBox.Show("用户昵称不能为空,请重新输入!", "请输入", MessageBoxButtons.OK, MessageBoxIcon.Information)
            tcSetting.SelectTab(tpUserInfo)
            txtNickName.Focus()
            Return
        ElseIf txtNickName.Text.Contains("\") Then
            MessageBox.Show("用户昵称中不能包括'\'符号,请重新输入!", "请输入", MessageBoxButtons.OK, MessageBoxIcon.Information)
            tcSetting.SelectTab(tpUserInfo)
            txtNickName.Focus()
            Return
        End If

        Dim userInfoChanged As Boolean = False
        Dim userHeadIconChanged As Boolean = False
        ' The icons are compared by their Base64 encodings, so choosing a picture counts as a
        ' change only when its encoded content differs from the current one.
        If FileSysNode.FileSystem.ToBase64String(faForm.UserHeadIconFile) <> FileSysNode.FileSystem.ToBase64String(UserHeadIconFile) Then
            faForm.UserHeadIconFile = UserHeadIconFile
            faForm.pbUser.Image = pbHeadIcon.Image
            userHeadIconChanged = True
            frmMain.PushDebugMessage("UserIconChanged.")
        End If
        If faForm.lblUserName.Text <> txtNickName.Text Then
            faForm.lblUserName.Text = txtNickName.Text
            userInfoChanged = True
        End If
        If faForm.lblPersonalNote.Text <> txtPersonalNote.Text Then
            faForm.lblPersonalNote.Text = txtPersonalNote.Text
            userInfoChanged = True
        End If

        ' A changed name or note is broadcast as an `Online` message with this client's TCP
        ' listener port, so peers refresh their view. Every open chat window also gets the new
        ' name.
        If userInfoChanged Then
            faForm.BroadcastSelf(frmMain.SelfInfoClass.UDPType.Online, faForm.getTcpListenerPort)
            For Each cf As frmChat In faForm.OpenedChatForms.Values
                cf.lblSelfUser.Text = txtNickName.Text
                cf.selfName = txtNickName.Text
            Next
        End If

        ' A changed icon is pushed to all peers and then redrawn locally.
        If userHeadIconChanged Then
            faForm.SendIconToAll()
            faForm.RefreshSelfIcon()
        End If

        faForm.DefaultSavePath = txtDefaultSaveDir.Text
        frmMain.MaxTasksCount = nudMaxTaskCount.Value
        frmMain.DiskCache = nudDiskCache.Value
        faForm.IsNoticeUpdate = rbNoticeUpdate.Checked
        faForm.IsDefaultOpenFileSendForm = rbOpenFileSendForm.Checked
        faForm.IsSerachOnlineUser = cbIsSearchOnlineUser.Checked
        ' The blacklist is rebuilt from the list box rather than merged, so removals made in the
        ' dialog take effect too.
        faForm.IPBlackList.Clear()
        For Each ip As String In lbBlackList.Items
            faForm.IPBlackList.Add(ip)
        Next

        ' Exactly one of the three radio buttons is expected to be checked; if none were, the
        ' previous close behaviour would be kept.
        If rbWhenClickCloseMinmize.Checked Then
            faForm.WhenClickCloseButton = frmMain.WhenClickClose.Minimize
        ElseIf rbWhenClickCloseExit.Checked Then
            faForm.WhenClickCloseButton = frmMain.WhenClickClose.Exit_
        ElseIf rbWhenClickCloseAsk.Checked Then
            faForm.WhenClickCloseButton = frmMain.WhenClickClose.Ask
        End If
        faForm.TopMost = cbTopMost.Checked

        ' Hotkey id 0 is "show main form" and id 1 is "screen capture". Each id is unregistered
        ' before it is registered again, so Apply can be pressed repeatedly. The default for id 0
        ' is Ctrl+Alt+X.
        DelHotKey(faForm.toRegObject.Handle, 0)
        If rbShowMainformDefault.Checked Then
            faForm.ShowMainFormHotKeyStr = "Default"
            AddHotKey(faForm.toRegObject.Handle, 0, fskeyMod.MOD_ALT + fskeyMod.MOD_CONTROL, Keys.X)
        Else
            faForm.ShowMainFormHotKeyStr = txtShowMainFormHotKey.Text
            ' Uses the key and modifiers captured in KeyUp. If nothing was typed in this session,
            ' they are the saved ones.
            faForm.ShowMainFormHotKey = ShowMainFormHotKey
            faForm.ShowMainFormHotKeyM = ShowMainFormHotKeyM
            AddHotKey(faForm.toRegObject.Handle, 0, ShowMainFormHotKeyM, ShowMainFormHotKey)
        End If

        ' Same steps for the screen-capture hotkey, whose default is Ctrl+Alt+S.
        DelHotKey(faForm.toRegObject.Handle, 1)
        If rbCutScreenDefault.Checked Then
            faForm.CutScreenHotKeyStr = "Default"
            AddHotKey(faForm.toRegObject.Handle, 1, fskeyMod.MOD_ALT + fskeyMod.MOD_CONTROL, Keys.S)
        Else
            faForm.CutScreenHotKeyStr = txtCutScreenHotKey.Text
            faForm.CutScreenHotKey = CutScreenHotKey
            faForm.CutScreenHotKeyM = CutScreenHotKeyM
            AddHotKey(faForm.toRegObject.Handle, 1, CutScreenHotKeyM, CutScreenHotKey)
        End If

        If rbSendMessageEnter.Checked Then
            faForm.IsClickEnterSendMessage = True
        Else
            faForm.IsClickEnterSendMessage = False
        End If

        ' The selected skin becomes the global skin and every form is repainted with it. If the
        ' skin file fails to load, `LoadSkinFromText` records "Default" in `SkinFileName`.
        faForm.SkinFileName = lbSkins.SelectedItem
        LoadSkinFromText(faForm.SkinFileName)
        MyForm.RefrushAllForms()

        ' Writing under `HKEY_LOCAL_MACHINE` opens the key writable. Removing a value that is
        ' already absent throws, and that exception is swallowed so Apply can finish.
        If cbAutoRun.Checked <> CBool(cbAutoRun.Tag) AndAlso frmMain.IsRunOnWindows Then
            Dim subKey As RegistryKey = My.Computer.Registry.LocalMachine
            subKey = subKey.OpenSubKey(autoRunKeyPath, True)
            If cbAutoRun.Checked Then
                subKey.SetValue("小驴快运", Application.ExecutablePath & " -Setup")
            Else
                Try
                    subKey.DeleteValue("小驴快运")
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    Private Sub btnDirSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDirSelect.Click
        ' The chosen folder only fills the text box; it is stored when Apply runs.
        Dim fbd As New FolderBrowserDialog
        If fbd.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtDefaultSaveDir.Text = fbd.SelectedPath
        End If
    End Sub

    Private Sub btnChangeHeadIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeHeadIcon.Click
        Dim ofd As New OpenFileDialog
        With ofd
            .Filter = "JPEG图像(*.JPG)|*.jpg|Windows 位图(*.BMP)|*.bmp|GIF 图像(*.GIF)|*.gif|ICON 图标文件(*.ICO)|*.ico|PNG 图像(*.PNG)|*.png|TIFF 图像(*.TIF)|*.tif|所有图像文件(*.JPG;*.BMP;*.GIF;*.ICO;*.PNG;*.TIF)|*.jpg;*.bmp;*.gif;*.ico;*.png;*.tif"
            ' Index 7 selects the last filter entry, "all image files", because filter indexes are
            ' 1-based.
            .FilterIndex = 7
        End With
        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                ' The preview box shows the full-size picture, while the pending icon is a new
                ' `Bitmap` scaled to `UserHeadIconSize`. Nothing reaches the main form until
                ' Apply.
                pbHeadIcon.Image = Drawing.Image.FromFile(ofd.FileName)
                Dim newHeadIcon As New Bitmap(pbHeadIcon.Image, faForm.UserHeadIconSize)
                UserHeadIconFile = newHeadIcon
            Catch ex As Exception
                MessageBox.Show(String.Format("文件 {0} 不是有效的图像文件!", ofd.FileName), "文件内容不匹配", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If
    End Sub

    Private Sub rbShowMainFormUser_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbShowMainFormUser.CheckedChanged
        ' The custom hotkey box can be edited only while the custom option is selected.
        If rbShowMainFormUser.Checked Then
            txtShowMainFormHotKey.ReadOnly = False
        Else
            txtShowMainFormHotKey.ReadOnly = True
        End If
    End Sub

    Private Sub rbCutScreenUser_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCutScreenUser.CheckedChanged, _
                                                                                                                   rbSendMessageEnter.CheckedChanged
        ' Mirrors the show-main-form handler for the screen-capture hotkey box.
        If rbCutScreenUser.Checked Then
            txtCutScreenHotKey.ReadOnly = False
        Else
            txtCutScreenHotKey.ReadOnly = True
        End If
    End Sub

    ''' <summary>
    ''' Clicking an editable hotkey box clears it and resets that box's "captured" flag, so the next
    ''' key combination is recorded again.
    ''' </summary>
    Private Sub txtHotKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShowMainFormHotKey.Click, _
                                                                                                    txtCutScreenHotKey.Click
        Dim tb As TextBox = CType(sender, TextBox)
        If tb.Equals(txtShowMainFormHotKey) Then
            If rbShowMainFormUser.Checked Then tb.ReadOnly = False
        ElseIf tb.Equals(txtCutScreenHotKey) Then
            If rbCutScreenUser.Checked Then tb.ReadOnly = False
        End If
        ' Read-only boxes are left untouched, so clicking while the default option is selected
        ' does not wipe the shown text.
        If tb.ReadOnly = False Then
            tb.Text = String.Empty
            If tb.Equals(txtShowMainFormHotKey) Then
                IsShowMainFormInputHotKey = False
            ElseIf tb.Equals(txtCutScreenHotKey) Then
                IsCutScreenInputHotKey = False
            End If
        End If
    End Sub

    Private Sub txtHotKey_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShowMainFormHotKey.GotFocus, _
                                                                                                txtCutScreenHotKey.GotFocus
        Dim tb As TextBox = CType(sender, TextBox)
        ' Selecting all the text lets the next key press visibly replace it.
        tb.SelectAll()
    End Sub

    Private Sub txtHotKey_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtShowMainFormHotKey.LostFocus, _
                                                                                                       txtCutScreenHotKey.LostFocus
        Dim tb As TextBox = CType(sender, TextBox)
        ' An empty box shows the placeholder "无" when it loses focus. Only the displayed text
        ' changes; the stored key and modifiers do not.
        If tb.Text = "" Then tb.Text = "无"
    End Sub

    Private Sub txtHotKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
        txtShowMainFormHotKey.KeyDown, _
        txtCutScreenHotKey.KeyDown
        ' Once a combination has been captured, further keys are ignored until the box is clicked
        ' again.
        If sender.Equals(txtShowMainFormHotKey) Then
            If IsShowMainFormInputHotKey Then
                Exit Sub
            End If
        ElseIf sender.Equals(txtCutScreenHotKey) Then
            If IsCutScreenInputHotKey Then
                Exit Sub
            End If
        End If
        ' While keys are held down, the box shows only the modifiers pressed so far. Marking the
        ' event handled stops the raw key from being typed into the box.
        CheckMod(sender, e)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Rewrites the box text from the modifier flags in a fixed order, Ctrl then Alt then Shift;
    ''' for example, Ctrl and Shift held gives "Ctrl + Shift + ".
    ''' </summary>
    Private Sub CheckMod(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim tb As TextBox = CType(sender, TextBox)
        tb.Text = ""
        If e.Control Then tb.Text &= "Ctrl + "
        If e.Alt Then tb.Text &= "Alt + "
        If e.Shift Then tb.Text &= "Shift + "
    End Sub

    ''' <summary>
    ''' Capture state for the two custom hotkeys: the key code, the modifier sum passed to
    ''' `AddHotKey`, and a flag that is set once a full combination has been recorded.
    ''' </summary>
    Private ShowMainFormHotKey As Integer
    Private ShowMainFormHotKeyM As Integer
    Private IsShowMainFormInputHotKey As Boolean = False
    Private ShowMainFormHotKeyStr As String = ""
    Private CutScreenHotKey As Integer
    Private CutScreenHotKeyM As Integer
    Private IsCutScreenInputHotKey As Boolean = False
    Private CutScreenHotKeyStr As String = ""

    Private Sub txtHotKey_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
           txtShowMainFormHotKey.KeyUp, _
           txtCutScreenHotKey.KeyUp
        Dim tb As TextBox = CType(sender, TextBox)
        If tb.Equals(txtShowMainFormHotKey) Then
            If IsShowMainFormInputHotKey Then Exit Sub
        ElseIf sender.Equals(txtCutScreenHotKey) Then
            If IsCutScreenInputHotKey Then Exit Sub
        End If

        ' The key code is stored and the modifiers are reset before the modifier-only check.
        ' Releasing a lone Ctrl therefore leaves that key stored but keeps capture open for the
        ' real key.
        If tb.Equals(txtShowMainFormHotKey) Then
            ShowMainFormHotKey = e.KeyCode
            ShowMainFormHotKeyM = fskeyMod.MOD_NONE
        ElseIf tb.Equals(txtCutScreenHotKey) Then
            CutScreenHotKey = e.KeyCode
            CutScreenHotKeyM = fskeyMod.MOD_NONE
        End If
        CheckMod(sender, e)

        ' `Keys.Menu` is the Alt key. Releasing Shift, Ctrl or Alt by itself never completes a
        ' capture.
        If e.KeyCode = Keys.ShiftKey Or _
            e.KeyCode = Keys.ControlKey Or _
            e.KeyCode = Keys.Menu Then Exit Sub
        ' Modifiers are added to `MOD_NONE`. For example, releasing K while Ctrl and Alt are held
        ' stores K with `MOD_CONTROL + MOD_ALT` and shows "Ctrl + Alt + K".
        If e.Control Then
            If tb.Equals(txtShowMainFormHotKey) Then
                ShowMainFormHotKeyM += fskeyMod.MOD_CONTROL
            ElseIf tb.Equals(txtCutScreenHotKey) Then
                CutScreenHotKeyM += fskeyMod.MOD_CONTROL
            End If
        End If
        If e.Alt Then
            If tb.Equals(txtShowMainFormHotKey) Then
                ShowMainFormHotKeyM += fskeyMod.MOD_ALT
            ElseIf tb.Equals(txtCutScreenHotKey) Then
                CutScreenHotKeyM += fskeyMod.MOD_ALT
            End If
        End If
        If e.Shift Then
            If tb.Equals(txtShowMainFormHotKey) Then
                ShowMainFormHotKeyM += fskeyMod.MOD_SHIFT
            ElseIf tb.Equals(txtCutScreenHotKey) Then
                CutScreenHotKeyM += fskeyMod.MOD_SHIFT
            End If
        End If
        ' Setting the flag makes the KeyUp events of the modifiers released afterwards return
        ' early, so they cannot overwrite the captured combination.
        If sender.Equals(txtShowMainFormHotKey) Then
            IsShowMainFormInputHotKey = True
        ElseIf sender.Equals(txtCutScreenHotKey) Then
            IsCutScreenInputHotKey = True
        End If

        ' The key part of the text is the `Keys` enum name, for example "F5" or "D1".
        tb.Text &= [Enum].GetName(GetType(Keys), e.KeyCode)

        ' The box turns read-only after a capture; a click is needed to record again.
        tb.ReadOnly = True
        e.Handled = True
    End Sub

    Private Sub lbSkins_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbSkins.SelectedIndexChanged
        ' Index 0 is treated as the built-in skin. It has no file, cannot be deleted, and gets a
        ' fixed author label.
        If lbSkins.SelectedIndex = 0 Then
            btnDelSkin.Enabled = False
            lblSkinAuthor.Text = "quateDex"
            PreviewSkin()
            Exit Sub
        Else
            btnDelSkin.Enabled = True
        End If
        Dim SkinData As SkinDataClass
        Dim SkinPath As String = Application.StartupPath & "\Skin\" & CStr(lbSkins.SelectedItem)
        ' A listed skin whose file has been removed or no longer parses is dropped from the list
        ' and no preview is drawn.
        If Not File.Exists(SkinPath) Then
            lbSkins.Items.Remove(lbSkins.SelectedItem)
            Exit Sub
        End If
        SkinData = MyForm.SkinDataClass.FromSkinFile(SkinPath)
        If SkinData Is Nothing Then
            lbSkins.Items.Remove(lbSkins.SelectedItem)
            Exit Sub
        Else
            lblSkinAuthor.Text = SkinData.AuthorName
        End If
        PreviewSkin()
    End Sub

    Private Sub PreviewSkin()
        Dim SkinName As String = lbSkins.SelectedItem
        ' A temporary form is shown off screen, at negative coordinates and outside the taskbar,
        ' so that it can be sized and drawn without the user seeing it.
        Dim fsForm As New MyForm
        With fsForm
            .Text = SkinName
            .Width = pbSkinPreview.Width - 20
            .Height = pbSkinPreview.Height - 20
            .Left = -100 - fsForm.Width
            .Top = -100 - fsForm.Height
            .ShowInTaskbar = False
            .Show()
        End With
        Dim SkinPreviewBitmap As Bitmap = New Bitmap(fsForm.Width, fsForm.Height)
        ' The skin is global state in `MyForm`. Form refreshing is locked while the preview skin
        ' is loaded, drawn and replaced, so that open forms do not repaint with the preview skin.
        MyForm.LockFormRefrush()
        LoadSkinFromText(SkinName)
        Dim fsFormG As Graphics = Graphics.FromImage(SkinPreviewBitmap)
        fsForm.DrawSkin(fsFormG)
        Dim SkinInfo As String = String.Format("{0}皮肤名称:{1}{0}{0}皮肤作者:{2}", Environment.NewLine, SkinName, lblSkinAuthor.Text)
        If lbSkins.SelectedIndex <> 0 Then
            ' Size is shown only for file skins. `getFileLengthLevel` formats the file length with
            ' 2 as its second argument.
            SkinInfo &= String.Format("{0}{0}皮肤大小:{1}", Environment.NewLine, FileSysNode.FileSystem.getFileLengthLevel(New FileInfo(Application.StartupPath & "\Skin\" & SkinName).Length, 2))
        End If
        ' Text is drawn inside the skin's side border and below its title and top areas, using the
        ' `MyForm` sizes.
        fsFormG.DrawString(SkinInfo, Me.Font, Brushes.DarkGreen, fsForm.sideWidth + 1, MyForm.topicHeight + MyForm.sideHeight)
        ReleaseDC(Me.Handle, fsFormG.GetHdc)
        fsForm.Close()
        ' The active skin is loaded back before the lock is released, so only the preview bitmap
        ' keeps the previewed look.
        LoadSkinFromText(faForm.SkinFileName)
        MyForm.UnLockFormRefrush()
        pbSkinPreview.Image = SkinPreviewBitmap
    End Sub

    Private Sub LoadSkinFromText(ByVal text As String)
        ' "Default" selects the built-in skin; any other text is a file name in the `Skin` folder
        ' beside the executable.
        If text = "Default" Then
            MyForm.LoadDefaultSkin()
        Else
            ' On a failed load only the stored name falls back to "Default"; no other skin is
            ' loaded here.
            If Not MyForm.LoadSkinFromFile(Application.StartupPath & "\Skin\" & text) Then
                faForm.SkinFileName = "Default"
            End If
        End If
    End Sub

    Private Sub lklMoreSkin_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lklMoreSkin.LinkClicked
        System.Diagnostics.Process.Start("http://skins.example/more.html")
    End Sub

    Private Sub btnAddSkin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddSkin.Click
        Dim ofd As New OpenFileDialog
        With ofd
            .Filter = "quateDex 皮肤文件(*.gz)|*.gz"
            .Multiselect = True
        End With
        If ofd.ShowDialog = DialogResult.OK Then
            ' Each chosen file is checked on its own. A valid skin is copied into the `Skin`
            ' folder, which is created if missing, and listed. An invalid file or a name that
            ' already exists only shows a message, and the remaining files are still processed.
            For i As Int32 = 0 To ofd.FileNames.Length - 1
                Dim fi As New FileInfo(ofd.FileNames(i))
                If MyForm.SkinDataClass.FromSkinFile(fi.FullName) IsNot Nothing Then
                    Dim SkinFolder As String = Application.StartupPath & "\Skin"
                    FileSysNode.FileSystem.CreateMultiFolder(SkinFolder)
                    Dim SkinFilePath As String = SkinFolder & "\" & fi.Name
                    If File.Exists(SkinFilePath) Then
                        MessageBox.Show(String.Format("皮肤文件夹中文件 {0} 已存在。", fi.Name), "皮肤已存在", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        fi.CopyTo(SkinFilePath)
                        lbSkins.Items.Add(fi.Name)
                    End If
                Else
                    MessageBox.Show(String.Format("文件 {0} 不是合法皮肤文件。", fi.Name), "非法皮肤", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Next
        End If
    End Sub

    Private Sub btnDelSkin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelSkin.Click
        Try
            ' The selected file is deleted before the item is removed from the list. Selecting
            ' index 0 afterwards previews the built-in skin, and any error, such as a locked file,
            ' is shown with its message.
            Dim SkinPath As String = Application.StartupPath & "\Skin\" & CStr(lbSkins.SelectedItem)
            File.Delete(SkinPath)
            lbSkins.Items.Remove(lbSkins.SelectedItem)
            lbSkins.SelectedIndex = 0
            MyForm.RefrushAllForms()
        Catch ex As Exception
            MessageBox.Show("删除皮肤时出错，原因：" & ex.Message)
        End Try
    End Sub

    Private Sub btnAddBlackList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddBlackList.Click
        ' The form stops being topmost while the input box is open, so the box is not hidden
        ' behind it.
        Me.TopMost = False
        Dim iStr As String = InputBox("请输入加入黑名单用户的IP地址。", Me.Text)
        Me.TopMost = True
        ' A cancelled or empty input and text that `TryParse` rejects are both ignored silently.
        ' Valid addresses are stored in `IPAddress.ToString` form, and that form is what the
        ' duplicate check compares.
        If iStr <> String.Empty Then
            Dim ip As New IPAddress(0)
            If IPAddress.TryParse(iStr, ip) Then
                If lbBlackList.Items.Contains(ip.ToString) Then
                    MessageBox.Show(String.Format("IP:[{0}] 已存在于黑名单中。", ip.ToString), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                Else
                    lbBlackList.Items.Add(ip.ToString)
                End If
            End If
        End If
    End Sub

    Private Sub btnDelBlackList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelBlackList.Click
        ' Selected items are copied first because removing items from `Items` changes
        ' `SelectedItems` while it is being enumerated.
        Dim tempDelList As New System.Collections.Generic.List(Of Object)
        For Each o As Object In lbBlackList.SelectedItems
            tempDelList.Add(o)
        Next
        For Each o As Object In tempDelList
            lbBlackList.Items.Remove(o)
        Next
    End Sub
End Class
End Namespace
