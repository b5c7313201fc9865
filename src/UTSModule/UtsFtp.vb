Namespace UTSModule
''' <summary>
''' The app's FTP connection: FtpService with the port and account from the licence and the host
''' from the settings.
''' </summary>
Public Class UtsFtp
    Inherits FtpService

    Private Shared _ftpPort As Integer = 21
    Private Shared _ftpUser As String = String.Empty
    Private Shared _ftpPwd As String = String.Empty

    Private Sub New()
        MyBase.New(My.Settings.FtpHost, _ftpPort, _ftpUser, _ftpPwd)
    End Sub

    Public Shared Sub InitConnectParams(port As Integer, user As String, pwd As String)
        _ftpPort = port
        _ftpUser = user
        _ftpPwd = pwd
    End Sub

    Public Shared Function CreateObject() As UtsFtp
        Return New UtsFtp()
    End Function
End Class
End Namespace
