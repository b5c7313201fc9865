' Builds a user record from the first row of a login query result. The constructor rejects a null
' or empty result, copies the row's columns into the properties, and then rejects the account if
' its valid flag is false. Every failure is reported by throwing an exception.
Namespace UTSModule.Login
Public Class UserInfo
    Public Property UserId As Integer
    Public Property CompanyId As Integer
    Public Property UserName As String
    Public Property PassWord As String
    Public Property CreateTime As String
    Public Property Mobile As String
    Public Property WeChat As String
    Public Property Email As String
    Public Property IsValid As Boolean

    Public Sub New(dataTable As DataTable)

        If dataTable Is Nothing Then
            Throw New Exception("错误的登录信息!")
        Else
            If dataTable.Rows.Count = 0 Then Throw New Exception("未查询到匹配的账号与密码!")
        End If

        ' The frozen-account check can only run after this copy, because IsValid is still False
        ' until the column has been read.
        InitializeFormDataTable(dataTable)

        If Not IsValid Then Throw New Exception("账户已冻结!")
    End Sub

    Private Sub InitializeFormDataTable(dataTable As DataTable)
        ' Only row 0 is read, so extra rows are ignored. Column keys come from the enum member
        ' names. CInt and CBool throw on a DBNull value, while ToString on DBNull yields an empty
        ' string.
        UserId = CInt(dataTable.Rows(0).Item($"{DbTableModel.Manage.UserListTable.ColNamesEnum.ID}"))
        CompanyId = CInt(dataTable.Rows(0).Item($"{DbTableModel.Manage.UserListTable.ColNamesEnum.CompanyID}"))
        UserName = dataTable.Rows(0).Item($"{DbTableModel.Manage.UserListTable.ColNamesEnum.UserName}").ToString
        PassWord = dataTable.Rows(0).Item($"{DbTableModel.Manage.UserListTable.ColNamesEnum.Password}").ToString
        IsValid = CBool(dataTable.Rows(0).Item($"{DbTableModel.Manage.UserListTable.ColNamesEnum.IsValid}"))
        Email = dataTable.Rows(0).Item($"{DbTableModel.Manage.UserListTable.ColNamesEnum.Email}").ToString
        Mobile = dataTable.Rows(0).Item($"{DbTableModel.Manage.UserListTable.ColNamesEnum.Mobile}").ToString
        CreateTime = dataTable.Rows(0).Item($"{DbTableModel.Manage.UserListTable.ColNamesEnum.CreateTime}").ToString
        WeChat = dataTable.Rows(0).Item($"{DbTableModel.Manage.UserListTable.ColNamesEnum.WeiXin}").ToString
    End Sub

End Class

End Namespace
