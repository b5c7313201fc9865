' Writes text to a named serial port using a chosen send type. When the delay flag is set, it only
' hands the text and send type for that port to ComPortCommandManager.FillDelaySendParam and
' reports success without writing. No reply is read.
Namespace UTSModule.Test.Command.ComPortCommand
    ''' <summary>
    ''' 串口通讯写命令执行器
    ''' </summary>
    Public Class ComWriteExecutor
        Inherits TestCommandExecutor

        Public Sub New(ByVal command As TestCommand)
            MyBase.New(command)
            _portName = command.Parameter(0)
            _sendText = command.Parameter(1)
            ' Enum.TryParse accepts a member name or integer text; anything else falls back to
            ' StringAndCrlf.
            If [Enum].TryParse(command.Parameter(2), _sendType) = False Then
                _sendType = ComPort.SendTypes.StringAndCrlf
            End If
            ' Only the text "1" selects a delayed send; every other value writes immediately.
            _delayedSend = String.Compare(command.Parameter(3), "1") = 0
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            If ComPortCommandManager.FindComPort(_portName, _comPort) = False Then
                CommandReturn.ExecuteResultTipString = "无效的串口名"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If
            ' The delayed path returns before Write, so the port is not written here.
            If _delayedSend = True Then
                '此处只是设置发送数据[懒得再写个新的缓存-直接塞了这个发送区的数据实现]
                ComPortCommandManager.FillDelaySendParam(_comPort, _sendText, _sendType)
                CommandReturn.ExecuteResult = True
                CommandReturn.ExecuteResultTipString = "执行串口延时发送填充成功"
                Return CommandReturn
            End If
            If _comPort.Write(_sendText, _sendType) = False Then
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
        Private ReadOnly _sendType As ComPort.SendTypes
        Private ReadOnly _delayedSend As Boolean
    End Class
End Namespace
