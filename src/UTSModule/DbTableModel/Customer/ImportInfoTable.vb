' Produces the MySQL DDL that creates the import record table. Each column name is the text of a
' ColNames enum member, so renaming a member renames the column. The caller runs the returned
' string; nothing here executes it.
Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer


    Public Class ImportInfoTable
        Public Shared Property TableName As String = "TBL_ImportInfo"
        Enum ColNames
            ID
            ProjectID
            Barcode
            ImportDateTime
            UpdateTime
        End Enum

        ''' <summary>
        ''' Returns one CREATE TABLE statement for MySQL. Any other DbTypeEnum value throws, so
        ''' callers must pass Mysql or leave the argument out.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String,
                                               Optional dbType As DbTypeEnum = DbTypeEnum.Mysql) As String
            Dim tmp = New Text.StringBuilder
            If dbType = DbTypeEnum.Mysql Then
                ' Backticks in dbName are doubled, so "a`b" becomes `a``b` and stays one quoted
                ' identifier.
                tmp.Append($"CREATE TABLE If Not Exists `{dbName?.Replace("`", "``")}`.`{TableName}` ")
                tmp.Append("(")
                tmp.Append($"`{ColNames.ID}` int(11) NOT NULL AUTO_INCREMENT,")                                         '数据库主键ID
                tmp.Append($"`{ColNames.ProjectID}` int(11) NOT NULL DEFAULT -1 COMMENT '项目唯一标识',")               '当前项目标识
                tmp.Append($"`{ColNames.Barcode}` varchar(32) NOT NULL COMMENT '产品序号唯一标识',")                    '产品序号唯一标识
                tmp.Append($"`{ColNames.ImportDateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '录入时间',")  '录入时间
                tmp.Append($"`{ColNames.UpdateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',")  '数据更新时间
                tmp.Append($"PRIMARY KEY (`{ColNames.ID}`) ")
                tmp.Append(")")
                tmp.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
            Else
                Throw New Exception($"{TableName}-Invalid db type :{dbType}")
            End If

            Return tmp.ToString
        End Function
    End Class
End Namespace
