Namespace UTSModule
''' <summary>
''' 测试序列相关,产品改变
''' </summary>
''' <remarks></remarks>
Public Interface IProductionLine
    Sub ProductionLineChanged()
End Interface
End Namespace
