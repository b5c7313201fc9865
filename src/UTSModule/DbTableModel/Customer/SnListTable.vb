' Describes the TBL_SnList table and builds the MySQL statement that creates it. Each row holds
' one barcode with order, internal order and product ints, an SnType that defaults to 1, and
' assembly data. It also holds twelve per-station pairs: S1 to S12 store test times and Result1 to
' Result12 store results. ColNames gives both the column names, written by String.Format as member
' names, and the column order, so the enum and CreateTableString must list members in the same
' sequence.
Imports UTS_Core.Database

Namespace UTSModule.DbTableModel.Customer
    Public Class SnListTable
        Public Shared Property TableName As String = "TBL_SnList"

        ''' <summary>
        ''' Values run from ID = 0 to Result12 = 33, giving 34 columns. Station n's time is at 9 + n
        ''' and its result at 21 + n, so the two are 12 apart; station 3 uses S3 = 12 and Result3 =
        ''' 24.
        ''' </summary>
        Public Enum ColNames As Integer
            ''' <summary>
            ''' ID,Int
            ''' </summary>
            ID = 0
            ''' <summary>
            ''' 订单ID,Int
            ''' </summary>
            OrderID
            ''' <summary>
            ''' 内部单ID,Int
            ''' </summary>
            OrderInternalID
            ''' <summary>
            ''' 机型ID,Int
            ''' </summary>
            ProductID
            ''' <summary>
            ''' 机型ID,String
            ''' </summary>
            BarCode
            ''' <summary>
            ''' 创建时间,DateTime
            ''' </summary>
            CreateTime
            ''' <summary>
            ''' 更新时间,DateTime
            ''' </summary>
            UpdateTime
            ''' <summary>
            ''' 条码生成类型,，默认为1:整机条码,Int
            ''' </summary>
            SnType
            ''' <summary>
            ''' 被组装的条码集合 ,String
            ''' </summary>
            AssemblySn
            ''' <summary>
            ''' 被组装的时间 ,DateTime
            ''' </summary>
            AssemblyTime
            ''' <summary>
            ''' 第1站测试时间,DateTime
            ''' </summary>
            S1
            ''' <summary>
            ''' 第2站测试时间,DateTime
            ''' </summary>
            S2
            ''' <summary>
            ''' 第3站测试时间,DateTime
            ''' </summary>
            S3
            ''' <summary>
            ''' 第4站测试时间,DateTime
            ''' </summary>
            S4
            ''' <summary>
            ''' 第5站测试时间,DateTime
            ''' </summary>
            S5
            ''' <summary>
            ''' 第6站测试时间,DateTime
            ''' </summary>
            S6
            ''' <summary>
            ''' 第7站测试时间,DateTime
            ''' </summary>
            S7
            ''' <summary>
            ''' 第8站测试时间,DateTime
            ''' </summary>
            S8
            ''' <summary>
            ''' 第9站测试时间,DateTime
            ''' </summary>
            S9
            ''' <summary>
            ''' 第10站测试时间,DateTime
            ''' </summary>
            S10
            ''' <summary>
            ''' 第11站测试时间,DateTime
            ''' </summary>
            S11
            ''' <summary>
            ''' 第12站测试时间,DateTime
            ''' </summary>
            S12
            ''' <summary>
            ''' The results follow all twelve time columns rather than alternating with them. A
            ''' thirteenth station would therefore mean inserting S13 before Result1 and shifting
            ''' every Result value up by one.
            ''' </summary>
            Result1
            Result2
            Result3
            Result4
            Result5
            Result6
            Result7
            Result8
            Result9
            Result10
            Result11
            Result12
        End Enum

        ''' <summary>
        ''' Builds one CREATE TABLE IF NOT EXISTS statement for MySQL; an existing table is left
        ''' untouched, so columns added here do not appear in databases that already have it.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String, Optional dbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql) As String
            Dim sb As New Text.StringBuilder
            If dbType = DbExecutor.DbTypeEnum.Mysql Then
                ' dbName qualifies the table as `dbName`.`TBL_SnList`; TableName is read at call
                ' time, so an earlier assignment to it changes the target.
                sb.Append(String.Format("CREATE TABLE If Not Exists `{0}`.`{1}` ", dbName, TableName))
                sb.Append("(")
                ' Every column fragment ends in a comma; the PRIMARY KEY clause closes the list
                ' without one.
                sb.Append(String.Format("`{0}` int(11) NOT NULL AUTO_INCREMENT COMMENT 'ID',", ColNames.ID))
                sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '订单ID',", ColNames.OrderID))
                sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '内部单ID',", ColNames.OrderInternalID))
                sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '机型ID',", ColNames.ProductID))
                ' BarCode is required, up to 64 characters, and has no unique index, so the schema
                ' accepts duplicates.
                sb.Append(String.Format("`{0}` varchar(64) NOT NULL COMMENT '机型ID',", ColNames.BarCode))
                sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',", ColNames.CreateTime))
                sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',", ColNames.UpdateTime))
                ' SnType gets 1 when an insert omits it.
                sb.Append(String.Format("`{0}` int(11) NOT NULL DEFAULT 1 COMMENT '条码生成类型',", ColNames.SnType))
                ' AssemblySn keeps all assembled barcodes in one string of at most 254 characters,
                ' so how many it holds depends on their length; AssemblyTime stays NULL until set.
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '被组装的条码集合',", ColNames.AssemblySn))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '被组装的时间',", ColNames.AssemblyTime))
                ' S1 to S12 are nullable, so a unit with no time recorded for a station keeps NULL
                ' in that column.
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第1站测试时间',", ColNames.S1))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第2站测试时间',", ColNames.S2))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第3站测试时间',", ColNames.S3))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第4站测试时间',", ColNames.S4))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第5站测试时间',", ColNames.S5))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第6站测试时间',", ColNames.S6))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第7站测试时间',", ColNames.S7))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第8站测试时间',", ColNames.S8))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第9站测试时间',", ColNames.S9))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第10站测试时间',", ColNames.S10))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第11站测试时间',", ColNames.S11))
                sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '第12站测试时间',", ColNames.S12))
                ' In MySQL, tinyint is a signed one-byte type holding -128 to 127, and the (4) is
                ' only a display width; each result is nullable with no default.
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第1站测试结果',", ColNames.Result1))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第2站测试结果',", ColNames.Result2))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第3站测试结果',", ColNames.Result3))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第4站测试结果',", ColNames.Result4))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第5站测试结果',", ColNames.Result5))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第6站测试结果',", ColNames.Result6))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第7站测试结果',", ColNames.Result7))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第8站测试结果',", ColNames.Result8))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第9站测试结果',", ColNames.Result9))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第10站测试结果',", ColNames.Result10))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第11站测试结果',", ColNames.Result11))
                sb.Append(String.Format("`{0}` tinyint(4) DEFAULT NULL COMMENT '第12站测试结果',", ColNames.Result12))
                sb.Append(String.Format("PRIMARY KEY (`{0}`) ", ColNames.ID))
                sb.Append(")")
                sb.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
            Else
                ' Any dbType other than Mysql throws; the message starts with TableName and ends
                ' with the dbType enum name.
                Throw New Exception(String.Format("{0}-Invalid db type :{1}", TableName, dbType))
            End If
            Return sb.ToString
        End Function
    End Class
End Namespace
