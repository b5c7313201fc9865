' Declares the user table's name and an enum of its columns; the name is a settable shared
' property, so it can change at run time.
Namespace UTSModule.DbTableModel.Manage
    ''' <summary>
    ''' UTS 使用的用户列表表结构
    ''' </summary>
    Public Class UserListTable
        Public Shared Property TableName As String = "TBL_UTS_Manage_User"

        Public Enum ColNamesEnum
            ID
            UserName
            [Password]
            CompanyID
            CreateTime
            UpdateTime
            [Mobile]
            WeiXin
            Email
            IsValid

        End Enum
    End Class
End Namespace
