' Writes text, optionally followed by CRLF, to a serial port found by name through
' ComPort.WriteText. Success depends only on the write; the receive cache is not cleared and no
' reply is read.
Namespace UTSModule.Test.Command.ComPortCommand
    ''' <summary>
    ''' 串口通讯写命令文本发送
    ''' </summary>
    Public Class ComWriteTextExecutor
        Inherits TestCommandExecutor

        Public Sub New(ByVal command As TestCommand)
            MyBase.New(command)
            _portName = command.Parameter(0)
            ' Parameter 1 holds the text and parameter 2 the CRLF flag.
            _sendText = command.Parameter(1)
            ' Only the exact text "1" appends CRLF.
            If command.Parameter(2) = "1" Then
                _sendText &= vbCrLf
            End If
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            ' An unknown port name fails before writing.
            If ComPortCommandManager.FindComPort(_portName, _comPort) = False Then
                CommandReturn.ExecuteResultTipString = "无效的串口名"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            If _comPort.WriteText(_sendText) = False Then
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
            Else
                CommandReturn.ExecuteResult = True
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送成功"
            End If
            Return CommandReturn
        End Function

        Private _comPort As ComPort
        Private ReadOnly _portName As String
        Private ReadOnly _sendText As String
    End Class
End Namespace
