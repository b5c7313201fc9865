Namespace UTSModule.Test.Command.ComPortCommand
Public Class CloseAllComportExecutor
    Inherits TestCommandExecutor

    ''' <summary>
    ''' Holds the caller's list itself, so Execute closes whatever ports the list contains when it
    ''' runs.
    ''' </summary>
    Private ReadOnly _portList As Generic.List(Of ComPort)

    Public Sub New(ByVal command As TestCommand, ByVal portList As Generic.List(Of ComPort))
        MyBase.New(command)
        _portList = portList
    End Sub

    Public Overrides Function Execute() As TestCommandReturn
        ' Stops at the first port that fails to close, so later ports stay open and the tip names
        ' only that failure.
        For Each Port In _portList
            Try
                If Not Port.Close() Then
                    CommandReturn.ExecuteResultTipString = String.Format("串口关闭失败：{0}", Port.PortName)
                    CommandReturn.ExecuteResult = False
                    Return CommandReturn
                End If
            Catch ex As Exception
                ' Unlike a False return, a thrown exception reports its own message instead of the
                ' port name, so the tip does not identify which port failed.
                CommandReturn.ExecuteResultTipString = String.Format("串口关闭失败：{0}", ex.Message)
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End Try
        Next
        ' Reached only when every Close returned True, and also when the list is empty, which
        ' counts as success.
        CommandReturn.ExecuteResultTipString = "串口全部关闭成功"
        CommandReturn.ExecuteResult = True
        Return CommandReturn
    End Function
End Class
End Namespace
