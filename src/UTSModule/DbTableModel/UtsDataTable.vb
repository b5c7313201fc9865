' Abstract base for table models: each subclass must supply SQL that creates its table, for a
' chosen database type.
Imports UTS_Core.Database

Namespace UTSModule.DbTableModel
    Friend MustInherit Class UtsDataTable
        Public Property TableName As String

        Public MustOverride Function CreateTableString(Optional dbName As String = "", Optional type As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql) As String
    End Class
End Namespace
