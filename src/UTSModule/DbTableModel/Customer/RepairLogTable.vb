' Describes the repair log table and builds the MySQL statement that creates it. Each ColNames
' member does two jobs. String.Format writes an enum as its member name, so that name becomes the
' SQL column name. The member's value is the column's zero-based position in the definition order.
' CreateTableString reads the shared TableName at call time and only returns text; running the
' statement is left to the caller.
Imports UTS_Core.Database

Namespace UTSModule.DbTableModel.Customer
    Public Class RepairLogTable
        ''' <summary>
        ''' Shared and writable, so an assignment changes the table name in every later statement
        ''' and error message of this class.
        ''' </summary>
        Public Shared Property TableName As String = "TBL_RepairLog"

        ''' <summary>
        ''' Values run from ID = 0 to ProductImg4 = 21, giving 22 columns in the order
        ''' CreateTableString defines them; for example DUT_SN = 5 is the sixth column. Renaming a
        ''' member renames the column in tables created afterwards.
        ''' </summary>
        Public Enum ColNames As Integer
            ''' <summary>
            ''' 维修日志索引,Int
            ''' 
            ''' </summary>
            ID = 0
            ''' <summary>
            ''' 维修产品索引,Int
            ''' </summary>
            ProductID
            ''' <summary>
            ''' 站位索引, int
            ''' </summary>
            StationID
            ''' <summary>
            ''' 订单索引,Int
            ''' </summary>
            OrderID
            ''' <summary>
            ''' 测试记录索引,Int
            ''' </summary>
            TestLogID
            ''' <summary>
            ''' 维修产品条码,String
            ''' </summary>
            DUT_SN
            ''' <summary>
            ''' 测试流程名称,String
            ''' </summary>
            TestPlan
            ''' <summary>
            ''' 错误步骤,String
            ''' </summary>
            FailSteps
            ''' <summary>
            ''' 错误提示信息String
            ''' </summary>
            FailMsg
            ''' <summary>
            ''' 产品错误代码,String
            ''' </summary>
            ErrCode
            ''' <summary>
            ''' 维修产品日期, DateTime
            ''' </summary>
            RepairDate
            ''' <summary>
            ''' 更新时间,DateTime
            ''' </summary>
            UpdateTime
            ''' <summary>
            ''' 维修类型索引,Int
            ''' </summary>
            RepairType
            ''' <summary>
            ''' 维修原因索引,Int
            ''' </summary>
            RepairReason
            ''' <summary>
            ''' 维修来源索引,Int
            ''' </summary>
            RepairSource
            ''' <summary>
            ''' 返修来源订单号, String,
            ''' </summary>
            DocuNumber
            ''' <summary>
            ''' 维修人工注释,String
            ''' </summary>
            RepairComment
            ''' <summary>
            ''' 维修产品结果,Int
            ''' </summary>
            RepairResult
            ''' <summary>
            ''' 产品图像文件名1, String
            ''' </summary>
            ProductImg1
            ''' <summary>
            ''' 产品图像文件名2, String
            ''' </summary>
            ProductImg2
            ''' <summary>
            ''' 产品图像文件名3, String
            ''' </summary>
            ProductImg3
            ''' <summary>
            ''' 产品图像文件名4, String
            ''' </summary>
            ProductImg4
        End Enum

        ''' <summary>
        ''' Because of IF NOT EXISTS, running the result where the table already exists changes
        ''' nothing, so column edits made here reach only newly created tables.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String, Optional dbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql) As String
            Dim sb As New Text.StringBuilder
            If dbType = DbExecutor.DbTypeEnum.Mysql Then
                ' With dbName set to mydb, the statement begins CREATE TABLE If Not Exists
                ' `mydb`.`TBL_RepairLog`; MySQL reads the keywords without regard to case.
                sb.Append(String.Format("CREATE TABLE If Not Exists `{0}`.`{1}` ", dbName, TableName))
                sb.Append("(")
                ' Every column fragment ends in a comma and the PRIMARY KEY clause closes the list
                ' without one, so a new column goes above that clause with its own comma.
                sb.Append(String.Format("`{0}` int(11) NOT NULL AUTO_INCREMENT COMMENT '维修日志索引',", ColNames.ID))
                sb.Append(String.Format("`{0}` int(11) Not NULL COMMENT '维修产品索引',", ColNames.ProductID))
                sb.Append(String.Format("`{0}` int(11) Not NULL COMMENT '站位索引',", ColNames.StationID))
                sb.Append(String.Format("`{0}` int(11) Not NULL COMMENT '订单索引',", ColNames.OrderID))
                sb.Append(String.Format("`{0}` int(11) Not NULL COMMENT '测试记录索引',", ColNames.TestLogID))
                ' DUT_SN is required but not unique, so several log rows can carry the same
                ' barcode.
                sb.Append(String.Format("`{0}` varchar(64) NOT NULL COMMENT '维修产品条码',", ColNames.DUT_SN))
                sb.Append(String.Format("`{0}` varchar(64) DEFAULT NULL COMMENT '测试流程名称',", ColNames.TestPlan))
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '错误步骤',", ColNames.FailSteps))
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '错误提示信息',", ColNames.FailMsg))
                sb.Append(String.Format("`{0}` varchar(32) DEFAULT NULL COMMENT '产品错误代码',", ColNames.ErrCode))
                ' Both dates take the server time when an insert omits them; there is no ON UPDATE
                ' clause, so an UPDATE leaves UpdateTime unchanged unless it sets the column.
                sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '维修产品日期',", ColNames.RepairDate))
                sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',", ColNames.UpdateTime))
                ' RepairType, RepairReason and RepairSource are required ints with no foreign key
                ' declared, so the database accepts any int value for them.
                sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '维修类型索引',", ColNames.RepairType))
                sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '维修原因索引',", ColNames.RepairReason))
                sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '维修来源索引',", ColNames.RepairSource))
                sb.Append(String.Format("`{0}` varchar(64) DEFAULT NULL COMMENT '返修来源订单号',", ColNames.DocuNumber))
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '维修人工注释',", ColNames.RepairComment))
                ' This is the only int column with a default: an insert that omits RepairResult
                ' stores 0.
                sb.Append(String.Format("`{0}` int(11) NOT NULL DEFAULT 0 COMMENT '维修产品结果',", ColNames.RepairResult))
                sb.Append(String.Format("`{0}` varchar(64) DEFAULT NULL COMMENT '产品图像文件名1',", ColNames.ProductImg1))
                sb.Append(String.Format("`{0}` varchar(64) DEFAULT NULL COMMENT '产品图像文件名2',", ColNames.ProductImg2))
                sb.Append(String.Format("`{0}` varchar(64) DEFAULT NULL COMMENT '产品图像文件名3',", ColNames.ProductImg3))
                sb.Append(String.Format("`{0}` varchar(64) DEFAULT NULL COMMENT '产品图像文件名4',", ColNames.ProductImg4))
                sb.Append(String.Format("PRIMARY KEY (`{0}`) ", ColNames.ID))
                sb.Append(")")
                sb.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
            Else
                ' Every dbType other than Mysql ends here; the message joins TableName with the
                ' enum name of dbType.
                Throw New Exception(String.Format("{0}-Invalid db type :{1}", TableName, dbType))
            End If
            Return sb.ToString
        End Function
    End Class
End Namespace
