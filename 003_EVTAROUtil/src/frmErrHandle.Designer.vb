<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmErrHandle
    Inherits System.Windows.Forms.Form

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
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.txtChiTiet = New System.Windows.Forms.TextBox()
        Me.cmdDong = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(12, 9)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(456, 40)
        Me.lblMsg.TabIndex = 0
        '
        'txtChiTiet
        '
        Me.txtChiTiet.Location = New System.Drawing.Point(12, 52)
        Me.txtChiTiet.Multiline = True
        Me.txtChiTiet.Name = "txtChiTiet"
        Me.txtChiTiet.ReadOnly = True
        Me.txtChiTiet.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtChiTiet.Size = New System.Drawing.Size(456, 150)
        Me.txtChiTiet.TabIndex = 1
        '
        'cmdDong
        '
        Me.cmdDong.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdDong.Location = New System.Drawing.Point(393, 210)
        Me.cmdDong.Name = "cmdDong"
        Me.cmdDong.Size = New System.Drawing.Size(75, 25)
        Me.cmdDong.TabIndex = 2
        Me.cmdDong.Text = "Đó&ng"
        Me.cmdDong.UseVisualStyleBackColor = True
        '
        'frmErrHandle
        '
        Me.AcceptButton = Me.cmdDong
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdDong
        Me.ClientSize = New System.Drawing.Size(480, 245)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.txtChiTiet)
        Me.Controls.Add(Me.cmdDong)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmErrHandle"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Thông báo lỗi"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents txtChiTiet As System.Windows.Forms.TextBox
    Friend WithEvents cmdDong As System.Windows.Forms.Button
End Class
