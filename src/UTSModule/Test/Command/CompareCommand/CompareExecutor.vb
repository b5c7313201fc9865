' Checks one test value against limits taken from the command parameters and reports pass or fail.
' The constructor reads the source value, compare type, lower limit and upper limit from
' parameters 0 to 3 and presets a passing, empty result. Execute then picks one CompareFunction
' check by the compare type and turns its Boolean into the record value and tip.
Namespace UTSModule.Test.Command.CompareCommand
''' <summary>
'''     比对命令.
'''     将测试结果值与规定值进行比对判断
'''     结果值在下限和上限之间则返回成功
''' </summary>
Public Class CompareExecutor
    Inherits TestCommandExecutor

    Private _strSource As String
    Private _compareType As String

    Public Sub New(command As TestCommand)
        MyBase.New(command)
        ' Parameter 0 is the value under test and parameter 1 the compare type; both are fixed
        ' when the executor is built.
        _strSource = TestCommand.Parameter(0)
        _compareType = TestCommand.Parameter(1)
        ' The limits are stored straight on CommandReturn, so they travel with the returned
        ' result.
        CommandReturn.LowerLimit = TestCommand.Parameter(2)
        CommandReturn.UpperLimit = TestCommand.Parameter(3)
        CommandReturn.RecordValue = String.Empty
        CommandReturn.ExecuteResultTipString = String.Empty
        CommandReturn.ExecuteResult = True
    End Sub

    Public Overrides Function Execute() As TestCommandReturn

        ' The compare type is matched as exact text, so "1" selects the range check while " 1" or
        ' "01" fall to Case Else.
        Select Case _compareType
            Case "1"    'Compare_ValueInLimits
                CommandReturn.ExecuteResult = CompareFunction.DoubleCompare(_strSource, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
            Case "2"    'Compare_Contentins
                CommandReturn.ExecuteResult = CompareFunction.StringContain(_strSource, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
            Case "3"    'Compare_IsEqual
                CommandReturn.ExecuteResult = CompareFunction.StringCompare(_strSource, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
            Case "4"    'Compare_NotContentins
                CommandReturn.ExecuteResult = CompareFunction.StringIsNotContain(_strSource, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
            Case "5"    ' Compare_StrEq
                CommandReturn.ExecuteResult = CompareFunction.StringEquals(_strSource, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
            Case "6"    'Compare_StrLen
                CommandReturn.ExecuteResult = CompareFunction.StringLengthCheck(_strSource, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
            ' Any unlisted type, including empty text, uses the same StringCompare check as type
            ' "3".
            Case Else
                CommandReturn.ExecuteResult = CompareFunction.StringCompare(_strSource, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
        End Select

        ' The same two tip texts are used whatever compare type ran, and the record is the text
        ' "True" or "False".
        If CommandReturn.ExecuteResult = True Then
            CommandReturn.RecordValue = "True"
            CommandReturn.ExecuteResultTipString = "数据在有效范围内"
        Else
            CommandReturn.RecordValue = "False"
            CommandReturn.ExecuteResultTipString = "数据在有效范围外"
        End If

        Return CommandReturn
    End Function

End Class
End Namespace
