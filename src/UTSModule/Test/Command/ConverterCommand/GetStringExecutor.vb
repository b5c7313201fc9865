' Returns parameter 0 unchanged as the record value and always passes, even when that value is
' empty.
Namespace UTSModule.Test.Command.ConverterCommand
''' <summary>
'''     输入值将会通过表达式计算为一个字符串。
''' </summary>
Public Class GetStringExecutor
    Inherits TestCommandExecutor

    Private ReadOnly _exp As String

    Public Sub New(command As TestCommand)
        MyBase.New(command)
        _exp = command.Parameter(0)
    End Sub

    Public Overrides Function Execute() As TestCommandReturn
        CommandReturn.RecordValue = _exp
        CommandReturn.ExecuteResultTipString = "获取的字符串结果为：" & _exp
        CommandReturn.ExecuteResult = True
        Return CommandReturn
    End Function

End Class
End Namespace
