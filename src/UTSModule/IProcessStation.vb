Namespace UTSModule
''' <summary>
''' 测试序列相关,工站改变
''' </summary>
''' <remarks></remarks>
Public Interface IProcessStation
    Sub StationChanged()
End Interface
End Namespace
