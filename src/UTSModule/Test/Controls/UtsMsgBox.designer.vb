Namespace UTSModule.Test.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UtsMsgBox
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
        Me.BtnYes = New System.Windows.Forms.Button()
        Me.BtnNo = New System.Windows.Forms.Button()
        Me.LblTipText = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtnYes
        '
        Me.BtnYes.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnYes.Location = New System.Drawing.Point(252, 120)
        Me.BtnYes.Name = "BtnYes"
        Me.BtnYes.Size = New System.Drawing.Size(67, 21)
        Me.BtnYes.TabIndex = 0
        Me.BtnYes.Text = "确定"
        '
        'BtnNo
        '
        Me.BtnNo.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnNo.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnNo.Location = New System.Drawing.Point(325, 120)
        Me.BtnNo.Name = "BtnNo"
        Me.BtnNo.Size = New System.Drawing.Size(67, 21)
        Me.BtnNo.TabIndex = 1
        Me.BtnNo.Text = "取消"
        '
        'LblTipText
        '
        Me.LblTipText.AutoEllipsis = True
        Me.LblTipText.Font = New System.Drawing.Font("宋体", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LblTipText.Location = New System.Drawing.Point(31, 22)
        Me.LblTipText.Name = "LblTipText"
        Me.LblTipText.Size = New System.Drawing.Size(361, 82)
        Me.LblTipText.TabIndex = 1
        Me.LblTipText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'UtsMsgBox
        '
        Me.AcceptButton = Me.BtnYes
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnNo
        Me.ClientSize = New System.Drawing.Size(426, 153)
        Me.Controls.Add(Me.BtnNo)
        Me.Controls.Add(Me.BtnYes)
        Me.Controls.Add(Me.LblTipText)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UtsMsgBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "UtsMsgBox"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents BtnYes As Button
    Friend WithEvents BtnNo As Button
    Friend WithEvents LblTipText As Label
End Class
End Namespace
