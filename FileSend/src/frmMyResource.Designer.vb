Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMyResource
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMyResource))
        Me.lvResources = New System.Windows.Forms.ListView
        Me.chResourceName = New System.Windows.Forms.ColumnHeader
        Me.chLength = New System.Windows.Forms.ColumnHeader
        Me.chType = New System.Windows.Forms.ColumnHeader
        Me.ilFileLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ilFileSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.btnAddFile = New FileSend.MyButton
        Me.btnAddFolder = New FileSend.MyButton
        Me.btnDel = New FileSend.MyButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lvResources
        '
        Me.lvResources.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvResources.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chResourceName, Me.chLength, Me.chType})
        Me.lvResources.FullRowSelect = True
        Me.lvResources.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvResources.LargeImageList = Me.ilFileLarge
        Me.lvResources.Location = New System.Drawing.Point(0, 45)
        Me.lvResources.Name = "lvResources"
        Me.lvResources.Size = New System.Drawing.Size(337, 202)
        Me.lvResources.SmallImageList = Me.ilFileSmall
        Me.lvResources.TabIndex = 1
        Me.lvResources.UseCompatibleStateImageBehavior = False
        Me.lvResources.View = System.Windows.Forms.View.Details
        '
        'chResourceName
        '
        Me.chResourceName.Text = "资源名"
        Me.chResourceName.Width = 160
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
        'btnAddFile
        '
        Me.btnAddFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddFile.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnAddFile.ButtonText = "添加文件(&F)"
        Me.btnAddFile.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnAddFile.Image = Nothing
        Me.btnAddFile.ImageLeftPosition = 0.1!
        Me.btnAddFile.Location = New System.Drawing.Point(12, 255)
        Me.btnAddFile.Name = "btnAddFile"
        Me.btnAddFile.RoundRectWidth = 2
        Me.btnAddFile.Size = New System.Drawing.Size(79, 23)
        Me.btnAddFile.TabIndex = 2
        Me.btnAddFile.TextAlign = System.Drawing.StringAlignment.Center
        '
        'btnAddFolder
        '
        Me.btnAddFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddFolder.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnAddFolder.ButtonText = "添加目录(&O)"
        Me.btnAddFolder.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnAddFolder.Image = Nothing
        Me.btnAddFolder.ImageLeftPosition = 0.1!
        Me.btnAddFolder.Location = New System.Drawing.Point(97, 255)
        Me.btnAddFolder.Name = "btnAddFolder"
        Me.btnAddFolder.RoundRectWidth = 2
        Me.btnAddFolder.Size = New System.Drawing.Size(79, 23)
        Me.btnAddFolder.TabIndex = 2
        Me.btnAddFolder.TextAlign = System.Drawing.StringAlignment.Center
        '
        'btnDel
        '
        Me.btnDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDel.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnDel.ButtonText = "删除(&D)"
        Me.btnDel.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnDel.Enabled = False
        Me.btnDel.Image = Nothing
        Me.btnDel.ImageLeftPosition = 0.1!
        Me.btnDel.Location = New System.Drawing.Point(182, 255)
        Me.btnDel.Name = "btnDel"
        Me.btnDel.RoundRectWidth = 2
        Me.btnDel.Size = New System.Drawing.Size(79, 23)
        Me.btnDel.TabIndex = 2
        Me.btnDel.TextAlign = System.Drawing.StringAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(10, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(203, 12)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "注意:不推荐将整个分区作为共享资源"
        '
        'frmMyResource
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(336, 290)
        Me.Controls.Add(Me.btnDel)
        Me.Controls.Add(Me.btnAddFolder)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnAddFile)
        Me.Controls.Add(Me.lvResources)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmMyResource"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "我的共享资源"
        Me.Controls.SetChildIndex(Me.lvResources, 0)
        Me.Controls.SetChildIndex(Me.btnAddFile, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.btnAddFolder, 0)
        Me.Controls.SetChildIndex(Me.btnDel, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvResources As System.Windows.Forms.ListView
    Friend WithEvents chResourceName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chLength As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnAddFile As FileSend.MyButton
    Friend WithEvents btnAddFolder As FileSend.MyButton
    Friend WithEvents btnDel As FileSend.MyButton
    Friend WithEvents ilFileSmall As System.Windows.Forms.ImageList
    Friend WithEvents ilFileLarge As System.Windows.Forms.ImageList
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
