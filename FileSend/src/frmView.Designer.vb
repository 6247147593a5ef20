Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmView
    Inherits FileSend.MyForm

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tvResources = New System.Windows.Forms.TreeView()
        Me.cmsDownload = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.下载DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pbFiles = New FileSend.MyProgressBar()
        Me.lblLoading = New System.Windows.Forms.Label()
        Me.cmsDownload.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvResources
        '
        Me.tvResources.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvResources.Location = New System.Drawing.Point(12, 24)
        Me.tvResources.Name = "tvResources"
        Me.tvResources.Size = New System.Drawing.Size(412, 320)
        Me.tvResources.TabIndex = 0
        '
        'cmsDownload
        '
        Me.cmsDownload.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.下载DToolStripMenuItem})
        Me.cmsDownload.Name = "ContextMenuStrip1"
        Me.cmsDownload.Size = New System.Drawing.Size(113, 26)
        '
        '下载DToolStripMenuItem
        '
        Me.下载DToolStripMenuItem.Name = "下载DToolStripMenuItem"
        Me.下载DToolStripMenuItem.Size = New System.Drawing.Size(112, 22)
        Me.下载DToolStripMenuItem.Text = "下载(&D)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(215, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "双击文件即可下载资源,下载目录请右击"
        '
        'pbFiles
        '
        Me.pbFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbFiles.BackColor = System.Drawing.Color.White
        Me.pbFiles.Location = New System.Drawing.Point(12, 336)
        Me.pbFiles.Maximum = 100
        Me.pbFiles.Minimum = 0
        Me.pbFiles.Name = "pbFiles"
        Me.pbFiles.ProgressColor = System.Drawing.Color.DarkTurquoise
        Me.pbFiles.ProgressImage = Nothing
        Me.pbFiles.ShowLight = True
        Me.pbFiles.ShowProgressImage = False
        Me.pbFiles.ShowProgressText = False
        Me.pbFiles.Size = New System.Drawing.Size(412, 14)
        Me.pbFiles.TabIndex = 3
        Me.pbFiles.Value = 0
        '
        'lblLoading
        '
        Me.lblLoading.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblLoading.AutoSize = True
        Me.lblLoading.Location = New System.Drawing.Point(167, 164)
        Me.lblLoading.Name = "lblLoading"
        Me.lblLoading.Size = New System.Drawing.Size(125, 12)
        Me.lblLoading.TabIndex = 4
        Me.lblLoading.Text = "正在加载中,请稍候..."
        '
        'frmView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(436, 356)
        Me.Controls.Add(Me.pbFiles)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tvResources)
        Me.Controls.Add(Me.lblLoading)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "查看资源 [{0}]"
        Me.Controls.SetChildIndex(Me.lblLoading, 0)
        Me.Controls.SetChildIndex(Me.tvResources, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.pbFiles, 0)
        Me.cmsDownload.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvResources As System.Windows.Forms.TreeView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pbFiles As FileSend.MyProgressBar
    Friend WithEvents lblLoading As System.Windows.Forms.Label
    Friend WithEvents cmsDownload As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 下载DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
