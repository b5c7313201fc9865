' Sends a hex byte sequence on a port found by name or alias, then collects the reply and checks
' it through a StringExpression expression against the lower and upper limits. Parameters are
' positional: port, hex text such as "01 03 00 00", expression, timeout in ms, lower limit, upper
' limit. The steps run in a fixed order: clear buffers, send, read, evaluate.
Imports UTS_Core.Expression

Namespace UTSModule.Test.Command.ComPortCommand
    Public Class ComWrBytesExecutor
        Inherits TestCommandExecutor
        Private _comPort As ComPort
        Private ReadOnly _portName As String
        Private ReadOnly _sendText As String
        Private ReadOnly _expression As String
        Private ReadOnly _receiveTimeout As Integer

        Public Sub New(command As TestCommand)
            MyBase.New(command)
            _portName = command.Parameter(0)
            _sendText = command.Parameter(1)
            _expression = command.Parameter(2)
            _receiveTimeout = CInt(command.Parameter(3))

            CommandReturn.LowerLimit = Me.TestCommand.Parameter(4)
            CommandReturn.UpperLimit = Me.TestCommand.Parameter(5)
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            If Not ComPortCommandManager.FindComPort(_portName, _comPort) Then
                CommandReturn.ExecuteResultTipString = "无效的串口名"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            ' Clearing first means only bytes arriving after this point make up the reply. Output
            ' still queued is dropped too.
            _comPort.ClearRecvCache()

            ' A malformed hex string and a closed port both end here as a send failure, before any
            ' read.
            If Not _comPort.WriteBytes(_sendText) Then
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
                Return CommandReturn
            End If

            ' WriteBytes does not wait for the output to drain, so the receive timeout starts
            ' roughly when the bytes are queued.
            Dim recvBytes As Byte() = _comPort.ReadBytes(_receiveTimeout)

            If recvBytes.Length = 0 Then
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
                Return CommandReturn
            End If

            ' Even with a blank expression the request is sent and a reply is required, but the
            ' step then passes with no recorded value.
            If String.IsNullOrWhiteSpace(_expression) Then
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResultTipString = "无表达式默认通过"
                CommandReturn.ExecuteResult = True

                Return CommandReturn
            End If

            Dim exp As String = StringExpression.ReplaceBytes(recvBytes, _expression)

            If Not StringExpression.CheckExpressionString(exp) Then
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResultTipString = $"无效的表达式[{exp}]"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            Try
                ' The evaluated number is stored as text, and DoubleCompare range-checks that
                ' text.
                CommandReturn.RecordValue = StringExpression.GetDoubleExpressionResult(exp).ToString

                CommandReturn.ExecuteResult = CompareFunction.DoubleCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
            Catch ex As Exception
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = $"表达式[{exp}]计算失败"
                Return CommandReturn
            End Try

            If CommandReturn.ExecuteResult Then
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围内"
            Else
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围外"
            End If

            Return CommandReturn
        End Function
    End Class
End Namespace
