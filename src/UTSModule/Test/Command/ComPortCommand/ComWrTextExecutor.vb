' Sends text on a serial port found by name, reads the reply within a timeout, and judges the
' UTF-8 decoded reply against lower and upper limits with CompareFunction.StringCompare. The
' constructor reads all parameters once. Execute looks the port up again on each run and reuses
' the same CommandReturn.
Imports System.Text

Namespace UTSModule.Test.Command.ComPortCommand
    ''' <summary>
    ''' 串口发送字符串并接收字符串命令
    ''' </summary>
    Public Class ComWrTextExecutor
        Inherits TestCommandExecutor

        ''' <summary>
        ''' Parameters: 0 port name, 1 text, 2 CRLF flag, 3 receive timeout, 4 lower limit, 5 upper
        ''' limit.
        ''' </summary>
        Public Sub New(ByVal command As TestCommand)
            MyBase.New(command)
            _portName = command.Parameter(0)
            _sendText = command.Parameter(1)
            ' Only the exact text "1" appends CRLF; "0", "true" or an empty value send the text
            ' unchanged.
            If command.Parameter(2) = "1" Then
                _sendText &= vbCrLf
            End If
            _receiveTimeout = command.Parameter(3)
            CommandReturn.LowerLimit = TestCommand.Parameter(4)
            CommandReturn.UpperLimit = TestCommand.Parameter(5)
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            If ComPortCommandManager.FindComPort(_portName, _comPort) = False Then
                CommandReturn.ExecuteResultTipString = "无效的串口名"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If
            ' Clearing leftover received bytes before writing keeps bytes from earlier commands
            ' out of the reply read below.
            _comPort.ClearRecvCache()
            If _comPort.WriteText(_sendText) = False Then
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
                Return CommandReturn
            End If
            Dim receiveBytes() As Byte = _comPort.ReadBytes(_receiveTimeout)
            ' An empty array means nothing arrived within the timeout, which fails the command.
            If receiveBytes.Length = 0 Then
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
                Return CommandReturn
            End If

            '2024 03 05 串口业务数据串和应答文本串即可
            CommandReturn.RecordValue = Encoding.UTF8.GetString(receiveBytes)
            ' The reply is compared exactly as decoded, so a trailing line ending sent by the
            ' device stays part of the compared text.
            CommandReturn.ExecuteResult =
                        CompareFunction.StringCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)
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
        Private ReadOnly _receiveTimeout As Integer
    End Class
End Namespace
