' Generates the MySQL DDL for the reject code table, pairing each code in Matlab with its
' explanation in Introductions. Column names come from the text of ColNames members, so the enum
' and the SQL share one spelling.
Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer


    ''' <summary>
    ''' 客户不良品信息
    ''' </summary>
    Public Class RejectsExplainTable
        Public Shared Property TableName As String = "TBL_RejectsExplain"
        Enum ColNames
            ID
            Matlab                '不良品代码
            Introductions         '不良品说明
            CreateTime
            UpdateTime            '更新时间
            Remark
        End Enum

        ''' <summary>
        ''' Returns the CREATE TABLE If Not Exists text for MySQL; any other dbType throws an
        ''' Exception that carries the table name and the type.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String,
                                               Optional dbType As DbTypeEnum = DbTypeEnum.Mysql) As String
            Dim tmp = New Text.StringBuilder
            If dbType = DbTypeEnum.Mysql Then
                ' A backtick in dbName is doubled, so "a`b" is written as `a``b`.
                tmp.Append($"CREATE TABLE If Not Exists `{dbName?.Replace("`", "``")}`.`{TableName}` ")
                tmp.Append("(")
                tmp.Append($"`{ColNames.ID}` int(11) NOT NULL AUTO_INCREMENT COMMENT '不良代码索引',")   '主键
                ' Both Matlab and Introductions are NOT NULL with no default, so every insert must
                ' supply them.
                tmp.Append($"`{ColNames.Matlab}` varchar(255) NOT NULL COMMENT '不良品代码',")
                tmp.Append($"`{ColNames.Introductions}` varchar(255) NOT NULL COMMENT '不良品说明',")
                tmp.Append($"`{ColNames.CreateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',")
                ' UpdateTime is filled only on insert; later edits must set it themselves.
                tmp.Append($"`{ColNames.UpdateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',")
                tmp.Append($"`{ColNames.Remark}` varchar(254) DEFAULT NULL COMMENT '备注',")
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
