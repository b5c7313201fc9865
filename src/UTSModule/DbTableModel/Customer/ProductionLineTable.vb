' Produces the MySQL DDL for the production line table: a named line with a description, a remark
' and an update time. Column names come from the text of ColNames members, so renaming a member
' renames the column in the statement.
Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer
    Public Class ProductionLineTable
        Public Shared Property TableName As String = "TBL_ProductionLine"
        Enum ColNames
            ID
            Name       '产线名
            Description
            UpdateTime
            Remark
        End Enum

        ''' <summary>
        ''' For MySQL it yields one CREATE TABLE If Not Exists statement; any other dbType throws
        ''' before any text is returned.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String,
                                               Optional dbType As DbTypeEnum = DbTypeEnum.Mysql) As String
            Dim tmp = New Text.StringBuilder
            If dbType = DbTypeEnum.Mysql Then
                ' Backticks in dbName are doubled so the name cannot close its quoted identifier
                ' early; "a`b" becomes `a``b`.
                tmp.Append($"CREATE TABLE If Not Exists `{dbName?.Replace("`", "``")}`.`{TableName}` ")
                tmp.Append("(")
                tmp.Append($"`{ColNames.ID}` int(11) NOT NULL AUTO_INCREMENT,")                                         '数据库主键ID
                ' Name defaults to an empty string, so an insert without it stores '' instead of
                ' failing.
                tmp.Append($"`{ColNames.Name}`  varchar(64) NOT NULL DEFAULT '' COMMENT '产线名',")                        '产线名
                tmp.Append($"`{ColNames.Description}` varchar(255) DEFAULT NULL COMMENT '工艺说明',")                             '工艺说明
                tmp.Append($"`{ColNames.UpdateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',")      '更新时间
                tmp.Append($"`{ColNames.Remark}` varchar(255) DEFAULT NULL COMMENT '备注',")                          '备注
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
