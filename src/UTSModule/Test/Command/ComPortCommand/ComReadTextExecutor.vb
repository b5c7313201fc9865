' Reads whatever a port found by name or alias returns within the timeout, decodes it as UTF-8,
' and compares the text with the lower and upper limits through StringCompare. Parameters are
' positional: port, timeout in ms, lower limit, upper limit. Nothing is sent, and bytes already
' waiting are included.
Namespace UTSModule.Test.Command.ComPortCommand
    Public Class ComReadTextExecutor
        Inherits TestCommandExecutor
        Private _comPort As ComPort
        Private ReadOnly _portName As String
        Private ReadOnly _receiveTimeout As Integer

        Public Sub New(command As TestCommand)
            MyBase.New(command)
            _portName = command.Parameter(0)
            _receiveTimeout = CInt(command.Parameter(1))
            CommandReturn.LowerLimit = Me.TestCommand.Parameter(2)
            CommandReturn.UpperLimit = Me.TestCommand.Parameter(3)
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            If Not ComPortCommandManager.FindComPort(_portName, _comPort) Then
                CommandReturn.ExecuteResultTipString = "无效的串口名"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            Dim recvBytes As Byte() = _comPort.ReadBytes(_receiveTimeout)

            If recvBytes.Length = 0 Then
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
                Return CommandReturn
            End If

            ' Line endings are kept, unlike the StringAndCrlf mode of ComReadExecutor, so the
            ' limits must include any CR or LF the device sends.
            CommandReturn.RecordValue = System.Text.Encoding.UTF8.GetString(recvBytes)

            CommandReturn.ExecuteResult = CompareFunction.StringCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)

            If CommandReturn.ExecuteResult Then
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围内"
            Else
                CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围外"
            End If
            Return CommandReturn
        End Function
    End Class
End Namespace
