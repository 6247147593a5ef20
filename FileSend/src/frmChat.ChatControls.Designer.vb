Namespace FileSend
Partial Class frmChat
    Inherits MyForm

    Friend WithEvents cmsSendText As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 剪切ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 复制CToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 粘贴PToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsRevText As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 复制CToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 全选AToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tcChat As System.Windows.Forms.TabControl
    Friend WithEvents tpChat As System.Windows.Forms.TabPage
    Friend WithEvents lblPersonalNote As System.Windows.Forms.Label
    Friend WithEvents tsTextStyle As System.Windows.Forms.ToolStrip
    Friend WithEvents cbFontName As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents cbFontSize As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnFontColor As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBold As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnItalic As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUnderline As System.Windows.Forms.ToolStripButton
    Friend WithEvents gbOther As System.Windows.Forms.GroupBox
    Friend WithEvents lblSelfUser As System.Windows.Forms.Label
    Friend WithEvents lblOpUser As System.Windows.Forms.Label
    Friend WithEvents pbSelfUser As System.Windows.Forms.PictureBox
    Friend WithEvents pbOpUser As System.Windows.Forms.PictureBox
    Friend WithEvents gbChat As System.Windows.Forms.GroupBox
    Friend WithEvents rtbSend As System.Windows.Forms.RichTextBox
    Friend WithEvents rtbRecive As System.Windows.Forms.RichTextBox
    Friend WithEvents btnClose As MyButton
    Friend WithEvents btnSend As MyButton
    Friend WithEvents tpSendFile As System.Windows.Forms.TabPage
    Friend WithEvents tpRevFile As System.Windows.Forms.TabPage
    Friend WithEvents lblRemoteIPAddress As System.Windows.Forms.Label
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbSaveDir As System.Windows.Forms.ComboBox
    Friend WithEvents btnDirSelect As MyButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tsMainSend As System.Windows.Forms.ToolStrip
    Private WithEvents tsddBtnLookSend As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents 大图标LToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 小图标SToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 详细信息DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 列表ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 平铺TToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsddBtnSend As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents 文件ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 文件夹ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnClearSend As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsMainRev As System.Windows.Forms.ToolStrip
    Private WithEvents tsddBtnLookRev As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
