' Describes the repair source table, whose rows hold a named source with timestamps and a remark,
' and builds the MySQL statement that creates it. ColNames member names become the column names,
' and their values, ID = 0 to Remark = 4, match the column order.
Imports UTS_Core.Database

Namespace UTSModule.DbTableModel.Customer
    Public Class RepairSourceTable
        Public Shared Property TableName As String = "TBL_RepairSource"

        Public Enum ColNames As Integer
            ''' <summary>
            ''' 维修来源索引,Int
            ''' 
            ''' </summary>
            ID = 0
            ''' <summary>
            ''' 维修来源名称,String
            ''' </summary>
            Name
            ''' <summary>
            ''' 创建时间,DateTime
            ''' </summary>
            CreateTime
            ''' <summary>
            ''' 更新时间,DateTime
            ''' </summary>
            UpdateTime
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
                sb.Append(String.Format("`{0}` int(11) NOT NULL AUTO_INCREMENT COMMENT '维修来源索引',", ColNames.ID))
                ' Name is required, up to 254 characters, and has no unique constraint, so
                ' duplicate source names are accepted.
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL COMMENT '维修来源名称',", ColNames.Name))
                ' When an insert omits them, both timestamps take the server time; UpdateTime is
                ' not refreshed by later updates unless they set it.
                sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',", ColNames.CreateTime))
                sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',", ColNames.UpdateTime))
                sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL COMMENT '备注',", ColNames.Remark))
                sb.Append(String.Format("PRIMARY KEY (`{0}`) ", ColNames.ID))
                sb.Append(")")
                ' A freshly created table hands out IDs starting from 1.
                sb.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
            Else
                ' Other database types throw instead of returning a statement.
                Throw New Exception(String.Format("{0}-Invalid db type :{1}", TableName, dbType))
            End If
            Return sb.ToString
        End Function
    End Class
End Namespace
