' Evaluates parameter 0 as a numeric expression and records the Double result as text. An empty
' expression passes with an empty record, one that fails CheckExpressionString is reported as
' invalid, and an evaluation exception fails the command.
Imports UTS_Core.Expression

Namespace UTSModule.Test.Command.ConverterCommand
''' <summary>
'''     输入值将会通过表达式计算为一个数字
''' </summary>
Public Class GetValueExecutor
    Inherits TestCommandExecutor

    Private ReadOnly _expression As String

    Public Sub New(command As TestCommand)
        MyBase.New(command)
        _expression = command.Parameter(0)
    End Sub

    Public Overrides Function Execute() As TestCommandReturn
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
            ' Double.ToString follows the current culture, so the decimal separator in the record
            ' depends on the machine's settings.
            CommandReturn.RecordValue = StringExpression.GetDoubleExpressionResult(_expression).ToString()
            CommandReturn.ExecuteResultTipString = "表达式[" & _expression & "]计算的结果为：" & CommandReturn.RecordValue
            CommandReturn.ExecuteResult = True
        Catch ex As Exception
            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResult = False
            ' Unlike GetBooleanExecutor, the tip here does not include the exception message.
            CommandReturn.ExecuteResultTipString = "表达式[" & _expression & "]计算失败"
            Return CommandReturn
        End Try

        Return CommandReturn
    End Function

End Class
End Namespace
