' Describes the repair request table and builds the MySQL statement that creates it if it does not
' already exist. ColNames supplies both the column names, which String.Format writes as member
' names, and their order. The values run from ID = 0 through Remark = 15, sixteen columns matching
' the definitions in CreateTableString. Only the Mysql case produces text; any other database type
' throws.
Imports UTS_Core.Database

Namespace UTSModule.DbTableModel.Customer
    Public Class RepairRequestTable
        Public Shared Property TableName As String = "TBL_RepairRequest"

        ''' <summary>
        ''' Keep the members in column order: inserting a member in the middle shifts every later
        ''' value, for example moving Remark from 15 to 16.
        ''' </summary>
        Public Enum ColNames As Integer
            ''' <summary>
            ''' 维修类型索引,Int
            ''' 
            ''' </summary>
            ID = 0
            ''' <summary>
            ''' 报修人员,Int
            ''' </summary>
            UserID
            ''' <summary>
            ''' 报修单号,String
            ''' </summary>
            RepairRequestNum
            ''' <summary>
            ''' 产品类型,Int
            ''' </summary>
            ProductID
            ''' <summary>
            ''' 产品条码,String
            ''' </summary>
            Barcode
            ''' <summary>
            ''' 产品图像,String
            ''' </summary>
            ProductImage
            ''' <summary>
            ''' 不良品来源,String
            ''' </summary>
            RejectSource
            ''' <summary>
            ''' 不良代码,String
            ''' </summary>
            RejectCode
            ''' <summary>
            ''' 不良说明,String
            ''' </summary>
            RejectDesc
            ''' <summary>
            ''' 创建时间,DateTime
            ''' </summary>
            CreateTime
            ''' <summary>
            ''' 更新时间,DateTime
            ''' </summary>
            UpdateTime
            ''' <summary>
            ''' 维修进度,String
            ''' </summary>
            RepairProgress
            ''' <summary>
            ''' 维修结果,Int
            ''' </summary>
            RepairResult
            ''' <summary>
            ''' 维修记录索引,Int
            ''' </summary>
            RepairLogID
            ''' <summary>
            ''' 维修人员,Int
            ''' </summary>
            Repairier
            ''' <summary>
            ''' 备注,String
            ''' </summary>
            Remark
        End Enum

        Public Shared Function CreateTableString(dbName As String, Optional dbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql) As String
            Dim sb As New Text.StringBuilder
            If dbType = DbExecutor.DbTypeEnum.Mysql Then
                sb.Append(String.Format("CREATE TABLE If Not Exists `{0}`.`{1}` ", dbName, TableName))
                sb.Append("(")
                sb.Append(String.Format("`{0}` int(11) NOT NULL AUTO_INCREMENT COMMENT '维修类型索引',", ColNames.ID))
                sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '报修人员',", ColNames.UserID))
                ' The request number may be up to 254 characters; it is not declared unique, so
                ' the database accepts two requests with the same number.
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL COMMENT '报修单号',", ColNames.RepairRequestNum))
                sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '产品类型',", ColNames.ProductID))
                ' Apart from ID, UserID, RepairRequestNum, ProductID and Barcode are the only
                ' columns that are NOT NULL and have no default.
                sb.Append(String.Format("`{0}` varchar(64) NOT NULL COMMENT '产品条码',", ColNames.Barcode))
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '产品图像',", ColNames.ProductImage))
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '不良品来源',", ColNames.RejectSource))
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '不良代码',", ColNames.RejectCode))
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '不良说明',", ColNames.RejectDesc))
                sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',", ColNames.CreateTime))
                sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',", ColNames.UpdateTime))
                ' RepairProgress is free text of up to 64 characters. The nullable ints after it
                ' let a request row be inserted without a result, log link or repairer; they hold
                ' NULL until an update fills them.
                sb.Append(String.Format("`{0}` varchar(64) DEFAULT NULL COMMENT '维修进度',", ColNames.RepairProgress))
                sb.Append(String.Format("`{0}` int(11) DEFAULT NULL COMMENT '维修结果',", ColNames.RepairResult))
                ' RepairLogID is a plain int with no foreign key, so nothing in the schema ties it
                ' to a row of the repair log table.
                sb.Append(String.Format("`{0}` int(11) DEFAULT NULL COMMENT '维修记录索引',", ColNames.RepairLogID))
                sb.Append(String.Format("`{0}` int(11) DEFAULT NULL COMMENT '维修人员',", ColNames.Repairier))
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '备注',", ColNames.Remark))
                sb.Append(String.Format("PRIMARY KEY (`{0}`) ", ColNames.ID))
                sb.Append(")")
                sb.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
            Else
                ' The message carries the current TableName and the enum name of the rejected
                ' dbType.
                Throw New Exception(String.Format("{0}-Invalid db type :{1}", TableName, dbType))
            End If
            Return sb.ToString
        End Function
    End Class
End Namespace
