' Builds the MySQL DDL for the operation log table, quoting the schema name and taking column
' names from the text of ColNamesEnum members.
Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer


    ''' <summary>
    ''' Log 数据库
    ''' </summary>
    Public Class LogTable
        Public Shared Property TableName As String = "TBL_Log"
        Enum ColNamesEnum
            ID                'Log记录ID
            UserID            '操作者ID
            DateTime          '操作时间
            Operation         '操作
        End Enum

        ''' <summary>
        ''' For MySQL it yields one CREATE TABLE If Not Exists statement, so running it again on an
        ''' existing table changes nothing; other database types throw.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String,
                                               Optional dbType As DbTypeEnum = DbTypeEnum.Mysql) As String
            Dim tmp = New Text.StringBuilder
            If dbType = DbTypeEnum.Mysql Then
                tmp.Append($"CREATE TABLE If Not Exists `{dbName?.Replace("`", "``")}`.`{TableName}` ")
                tmp.Append("(")
                ' ID has no AUTO_INCREMENT, so each insert must supply its own unique ID.
                tmp.Append($"`{ColNamesEnum.ID}` int(11) Not NULL,")
                tmp.Append($"`{ColNamesEnum.UserID}` int(11) DEFAULT NULL COMMENT '用户索引',")              '用户索引
                tmp.Append($"`{ColNamesEnum.DateTime}` datetime DEFAULT NULL COMMENT '操作时间',")           '操作时间
                tmp.Append($"`{ColNamesEnum.Operation}` varchar(254) DEFAULT NULL COMMENT '操作内容说明',")      '操作内容说明
                ' Every column line ends in a comma, so this key clause must stay last.
                tmp.Append($"PRIMARY KEY (`{ColNamesEnum.ID}`) ")
                tmp.Append(")")
                tmp.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
            Else
                Throw New Exception($"{TableName}-Invalid db type :{dbType}")
            End If

            Return tmp.ToString
        End Function

    End Class
End Namespace
