Imports System.ComponentModel
Imports Newtonsoft.Json
Imports UTS_Core.Database
Imports UTS_Core.Database.Base
Imports UTS_Core.UTSModule

Namespace UTSModule.Production
''' <summary>
''' Values 1 to 7 order the normal progression from order placed to completed, while Cancel and
''' Suspend are negative; each Description text is the Chinese display label, and zero is not a
''' member, so a default value matches no status.
''' </summary>
Public Enum OrderStatusEnum
    '预计工作量,完成工作量,建  创立后P-Q-D-C中页不可修改

    <Description("已下单待转M/O")> PlaceOrder = 1 '下单后产生的状态,在其他时机如果工单被取消,也可以转化为这个状态,租金继续进行工单  
    <Description("已转M/O待制条码")> MOrder = 2 '工单已转M-O后的状态
    <Description("已制SN待制计划")> SnRules = 3 '制条码为SN后,还不可以发布工作,或者不可以转入本地生产系统
    <Description("已制计划待生产")> ProductionPlan = 4 '发布工作,或者转到本地生产系统待生产  
    <Description("生产中")> InProduction = 5 '已开始生产
    <Description("完成生产")> CompleteProduction = 6 '完成生产包括已包装的,进入仓库/发货装柜等
    <Description("已完成")> Completed = 7 '工单完成的,下一步完成的有可能时出货/进仓,发票等
    <Description("取消")> Cancel = -1 '已取消
    <Description("暂停中")> Suspend = -2

End Enum

End Namespace
