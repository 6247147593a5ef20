Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFileSR
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFileSR))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtRemoteIPAddress = New System.Windows.Forms.TextBox()
        Me.lvFiles = New System.Windows.Forms.ListView()
        Me.chFileName = New System.Windows.Forms.ColumnHeader()
        Me.chFileSize = New System.Windows.Forms.ColumnHeader()
        Me.chState = New System.Windows.Forms.ColumnHeader()
        Me.chPercent = New System.Windows.Forms.ColumnHeader()
        Me.chSpeed = New System.Windows.Forms.ColumnHeader()
        Me.chType = New System.Windows.Forms.ColumnHeader()
        Me.ilFileLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ilFileSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSaveDir = New System.Windows.Forms.TextBox()
        Me.btnDirSelect = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.btnAcceptAll = New System.Windows.Forms.Button()
        Me.btnRefuseAll = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.tsControl = New System.Windows.Forms.ToolStrip()
        Me.btnPlay = New System.Windows.Forms.ToolStripButton()
        Me.btnPause = New System.Windows.Forms.ToolStripButton()
        Me.btnStop = New System.Windows.Forms.ToolStripButton()
        Me.tsMain = New System.Windows.Forms.ToolStrip()
        Me.tsddBtnLook = New System.Windows.Forms.ToolStripDropDownButton()
        Me.大图标LToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.小图标SToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.详细信息DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.列表ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.标题TToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lvResult = New System.Windows.Forms.ListView()
        Me.chMessage = New System.Windows.Forms.ColumnHeader()
        Me.tsControl.SuspendLayout()
        Me.tsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "IP地址"
        '
        'txtRemoteIPAddress
        '
        Me.txtRemoteIPAddress.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.txtRemoteIPAddress.Location = New System.Drawing.Point(59, 6)
        Me.txtRemoteIPAddress.Name = "txtRemoteIPAddress"
        Me.txtRemoteIPAddress.ReadOnly = True
        Me.txtRemoteIPAddress.Size = New System.Drawing.Size(133, 21)
        Me.txtRemoteIPAddress.TabIndex = 1
        Me.txtRemoteIPAddress.Text = "255.255.255.255"
        Me.txtRemoteIPAddress.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lvFiles
        '
        Me.lvFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chFileName, Me.chFileSize, Me.chState, Me.chPercent, Me.chSpeed, Me.chType})
        Me.lvFiles.FullRowSelect = True
        Me.lvFiles.GridLines = True
        Me.lvFiles.LargeImageList = Me.ilFileLarge
        Me.lvFiles.Location = New System.Drawing.Point(12, 85)
        Me.lvFiles.Name = "lvFiles"
        Me.lvFiles.Size = New System.Drawing.Size(406, 157)
        Me.lvFiles.SmallImageList = Me.ilFileSmall
        Me.lvFiles.TabIndex = 2
        Me.lvFiles.TileSize = New System.Drawing.Size(180, 80)
        Me.lvFiles.UseCompatibleStateImageBehavior = False
        Me.lvFiles.View = System.Windows.Forms.View.Details
        '
        'chFileName
        '
        Me.chFileName.Text = "文件/文件夹名"
        Me.chFileName.Width = 100
        '
        'chFileSize
        '
        Me.chFileSize.Text = "大小"
        Me.chFileSize.Width = 70
        '
        'chState
        '
        Me.chState.Text = "状态"
        '
        'chPercent
        '
        Me.chPercent.Text = "进度"
        Me.chPercent.Width = 40
        '
        'chSpeed
        '
        Me.chSpeed.Text = "速度"
        Me.chSpeed.Width = 90
        '
        'chType
        '
        Me.chType.Text = "类型"
        Me.chType.Width = 40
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
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 12)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "保存到"
        '
        'txtSaveDir
        '
        Me.txtSaveDir.AllowDrop = True
        Me.txtSaveDir.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSaveDir.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.txtSaveDir.Location = New System.Drawing.Point(59, 33)
        Me.txtSaveDir.Name = "txtSaveDir"
        Me.txtSaveDir.ReadOnly = True
        Me.txtSaveDir.Size = New System.Drawing.Size(328, 21)
        Me.txtSaveDir.TabIndex = 4
        Me.txtSaveDir.Text = "C:\"
        '
        'btnDirSelect
        '
        Me.btnDirSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDirSelect.Location = New System.Drawing.Point(393, 31)
        Me.btnDirSelect.Name = "btnDirSelect"
        Me.btnDirSelect.Size = New System.Drawing.Size(25, 23)
        Me.btnDirSelect.TabIndex = 5
        Me.btnDirSelect.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(365, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 12)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "传输队列"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(198, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 12)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "端口"
        '
        'txtPort
        '
        Me.txtPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.txtPort.Location = New System.Drawing.Point(233, 6)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.ReadOnly = True
        Me.txtPort.Size = New System.Drawing.Size(43, 21)
        Me.txtPort.TabIndex = 8
        Me.txtPort.Text = "65535"
        Me.txtPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnAcceptAll
        '
        Me.btnAcceptAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAcceptAll.Location = New System.Drawing.Point(12, 299)
        Me.btnAcceptAll.Name = "btnAcceptAll"
        Me.btnAcceptAll.Size = New System.Drawing.Size(90, 23)
        Me.btnAcceptAll.TabIndex = 9
        Me.btnAcceptAll.Text = "全部接收(&A)"
        Me.btnAcceptAll.UseVisualStyleBackColor = True
        '
        'btnRefuseAll
        '
        Me.btnRefuseAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRefuseAll.Location = New System.Drawing.Point(102, 299)
        Me.btnRefuseAll.Name = "btnRefuseAll"
        Me.btnRefuseAll.Size = New System.Drawing.Size(90, 23)
        Me.btnRefuseAll.TabIndex = 10
        Me.btnRefuseAll.Text = "全部拒绝(&R)"
        Me.btnRefuseAll.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(266, 299)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(152, 23)
        Me.btnClear.TabIndex = 11
        Me.btnClear.Text = "清除错误/完成项/日志(&C)"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'tsControl
        '
        Me.tsControl.BackColor = System.Drawing.Color.Transparent
        Me.tsControl.Dock = System.Windows.Forms.DockStyle.None
        Me.tsControl.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsControl.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPlay, Me.btnPause, Me.btnStop})
        Me.tsControl.Location = New System.Drawing.Point(9, 63)
        Me.tsControl.Name = "tsControl"
        Me.tsControl.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsControl.Size = New System.Drawing.Size(72, 25)
        Me.tsControl.TabIndex = 39
        Me.tsControl.Text = "控制工具栏"
        '
        'btnPlay
        '
        Me.btnPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPlay.Enabled = False
        Me.btnPlay.Image = CType(resources.GetObject("btnPlay.Image"), System.Drawing.Image)
        Me.btnPlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(23, 22)
        Me.btnPlay.Text = "开始/继续"
        '
        'btnPause
        '
        Me.btnPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPause.Enabled = False
        Me.btnPause.Image = CType(resources.GetObject("btnPause.Image"), System.Drawing.Image)
        Me.btnPause.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPause.Name = "btnPause"
        Me.btnPause.Size = New System.Drawing.Size(23, 22)
        Me.btnPause.Text = "暂停"
        '
        'btnStop
        '
        Me.btnStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStop.Enabled = False
        Me.btnStop.Image = CType(resources.GetObject("btnStop.Image"), System.Drawing.Image)
        Me.btnStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(23, 22)
        Me.btnStop.Text = "停止/取消"
        '
        'tsMain
        '
        Me.tsMain.BackColor = System.Drawing.Color.Transparent
        Me.tsMain.Dock = System.Windows.Forms.DockStyle.None
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsddBtnLook})
        Me.tsMain.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tsMain.Location = New System.Drawing.Point(83, 63)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMain.Size = New System.Drawing.Size(32, 25)
        Me.tsMain.TabIndex = 40
        Me.tsMain.Text = "tsOperate"
        '
        'tsddBtnLook
        '
        Me.tsddBtnLook.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsddBtnLook.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.大图标LToolStripMenuItem, Me.小图标SToolStripMenuItem, Me.详细信息DToolStripMenuItem, Me.列表ToolStripMenuItem, Me.标题TToolStripMenuItem})
        Me.tsddBtnLook.Image = CType(resources.GetObject("tsddBtnLook.Image"), System.Drawing.Image)
        Me.tsddBtnLook.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsddBtnLook.Name = "tsddBtnLook"
        Me.tsddBtnLook.Size = New System.Drawing.Size(29, 22)
        Me.tsddBtnLook.Text = "查看"
        '
        '大图标LToolStripMenuItem
        '
        Me.大图标LToolStripMenuItem.Name = "大图标LToolStripMenuItem"
        Me.大图标LToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.大图标LToolStripMenuItem.Text = "大图标(&A)"
        '
        '小图标SToolStripMenuItem
        '
        Me.小图标SToolStripMenuItem.Name = "小图标SToolStripMenuItem"
        Me.小图标SToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.小图标SToolStripMenuItem.Text = "小图标(&S)"
        '
        '详细信息DToolStripMenuItem
        '
        Me.详细信息DToolStripMenuItem.Name = "详细信息DToolStripMenuItem"
        Me.详细信息DToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.详细信息DToolStripMenuItem.Text = "详细信息(&D)"
        '
        '列表ToolStripMenuItem
        '
        Me.列表ToolStripMenuItem.Name = "列表ToolStripMenuItem"
        Me.列表ToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.列表ToolStripMenuItem.Text = "列表(&L)"
        '
        '标题TToolStripMenuItem
        '
        Me.标题TToolStripMenuItem.Name = "标题TToolStripMenuItem"
        Me.标题TToolStripMenuItem.Size = New System.Drawing.Size(137, 22)
        Me.标题TToolStripMenuItem.Text = "标题(&T)"
        '
        'lvResult
        '
        Me.lvResult.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvResult.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chMessage})
        Me.lvResult.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvResult.Location = New System.Drawing.Point(12, 248)
        Me.lvResult.Name = "lvResult"
        Me.lvResult.Size = New System.Drawing.Size(406, 45)
        Me.lvResult.TabIndex = 41
        Me.lvResult.UseCompatibleStateImageBehavior = False
        Me.lvResult.View = System.Windows.Forms.View.Details
        '
        'chMessage
        '
        Me.chMessage.Width = 380
        '
        'frmFileSR
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(432, 326)
        Me.Controls.Add(Me.lvResult)
        Me.Controls.Add(Me.lvFiles)
        Me.Controls.Add(Me.tsControl)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnRefuseAll)
        Me.Controls.Add(Me.btnAcceptAll)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnDirSelect)
        Me.Controls.Add(Me.txtSaveDir)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtRemoteIPAddress)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tsMain)
        Me.DoubleBuffered = True
        Me.MinimumSize = New System.Drawing.Size(440, 360)
        Me.Name = "frmFileSR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "文件传输"
        Me.tsControl.ResumeLayout(False)
        Me.tsControl.PerformLayout()
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRemoteIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents lvFiles As System.Windows.Forms.ListView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSaveDir As System.Windows.Forms.TextBox
    Friend WithEvents btnDirSelect As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chFileName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chFileSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents chState As System.Windows.Forms.ColumnHeader
    Friend WithEvents chPercent As System.Windows.Forms.ColumnHeader
    Friend WithEvents chSpeed As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents btnAcceptAll As System.Windows.Forms.Button
    Friend WithEvents btnRefuseAll As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents ilFileSmall As System.Windows.Forms.ImageList
    Private WithEvents tsControl As System.Windows.Forms.ToolStrip
    Private WithEvents btnPlay As System.Windows.Forms.ToolStripButton
    Private WithEvents btnPause As System.Windows.Forms.ToolStripButton
    Private WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Private WithEvents tsddBtnLook As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents 大图标LToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 小图标SToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 详细信息DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 列表ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 标题TToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ilFileLarge As System.Windows.Forms.ImageList
    Friend WithEvents lvResult As System.Windows.Forms.ListView
    Friend WithEvents chMessage As System.Windows.Forms.ColumnHeader
End Class
End Namespace
