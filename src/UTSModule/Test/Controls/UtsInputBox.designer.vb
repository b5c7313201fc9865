Namespace UTSModule.Test.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UtsInputBox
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnCencle = New System.Windows.Forms.Button()
        Me.TxtInputText = New System.Windows.Forms.TextBox()
        Me.LblTip = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.BtnOk, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.BtnCencle, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(277, 122)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'BtnOk
        '
        Me.BtnOk.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnOk.Location = New System.Drawing.Point(3, 3)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(67, 21)
        Me.BtnOk.TabIndex = 0
        Me.BtnOk.Text = "确定"
        '
        'BtnCencle
        '
        Me.BtnCencle.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnCencle.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCencle.Location = New System.Drawing.Point(76, 3)
        Me.BtnCencle.Name = "BtnCencle"
        Me.BtnCencle.Size = New System.Drawing.Size(67, 21)
        Me.BtnCencle.TabIndex = 1
        Me.BtnCencle.Text = "取消"
        '
        'TxtInputText
        '
        Me.TxtInputText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TxtInputText.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.TxtInputText.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TxtInputText.Location = New System.Drawing.Point(12, 90)
        Me.TxtInputText.Name = "TxtInputText"
        Me.TxtInputText.Size = New System.Drawing.Size(411, 26)
        Me.TxtInputText.TabIndex = 1
        '
        'LblTip
        '
        Me.LblTip.AutoEllipsis = True
        Me.LblTip.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.LblTip.Location = New System.Drawing.Point(12, 9)
        Me.LblTip.Name = "LblTip"
        Me.LblTip.Size = New System.Drawing.Size(408, 78)
        Me.LblTip.TabIndex = 2
        Me.LblTip.Text = "Label1"
        Me.LblTip.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'UtsInputBox
        '
        Me.AcceptButton = Me.BtnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtnCencle
        Me.ClientSize = New System.Drawing.Size(435, 160)
        Me.Controls.Add(Me.LblTip)
        Me.Controls.Add(Me.TxtInputText)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UtsInputBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "UtsInputBox"
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents BtnOk As Button
    Friend WithEvents BtnCencle As Button
    Friend WithEvents TxtInputText As TextBox
    Friend WithEvents LblTip As Label
End Class
End Namespace
