Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAsk
    Inherits MyForm

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAsk))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New FileSend.MyButton
        Me.Cancel_Button = New FileSend.MyButton
        Me.lblSpaeator = New System.Windows.Forms.Label
        Me.cbNoAsk = New System.Windows.Forms.CheckBox
        Me.lblContext = New System.Windows.Forms.Label
        Me.pbInfo = New System.Windows.Forms.PictureBox
        Me.gbSelect = New System.Windows.Forms.GroupBox
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.pbInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(150, 113)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.ButtonColor = System.Drawing.Color.SkyBlue
        Me.OK_Button.ButtonText = "确定"
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.None
        Me.OK_Button.Image = Nothing
        Me.OK_Button.ImageLeftPosition = 0.1!
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.RoundRectWidth = 2
        Me.OK_Button.Size = New System.Drawing.Size(67, 21)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.TextAlign = System.Drawing.StringAlignment.Center
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.ButtonColor = System.Drawing.Color.SkyBlue
        Me.Cancel_Button.ButtonText = "取消"
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Image = Nothing
        Me.Cancel_Button.ImageLeftPosition = 0.1!
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.RoundRectWidth = 2
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 21)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.TextAlign = System.Drawing.StringAlignment.Center
        '
        'lblSpaeator
        '
        Me.lblSpaeator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSpaeator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSpaeator.Location = New System.Drawing.Point(5, 105)
        Me.lblSpaeator.Name = "lblSpaeator"
        Me.lblSpaeator.Size = New System.Drawing.Size(299, 2)
        Me.lblSpaeator.TabIndex = 1
        '
        'cbNoAsk
        '
        Me.cbNoAsk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbNoAsk.AutoSize = True
        Me.cbNoAsk.Location = New System.Drawing.Point(12, 119)
        Me.cbNoAsk.Name = "cbNoAsk"
        Me.cbNoAsk.Size = New System.Drawing.Size(72, 16)
        Me.cbNoAsk.TabIndex = 2
        Me.cbNoAsk.Text = "不再提醒"
        Me.cbNoAsk.UseVisualStyleBackColor = True
        '
        'lblContext
        '
        Me.lblContext.AutoSize = True
        Me.lblContext.Location = New System.Drawing.Point(83, 12)
        Me.lblContext.Name = "lblContext"
        Me.lblContext.Size = New System.Drawing.Size(95, 12)
        Me.lblContext.TabIndex = 3
        Me.lblContext.Text = "你想进行的操作:"
        '
        'pbInfo
        '
        Me.pbInfo.Image = CType(resources.GetObject("pbInfo.Image"), System.Drawing.Image)
        Me.pbInfo.Location = New System.Drawing.Point(12, 12)
        Me.pbInfo.Name = "pbInfo"
        Me.pbInfo.Size = New System.Drawing.Size(48, 48)
        Me.pbInfo.TabIndex = 4
        Me.pbInfo.TabStop = False
        '
        'gbSelect
        '
        Me.gbSelect.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSelect.Location = New System.Drawing.Point(85, 27)
        Me.gbSelect.Name = "gbSelect"
        Me.gbSelect.Size = New System.Drawing.Size(208, 66)
        Me.gbSelect.TabIndex = 5
        Me.gbSelect.TabStop = False
        '
        'frmAsk
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(308, 148)
        Me.Controls.Add(Me.gbSelect)
        Me.Controls.Add(Me.pbInfo)
        Me.Controls.Add(Me.lblContext)
        Me.Controls.Add(Me.cbNoAsk)
        Me.Controls.Add(Me.lblSpaeator)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAsk"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmAsk"
        Me.TopMost = True
        Me.Controls.SetChildIndex(Me.TableLayoutPanel1, 0)
        Me.Controls.SetChildIndex(Me.lblSpaeator, 0)
        Me.Controls.SetChildIndex(Me.cbNoAsk, 0)
        Me.Controls.SetChildIndex(Me.lblContext, 0)
        Me.Controls.SetChildIndex(Me.pbInfo, 0)
        Me.Controls.SetChildIndex(Me.gbSelect, 0)
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.pbInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As FileSend.MyButton
    Friend WithEvents Cancel_Button As FileSend.MyButton
    Friend WithEvents lblSpaeator As System.Windows.Forms.Label
    Friend WithEvents cbNoAsk As System.Windows.Forms.CheckBox
    Friend WithEvents lblContext As System.Windows.Forms.Label
    Friend WithEvents pbInfo As System.Windows.Forms.PictureBox
    Friend WithEvents gbSelect As System.Windows.Forms.GroupBox

End Class
End Namespace
