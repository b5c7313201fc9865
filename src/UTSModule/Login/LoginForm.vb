' Runs the login dialog. On load it restores saved preferences and credentials, checks the license
' file and passes the license's vendor, FTP and database settings to the shared connection
' helpers. A login, started by hand or by the auto-login timer, validates the inputs, queries the
' user table and fills UserLoginInfo, then closes with OK. A license failure closes the form with
' Abort instead. Checkbox state is mirrored into fields that are written back to settings on every
' close.
#Region "Imports"

Imports UTS_Core.Security
Imports UTS_Core.UTSModule.DbConnect
Imports UTS_Core.UTSModule.License
#End Region

Namespace UTSModule.Login
Public Class LoginForm

#Region "Fiedls"

    ''' <summary>
    ''' These mirror the two checkboxes. They are loaded from settings before InitForm sets the
    ''' boxes, and SaveSettings persists them.
    ''' </summary>
    Private _isRecordPassWord, _isAutoLogin As Boolean
    ''' <summary>
    ''' Guards BtnLogin_Click so a second login cannot start while one is still running.
    ''' </summary>
    Private _isLogging As Boolean

#End Region

#Region "Properties"
    Public Property UserLicense As License.License
    Public Property UserLoginInfo As UserInfo
#End Region

#Region "Private Methods"

    Private Sub ShowFormTitle()
        Me.Text = String.Format("{0} Login", My.Application.Info.ProductName)
    End Sub

    Private Sub LoadSettings()
        My.Settings.Reload()
        Me._isAutoLogin = My.Settings.IsAutoLogin
        Me._isRecordPassWord = My.Settings.IsRecordPassWord
    End Sub
    Private Sub SaveSettings()
        My.Settings.IsAutoLogin = Me._isAutoLogin
        My.Settings.IsRecordPassWord = Me._isRecordPassWord
        ' Credentials are stored encrypted only when remembering is on. Otherwise the stored
        ' values are cleared so they are not restored next time.
        If Me._isRecordPassWord Then
            My.Settings.UserAccount = Aes128.EncryptStr(Me.CboUserAccount.Text, Aes128.ServerAesKey)
            My.Settings.UserPassword = Aes128.EncryptStr(Me.TxtUserPassword.Text, Aes128.ServerAesKey)
        Else
            My.Settings.UserAccount = String.Empty
            My.Settings.UserPassword = ""
        End If
        My.Settings.Save()
    End Sub
    Private Sub InitChkAutoLogin()
        Me.ChkAutoLogin.Checked = Me._isAutoLogin
    End Sub
    Private Sub InitChkRememb()
        Me.ChkRememb.Checked = Me._isRecordPassWord
    End Sub
    ''' <summary>
    ''' If decrypting fails, for example because the stored data is unreadable, the box is left
    ''' empty instead of stopping the form.
    ''' </summary>
    Private Sub InitCboUserAccount()
        Try
            Me.CboUserAccount.Text = Aes128.DecryptStr(My.Settings.UserAccount, Aes128.ServerAesKey)
        Catch ex As Exception
            Me.CboUserAccount.Text = String.Empty
        End Try
    End Sub
    Private Sub InitTxtUserPassword()
        Try
            Me.TxtUserPassword.Text = Aes128.DecryptStr(My.Settings.UserPassword, Aes128.ServerAesKey)
        Catch ex As Exception
            Me.TxtUserPassword.Text = String.Empty
        End Try
    End Sub
    ''' <summary>
    ''' Filling the controls raises their change handlers, which does no harm here. The checkbox
    ''' handlers only write back the values just loaded, and the auto-login timer has not started
    ''' yet.
    ''' </summary>
    Private Sub InitForm()
        ShowFormTitle()
        InitChkAutoLogin()
        InitChkRememb()
        InitCboUserAccount()
        InitTxtUserPassword()
    End Sub
    ''' <summary>
    ''' Setting DialogResult to Abort before closing lets LoginForm_Load detect the failure and skip
    ''' the rest of its setup.
    ''' </summary>
    Private Sub CloseTipMessage(tipString As String)
        MessageBox.Show(tipString, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Me.DialogResult = DialogResult.Abort
        Me.Close()
    End Sub
    ''' <summary>
    ''' The dialog ends through CloseTipMessage if opening the license fails or if checking it
    ''' fails. In that case UserLicense may hold an unchecked license or stay unset.
    ''' </summary>
    Private Sub CheckLicense()
        Try
            Me.UserLicense = New License.License(UtsRegistry.LicenseFilePath)
            Me.UserLicense.CheckLicense()
        Catch ex As Exception
            CloseTipMessage(String.Format("Open And Check License Error:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Must run only after CheckLicense succeeds, because every connection setting comes from
    ''' UserLicense.
    ''' </summary>
    Private Sub InitConnectParams()
        If Me.UserLicense Is Nothing Then
            Throw New Exception("License Error:Uninitialized License!")
        End If
        UtsPath.VendorName = Me.UserLicense.VendorName
        UtsFtp.InitConnectParams(CInt(Me.UserLicense.FtpPort), Me.UserLicense.FtpUser, Me.UserLicense.FtpPwd)
        UtsDb.InitConnectParams(Me.UserLicense)
    End Sub

#Region "Account Login"

    Private Sub CheckUserAccount(ByVal userAccount As String)
        If String.IsNullOrWhiteSpace(userAccount) Then Throw New Exception("请输入用户账号!")
    End Sub
    Private Sub CheckUserPassword(ByVal userPassword As String)
        If String.IsNullOrWhiteSpace(userPassword) Then Throw New Exception("请输入密码!")
    End Sub

    Private Function AdminLogin(ByVal userAccount As String, ByVal userPassword As String) As Boolean
        Return userAccount = Me.UserLicense.DefaultUser AndAlso userPassword = Me.UserLicense.DefaultPassword
    End Function
    ''' <summary>
    ''' Validation errors are thrown as exceptions, and BtnLogin_Click shows their messages.
    ''' UserLoginInfo is set only when the lookup and the UserInfo construction both return without
    ''' throwing.
    ''' </summary>
    Private Sub AccountLogin()
        Dim userAccount As String = Me.CboUserAccount.Text
        Dim userPassword As String = Me.TxtUserPassword.Text

        CheckUserAccount(userAccount)
        CheckUserPassword(userPassword)

        Dim userInfoTable As DataTable = DbConnector.UtsGetUserInfo(userAccount, userPassword)
        Me.UserLoginInfo = New UserInfo(userInfoTable)
    End Sub

#End Region

#End Region

#Region "EventHandler"

    Private Sub LoginForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadSettings()
        InitForm()
        CheckLicense()
        ' CheckLicense has already closed the form with Abort, so connection setup is skipped.
        If Me.DialogResult = DialogResult.Abort Then Return
        InitConnectParams()
    End Sub

    Private Sub ChkRememb_CheckedChanged(sender As Object, e As EventArgs) Handles ChkRememb.CheckedChanged
        Me._isRecordPassWord = Me.ChkRememb.Checked
    End Sub

    Private Sub ChkAutoLogin_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAutoLogin.CheckedChanged
        Me._isAutoLogin = Me.ChkAutoLogin.Checked
    End Sub

    ''' <summary>
    ''' Runs on every close, including the Abort path after a license failure, so preferences are
    ''' saved in that case too.
    ''' </summary>
    Private Sub LoginForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveSettings()
    End Sub
    Private Sub BtnLogin_Click(sender As Object, e As EventArgs) Handles BtnLogin.Click
        ' Stops the auto-login timer so a timer-driven login makes only one attempt.
        CloseAutoLogin()

        If Me._isLogging Then Return

        Me._isLogging = True
        Me.Text = String.Format("{0} Login [Logining]", My.Application.Info.ProductName)

        Try
            AccountLogin()
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Me.Text = String.Format("{0} Login [Login failed]", My.Application.Info.ProductName)
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "登录失败")
        End Try
        ' Reset after both success and failure so a failed attempt can be retried.
        Me._isLogging = False
    End Sub

    Private Sub TmrAutoLogin_Tick(sender As Object, e As EventArgs) Handles TmrAutoLogin.Tick
        Me.BtnLogin.PerformClick()
    End Sub

    ''' <summary>
    ''' The timer starts only after the form is shown, so filling the credential boxes during Load
    ''' cannot cancel auto-login through CloseAutoLogin.
    ''' </summary>
    Private Sub LoginForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Me._isAutoLogin Then Me.TmrAutoLogin.Start()
    End Sub
    Private Sub LoginForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.BtnLogin.Focus()
    End Sub

    Private Sub TxtUserPassword_TextChanged(sender As Object, e As EventArgs) Handles TxtUserPassword.TextChanged
        CloseAutoLogin()
    End Sub

    Private Sub CboUserAccount_TextChanged(sender As Object, e As EventArgs) Handles CboUserAccount.TextChanged
        CloseAutoLogin()
    End Sub
    ''' <summary>
    ''' Acts only while the timer is running, so text edits made while it is stopped leave the title
    ''' alone.
    ''' </summary>
    Private Sub CloseAutoLogin()
        If Me.TmrAutoLogin.Enabled Then
            Me.TmrAutoLogin.Stop()
            Me.Text = String.Format("{0} Login [Auto Login Cancelled...]", My.Application.Info.ProductName)
        End If
    End Sub
#End Region


End Class

End Namespace
