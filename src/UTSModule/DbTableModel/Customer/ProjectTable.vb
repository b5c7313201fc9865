' Builds the MySQL DDL for the project table, which ties a product type and a user to project
' details, pricing, a validity flag, an end-of-life date and a preview image. Column names come
' from the text of ColNames members, and column order comes from the Append calls.
Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer
    Public Class ProjectTable
        Public Shared Property TableName As String = "TBL_Project"
        Enum ColNames
            ID
            ProductTypeID
            ProjectName
            Description
            UserID
            CreateTime
            UpdateTime
            Remark
            ImageName
            PreviewImage
            Price
            Currency
            IsValid
            EolDate
            SnType
        End Enum

        ''' <summary>
        ''' Returns one CREATE TABLE If Not Exists statement for MySQL; other database types throw.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String,
                                               Optional dbType As DbTypeEnum = DbTypeEnum.Mysql) As String
            Dim tmp = New Text.StringBuilder
            If dbType = DbTypeEnum.Mysql Then
                ' Doubled backticks keep a schema name like "a`b" inside one identifier as `a``b`.
                tmp.Append($"CREATE TABLE If Not Exists `{dbName?.Replace("`", "``")}`.`{TableName}` ")
                tmp.Append("(")
                tmp.Append($"`{ColNames.ID}` int(11) Not NULL AUTO_INCREMENT,")
                tmp.Append($"`{ColNames.ProductTypeID}` int(11) Not NULL,")
                tmp.Append($"`{ColNames.ProjectName}` varchar(64) Not NULL,")
                tmp.Append($"`{ColNames.Description}` varchar(64) DEFAULT NULL,")
                tmp.Append($"`{ColNames.UserID}` int(11) Not NULL,")
                tmp.Append($"`{ColNames.CreateTime}` datetime NOT NULL DEFAULT current_timestamp(),")
                tmp.Append($"`{ColNames.UpdateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',")
                ' EolDate is appended before Remark, even though the enum lists it near the end.
                tmp.Append($"`{ColNames.EolDate}` datetime DEFAULT NULL,")
                tmp.Append($"`{ColNames.Remark}` varchar(255) DEFAULT NULL,")
                tmp.Append($"`{ColNames.ImageName}` varchar(255) DEFAULT NULL,")
                ' A mediumblob holds up to 16,777,215 bytes, which caps the size of a preview
                ' image.
                tmp.Append($"`{ColNames.PreviewImage}` mediumblob DEFAULT NULL,")
                ' float(10,2) keeps two decimals, so 12.3456 is stored as about 12.35.
                tmp.Append($"`{ColNames.Price}` float(10,2) DEFAULT NULL,")
                tmp.Append($"`{ColNames.Currency}` varchar(10) DEFAULT NULL,")           '货币类型，'CNY'、'USD'、'EUR'等
                tmp.Append($"`{ColNames.IsValid}` tinyint(4) DEFAULT 1,")               '0-无效，1-有效
                ' SnType is NOT NULL with a default of 1, so rows that leave it out get 1.
                tmp.Append($"`{ColNames.SnType}` int(11) NOT NULL DEFAULT 1,")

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
