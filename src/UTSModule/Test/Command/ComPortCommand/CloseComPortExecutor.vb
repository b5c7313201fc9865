' Closes the port named by the command's first parameter, which is looked up through
' ComPortCommandManager.FindComPort.
Namespace UTSModule.Test.Command.ComPortCommand
Public Class CloseComPortExecutor
    Inherits TestCommandExecutor

    Private ReadOnly _portName As String
    Private _comPort As ComPort

    Public Sub New(ByVal command As TestCommand)
        MyBase.New(command)
        _portName = command.Parameter(0)
    End Sub

    Public Overrides Function Execute() As TestCommandReturn
        ' A port that is not found is not an error. Only a failed Close returns False, and every
        ' other case reports True.
        If ComPortCommandManager.FindComPort(_portName, _comPort) Then
            If Not _comPort.Close() Then
                CommandReturn.ExecuteResultTipString = "串口关闭失败"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If
        End If

        CommandReturn.ExecuteResultTipString = "串口关闭成功"
        CommandReturn.ExecuteResult = True
        Return CommandReturn
    End Function
End Class
End Namespace
