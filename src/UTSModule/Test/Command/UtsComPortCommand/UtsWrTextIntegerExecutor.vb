' Sends one command to a target address through UtsComportTask, waits for the reply, and checks
' the reply's parameters as integers against a single limit range. The constructor evaluates the
' limit expressions from parameters 4 and 5 into CommandReturn, and Execute reads those limits
' back after the exchange. Every path in Execute returns the same CommandReturn, with
' ExecuteResult false after a send failure, a receive timeout or a reply without data.
Imports UTS_Core.Expression
Imports UTS_Core.UTSModule.Test.StatusMonitor

Namespace UTSModule.Test.Command.UtsComPortCommand
    ''' <summary>
    ''' 读取通用模式命令执行器
    ''' </summary>
    Public Class UtsWrTextIntegerExecutor
        Inherits TestCommandExecutor

        Private ReadOnly _receiverAddress As String '目标地址
        Private ReadOnly _utsCommand As String '发送的UtsCommand，如 RTN
        Private ReadOnly _utsParamString As String '发送的参数列表，如 "|"
        Private ReadOnly _timeout As Integer '等待接收数据的超时时间

        ''' <inheritdoc/>
        ''' <param name="command">串口命令</param>
        Public Sub New(command As TestCommand)
            MyBase.New(command)

            _receiverAddress = TestCommand.Parameter(0)
            _utsCommand = TestCommand.Parameter(1)
            _utsParamString = UtsComPortCommandManager.ReplaceWriteHexString(_utsCommand, TestCommand.Parameter(2)) '发送的是带占位符的十六进制字符串，如： "{00}|1122|{0055}"
            ' Parameter 3 is converted implicitly to Integer on assignment and is passed unchanged
            ' as the receive timeout in Execute.
            _timeout = TestCommand.Parameter(3)

            Dim LowerLimit_raw As String = TestCommand.Parameter(4)
            Dim UpperLimit_raw As String = TestCommand.Parameter(5)

            Dim upperLimit_S As String = ""
            Dim lowerLimit_S As String = ""
            ' If either expression fails to evaluate, both limits fall back to their raw parameter
            ' text; AndAlso skips the upper one once the lower one fails.
            If StringExpression.ExecuteLimit(LowerLimit_raw, lowerLimit_S) AndAlso StringExpression.ExecuteLimit(UpperLimit_raw, upperLimit_S) Then
                CommandReturn.LowerLimit = lowerLimit_S
                CommandReturn.UpperLimit = upperLimit_S
            Else
                '解析表达式失败，直接用原值
                CommandReturn.LowerLimit = TestCommand.Parameter(4)
                CommandReturn.UpperLimit = TestCommand.Parameter(5)
            End If

            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = String.Empty
            CommandReturn.ExecuteResult = True
        End Sub

        ''' <inheritdoc/>
        Public Overrides Function Execute() As TestCommandReturn
            Dim sendData = New UtsComPortData(_receiverAddress, _utsCommand, _utsParamString)
            Dim sendStatus = UtsComportTask.SendTestCommand(sendData, False)
            ' Only SendingFailure stops here; other send statuses continue to the receive step.
            If sendStatus = TestCommandStatusMonitor.TestCommandStatusEnum.SendingFailure Then '发送失败
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
                Return CommandReturn
            End If

            Dim receiveData As UtsComPortData = Nothing
            Dim cmdStatus = UtsComportTask.ReceivedTestCommandReturn(_timeout, receiveData)
            If cmdStatus = TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveTimeout Then '接收超时
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
                Return CommandReturn
            End If

            ' Reached when the receive status is not a timeout but no reply object came back; the
            ' status is written both to the fatal log and to the tip text.
            If receiveData Is Nothing Then
                DebugLog.ApplicationLog.WriteFatalLog($"测试器异常情况，串口返回状态：{cmdStatus}")
                CommandReturn.ExecuteResultTipString = $"测试器异常情况，串口返回状态：{cmdStatus}"
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            ' Recorded before comparing, so the reply text is kept on both a pass and a fail.
            CommandReturn.RecordValue = receiveData.ParamListToString()
            ' Compares the received parameter list with the single evaluated range; the tip text
            ' below only mirrors this result.
            CommandReturn.ExecuteResult = CompareFunction.ParamIntegerListCompare(receiveData.Params, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
            If CommandReturn.ExecuteResult Then
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围内"
            Else
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围外"
            End If

            Return CommandReturn
        End Function
    End Class
End Namespace
