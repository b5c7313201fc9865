' Adapts the base command helper for SQLite, using bracket field characters and reading table
' metadata from sqlite_master.
Namespace Database.Sqlite
    Public Class SqliteCmdHelper
        Inherits DbCmdHelper

        Public Sub New()
            MyBase.FiledSuffix = "["c
            MyBase.FiledPrefix = "]"c
        End Sub

        Public Overrides Function SearchTableInfo(tableName As String) As String
            ' Quotes are doubled. A Nothing name gives tbl_name = ''.
            Return $"select * from sqlite_master where tbl_name = '{tableName?.Replace("'", "''")}';"
        End Function
    End Class
End Namespace
