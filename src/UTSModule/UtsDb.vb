Imports UTS_Core.Database

Namespace UTSModule
''' <summary>
''' The connection values of the two databases. The remote server (MySQL) holds the shared data,
''' the local SQLite file keeps a copy and the cache of remote commands that could not be sent.
''' InitConnectParams fills them from the licence; each value can also be set directly.
''' </summary>
Public Class UtsDb
    Public Shared Property LocalDbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Sqlite
    Public Shared Property LocalConnString As String = $"Data Source={UtsPath.SystemDirPath()}\UtsDb.db3"

    Public Shared Property RemoteDbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql
    Public Shared Property RemoteConnString As String = String.Empty

    ''' <summary>客户私有数据库</summary>
    Public Shared Property RemotePrivateDb As String = String.Empty

    ''' <summary>公共管理数据库</summary>
    Public Shared Property RemotePublicDb As String = "uts_manage"

    ''' <summary>
    ''' The server, account and database names come from the licence, which must have passed
    ''' CheckLicense.
    ''' </summary>
    Public Shared Sub InitConnectParams(license As License.License)
        RemotePrivateDb = license.PrivateDbName
        RemotePublicDb = license.PublicDbName
        RemoteConnString = $"Server={license.DbServer};Port={license.DbPort};Database={RemotePrivateDb};User Id={license.DbUser};Password={license.DbPwd};SslMode=None;CharSet=utf8;"
    End Sub
End Class
End Namespace
