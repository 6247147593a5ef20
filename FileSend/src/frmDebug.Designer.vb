Imports System.Windows.Forms
Imports System.ComponentModel
Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDebug
    Inherits MyForm

    'frmDebug overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDebug))
        Me.lbMsg = New System.Windows.Forms.ListBox
        Me.tsResult = New System.Windows.Forms.ToolStrip
        Me.btnClearResult = New System.Windows.Forms.ToolStripButton
        Me.btnSaveResult = New System.Windows.Forms.ToolStripButton
        Me.tsResult.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbMsg
        '
        Me.lbMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lbMsg.FormattingEnabled = True
        Me.lbMsg.ItemHeight = 12
        Me.lbMsg.Location = New System.Drawing.Point(12, 36)
        Me.lbMsg.Name = "lbMsg"
        Me.lbMsg.Size = New System.Drawing.Size(338, 268)
        Me.lbMsg.TabIndex = 0
        '
        'tsResult
        '
        Me.tsResult.BackColor = System.Drawing.Color.Transparent
        Me.tsResult.Dock = System.Windows.Forms.DockStyle.None
        Me.tsResult.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsResult.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnClearResult, Me.btnSaveResult})
        Me.tsResult.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.tsResult.Location = New System.Drawing.Point(12, 8)
        Me.tsResult.Name = "tsResult"
        Me.tsResult.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsResult.Size = New System.Drawing.Size(184, 25)
        Me.tsResult.TabIndex = 49
        Me.tsResult.Text = "tsOperate"
        '
        'btnClearResult
        '
        Me.btnClearResult.Image = CType(resources.GetObject("btnClearResult.Image"), System.Drawing.Image)
        Me.btnClearResult.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClearResult.Name = "btnClearResult"
        Me.btnClearResult.Size = New System.Drawing.Size(75, 22)
        Me.btnClearResult.Text = "清空日志"
        '
        'btnSaveResult
        '
        Me.btnSaveResult.Image = CType(resources.GetObject("btnSaveResult.Image"), System.Drawing.Image)
        Me.btnSaveResult.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveResult.Name = "btnSaveResult"
        Me.btnSaveResult.Size = New System.Drawing.Size(75, 22)
        Me.btnSaveResult.Text = "保存日志"
        '
        'frmDebug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(362, 315)
        Me.Controls.Add(Me.tsResult)
        Me.Controls.Add(Me.lbMsg)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmDebug"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "开发者窗口"
        Me.Controls.SetChildIndex(Me.lbMsg, 0)
        Me.Controls.SetChildIndex(Me.tsResult, 0)
        Me.tsResult.ResumeLayout(False)
        Me.tsResult.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbMsg As System.Windows.Forms.ListBox
    Friend WithEvents tsResult As System.Windows.Forms.ToolStrip
    Friend WithEvents btnClearResult As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSaveResult As System.Windows.Forms.ToolStripButton
End Class
End Namespace
