Namespace FileSend
Partial Class frmChat
    Inherits MyForm

    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnClearRev As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAcceptAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRefuseAll As System.Windows.Forms.ToolStripButton
    Private WithEvents tsControlSend As System.Windows.Forms.ToolStrip
    Private WithEvents btnPlaySend As System.Windows.Forms.ToolStripButton
    Private WithEvents btnPauseSend As System.Windows.Forms.ToolStripButton
    Private WithEvents btnStopSend As System.Windows.Forms.ToolStripButton
    Private WithEvents tsControlRev As System.Windows.Forms.ToolStrip
    Private WithEvents btnPlayRev As System.Windows.Forms.ToolStripButton
    Private WithEvents btnPauseRev As System.Windows.Forms.ToolStripButton
    Private WithEvents btnStopRev As System.Windows.Forms.ToolStripButton
    Friend WithEvents ilFileSmall As System.Windows.Forms.ImageList
    Friend WithEvents ilFileLarge As System.Windows.Forms.ImageList
    Friend WithEvents tpResult As System.Windows.Forms.TabPage
    Friend WithEvents lvResult As System.Windows.Forms.ListView
    Friend WithEvents chMessage As System.Windows.Forms.ColumnHeader
    Friend WithEvents tsResult As System.Windows.Forms.ToolStrip
    Friend WithEvents btnClearResult As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSaveResult As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFace As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPrintScreen As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsRevSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 另存为RevToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsSendSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 另存为SendToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ilInfo As System.Windows.Forms.ImageList
    Friend WithEvents tmrWriteStatus As System.Windows.Forms.Timer
    Friend WithEvents btnFormShake As System.Windows.Forms.ToolStripButton
    Friend WithEvents ttInfo As System.Windows.Forms.ToolTip
    Friend WithEvents lvSendFiles As FileSend.MyListView
    Friend WithEvents chFileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chFileSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents chState As System.Windows.Forms.ColumnHeader
    Friend WithEvents chPercent As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSpeed As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvRevFiles As FileSend.MyListView
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader14 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader15 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnRemoteHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents chLeftTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader16 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnSendKey As MyButton
End Class
End Namespace
