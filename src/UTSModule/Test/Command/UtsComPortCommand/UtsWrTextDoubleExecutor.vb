' Sends one command to a target address through UtsComportTask, waits for its reply, and checks
' the reply's parameters as doubles against one or two limit ranges. The constructor reads the
' command's parameter list once and evaluates the limit expressions into CommandReturn, so Execute
' works only from the stored fields and those limits. Execute returns the same CommandReturn on
' every path. It fails at a send failure, a receive timeout or a reply without data, and otherwise
' passes or fails on the range comparison.
Imports UTS_Core.Expression
Imports UTS_Core.UTSModule.Test.StatusMonitor

Namespace UTSModule.Test.Command.UtsComPortCommand
    ''' <summary>
    ''' 读取通用模式命令执行器
    ''' </summary>
    Public Class UtsWrTextDoubleExecutor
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
            _timeout = TestCommand.Parameter(3)

            Dim LowerLimit_raw As String = TestCommand.Parameter(4)
            Dim UpperLimit_raw As String = TestCommand.Parameter(5)

            Dim upperLimit_S As String = ""
            Dim lowerLimit_S As String = ""
            ' AndAlso stops at the first failed evaluation, and a failure of either limit puts
            ' both back to their raw parameter text, so the pair is never half evaluated.
            If StringExpression.ExecuteLimit(LowerLimit_raw, lowerLimit_S) AndAlso StringExpression.ExecuteLimit(UpperLimit_raw, upperLimit_S) Then
                CommandReturn.LowerLimit = lowerLimit_S
                CommandReturn.UpperLimit = upperLimit_S
            Else
                '解析表达式失败，直接用原值
                CommandReturn.LowerLimit = TestCommand.Parameter(4)
                CommandReturn.UpperLimit = TestCommand.Parameter(5)
            End If

            ' The second range is read only when parameters 6 and 7 both exist; with seven or
            ' fewer parameters, LowerLimit_2 and UpperLimit_2 are not assigned here.
            If TestCommand.Parameter.Count >= 8 Then
                Dim LowerLimit_raw_2 As String = TestCommand.Parameter(6)
                Dim UpperLimit_raw_2 As String = TestCommand.Parameter(7)

                ' lowerLimit_S and upperLimit_S from the first pair are reused and overwritten
                ' here, and the same both-or-raw fallback applies.
                If StringExpression.ExecuteLimit(LowerLimit_raw_2, lowerLimit_S) AndAlso StringExpression.ExecuteLimit(UpperLimit_raw_2, upperLimit_S) Then
                    CommandReturn.LowerLimit_2 = lowerLimit_S
                    CommandReturn.UpperLimit_2 = upperLimit_S
                Else
                    '解析表达式失败，直接用原值
                    CommandReturn.LowerLimit_2 = TestCommand.Parameter(6)
                    CommandReturn.UpperLimit_2 = TestCommand.Parameter(7)
                End If
            End If

            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = String.Empty
            CommandReturn.ExecuteResult = True
        End Sub

        ''' <inheritdoc/>
        Public Overrides Function Execute() As TestCommandReturn
            Dim sendData = New UtsComPortData(_receiverAddress, _utsCommand, _utsParamString)
            Dim sendStatus = UtsComportTask.SendTestCommand(sendData, False)
            ' Only SendingFailure stops here; any other send status goes on to wait for the reply.
            If sendStatus = TestCommandStatusMonitor.TestCommandStatusEnum.SendingFailure Then '发送失败
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
                Return CommandReturn
            End If

            Dim receiveData As UtsComPortData = Nothing
            Dim cmdStatus = UtsComportTask.ReceivedTestCommandReturn(_timeout, receiveData)
            ' Only a timeout fails here; any other status goes on to the null check, which catches
            ' a status that arrived without reply data.
            If cmdStatus = TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveTimeout Then '接收超时
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
                Return CommandReturn
            End If

            If receiveData Is Nothing Then
                DebugLog.ApplicationLog.WriteFatalLog($"测试器异常情况，串口返回状态：{cmdStatus}")
                CommandReturn.ExecuteResultTipString = $"测试器异常情况，串口返回状态：{cmdStatus}"
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            ' The reply text is recorded before comparing, so it is kept whether the range check
            ' passes or fails.
            CommandReturn.RecordValue = receiveData.ParamListToString()
            ' Both limit pairs are passed even if the second pair was not set in the constructor,
            ' and this result alone picks the tip text below.
            CommandReturn.ExecuteResult = CompareFunction.ParamDoubleListCompare(receiveData.Params, CommandReturn.LowerLimit, CommandReturn.UpperLimit, CommandReturn.LowerLimit_2, CommandReturn.UpperLimit_2)
            If CommandReturn.ExecuteResult Then
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围内"
            Else
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围外"
            End If

            Return CommandReturn
        End Function
    End Class
End Namespace
