Imports UTS_Core.Database
Imports UTS_Core.UTSModule

''' <summary>
''' Points UtsDb at the databases .ci/test prepares (MariaDB on 127.0.0.1:3306 loaded from
''' UtsRemoteDb.sql, the SQLite file loaded from UtsLocalDb.sql), as the licence would, and reads
''' them back for the asserts. Each test class that touches them inherits this.
''' </summary>
Public MustInherit Class TestDbs
    Public Const RemoteUp As String = "Server=127.0.0.1;Port=3306;Database=uts_customer;User Id=uts;Password=uts;SslMode=None;CharSet=utf8;"
    ''' <summary>Nothing listens on port 1: the remote server is unreachable.</summary>
    Public Const RemoteDown As String = "Server=127.0.0.1;Port=1;Database=uts_customer;User Id=uts;Password=uts;SslMode=None;Connect Timeout=2;"

    Public Sub New()
        UtsDb.LocalDbType = DbExecutor.DbTypeEnum.Sqlite
        UtsDb.LocalConnString = "Data Source=/tmp/uts-local.db3"
        UtsDb.RemoteDbType = DbExecutor.DbTypeEnum.Mysql
        UtsDb.RemoteConnString = RemoteUp
        UtsDb.RemotePrivateDb = "uts_customer"
        UtsDb.RemotePublicDb = "uts_manage"
    End Sub

    Protected Shared Function Remote(sql As String) As Object
        Using db As New DbExecutor(DbExecutor.DbTypeEnum.Mysql, RemoteUp)
            db.Open()
            Return db.ExecuteScalar(sql)
        End Using
    End Function

    Protected Shared Function Local(sql As String) As Object
        Using db As New DbExecutor(DbExecutor.DbTypeEnum.Sqlite, UtsDb.LocalConnString)
            db.Open()
            Return db.ExecuteScalar(sql)
        End Using
    End Function

    ''' <summary>The remote statements waiting in the local cache table that contain the text, oldest first.</summary>
    Protected Shared Function Cached(text As String) As List(Of String)
        Dim found As New List(Of String)
        Using db As New DbExecutor(DbExecutor.DbTypeEnum.Sqlite, UtsDb.LocalConnString)
            db.Open()
            For Each row As DataRow In db.ExecuteDataTable("Select SqlCmd From TBL_Table_CaChe Where IsUpload = 0 Order By ID", False).Rows
                If row(0).ToString().Contains(text) Then found.Add(row(0).ToString())
            Next
        End Using
        Return found
    End Function
End Class
