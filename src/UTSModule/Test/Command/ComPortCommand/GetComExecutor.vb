' Searches the serial ports the operating system reports for one that answers as expected. Each
' candidate is set up with the given settings, opened and sent the text. Its reply is read within
' a timeout and checked with the same deal types and limits as the write-read command. The first
' port that passes is closed, appended with the alias to the port list passed in, and its name is
' recorded; if none passes, the command fails with an empty value.
Imports System.Text

Namespace UTSModule.Test.Command.ComPortCommand
    ''' <summary>
    ''' 查询可用串口名称执行器
    ''' </summary>
    Public Class GetComExecutor
        Inherits TestCommandExecutor

        ''' <summary>
        ''' Parameters: 0 alias, 1 port settings, 2 text, 3 send type, 4 receive timeout, 5 deal
        ''' type, 6 expression, 7 lower limit, 8 upper limit; unparsable send and deal types fall
        ''' back to StringAndCrlf.
        ''' </summary>
        Public Sub New(ByVal command As TestCommand, ByVal portList As List(Of ComPort))
            MyBase.New(command)
            _portList = portList
            _portAlias = command.Parameter(0)
            _portParam = command.Parameter(1)
            _sendText = command.Parameter(2)
            If [Enum].TryParse(command.Parameter(3), _sendType) = False Then
                _sendType = ComPort.SendTypes.StringAndCrlf
            End If
            _receiveTimeout = command.Parameter(4)
            If [Enum].TryParse(TestCommand.Parameter(5), _dealType) = False Then
                _dealType = TestCommandManger.DealTypes.StringAndCrlf
            End If
            _expression = TestCommand.Parameter(6)
            CommandReturn.LowerLimit = TestCommand.Parameter(7)
            CommandReturn.UpperLimit = TestCommand.Parameter(8)
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            '遍历所有串口直到找到可用串口
            Dim serialPortNames() As String = IO.Ports.SerialPort.GetPortNames()

            ' A single ComPort is reused for every candidate; it is closed at the top of each pass
            ' because skipping to the next port leaves it open.
            Dim testCom As ComPort = New ComPort() With {.PortAlias = _portAlias}
            For Each PortName As String In serialPortNames
                If testCom.IsOpen = True Then
                    testCom.Close()
                End If
                testCom.PortName = PortName
                ' Bad settings or a failed open skip this port rather than ending the search.
                If testCom.InitializePort(_portParam) = False Then
                    Continue For
                End If
                If testCom.Open() = False Then
                    Continue For
                End If
                testCom.ClearRecvCache()
                If testCom.Write(_sendText, _sendType) = False Then
                    Continue For
                End If
                Dim receiveBytes() As Byte = testCom.ReadBytes(_receiveTimeout)
                ' No reply within the timeout skips the port.
                If receiveBytes.Length = 0 Then
                    Continue For
                End If
                ' Each case skips the port when its check fails and otherwise falls through to
                ' accept it; a deal type matching no case checks nothing, so any reply is
                ' accepted.
                Select Case _dealType
                    Case TestCommandManger.DealTypes.String
                        If CompareFunction.StringCompare(Encoding.UTF8.GetString(receiveBytes),
                                         CommandReturn.LowerLimit, CommandReturn.UpperLimit) = False Then
                            Continue For
                        End If
                    Case TestCommandManger.DealTypes.StringAndCrlf
                        If CompareFunction.StringCompare(Encoding.UTF8.GetString(receiveBytes).Replace(vbCrLf, ""),
                                         CommandReturn.LowerLimit, CommandReturn.UpperLimit) = False Then
                            Continue For
                        End If
                    Case TestCommandManger.DealTypes.StringContain
                        If CompareFunction.StringContain(Encoding.UTF8.GetString(receiveBytes),
                                         CommandReturn.LowerLimit, CommandReturn.UpperLimit) = False Then
                            Continue For
                        End If
                    Case TestCommandManger.DealTypes.IntegerString
                        If CompareFunction.IntegerCompare(Encoding.UTF8.GetString(receiveBytes),
                                         CommandReturn.LowerLimit, CommandReturn.UpperLimit) = False Then
                            Continue For
                        End If
                    Case TestCommandManger.DealTypes.DoubleString
                        If CompareFunction.DoubleCompare(Encoding.UTF8.GetString(receiveBytes),
                                         CommandReturn.LowerLimit, CommandReturn.UpperLimit) = False Then
                            Continue For
                        End If
                    Case TestCommandManger.DealTypes.ByteString
                        ' Without an expression the byte types accept any reply, whereas the
                        ' write-read command records a hex dump; with one, the result of the
                        ' substituted expression must fall within the limits.
                        If String.IsNullOrWhiteSpace(_expression) = False Then
                            ' The reply is hex digits as text and becomes bytes here; the Byte
                            ' case uses the raw bytes.
                            receiveBytes = ComPort.HexStringToBytes(Encoding.UTF8.GetString(receiveBytes))
                            Dim temp As String = Expression.StringExpression.ReplaceBytes(receiveBytes, _expression)
                            If Expression.StringExpression.CheckExpressionString(temp) = False Then
                                Continue For
                            End If
                            ' An invalid expression or an exception during evaluation rejects this
                            ' port and continues the search.
                            Try
                                If CompareFunction.DoubleCompare(Expression.StringExpression.GetDoubleExpressionResult(temp).ToString(),
                                                CommandReturn.LowerLimit, CommandReturn.UpperLimit) = False Then
                                    Continue For
                                End If
                            Catch ex As Exception
                                Continue For
                            End Try
                        End If
                    Case TestCommandManger.DealTypes.Byte
                        If String.IsNullOrWhiteSpace(_expression) = False Then
                            Dim temp As String = Expression.StringExpression.ReplaceBytes(receiveBytes, _expression)
                            If Expression.StringExpression.CheckExpressionString(temp) = False Then
                                Continue For
                            End If
                            Try
                                If CompareFunction.DoubleCompare(Expression.StringExpression.GetDoubleExpressionResult(temp).ToString(),
                                                CommandReturn.LowerLimit, CommandReturn.UpperLimit) = False Then
                                    Continue For
                                End If
                            Catch ex As Exception
                                Continue For
                            End Try
                        End If
                End Select

                ' The accepted port is stored closed, so it has to be opened before later writes
                ' or reads use it.
                testCom.Close()
                _portList.Add(testCom)
                ' RecordValue holds the system port name, for example COM3, not the alias.
                CommandReturn.RecordValue = PortName
                CommandReturn.ExecuteResultTipString = $"设备上已查询到可用串口:{PortName}"
                CommandReturn.ExecuteResult = True
                Return CommandReturn
            Next

            ' The last candidate may still be open after a skipped pass, so it is closed before
            ' reporting failure; an empty port list from the system reaches here directly.
            If testCom.IsOpen = True Then
                testCom.Close()
            End If
            CommandReturn.RecordValue = ""
            CommandReturn.ExecuteResultTipString = "设备上未查询到可用串口"
            CommandReturn.ExecuteResult = False
            Return CommandReturn
        End Function

        Private ReadOnly _portList As List(Of ComPort)
        Private ReadOnly _portAlias As String
        Private ReadOnly _portParam As String
        Private ReadOnly _sendText As String
        Private ReadOnly _sendType As ComPort.SendTypes
        Private ReadOnly _receiveTimeout As Integer
        Private ReadOnly _dealType As TestCommandManger.DealTypes
        Private ReadOnly _expression As String
    End Class
End Namespace
