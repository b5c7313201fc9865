' Builds the MySQL DDL for the product type lookup table, with column names taken from the text of
' ColNames members and an auto-increment ID as the key.
Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer
    Public Class ProductTypesTable
        Public Shared Property TableName As String = "TBL_ProductTypes"
        Enum ColNames
            ID
            ProductType
            UpdateTime
            Remark
        End Enum

        ''' <summary>
        ''' Returns the statement for MySQL only; other database types throw.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String,
                                               Optional dbType As DbTypeEnum = DbTypeEnum.Mysql) As String
            Dim tmp = New Text.StringBuilder
            If dbType = DbTypeEnum.Mysql Then
                tmp.Append($"CREATE TABLE If Not Exists `{dbName?.Replace("`", "``")}`.`{TableName}` ")
                tmp.Append("(")
                tmp.Append($"`{ColNames.ID}` int(11) Not NULL AUTO_INCREMENT,")
                ' ProductType is NOT NULL with no default, so every insert must provide it.
                tmp.Append($"`{ColNames.ProductType}` varchar(255) Not NULL,")
                tmp.Append($"`{ColNames.UpdateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',")      '更新时间
                ' Remark is the last column but still ends in a comma because the key clause
                ' follows it.
                tmp.Append($"`{ColNames.Remark}` varchar(255) DEFAULT NULL,")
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
