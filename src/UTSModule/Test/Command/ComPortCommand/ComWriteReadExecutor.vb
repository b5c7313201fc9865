' Sends text to a named serial port, reads the reply within a timeout, and turns the reply into a
' recorded value judged against lower and upper limits. The deal type decides how the reply is
' read: as text compared as-is, with CRLF removed, by containment, as an integer or as a double.
' The two byte types instead put the bytes into an expression whose numeric result is
' range-checked. Each branch sets RecordValue and ExecuteResult on the reused CommandReturn, and
' early returns carry their own tip.
Imports System.Text

Namespace UTSModule.Test.Command.ComPortCommand
    ''' <summary>
    ''' 串口通讯写读和命令执行器
    ''' </summary>
    Public Class ComWriteReadExecutor
        Inherits TestCommandExecutor

        ''' <summary>
        ''' Parameters: 0 port name, 1 text, 2 send type, 3 receive timeout, 4 deal type, 5
        ''' expression, 6 lower limit, 7 upper limit.
        ''' </summary>
        Public Sub New(ByVal command As TestCommand)
            MyBase.New(command)
            _portName = command.Parameter(0)
            _sendText = command.Parameter(1)
            ' Unparsable send or deal types fall back to StringAndCrlf; Enum.TryParse also accepts
            ' integer text.
            If [Enum].TryParse(command.Parameter(2), _sendType) = False Then
                _sendType = ComPort.SendTypes.StringAndCrlf
            End If
            _receiveTimeout = command.Parameter(3)
            If [Enum].TryParse(TestCommand.Parameter(4), _dealType) = False Then
                _dealType = TestCommandManger.DealTypes.StringAndCrlf
            End If
            ' The expression is used only by the Byte and ByteString deal types.
            _expression = TestCommand.Parameter(5)
            CommandReturn.LowerLimit = TestCommand.Parameter(6)
            CommandReturn.UpperLimit = TestCommand.Parameter(7)
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            If ComPortCommandManager.FindComPort(_portName, _comPort) = False Then
                CommandReturn.ExecuteResultTipString = "无效的串口名"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If
            ' Clearing leftover bytes before writing keeps replies to earlier commands out of this
            ' read.
            _comPort.ClearRecvCache()
            If _comPort.Write(_sendText, _sendType) = False Then
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
                Return CommandReturn
            End If
            Dim receiveBytes() As Byte = _comPort.ReadBytes(_receiveTimeout)
            ' An empty array means no reply within the timeout; RecordValue is cleared so no
            ' earlier value is reported.
            If receiveBytes.Length = 0 Then
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
                Return CommandReturn
            End If
            ' A deal type matching none of these cases, such as integer text outside the enum,
            ' leaves RecordValue and ExecuteResult as they were before the tip below is chosen.
            Select Case _dealType
                Case TestCommandManger.DealTypes.String
                    CommandReturn.RecordValue = Encoding.UTF8.GetString(receiveBytes)
                    CommandReturn.ExecuteResult =
                        CompareFunction.StringCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                Case TestCommandManger.DealTypes.StringAndCrlf
                    ' Every CR LF pair is removed, not only a trailing one, so a reply of 12,
                    ' CRLF, 34, CRLF is compared as 1234; a lone LF stays.
                    CommandReturn.RecordValue = Encoding.UTF8.GetString(receiveBytes).Replace(vbCrLf, "")
                    CommandReturn.ExecuteResult =
                        CompareFunction.StringCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                Case TestCommandManger.DealTypes.StringContain
                    CommandReturn.RecordValue = Encoding.UTF8.GetString(receiveBytes)
                    CommandReturn.ExecuteResult =
                        CompareFunction.StringContain(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                Case TestCommandManger.DealTypes.IntegerString
                    CommandReturn.RecordValue = Encoding.UTF8.GetString(receiveBytes)
                    CommandReturn.ExecuteResult =
                        CompareFunction.IntegerCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                Case TestCommandManger.DealTypes.DoubleString
                    CommandReturn.RecordValue = Encoding.UTF8.GetString(receiveBytes)
                    CommandReturn.ExecuteResult =
                        CompareFunction.DoubleCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                ' Here the device answers with hex digits as text, which HexStringToBytes turns
                ' into bytes before they go into the expression; the Byte case below uses the raw
                ' received bytes instead.
                Case TestCommandManger.DealTypes.ByteString
                    ' Without an expression the command passes and records a hex dump of the raw
                    ' received bytes: bytes 4F 4B give BitConverter text 4F-4B, recorded as 4F 4B.
                    ' Returning here skips the range tip below.
                    If String.IsNullOrWhiteSpace(_expression) = True Then
                        CommandReturn.RecordValue = BitConverter.ToString(receiveBytes).Replace("-", " ")
                        CommandReturn.ExecuteResultTipString = "无表达式默认通过"
                        CommandReturn.ExecuteResult = True
                        Return CommandReturn
                    End If
                    receiveBytes = ComPort.HexStringToBytes(Encoding.UTF8.GetString(receiveBytes))
                    ' ReplaceBytes puts the bytes into the expression; the result is validated
                    ' before evaluation, and a failed check records an empty value and shows the
                    ' substituted text in the tip.
                    Dim temp As String = Expression.StringExpression.ReplaceBytes(receiveBytes, _expression)
                    If Expression.StringExpression.CheckExpressionString(temp) = False Then
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResultTipString = $"无效的表达式[{temp}]"
                        CommandReturn.ExecuteResult = False
                        Return CommandReturn
                    End If
                    ' An exception from evaluation or comparison fails the command with the
                    ' substituted expression in the tip instead of propagating.
                    Try
                        ' The numeric result is recorded as its Double text and range-checked with
                        ' DoubleCompare.
                        CommandReturn.RecordValue = Expression.StringExpression.GetDoubleExpressionResult(temp).ToString()
                        CommandReturn.ExecuteResult =
                            CompareFunction.DoubleCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                    Catch ex As Exception
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResult = False
                        CommandReturn.ExecuteResultTipString = $"表达式[{temp}]计算失败"
                        Return CommandReturn
                    End Try
                ' Same handling as ByteString, except the received bytes feed the expression
                ' directly without hex-text conversion.
                Case TestCommandManger.DealTypes.Byte
                    If String.IsNullOrWhiteSpace(_expression) = True Then
                        CommandReturn.RecordValue = BitConverter.ToString(receiveBytes).Replace("-", " ")
                        CommandReturn.ExecuteResultTipString = "无表达式默认通过"
                        CommandReturn.ExecuteResult = True
                        Return CommandReturn
                    End If
                    Dim temp As String = Expression.StringExpression.ReplaceBytes(receiveBytes, _expression)
                    If Expression.StringExpression.CheckExpressionString(temp) = False Then
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResultTipString = $"无效的表达式[{temp}]"
                        CommandReturn.ExecuteResult = False
                        Return CommandReturn
                    End If
                    Try
                        CommandReturn.RecordValue = Expression.StringExpression.GetDoubleExpressionResult(temp).ToString()
                        CommandReturn.ExecuteResult =
                            CompareFunction.DoubleCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
                    Catch ex As Exception
                        CommandReturn.RecordValue = String.Empty
                        CommandReturn.ExecuteResult = False
                        CommandReturn.ExecuteResultTipString = $"表达式[{temp}]计算失败"
                        Return CommandReturn
                    End Try
            End Select
            ' Only branches that fall through reach here; the tip is picked from ExecuteResult
            ' alone.
            If CommandReturn.ExecuteResult = True Then
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围内"
            Else
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围外"
            End If
            Return CommandReturn
        End Function

        Private _comPort As ComPort
        Private ReadOnly _portName As String
        Private ReadOnly _sendText As String
        Private ReadOnly _sendType As ComPort.SendTypes
        Private ReadOnly _receiveTimeout As Integer
        Private ReadOnly _dealType As TestCommandManger.DealTypes
        Private ReadOnly _expression As String
    End Class
End Namespace
