Namespace FileSend
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFace
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
    Friend WithEvents tcFaces As System.Windows.Forms.TabControl
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tcFaces = New System.Windows.Forms.TabControl
        Me.SuspendLayout()
        '
        'tcFaces
        '
        Me.tcFaces.Location = New System.Drawing.Point(0, 0)
        Me.tcFaces.Name = "tcFaces"
        Me.tcFaces.SelectedIndex = 0
        Me.tcFaces.Size = New System.Drawing.Size(376, 277)
        Me.tcFaces.TabIndex = 0
        '
        'frmFace
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(374, 276)
        Me.Controls.Add(Me.tcFaces)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmFace"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
