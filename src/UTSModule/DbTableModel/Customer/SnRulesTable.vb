Namespace UTSModule.DbTableModel.Customer
    ''' <summary>
    ''' 条码规则表
    ''' </summary>
    Public Class SnRulesTable
        Public Shared Property TableName As String = "TBL_SnRules"

        ''' <summary>
        ''' This enum is named ColNamesEnum, while the other table classes use ColNames. StationIDs
        ''' holds the station IDs as one comma-separated string. Sn_Start and Sn_End are strings, so
        ''' comparing them as text puts "10" before "9".
        ''' </summary>
        Public Enum ColNamesEnum As Integer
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
            ''' 站位IDS，以逗号分割,String
            ''' </summary>
            StationIDs
            ''' <summary>
            ''' 创建时间,DateTime
            ''' </summary>
            CreateTime
            ''' <summary>
            ''' 条码前缀，用于生成整机条码
            ''' </summary>
            Sn_Prefix
            ''' <summary>
            ''' 流水号开始,String
            ''' </summary>
            Sn_Start
            ''' <summary>
            ''' 流水号结束，String
            ''' </summary>
            Sn_End
        End Enum

    End Class
End Namespace
