Imports System.Reflection
Imports UTS_Core.UTSModule.Login

''' <summary>
''' The login button against the account tables. The licence can't be had, so each login is made
''' while Load's licence error box is up: the boxes are filled and the button clicked then, on the
''' form's own controls.
''' </summary>
<Collection("Ui")>
Public Class LoginAccountTests
    Inherits TestDbs

    Private Shared Function Login(account As String, password As String) As (Info As UserInfo, Messages As List(Of String))
        Dim messages As New List(Of String)
        Using form As New LoginForm, boxes As New ModalBoxes
            boxes.OnBox = Sub(text)
                              If messages.Count > 0 Then Return
                              messages.Add(text)
                              form.CboUserAccount.Text = account
                              form.TxtUserPassword.Text = password
                              form.ChkRememb.Checked = False
                              ' The form is not shown yet, so PerformClick would do nothing: the
                              ' button's Click is raised as a click on it would. A box the login
                              ' opens is closed by a second watcher, since this one is busy here.
                              Using inner As New ModalBoxes
                                  GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.BtnLogin, {EventArgs.Empty})
                                  Application.DoEvents()
                                  messages.AddRange(inner.Messages)
                              End Using
                          End Sub
            form.ShowDialog()
            Return (form.UserLoginInfo, messages)
        End Using
    End Function

    <Fact>
    Public Sub RightAccountGivesUserInfoAndOthersAreRefused()
        Local("Insert into TBL_UTS_Manage_User (UserName, Password, CompanyID, IsValid) Values ('frozen', '74D839D98630E280DF752E8939454A6B', 1, 0)")

        Dim ok = Login("admin", "admin")
        Assert.NotNull(ok.Info)
        Assert.Equal("admin", ok.Info.UserName)
        Assert.Equal(1, ok.Info.CompanyId)
        Assert.True(ok.Info.IsValid)

        Assert.Contains("未查询到匹配的账号与密码!", Login("admin", "wrong").Messages)
        Assert.Contains("请输入密码!", Login("admin", "").Messages)
        Assert.Contains("账户已冻结!", Login("frozen", "admin").Messages)
        Assert.Null(Login("frozen", "admin").Info)
    End Sub

    <Fact>
    Public Sub AccountMissingLocallyIsFoundOnTheRemoteServer()
        Remote("Insert into uts_manage.TBL_UTS_Manage_User (UserName, Password, CompanyID, IsValid) Values ('remote', '74D839D98630E280DF752E8939454A6B', 2, 1)")
        Dim found = Login("remote", "admin")
        Assert.Equal(2, found.Info.CompanyId)
    End Sub
End Class
