' Wraps FluentFTP for connection checks, file-existence checks, uploads and downloads against one
' server whose host, port and credentials are kept in fields. Each operation builds its own
' client, applies the same settings (no encryption, passive data connections, UTF-8 names),
' connects, performs one action and disconnects. No connection is kept between calls. Failures
' reach the caller as exceptions from the library, not as return values.
Imports FluentFTP
Imports System.IO
Imports System.Net.Security
Imports System.Text

Namespace UTSModule
Public Class FtpService
    Dim _ftpUser As String
    Dim _ftpPwd As String
    Dim _ftpPort As Integer
    Dim _ftpHost As String

    Public Sub New(host As String, port As Integer, user As String, pwd As String)
        _ftpHost = host
        _ftpPort = port
        _ftpUser = user
        _ftpPwd = pwd
    End Sub

    ''' <summary>
    ''' Only the host can be changed after construction; later calls use the new host with the port
    ''' and credentials from the constructor.
    ''' </summary>
    Public Property FtpHost As String
        Get
            Return _ftpHost
        End Get
        Set(value As String)
            _ftpHost = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts a server certificate only when it has no policy errors; since every method sets
    ''' encryption to none, no TLS handshake happens and this handler is not reached.
    ''' </summary>
    Private Sub OnValidateCertificate(control As FluentFTP.FtpClient, e As FtpSslValidationEventArgs)
        e.Accept = (e.PolicyErrors = SslPolicyErrors.None)
    End Sub

    ''' <summary>
    ''' Returns True only when both connect and disconnect succeed; a failed connection throws
    ''' instead of returning False.
    ''' </summary>
    Public Function CanConnected() As Boolean
        Using ftpClient As New FtpClient(_ftpHost, _ftpPort, _ftpUser, _ftpPwd)
            AddHandler ftpClient.ValidateCertificate, AddressOf OnValidateCertificate
            ftpClient.EncryptionMode = FtpEncryptionMode.None
            ftpClient.DataConnectionType = FtpDataConnectionType.PASV
            ftpClient.Encoding = Encoding.UTF8
            ftpClient.Connect()
            ftpClient.Disconnect()
        End Using
        Return True
    End Function


    ''' <summary>
    ''' Opens a fresh connection just for the existence check and closes it before returning the
    ''' result.
    ''' </summary>
    Public Function FtpFileExists(path As String) As Boolean
        Dim result As Boolean
        Using ftpClient As New FtpClient(_ftpHost, _ftpPort, _ftpUser, _ftpPwd)
            AddHandler ftpClient.ValidateCertificate, AddressOf OnValidateCertificate
            ftpClient.EncryptionMode = FtpEncryptionMode.None
            ftpClient.DataConnectionType = FtpDataConnectionType.PASV
            ftpClient.Encoding = Encoding.UTF8
            ftpClient.Connect()
            result = ftpClient.FileExists(path)
            ftpClient.Disconnect()
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Parameters are remote path first, then local path, the reverse of the library call below.
    ''' </summary>
    Public Sub FtpUpload(remotePath As String, loadPath As String)
        Using ftpClient As New FtpClient(_ftpHost, _ftpPort, _ftpUser, _ftpPwd)
            AddHandler ftpClient.ValidateCertificate, AddressOf OnValidateCertificate
            ftpClient.EncryptionMode = FtpEncryptionMode.None
            ftpClient.DataConnectionType = FtpDataConnectionType.PASV
            ftpClient.Encoding = Encoding.UTF8
            ftpClient.Connect()
            ' Overwrites an existing remote file, and the final True makes FluentFTP create any
            ' missing remote directories.
            ftpClient.UploadFile(loadPath, remotePath, FtpRemoteExists.Overwrite, True)
            ftpClient.Disconnect()
        End Using
    End Sub

    ''' <summary>
    ''' Takes the remote path first and the local path second, matching FtpUpload, while the library
    ''' call takes the local path first.
    ''' </summary>
    Public Sub FtpDownload(remotePath As String, loadPath As String)
        Using ftpClient As New FtpClient(_ftpHost, _ftpPort, _ftpUser, _ftpPwd)
            AddHandler ftpClient.ValidateCertificate, AddressOf OnValidateCertificate
            ftpClient.EncryptionMode = FtpEncryptionMode.None
            ftpClient.DataConnectionType = FtpDataConnectionType.PASV
            ftpClient.Encoding = Encoding.UTF8
            ftpClient.Connect()
            ' Replaces any existing local file.
            ftpClient.DownloadFile(loadPath, remotePath, FtpLocalExists.Overwrite)
            ftpClient.Disconnect()
        End Using
    End Sub
End Class
End Namespace
