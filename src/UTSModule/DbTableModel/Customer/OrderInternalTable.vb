' Generates the MySQL DDL for the production order table: one row per internal work order, tied to
' an order, company, product and product type by integer IDs. Column names come from the text of
' ColNames members, while column order follows the Append calls, not the enum.
Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer


    ''' <summary>
    ''' 客户生成生产单
    ''' </summary>
    Public Class OrderInternalTable
        Public Shared Property TableName As String = "TBL_OrderInternal"
        Enum ColNames
            ID
            OrderID                '订单ID
            InternalNo             '内部单号
            CompanyID              '所属公司索引
            ProductID              '产品索引
            ProductTypeID          '产品类型索引
            CreateTime
            UpdateTime             '更新时间
            ObjectiveYield         '目标产量
            ObjectiveYieldTotal    '累计目标产量
            OrderStatus
            DeliveryTime           '交货时间
            Station
            BarCode
        End Enum

        ''' <summary>
        ''' Returns a single CREATE TABLE If Not Exists statement for MySQL and throws for any other
        ''' database type.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String,
                                               Optional dbType As DbTypeEnum = DbTypeEnum.Mysql) As String
            Dim tmp = New Text.StringBuilder
            If dbType = DbTypeEnum.Mysql Then
                ' Doubling backticks keeps a schema name such as "a`b" inside one quoted
                ' identifier as `a``b`.
                tmp.Append($"CREATE TABLE If Not Exists `{dbName?.Replace("`", "``")}`.`{TableName}` ")
                tmp.Append("(")
                tmp.Append($"`{ColNames.ID}` int(11) NOT NULL AUTO_INCREMENT,")   '主键
                tmp.Append($"`{ColNames.OrderID}` int(11) NOT NULL COMMENT '订单ID',")
                ' The appended order differs from the enum order: ProductTypeID comes before
                ' ProductID, and OrderStatus comes before InternalNo, so any reads by column
                ' position must follow this layout.
                tmp.Append($"`{ColNames.CompanyID}` int(11) NOT NULL COMMENT '订单所属公司索引',")
                tmp.Append($"`{ColNames.ProductTypeID}` int(11) NOT NULL COMMENT '产品类型索引',")              '产品类型
                tmp.Append($"`{ColNames.ProductID}` int(11) NOT NULL COMMENT '产品索引',")              '产品索引
                tmp.Append($"`{ColNames.OrderStatus}` int(11) NOT NULL COMMENT '订单状态',")              '状态码
                tmp.Append($"`{ColNames.InternalNo}` varchar(64) NOT NULL COMMENT '内部单号',")              '内部单号
                tmp.Append($"`{ColNames.CreateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',")
                ' current_timestamp() is only the insert default; with no ON UPDATE clause,
                ' UpdateTime changes only when a caller writes it.
                tmp.Append($"`{ColNames.UpdateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',")
                tmp.Append($"`{ColNames.DeliveryTime}` datetime DEFAULT NULL COMMENT '交货时间',")               '交货时间
                tmp.Append($"`{ColNames.ObjectiveYield}` int(11) DEFAULT NULL COMMENT '目标产量',")
                tmp.Append($"`{ColNames.ObjectiveYieldTotal}` int(11) DEFAULT NULL COMMENT '累计目标产量',")
                ' Station and BarCode may be NULL, and BarCode still ends in a comma because the
                ' key clause follows.
                tmp.Append($"`{ColNames.Station}` varchar(64) DEFAULT NULL ,")
                tmp.Append($"`{ColNames.BarCode}` varchar(254) DEFAULT NULL ,")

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
