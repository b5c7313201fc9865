Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer


    ''' <summary>
    ''' 生产计划
    ''' </summary>
    Public Class ProductionPlanTable
        ''' <summary>
        ''' TableName is a settable shared property, so assigning it changes the table name in every
        ''' statement built afterwards and in the error message; unlike dbName it is inserted
        ''' without backtick escaping.
        ''' </summary>
        Public Shared Property TableName As String = "TBL_ProductionPlan"
        ''' <summary>
        ''' Each member's name is interpolated as the column name, so renaming a member renames the
        ''' column in the generated SQL; the column order comes from the Append calls, not from this
        ''' enum.
        ''' </summary>
        Enum ColNames
            ID
            OrderID                        '订单ID
            OrderInternalID                '内部单ID
            StationID                      '站ID
            ProductionLineID               '生产线
            ProductionTime
            UpdateTime
            ActualOutput                   '已完成数量
            ObjectiveYield                 '目标产量
            ObjectiveYieldTotal            '累计目标产量
            Remark
        End Enum

        ''' <summary>
        ''' Every column except UpdateTime and Remark is NOT NULL without a default, so inserts must
        ''' supply all of them, ProductionTime and the three counts included.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String,
                                               Optional dbType As DbTypeEnum = DbTypeEnum.Mysql) As String
            Dim tmp = New Text.StringBuilder
            If dbType = DbTypeEnum.Mysql Then
                ' Backticks in dbName are doubled so the name stays inside its quoted identifier,
                ' e.g. a`b becomes `a``b`.
                tmp.Append($"CREATE TABLE If Not Exists `{dbName?.Replace("`", "``")}`.`{TableName}` ")
                tmp.Append("(")
                ' int(11) is signed, so IDs run up to 2147483647; the 11 is only a display width.
                tmp.Append($"`{ColNames.ID}` int(11) NOT NULL AUTO_INCREMENT COMMENT '生产计划索引',")
                tmp.Append($"`{ColNames.OrderID}` int(11) NOT NULL COMMENT '订单索引',")
                tmp.Append($"`{ColNames.OrderInternalID}` int(11) NOT NULL COMMENT '内部单ID',")
                tmp.Append($"`{ColNames.StationID}` int(11) NOT NULL COMMENT '工艺站ID',")
                tmp.Append($"`{ColNames.ProductionLineID}` int(11) NOT NULL COMMENT '产线索引',")
                tmp.Append($"`{ColNames.ProductionTime}` datetime NOT NULL COMMENT '生产时间',")
                ' The default fills UpdateTime only on insert; with no ON UPDATE clause, later
                ' updates must set it explicitly.
                tmp.Append($"`{ColNames.UpdateTime}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',")
                tmp.Append($"`{ColNames.ActualOutput}` int(11) NOT NULL COMMENT '已完成产量',")
                tmp.Append($"`{ColNames.ObjectiveYield}` int(11) NOT NULL COMMENT '目标产量',")
                tmp.Append($"`{ColNames.ObjectiveYieldTotal}` int(11) NOT NULL COMMENT '累计目标产量',")
                ' This comma is needed because the PRIMARY KEY clause follows as another element
                ' of the column list.
                tmp.Append($"`{ColNames.Remark}` varchar(255) DEFAULT NULL COMMENT '备注',")
                tmp.Append($"PRIMARY KEY (`{ColNames.ID}`) ")
                tmp.Append(")")
                tmp.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
            Else
                ' Every db type other than Mysql throws here, so no SQL is returned for other
                ' engines.
                Throw New Exception($"{TableName}-Invalid db type :{dbType}")
            End If

            Return tmp.ToString
        End Function

    End Class
End Namespace
