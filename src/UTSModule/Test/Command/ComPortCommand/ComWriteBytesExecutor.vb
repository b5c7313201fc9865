' Writes the second parameter to a serial port found by name through ComPort.WriteBytes and
' reports only whether the write succeeded. No reply is read and the receive cache is left
' untouched.
Namespace UTSModule.Test.Command.ComPortCommand
    ''' <summary>
    ''' 串口通讯写命令二进制发送
    ''' </summary>
    Public Class ComWriteBytesExecutor
        Inherits TestCommandExecutor

        Public Sub New(ByVal command As TestCommand)
            MyBase.New(command)
            _portName = command.Parameter(0)
            ' The text is kept as a string; turning it into bytes is left to WriteBytes.
            _sendText = command.Parameter(1)
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            ' An unknown port name fails before anything is written.
            If ComPortCommandManager.FindComPort(_portName, _comPort) = False Then
                CommandReturn.ExecuteResultTipString = "无效的串口名"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If
            If _comPort.WriteBytes(_sendText) = True Then
                CommandReturn.ExecuteResult = True
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送成功"
            Else
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
            End If
            Return CommandReturn
        End Function

        Private _comPort As ComPort
        Private ReadOnly _portName As String
        Private ReadOnly _sendText As String
    End Class
End Namespace
