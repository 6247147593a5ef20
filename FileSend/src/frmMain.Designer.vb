Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.pbUser = New System.Windows.Forms.PictureBox
        Me.lblUserName = New System.Windows.Forms.Label
        Me.lblPersonalNote = New System.Windows.Forms.Label
        Me.tsMain = New System.Windows.Forms.ToolStrip
        Me.btnSetting = New System.Windows.Forms.ToolStripButton
        Me.btnMyResource = New System.Windows.Forms.ToolStripButton
        Me.btnResources = New System.Windows.Forms.ToolStripButton
        Me.btnMyNet = New System.Windows.Forms.ToolStripButton
        Me.btnUpdate = New System.Windows.Forms.ToolStripButton
        Me.btnDebug = New System.Windows.Forms.ToolStripButton
        Me.lvUsers = New System.Windows.Forms.ListView
        Me.chUserName = New System.Windows.Forms.ColumnHeader
        Me.chPersonalNote = New System.Windows.Forms.ColumnHeader
        Me.chIP = New System.Windows.Forms.ColumnHeader
        Me.chPort = New System.Windows.Forms.ColumnHeader
        Me.chVersion = New System.Windows.Forms.ColumnHeader
        Me.cmsUsers = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.发送消息ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.发送文件ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.刷新列表ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ilUserIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmsNotify = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.打开主面板ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.退出ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.pbUser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsMain.SuspendLayout()
        Me.cmsUsers.SuspendLayout()
        Me.cmsNotify.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbUser
        '
        Me.pbUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbUser.Location = New System.Drawing.Point(8, 36)
        Me.pbUser.Name = "pbUser"
        Me.pbUser.Size = New System.Drawing.Size(48, 48)
        Me.pbUser.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbUser.TabIndex = 0
        Me.pbUser.TabStop = False
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Font = New System.Drawing.Font("宋体", 10.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblUserName.Location = New System.Drawing.Point(62, 40)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(71, 14)
        Me.lblUserName.TabIndex = 1
        Me.lblUserName.Text = "<用户名>"
        '
        'lblPersonalNote
        '
        Me.lblPersonalNote.AutoSize = True
        Me.lblPersonalNote.ForeColor = System.Drawing.Color.Teal
        Me.lblPersonalNote.Location = New System.Drawing.Point(62, 64)
        Me.lblPersonalNote.Name = "lblPersonalNote"
        Me.lblPersonalNote.Size = New System.Drawing.Size(65, 12)
        Me.lblPersonalNote.TabIndex = 2
        Me.lblPersonalNote.Text = "<个性签名>"
        '
        'tsMain
        '
        Me.tsMain.Dock = System.Windows.Forms.DockStyle.None
        Me.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSetting, Me.btnMyResource, Me.btnResources, Me.btnMyNet, Me.btnUpdate, Me.btnDebug})
        Me.tsMain.Location = New System.Drawing.Point(4, 90)
        Me.tsMain.Name = "tsMain"
        Me.tsMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsMain.Size = New System.Drawing.Size(242, 25)
        Me.tsMain.TabIndex = 3
        '
        'btnSetting
        '
        Me.btnSetting.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSetting.Name = "btnSetting"
        Me.btnSetting.Text = "设置"
        '
        'btnMyResource
        '
        Me.btnMyResource.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnMyResource.Name = "btnMyResource"
        Me.btnMyResource.Text = "我的共享"
        '
        'btnResources
        '
        Me.btnResources.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnResources.Name = "btnResources"
        Me.btnResources.Text = "共享资源"
        '
        'btnMyNet
        '
        Me.btnMyNet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnMyNet.Name = "btnMyNet"
        Me.btnMyNet.Text = "网络"
        '
        'btnUpdate
        '
        Me.btnUpdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Text = "升级"
        '
        'btnDebug
        '
        Me.btnDebug.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDebug.Name = "btnDebug"
        Me.btnDebug.Text = "日志"
        '
        'lvUsers
        '
        Me.lvUsers.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvUsers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chUserName, Me.chPersonalNote, Me.chIP, Me.chPort, Me.chVersion})
        Me.lvUsers.ContextMenuStrip = Me.cmsUsers
        Me.lvUsers.FullRowSelect = True
        Me.lvUsers.LargeImageList = Me.ilUserIcons
        Me.lvUsers.Location = New System.Drawing.Point(4, 118)
        Me.lvUsers.MultiSelect = False
        Me.lvUsers.Name = "lvUsers"
        Me.lvUsers.Size = New System.Drawing.Size(242, 376)
        Me.lvUsers.SmallImageList = Me.ilUserIcons
        Me.lvUsers.TabIndex = 4
        Me.lvUsers.UseCompatibleStateImageBehavior = False
        Me.lvUsers.View = System.Windows.Forms.View.Details
        '
        'chUserName
        '
        Me.chUserName.Text = "用户名"
        Me.chUserName.Width = 80
        '
        'chPersonalNote
        '
        Me.chPersonalNote.Text = "个性签名"
        Me.chPersonalNote.Width = 80
        '
        'chIP
        '
        Me.chIP.Text = "IP地址"
        Me.chIP.Width = 90
        '
        'chPort
        '
        Me.chPort.Text = "端口"
        Me.chPort.Width = 45
        '
        'chVersion
        '
        Me.chVersion.Text = "版本"
        Me.chVersion.Width = 60
        '
        'cmsUsers
        '
        Me.cmsUsers.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.发送消息ToolStripMenuItem, Me.发送文件ToolStripMenuItem, Me.刷新列表ToolStripMenuItem})
        Me.cmsUsers.Name = "cmsUsers"
        Me.cmsUsers.Size = New System.Drawing.Size(137, 70)
        '
        '发送消息ToolStripMenuItem
        '
        Me.发送消息ToolStripMenuItem.Name = "发送消息ToolStripMenuItem"
        Me.发送消息ToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.发送消息ToolStripMenuItem.Text = "发送消息(&M)"
        '
        '发送文件ToolStripMenuItem
        '
        Me.发送文件ToolStripMenuItem.Name = "发送文件ToolStripMenuItem"
        Me.发送文件ToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.发送文件ToolStripMenuItem.Text = "发送文件(&F)"
        '
        '刷新列表ToolStripMenuItem
        '
        Me.刷新列表ToolStripMenuItem.Name = "刷新列表ToolStripMenuItem"
        Me.刷新列表ToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.刷新列表ToolStripMenuItem.Text = "刷新列表(&R)"
        '
        'ilUserIcons
        '
        Me.ilUserIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilUserIcons.ImageSize = New System.Drawing.Size(32, 32)
        Me.ilUserIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'NotifyIcon
        '
        Me.NotifyIcon.ContextMenuStrip = Me.cmsNotify
        Me.NotifyIcon.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.NotifyIcon.Text = "小驴快运"
        Me.NotifyIcon.Visible = True
        '
        'cmsNotify
        '
        Me.cmsNotify.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.打开主面板ToolStripMenuItem, Me.退出ToolStripMenuItem})
        Me.cmsNotify.Name = "cmsNotify"
        Me.cmsNotify.Size = New System.Drawing.Size(137, 48)
        '
        '打开主面板ToolStripMenuItem
        '
        Me.打开主面板ToolStripMenuItem.Name = "打开主面板ToolStripMenuItem"
        Me.打开主面板ToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.打开主面板ToolStripMenuItem.Text = "打开主面板(&O)"
        '
        '退出ToolStripMenuItem
        '
        Me.退出ToolStripMenuItem.Name = "退出ToolStripMenuItem"
        Me.退出ToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.退出ToolStripMenuItem.Text = "退出(&X)"
        '
        'frmMain
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightBlue
        Me.ClientSize = New System.Drawing.Size(250, 500)
        Me.Controls.Add(Me.lvUsers)
        Me.Controls.Add(Me.tsMain)
        Me.Controls.Add(Me.lblPersonalNote)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.pbUser)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(200, 300)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(100, 100)
        Me.Text = "小驴快运"
        CType(Me.pbUser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsMain.ResumeLayout(False)
        Me.tsMain.PerformLayout()
        Me.cmsUsers.ResumeLayout(False)
        Me.cmsNotify.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbUser As System.Windows.Forms.PictureBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPersonalNote As System.Windows.Forms.Label
    Friend WithEvents tsMain As System.Windows.Forms.ToolStrip
    Friend WithEvents btnSetting As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnMyResource As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnResources As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnMyNet As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUpdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDebug As System.Windows.Forms.ToolStripButton
    Friend WithEvents lvUsers As System.Windows.Forms.ListView
    Friend WithEvents chUserName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chPersonalNote As System.Windows.Forms.ColumnHeader
    Friend WithEvents chIP As System.Windows.Forms.ColumnHeader
    Friend WithEvents chPort As System.Windows.Forms.ColumnHeader
    Friend WithEvents chVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmsUsers As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 发送消息ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 发送文件ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 刷新列表ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ilUserIcons As System.Windows.Forms.ImageList
    Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents cmsNotify As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 打开主面板ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 退出ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
