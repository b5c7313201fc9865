Imports UTS_Core.Security
Imports UTS_Core.UTSModule.Login

''' <summary>
''' The start and the login screen with no licence to be had: the check stays in force.
''' </summary>
<Collection("Ui")>
Public Class LoginFormTests

    ''' <summary>
    ''' Each box that opens runs onBox on the form before the box is closed, so a test can fill the
    ''' login controls while the licence error box is up.
    ''' </summary>
    Private Shared Function ShowLogin(Optional onBox As Action(Of LoginForm) = Nothing) As (Result As DialogResult, Messages As List(Of String))
        Using login As New LoginForm, boxes As New ModalBoxes
            boxes.OnBox = Sub(text) onBox?.Invoke(login)
            Dim result = login.ShowDialog()
            Return (result, boxes.Messages)
        End Using
    End Function

    <Fact>
    Public Sub StartWithoutLicenseEndsAtLicenseErrorWithAbort()
        Dim shown = ShowLogin()
        ' Without a licence the form ends with Abort after exactly one box.
        Assert.Equal(DialogResult.Abort, shown.Result)
        Assert.Single(shown.Messages)
        Assert.StartsWith("Open And Check License Error:", shown.Messages(0))
    End Sub

    <Fact>
    Public Sub GarbledLicenseFileIsRefused()
        Dim path = IO.Path.GetTempFileName()
        File.WriteAllText(path, "not a licence")
        ' The form takes the licence file path from this registry value, so pointing it at a
        ' plain-text file gets that file refused.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\UTS", "LicenseFilePath", path)
        Try
            Dim shown = ShowLogin()
            Assert.Equal(DialogResult.Abort, shown.Result)
            Assert.Equal("Open And Check License Error:授权文件无法识别!", shown.Messages.Single())
        Finally
            ' The value and the file are removed even if an assertion fails, so later tests start
            ' with no licence path.
            My.Computer.Registry.CurrentUser.OpenSubKey("Software\UTS", True).DeleteValue("LicenseFilePath")
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub RememberedAccountSurvivesCloseAndReopen()
        ShowLogin(Sub(login)
                      login.CboUserAccount.Text = "tester"
                      login.TxtUserPassword.Text = "secret"
                      login.ChkRememb.Checked = True
                  End Sub)
        ' Reload rereads the saved settings, so the checks see what the form saved at close.
        Global.UTS_Core.My.MySettings.Default.Reload()
        ' The account is stored encrypted with Aes128 under ServerAesKey, and the password is not
        ' stored as plain text.
        Assert.Equal("tester", Aes128.DecryptStr(Global.UTS_Core.My.MySettings.Default.UserAccount, Aes128.ServerAesKey))
        Assert.NotEqual("secret", Global.UTS_Core.My.MySettings.Default.UserPassword)

        Dim seen As String = Nothing
        ShowLogin(Sub(login)
                      ' The second opening refills account, password and checkbox from the saved
                      ' settings. Unchecking the box before close clears both saved values.
                      seen = $"{login.CboUserAccount.Text}/{login.TxtUserPassword.Text}/{login.ChkRememb.Checked}"
                      login.ChkRememb.Checked = False
                  End Sub)
        Assert.Equal("tester/secret/True", seen)
        Global.UTS_Core.My.MySettings.Default.Reload()
        Assert.Equal(String.Empty, Global.UTS_Core.My.MySettings.Default.UserAccount)
        Assert.Equal(String.Empty, Global.UTS_Core.My.MySettings.Default.UserPassword)
    End Sub
End Class
