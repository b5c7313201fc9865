Imports System.IO
Imports UTS_Core.Security

Namespace UTSModule.License
''' <summary>
''' The customer's licence: a file kept with Aes128 and the app's own key, whose text holds one
''' Name=Value pair a line. CheckLicense refuses a missing, unreadable or expired licence.
''' </summary>
Public Class License
    Private ReadOnly _licenseFilePath As String
    ''' <summary>
    ''' Keys compare without case, so "expirydate" finds "ExpiryDate". Only CheckLicense fills this,
    ''' so every property reads empty until it has run.
    ''' </summary>
    Private ReadOnly _values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(licenseFilePath As String)
        _licenseFilePath = licenseFilePath
    End Sub

    Public ReadOnly Property VendorName As String
        Get
            Return Value("VendorName")
        End Get
    End Property
    Public ReadOnly Property FtpPort As String
        Get
            Return Value("FtpPort")
        End Get
    End Property
    Public ReadOnly Property FtpUser As String
        Get
            Return Value("FtpUser")
        End Get
    End Property
    Public ReadOnly Property FtpPwd As String
        Get
            Return Value("FtpPwd")
        End Get
    End Property
    Public ReadOnly Property DefaultUser As String
        Get
            Return Value("DefaultUser")
        End Get
    End Property
    Public ReadOnly Property DefaultPassword As String
        Get
            Return Value("DefaultPassword")
        End Get
    End Property
    Public ReadOnly Property DbServer As String
        Get
            Return Value("DbServer")
        End Get
    End Property
    Public ReadOnly Property DbPort As String
        Get
            Return Value("DbPort")
        End Get
    End Property
    Public ReadOnly Property DbUser As String
        Get
            Return Value("DbUser")
        End Get
    End Property
    Public ReadOnly Property DbPwd As String
        Get
            Return Value("DbPwd")
        End Get
    End Property
    Public ReadOnly Property PrivateDbName As String
        Get
            Return Value("PrivateDbName")
        End Get
    End Property
    Public ReadOnly Property PublicDbName As String
        Get
            Return Value("PublicDbName")
        End Get
    End Property

    ''' <summary>
    ''' A name the file lacks gives an empty string instead of an exception, so no property getter
    ''' throws, even before CheckLicense.
    ''' </summary>
    Private Function Value(name As String) As String
        Return If(_values.ContainsKey(name), _values(name), String.Empty)
    End Function

    ''' <summary>
    ''' Reads the licence file and throws when it is missing, cannot be decrypted, or has passed its
    ''' expiry date.
    ''' </summary>
    Public Sub CheckLicense()
        If Not File.Exists(_licenseFilePath) Then Throw New Exception($"未找到授权文件:{_licenseFilePath}")

        Dim licenseText As String
        Try
            ' The whole trimmed file text is one encrypted string. Any decryption failure is
            ' rethrown with a generic message, and the original exception is dropped.
            licenseText = Aes128.DecryptStr(File.ReadAllText(_licenseFilePath).Trim(), Aes128.ServerAesKey)
        Catch ex As Exception
            Throw New Exception("授权文件无法识别!")
        End Try

        ' Clearing first makes a repeated call start fresh, so a name missing from the new file
        ' does not keep its earlier value.
        _values.Clear()
        ' Splitting on both CR and LF with empty entries removed treats CRLF, LF and CR line ends
        ' alike and skips blank lines.
        For Each line As String In licenseText.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim index As Integer = line.IndexOf("="c)
            ' Only the first '=' splits the line, so "DbPwd=a=b" stores "a=b" under DbPwd. A line
            ' with no '=' or starting with '=' is skipped, and a repeated name keeps its last
            ' value.
            If index > 0 Then _values(line.Substring(0, index).Trim()) = line.Substring(index + 1).Trim()
        Next

        Dim expiry As Date
        ' A missing or unparsable ExpiryDate counts as an unreadable file. Date.TryParse follows
        ' the current culture.
        If Not Date.TryParse(Value("ExpiryDate"), expiry) Then Throw New Exception("授权文件无法识别!")
        ' An ExpiryDate with no time part parses to midnight, which equals Today on that day, so
        ' the licence still passes on its last day and fails from the next.
        If expiry < Today Then Throw New Exception($"授权已过期:{expiry:yyyy-MM-dd}")
    End Sub
End Class
End Namespace
