' Reads raw bytes from a port found by name or alias and places them into an expression with
' StringExpression. It passes when the evaluated number lies within the lower and upper limits.
' Parameters are positional: port, timeout in ms, expression, lower limit, upper limit. Nothing is
' sent and the receive buffer is not cleared first, so bytes already waiting count as part of the
' reply.
Imports UTS_Core.Expression

Namespace UTSModule.Test.Command.ComPortCommand
    Public Class ComReadBytesExecutor
        Inherits TestCommandExecutor
        Private _comPort As ComPort
        Private ReadOnly _portName As String
        Private ReadOnly _expression As String
        Private ReadOnly _receiveTimeout As Integer

        Public Sub New(command As TestCommand)
            MyBase.New(command)
            _portName = command.Parameter(0)
            ' CInt throws on a non-numeric timeout, so a malformed command fails while the
            ' executor is being built.
            _receiveTimeout = CInt(command.Parameter(1))
            _expression = command.Parameter(2)

            CommandReturn.LowerLimit = Me.TestCommand.Parameter(3)
            CommandReturn.UpperLimit = Me.TestCommand.Parameter(4)
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            ' The port is looked up on every run, so ports configured after construction are still
            ' found.
            If Not ComPortCommandManager.FindComPort(_portName, _comPort) Then
                CommandReturn.ExecuteResultTipString = "无效的串口名"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            Dim recvBytes As Byte() = _comPort.ReadBytes(_receiveTimeout)

            ' No open-port check is made first. On a closed port ReadBytes catches the error and
            ' returns empty, which ends here.
            If recvBytes.Length = 0 Then
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
                Return CommandReturn
            End If

            ' A blank expression passes as soon as any byte arrives and records no value.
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
                ' RecordValue holds the number as text, and DoubleCompare checks that text against
                ' the limits.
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
