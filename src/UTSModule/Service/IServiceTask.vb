Namespace UTSModule.Service
''' <summary>
''' 服务任务
''' </summary>
Public Interface IServiceTask
    Sub Start()
    ''' <summary>
    ''' Brackets let the keyword Stop serve as a method name.
    ''' </summary>
    Sub [Stop]()
    Sub Restart()
    Sub SetParams(ByVal params As Dictionary(Of String, String))
    Function GetParams() As Dictionary(Of String, String)
End Interface
End Namespace
