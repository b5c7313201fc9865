' Evaluates the expression in parameter 0 as a Boolean and uses that value as the command's pass
' or fail. An empty expression passes, one rejected by StringExpression.CheckExpressionString
' fails, and an evaluation error fails with the exception message.
Imports UTS_Core.Expression
Namespace UTSModule.Test.Command.ConverterCommand
''' <summary>
'''     输入值将会通过表达式计算为布尔值
''' </summary>
Public Class GetBooleanExecutor
    Inherits TestCommandExecutor

    Private ReadOnly _expression As String

    Public Sub New(command As TestCommand)
        MyBase.New(command)
        _expression = command.Parameter(0)
    End Sub

    Public Overrides Function Execute() As TestCommandReturn
        ' Whitespace-only text counts as empty here, so it passes with an empty record.
        If String.IsNullOrWhiteSpace(_expression) Then
            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = "无表达式默认通过"
            CommandReturn.ExecuteResult = True
            Return CommandReturn
        End If

        If Not StringExpression.CheckExpressionString(_expression) Then
            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = "无效的表达式[" & _expression & "]"
            CommandReturn.ExecuteResult = False
            Return CommandReturn
        End If

        Try
            ' A valid expression that evaluates to False fails the command; the record holds
            ' "True" or "False".
            CommandReturn.ExecuteResult = StringExpression.GetBooleanResult(_expression)
            CommandReturn.RecordValue = CommandReturn.ExecuteResult.ToString()
            CommandReturn.ExecuteResultTipString = "[" & _expression & "]获取的字符串结果为：" & CommandReturn.RecordValue
        Catch ex As Exception
            CommandReturn.ExecuteResult = False
            CommandReturn.RecordValue = ""
            CommandReturn.ExecuteResultTipString = "TestCommandExecutor Error:" & ex.Message
        End Try

        Return CommandReturn
    End Function

End Class
End Namespace
