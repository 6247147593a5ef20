Imports System.IO
Imports System.Threading
Imports FileSend
Imports Xunit

Namespace FileSendVB.Tests
''' <summary>
''' The VB messenger's shared resources and hotkey settings, through the windows frmMain opens.
''' </summary>
Public Class FormsTests
    Shared Sub New()
        ' frmMain keeps its settings under ApplicationData, which Mono takes from XDG_CONFIG_HOME
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", NewFolder())
    End Sub

    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "fsvb-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Private Shared Function PumpUntil(ByVal done As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim endTime As DateTime = Now.AddMilliseconds(ms)
        Do Until done()
            If Now > endTime Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    ' a key released in a hotkey box, as the user releases it (under Mono the key data carries the held modifiers)
    Private Shared Sub KeyUp(ByVal target As Control, ByVal keyData As Keys)
        GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {New KeyEventArgs(keyData)})
    End Sub

    ' 设置 opened from frmMain, changed by the given steps and closed with OK
    Private Shared Sub SettingsOK(ByVal fm As frmMain, ByVal steps As Action(Of frmSetting))
        Dim ui As New Control
        Dim h As IntPtr = ui.Handle ' BeginInvoke needs a handle; the unshown frmMain has none
        ui.BeginInvoke(New MethodInvoker(Sub()
                                             Dim fs As frmSetting = Application.OpenForms.OfType(Of frmSetting)().Single()
                                             steps(fs)
                                             fs.btnOK.PerformClick()
                                         End Sub))
        fm.btnSetting.PerformClick()
        ui.Dispose()
    End Sub

    <Fact()> _
    Public Sub CustomHotkeysKeepTheirOwnModifiersAndSurviveOK()
        ' frmMain is not shown: a shown one's UDP listener outlives it (one a run); its Load would set toRegObject
        Dim fm As New frmMain
        fm.toRegObject = fm
        Try
            SettingsOK(fm, Sub(fs)
                               fs.rbShowMainFormUser.Checked = True
                               KeyUp(fs.txtShowMainFormHotKey, Keys.F Or Keys.Control Or Keys.Alt)
                               fs.rbCutScreenUser.Checked = True
                               KeyUp(fs.txtCutScreenHotKey, Keys.P Or Keys.Shift)
                           End Sub)
            Assert.Equal(CInt(Keys.F), fm.ShowMainFormHotKey)
            Assert.Equal(fskeyMod.MOD_CONTROL + fskeyMod.MOD_ALT, fm.ShowMainFormHotKeyM)
            Assert.Equal(CInt(Keys.P), fm.CutScreenHotKey)
            Assert.Equal(CInt(fskeyMod.MOD_SHIFT), fm.CutScreenHotKeyM)
            ' reopened and closed with OK, nothing retyped
            SettingsOK(fm, Sub(fs)
                           End Sub)
            Assert.Equal("Ctrl + Alt + F", fm.ShowMainFormHotKeyStr)
            Assert.Equal(CInt(Keys.F), fm.ShowMainFormHotKey)
            Assert.Equal(fskeyMod.MOD_CONTROL + fskeyMod.MOD_ALT, fm.ShowMainFormHotKeyM)
            Assert.Equal(CInt(Keys.P), fm.CutScreenHotKey)
            Assert.Equal(CInt(fskeyMod.MOD_SHIFT), fm.CutScreenHotKeyM)
        Finally
            fm.Dispose()
        End Try
    End Sub

    <Fact()> _
    Public Sub MyResourcesListsEverySharedPathAndDropsAMissingOne()
        Dim dir As String = NewFolder()
        Dim missing As String = Path.Combine(dir, "gone.txt")
        Dim fm As New frmMain
        Try
            ' a shared file deleted since the start, then many shared paths, each read by its own thread
            fm.SharedPathList.Add(missing)
            For i As Integer = 1 To 60
                Dim f As String = Path.Combine(dir, "f" & i & ".txt")
                File.WriteAllText(f, "file " & i)
                fm.SharedPathList.Add(f)
            Next
            For i As Integer = 1 To 5
                Dim d As String = Path.Combine(dir, "d" & i)
                Directory.CreateDirectory(d)
                File.WriteAllText(Path.Combine(d, "in.txt"), "in " & i)
                fm.SharedPathList.Add(d)
            Next
            fm.btnMyResource.PerformClick()
            Dim fmr As frmMyResource = Application.OpenForms.OfType(Of frmMyResource)().Single()
            Assert.True(PumpUntil(Function() fm.SharedFileNodes.Count = 60 AndAlso fm.SharedFolderNodes.Count = 5 AndAlso fmr.lvResources.Items.Count = 65, 10000), _
                        String.Format("{0} {1} {2}", fm.SharedFileNodes.Count, fm.SharedFolderNodes.Count, fmr.lvResources.Items.Count))
            Assert.False(fm.SharedPathList.Contains(missing))
            Assert.Equal(65, fm.SharedPathList.Count)
            fmr.Close()
        Finally
            fm.Dispose()
        End Try
    End Sub
End Class
End Namespace
