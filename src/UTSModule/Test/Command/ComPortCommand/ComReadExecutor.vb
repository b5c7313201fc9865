' Reads a reply from a port found by name or alias and judges it against the command's limits in
' the mode set by the deal type. The modes are text equality, substring, integer or double range,
' or a numeric expression built from the bytes. If a delayed send was pending when this executor
' was created, that write goes out first, just before the read. Parameters are positional: port,
' timeout in ms, deal type, expression, lower limit, upper limit.
Namespace UTSModule.Test.Command.ComPortCommand
    Public Class ComReadExecutor
        Inherits TestCommandExecutor
        Private _comPort As ComPort
        Private ReadOnly _portName As String
        Private ReadOnly _receiveTimeout As Integer
        Private ReadOnly _dealType As TestCommandManger.DealTypes
        Private ReadOnly _expression As String

        Private ReadOnly _delaySendParam As ComPortCommandManager.DelaySendParam

        Public Sub New(command As TestCommand, delaySendParam As ComPortCommandManager.DelaySendParam)
            MyBase.New(command)
            _portName = command.Parameter(0)
            _receiveTimeout = CInt(command.Parameter(1))
            ' Enum.TryParse accepts a member name or its number. Anything else, including an empty
            ' field, falls back to StringAndCrlf.
            If Not [Enum].TryParse(Me.TestCommand.Parameter(2), _dealType) Then
                _dealType = TestCommandManger.DealTypes.StringAndCrlf
            End If

            ' The expression is used only by the ByteString and Byte modes.
            _expression = Me.TestCommand.Parameter(3)
            CommandReturn.LowerLimit = Me.TestCommand.Parameter(4)
            CommandReturn.UpperLimit = Me.TestCommand.Parameter(5)

            ' This is Nothing when no delayed send was pending at creation.
            _delaySendParam = delaySendParam
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            If Not ComPortCommandManager.FindComPort(_portName, _comPort) Then
                CommandReturn.ExecuteResultTipString = "无效的串口名"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            '如有延时发送 则先发送
            If _delaySendParam IsNot Nothing Then
                ' The delayed send may target a different port from the read port, so its open
                ' state is checked separately.
                If Not _delaySendParam.ComPort.IsOpen Then
                    CommandReturn.RecordValue = String.Empty
                    CommandReturn.ExecuteResult = False
                    CommandReturn.ExecuteResultTipString = "延时发送串口未打开"
                    Return CommandReturn
                End If

                ' This write happens before the read port's open check, so it still goes out even
                ' if reading then fails.
                If Not _delaySendParam.ComPort.Write(_delaySendParam.SendText, _delaySendParam.SendType) Then
                    CommandReturn.RecordValue = String.Empty
                    CommandReturn.ExecuteResult = False
                    CommandReturn.ExecuteResultTipString = "执行串口延时发送失败"
                    Return CommandReturn
                End If
            End If

            If Not _comPort.IsOpen Then
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "接受串口未打开"
                Return CommandReturn
            End If

            ' The receive buffer is not cleared first, so bytes that arrived before this step are
            ' part of the reply.
            Dim recvBytes As Byte() = _comPort.ReadBytes(_receiveTimeout)

            If recvBytes.Length = 0 Then
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
                Return CommandReturn
            End If

            Select Case _dealType
                Case TestCommandManger.DealTypes.String
                    ' The whole reply is decoded as UTF-8 with its line endings and compared with
                    ' the limits.
                    CommandReturn.RecordValue = System.Text.Encoding.UTF8.GetString(recvBytes)

                    CommandReturn.ExecuteResult = CompareFunction.StringCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                Case TestCommandManger.DealTypes.StringAndCrlf
                    ' Only CR LF pairs are removed, anywhere in the text. For example "OK\r\n"
                    ' becomes "OK", but a lone CR or LF stays.
                    CommandReturn.RecordValue = System.Text.Encoding.UTF8.GetString(recvBytes).Replace(vbCrLf, "")

                    CommandReturn.ExecuteResult = CompareFunction.StringCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                Case TestCommandManger.DealTypes.StringContain
                    CommandReturn.RecordValue = System.Text.Encoding.UTF8.GetString(recvBytes)

                    CommandReturn.ExecuteResult = CompareFunction.StringContain(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                Case TestCommandManger.DealTypes.IntegerString
                    ' The IntegerString and DoubleString modes pass the decoded text unchanged, so
                    ' any line ending in the reply reaches the numeric comparison.
                    CommandReturn.RecordValue = System.Text.Encoding.UTF8.GetString(recvBytes)

                    CommandReturn.ExecuteResult = CompareFunction.IntegerCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                Case TestCommandManger.DealTypes.DoubleString
                    CommandReturn.RecordValue = System.Text.Encoding.UTF8.GetString(recvBytes)

                    CommandReturn.ExecuteResult = CompareFunction.DoubleCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                Case TestCommandManger.DealTypes.ByteString
                    ' In both byte modes a blank expression passes as soon as anything has
                    ' arrived, with no recorded value.
                    If String.IsNullOrWhiteSpace(_expression) Then
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResultTipString = "无表达式默认通过"
                        CommandReturn.ExecuteResult = True

                        Return CommandReturn
                    End If
                    ' ByteString treats the reply as hex text, so the received characters "01 0A"
                    ' become the bytes &H01 and &H0A before the expression sees them.
                    recvBytes = ComPort.HexStringToBytes(System.Text.Encoding.UTF8.GetString(recvBytes))
                    Dim exp1 As String = Expression.StringExpression.ReplaceBytes(recvBytes, _expression)

                    If Not Expression.StringExpression.CheckExpressionString(exp1) Then
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResultTipString = $"无效的表达式[{exp1}]"
                        CommandReturn.ExecuteResult = False
                        Return CommandReturn
                    End If

                    Try
                        CommandReturn.RecordValue = Expression.StringExpression.GetDoubleExpressionResult(exp1).ToString

                        CommandReturn.ExecuteResult = CompareFunction.DoubleCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                    Catch ex As Exception
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResult = False
                        CommandReturn.ExecuteResultTipString = $"表达式[{exp1}]计算失败"
                        Return CommandReturn
                    End Try
                Case TestCommandManger.DealTypes.Byte 'target bytes as expression
                    If String.IsNullOrWhiteSpace(_expression) Then
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResultTipString = "无表达式默认通过"
                        CommandReturn.ExecuteResult = True

                        Return CommandReturn
                    End If
                    ' Here the bytes go into the expression exactly as received, without the hex
                    ' text conversion.
                    Dim exp As String = Expression.StringExpression.ReplaceBytes(recvBytes, _expression)

                    If Not Expression.StringExpression.CheckExpressionString(exp) Then
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResultTipString = $"无效的表达式[{exp}]"
                        CommandReturn.ExecuteResult = False
                        Return CommandReturn
                    End If

                    Try
                        CommandReturn.RecordValue = Expression.StringExpression.GetDoubleExpressionResult(exp).ToString

                        CommandReturn.ExecuteResult = CompareFunction.DoubleCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                    Catch ex As Exception
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResult = False
                        CommandReturn.ExecuteResultTipString = $"表达式[{exp}]计算失败"
                        Return CommandReturn
                    End Try
            End Select

            ' Every mode that did not return early reaches this point, and the tip only says
            ' whether the value was in range.
            If CommandReturn.ExecuteResult Then
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围内"
            Else
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围外"
            End If
            Return CommandReturn
        End Function
    End Class
End Namespace
