Namespace UTSModule.Login
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LoginForm
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginForm))
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CboUserAccount = New System.Windows.Forms.ComboBox()
        Me.BtnLogin = New System.Windows.Forms.Button()
        Me.ChkAutoLogin = New System.Windows.Forms.CheckBox()
        Me.ChkRememb = New System.Windows.Forms.CheckBox()
        Me.TxtUserPassword = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PicLogin = New System.Windows.Forms.PictureBox()
        Me.TmrAutoLogin = New System.Windows.Forms.Timer(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        CType(Me.PicLogin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(518, 91)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(18, 21)
        Me.Label4.TabIndex = 32
        Me.Label4.Text = "*"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CboUserAccount
        '
        Me.CboUserAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.CboUserAccount.FormattingEnabled = True
        Me.CboUserAccount.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.CboUserAccount.Location = New System.Drawing.Point(338, 41)
        Me.CboUserAccount.MaxLength = 20
        Me.CboUserAccount.Name = "CboUserAccount"
        Me.CboUserAccount.Size = New System.Drawing.Size(174, 23)
        Me.CboUserAccount.TabIndex = 0
        Me.CboUserAccount.Text = "SampleUser"
        '
        'BtnLogin
        '
        Me.BtnLogin.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnLogin.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnLogin.ForeColor = System.Drawing.Color.White
        Me.BtnLogin.Location = New System.Drawing.Point(304, 162)
        Me.BtnLogin.Name = "BtnLogin"
        Me.BtnLogin.Size = New System.Drawing.Size(208, 49)
        Me.BtnLogin.TabIndex = 2
        Me.BtnLogin.Text = "登    录"
        Me.BtnLogin.UseVisualStyleBackColor = True
        '
        'ChkAutoLogin
        '
        Me.ChkAutoLogin.AutoSize = True
        Me.ChkAutoLogin.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ChkAutoLogin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.ChkAutoLogin.ForeColor = System.Drawing.Color.White
        Me.ChkAutoLogin.Location = New System.Drawing.Point(314, 134)
        Me.ChkAutoLogin.Name = "ChkAutoLogin"
        Me.ChkAutoLogin.Size = New System.Drawing.Size(72, 19)
        Me.ChkAutoLogin.TabIndex = 28
        Me.ChkAutoLogin.TabStop = False
        Me.ChkAutoLogin.Text = "自动登录"
        Me.ChkAutoLogin.UseVisualStyleBackColor = True
        '
        'ChkRememb
        '
        Me.ChkRememb.AutoSize = True
        Me.ChkRememb.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ChkRememb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.ChkRememb.ForeColor = System.Drawing.Color.White
        Me.ChkRememb.Location = New System.Drawing.Point(440, 134)
        Me.ChkRememb.Name = "ChkRememb"
        Me.ChkRememb.Size = New System.Drawing.Size(72, 19)
        Me.ChkRememb.TabIndex = 27
        Me.ChkRememb.TabStop = False
        Me.ChkRememb.Text = "记住密码"
        Me.ChkRememb.UseVisualStyleBackColor = True
        '
        'TxtUserPassword
        '
        Me.TxtUserPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TxtUserPassword.Location = New System.Drawing.Point(338, 88)
        Me.TxtUserPassword.MaxLength = 20
        Me.TxtUserPassword.Name = "TxtUserPassword"
        Me.TxtUserPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtUserPassword.Size = New System.Drawing.Size(174, 21)
        Me.TxtUserPassword.TabIndex = 1
        Me.TxtUserPassword.Text = "PASSWORD_PLACEHOLDER"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(301, 94)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 15)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "密码"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(301, 49)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 15)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "账号"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'PicLogin
        '
        Me.PicLogin.Image = CType(resources.GetObject("PicLogin.Image"), System.Drawing.Image)
        Me.PicLogin.Location = New System.Drawing.Point(3, 3)
        Me.PicLogin.Name = "PicLogin"
        Me.PicLogin.Size = New System.Drawing.Size(275, 242)
        Me.PicLogin.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicLogin.TabIndex = 23
        Me.PicLogin.TabStop = False
        '
        'TmrAutoLogin
        '
        Me.TmrAutoLogin.Interval = 3000
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(304, 36)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(28, 33)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 35
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(304, 79)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(28, 33)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 36
        Me.PictureBox2.TabStop = False
        '
        'LoginForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DodgerBlue
        Me.ClientSize = New System.Drawing.Size(544, 249)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CboUserAccount)
        Me.Controls.Add(Me.BtnLogin)
        Me.Controls.Add(Me.ChkAutoLogin)
        Me.Controls.Add(Me.ChkRememb)
        Me.Controls.Add(Me.TxtUserPassword)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PicLogin)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoginForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        CType(Me.PicLogin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CboUserAccount As System.Windows.Forms.ComboBox
    Friend WithEvents BtnLogin As System.Windows.Forms.Button
    Friend WithEvents ChkAutoLogin As System.Windows.Forms.CheckBox
    Friend WithEvents ChkRememb As System.Windows.Forms.CheckBox
    Friend WithEvents TxtUserPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PicLogin As System.Windows.Forms.PictureBox
    Friend WithEvents TmrAutoLogin As System.Windows.Forms.Timer
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
End Class
End Namespace
