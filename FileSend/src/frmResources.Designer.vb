Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmResources
    Inherits MyForm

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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmResources))
        Me.lvResources = New System.Windows.Forms.ListView
        Me.chResourceName = New System.Windows.Forms.ColumnHeader
        Me.chLength = New System.Windows.Forms.ColumnHeader
        Me.chType = New System.Windows.Forms.ColumnHeader
        Me.chFromIP = New System.Windows.Forms.ColumnHeader
        Me.ilFileLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ilFileSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.tsMain = New System.Windows.Forms.ToolStrip
        Me.btnDownload = New System.Windows.Forms.ToolStripButton
        Me.btnView = New System.Windows.Forms.ToolStripButton
        Me.btnRefrush = New System.Windows.Forms.ToolStripButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.tsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvResources
        '
        Me.lvResources.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvResources.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chResourceName, Me.chLength, Me.chType, Me.chFromIP})
        Me.lvResources.FullRowSelect = True
        Me.lvResources.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvResources.LargeImageList = Me.ilFileLarge
        Me.lvResources.Location = New System.Drawing.Point(0, 65)
        Me.lvResources.Name = "lvResources"
        Me.lvResources.Size = New System.Drawing.Size(512, 281)
        Me.lvResources.SmallImageList = Me.ilFileSmall
        Me.lvResources.TabIndex = 0
        Me.lvResources.UseCompatibleStateImageBehavior = False
        Me.lvResources.View = System.Windows.Forms.View.Details
        '
        'chResourceName
        '
        Me.chResourceName.Text = "资源名"
        Me.chResourceName.Width = 120
        '
        'chLength
        '
        Me.chLength.Text = "大小"
        Me.chLength.Width = 80
        '
        'chType
        '
        Me.chType.Text = "类型"
        '
        'chFromIP
        '
        Me.chFromIP.Text = "来源"
        Me.chFromIP.Width = 100
        '
        'ilFileLarge
        '
        Me.ilFileLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilFileLarge.ImageSize = New System.Drawing.Size(64, 64)
        Me.ilFileLarge.TransparentColor = System.Drawing.Color.Transparent
        '
        'ilFileSmall
        '
        Me.ilFileSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilFileSmall.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilFileSmall.TransparentColor = System.Drawing.Color.Transparent
        '
        'tsMain
        '
        Me.tsMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tsMain.AutoSize = False
        Me.tsMain.BackColor = System.Drawing.Color.Transparent
        Me.tsMain.Dock = System.Windows.Forms.DockStyle.None
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnDownload, Me.btnView, Me.btnRefrush})
        Me.tsMain.Location = New System.Drawing.Point(0, 1)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.Size = New System.Drawing.Size(512, 48)
        Me.tsMain.TabIndex = 1
        Me.tsMain.Text = "ToolStrip1"
        '
        'btnDownload
        '
        Me.btnDownload.Enabled = False
        Me.btnDownload.Image = CType(resources.GetObject("btnDownload.Image"), System.Drawing.Image)
        Me.btnDownload.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(65, 45)
        Me.btnDownload.Text = "下载"
        '
        'btnView
        '
        Me.btnView.Enabled = False
        Me.btnView.Image = CType(resources.GetObject("btnView.Image"), System.Drawing.Image)
        Me.btnView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(65, 45)
        Me.btnView.Text = "查看"
        '
        'btnRefrush
        '
        Me.btnRefrush.Image = CType(resources.GetObject("btnRefrush.Image"), System.Drawing.Image)
        Me.btnRefrush.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefrush.Name = "btnRefrush"
        Me.btnRefrush.Size = New System.Drawing.Size(65, 45)
        Me.btnRefrush.Text = "刷新"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(1, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(275, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "注意:资源大小为好友运行小驴快运时其资源的大小"
        '
        'frmResources
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(512, 347)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tsMain)
        Me.Controls.Add(Me.lvResources)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmResources"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "资源中心"
        Me.Controls.SetChildIndex(Me.lvResources, 0)
        Me.Controls.SetChildIndex(Me.tsMain, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvResources As System.Windows.Forms.ListView
    Friend WithEvents chResourceName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chLength As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents chFromIP As System.Windows.Forms.ColumnHeader
    Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Friend WithEvents btnDownload As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnView As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRefrush As System.Windows.Forms.ToolStripButton
    Friend WithEvents ilFileLarge As System.Windows.Forms.ImageList
    Friend WithEvents ilFileSmall As System.Windows.Forms.ImageList

    Friend WithEvents Label1 As System.Windows.Forms.Label


End Class
End Namespace
