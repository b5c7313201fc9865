' Builds the MySQL DDL for the customer order table, which holds the order number, quantity,
' delivery date, prices and status under an auto-increment ID. Column names are the texts of
' ColNames members, so the enum and the statement stay in step.
Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer


    ''' <summary>
    ''' 客户生成生产单
    ''' </summary>
    Public Class OrdersTable
        Public Shared Property TableName As String = "TBL_Orders"
        Enum ColNames
            ID                     '订单ID
            CompanyID              '所属公司产品索引
            ProductID              '订单产品索引
            OrderNo                '订单单号
            OrderCount
            DeliveryTime           '交货时间
            CreateTime
            UpdateTime             '更新时间
            CostPrice
            TransactPrice
            OrderStatus
        End Enum

        ''' <summary>
        ''' Returns the CREATE TABLE If Not Exists text for MySQL; any other dbType throws an
        ''' Exception that names the table and the type.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String,
                                               Optional dbType As DbTypeEnum = DbTypeEnum.Mysql) As String
            Dim tmp = New Text.StringBuilder
            If dbType = DbTypeEnum.Mysql Then
                ' A backtick in dbName is doubled, turning "a`b" into `a``b`.
                tmp.Append($"CREATE TABLE If Not Exists `{dbName?.Replace("`", "``")}`.`{TableName}` ")
                tmp.Append("(")
                tmp.Append($"`{ColNames.ID}` int(11) NOT NULL AUTO_INCREMENT COMMENT '订单索引',")   '主键

                tmp.Append($"`{ColNames.CompanyID}` int(11) NOT NULL COMMENT '所属厂商索引',")              '公司索引
                tmp.Append($"`{ColNames.ProductID}` int(11) NOT NULL COMMENT '订单生产产品索引',")              '产品索引
                ' OrderNo defaults to an empty string and OrderCount defaults to 0, so an insert
                ' that leaves them out still succeeds.
                tmp.Append($"`{ColNames.OrderNo}` varchar(64) NOT NULL DEFAULT '' COMMENT '订单号',")              '单号
                tmp.Append($"`{ColNames.OrderCount}` int(11) NOT NULL DEFAULT 0 COMMENT '生产数量',")              '订单数量
                tmp.Append($"`{ColNames.DeliveryTime}` datetime DEFAULT NULL COMMENT '交货日期',")               '交货时间
                tmp.Append($"`{ColNames.CreateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '订单生成日期',")   '日期
                ' UpdateTime gets the current time only at insert; updates must set it explicitly.
                tmp.Append($"`{ColNames.UpdateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',")
                ' MySQL float is single precision, so prices are stored approximately.
                tmp.Append($"`{ColNames.CostPrice}` float DEFAULT NULL COMMENT '成本单价',")               '成本单价
                tmp.Append($"`{ColNames.TransactPrice}` float DEFAULT NULL COMMENT '销售单价',")               '销售单价
                ' Unlike the internal order table, this table lets OrderStatus be NULL.
                tmp.Append($"`{ColNames.OrderStatus}` int(11) DEFAULT NULL COMMENT '订单状态',")               '状态码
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
