' Shared login flags for remembering the password, auto-login and showing the login form.
Namespace UTSModule.Login
Public Class LoginParams
#Region "Public Fields"

    Public Shared IsRecordPassWord, IsAutoLogin As Boolean
    Public Shared IsShowLoginForm As Boolean = True

#End Region

    Sub New()
    End Sub

End Class

End Namespace
