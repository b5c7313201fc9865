' Names the flow control record table and its columns through an enum; unlike the other table
' classes here, it builds no DDL.
Imports UTS_Core.Database.DbExecutor
Namespace UTSModule.DbTableModel.Customer


    ''' <summary>
    ''' 扭力扳手流程控制记录数据库
    ''' </summary>
    Public Class FlowCtrTable
        Public Shared Property TableName As String = "TBL_FlowCtr"
        Enum ColNamesEnum
            ID                  '数据库主键ID
            ProjectID
            DUT_SN
            ProcessRecord
        End Enum

    End Class
End Namespace
