Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectUpdateServer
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
        Dim lvi As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"官方升级服务器", "", "获取中.."}, -1, System.Drawing.Color.Blue, System.Drawing.Color.Empty, Nothing)
        Me.lvServers = New System.Windows.Forms.ListView
        Me.chIP = New System.Windows.Forms.ColumnHeader
        Me.chPort = New System.Windows.Forms.ColumnHeader
        Me.chVersion = New System.Windows.Forms.ColumnHeader
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOK = New FileSend.MyButton
        Me.SuspendLayout()
        '
        'lvServers
        '
        Me.lvServers.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chIP, Me.chPort, Me.chVersion})
        Me.lvServers.FullRowSelect = True
        Me.lvServers.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvServers.Items.AddRange(New System.Windows.Forms.ListViewItem() {lvi})
        Me.lvServers.Location = New System.Drawing.Point(8, 50)
        Me.lvServers.MultiSelect = False
        Me.lvServers.Name = "lvServers"
        Me.lvServers.Size = New System.Drawing.Size(297, 165)
        Me.lvServers.TabIndex = 0
        Me.lvServers.UseCompatibleStateImageBehavior = False
        Me.lvServers.View = System.Windows.Forms.View.Details
        '
        'chIP
        '
        Me.chIP.Text = "IP地址"
        Me.chIP.Width = 120
        '
        'chPort
        '
        Me.chPort.Text = "端口号"
        '
        'chVersion
        '
        Me.chVersion.Text = "版本号"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(269, 36)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "请选择您信任和最新版本的服务器升级。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(注:如果您已接入互联网,推荐从官方服务器升级)"
        '
        'btnOK
        '
        Me.btnOK.ButtonColor = System.Drawing.Color.SkyBlue
        Me.btnOK.ButtonText = "确定(&O)"
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnOK.Enabled = False
        Me.btnOK.Image = Nothing
        Me.btnOK.ImageLeftPosition = 0.1!
        Me.btnOK.Location = New System.Drawing.Point(230, 221)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.RoundRectWidth = 2
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.TextAlign = System.Drawing.StringAlignment.Center
        '
        'frmSelectUpdateServer
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(313, 250)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lvServers)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.Name = "frmSelectUpdateServer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "选择升级服务器"
        Me.Controls.SetChildIndex(Me.lvServers, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.btnOK, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvServers As System.Windows.Forms.ListView
    Friend WithEvents chIP As System.Windows.Forms.ColumnHeader
    Friend WithEvents chPort As System.Windows.Forms.ColumnHeader
    Friend WithEvents chVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOK As FileSend.MyButton

End Class
End Namespace
