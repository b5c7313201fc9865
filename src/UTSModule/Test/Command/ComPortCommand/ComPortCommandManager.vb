' Builds an executor for each test command by its name. It also keeps the process-wide list of
' ComPort objects that the executors configure, open, close and search. FillDelaySendParam can
' store a one-shot delayed send. That send is attached to the next Comm_Read executor created,
' which performs the write just before it reads.
Namespace UTSModule.Test.Command.ComPortCommand
    Public Class ComPortCommandManager
        ''' <summary>
        ''' This list is shared by all commands in the process. Of the executors built here, only
        ''' the alias, open, close-all and get executors receive it directly.
        ''' </summary>
        Private Shared ReadOnly PortList As New List(Of ComPort)

        Public Shared Function CreateExecutor(command As TestCommand) As TestCommandExecutor
            Select Case command.Name
                Case "Config_Comm_Alias"
                    Return New ConfigComAliasExecutor(command, PortList)
                Case "Open_CommPort"
                    Return New OpenComPortExecutor(command, PortList)
                Case "Close_CommPort"
                    Return New CloseComPortExecutor(command)
                Case "Close_All_CommPort"
                    Return New CloseAllComportExecutor(command, PortList)
                Case "Comm_Write"
                    Return New ComWriteExecutor(command)
                Case "Comm_Read"
                    ' The pending send is consumed when the executor is built, not when it runs,
                    ' so it belongs to the first Comm_Read created after FillDelaySendParam.
                    ' Clearing the flag stops later reads from resending it.
                    If _delayedSend Then
                        Dim val As New ComReadExecutor(command, _delaySendParam)
                        _delayedSend = False
                        Return val
                    Else
                        Return New ComReadExecutor(command, Nothing)
                    End If
                Case "Comm_Write_Read"
                    Return New ComWriteReadExecutor(command)
                Case "Get_CommPort"
                    Return New GetComExecutor(command, PortList)
                Case Else
                    ' An unknown name throws instead of returning Nothing, so a misspelled command
                    ' stops at executor creation.
                    Throw New Exception($"ComPort集,未知命令 ：{command.Name}")
            End Select
        End Function

        ''' <summary>
        ''' 根据名称( 优先匹配Name 未找到在匹配alias)
        ''' </summary>
        ''' <param name="portName"></param>
        ''' <param name="port"></param>
        ''' <returns></returns>
        Friend Shared Function FindComPort(portName As String, ByRef port As ComPort) As Boolean
            ' Names are matched over the whole list first, then aliases, each in list order.
            For Each item In PortList
                If item.NameEqual(portName) Then
                    ' On a miss, port is left unchanged, so callers must test the Boolean result
                    ' rather than the ByRef value.
                    port = item
                    Return True
                End If
            Next
            For Each item In PortList
                If item.AliasEqual(portName) Then
                    port = item
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' This holds the port, text and send mode of a pending write, which is handed as is to
        ''' ComReadExecutor.
        ''' </summary>
        Public Class DelaySendParam
            Public ComPort As ComPort, SendText As String, SendType As ComPort.SendTypes
            Public Sub New(port As ComPort, text As String, type As ComPort.SendTypes)
                Me.ComPort = port
                Me.SendText = text
                Me.SendType = type
            End Sub
        End Class

        Private Shared _delayedSend As Boolean
        Private Shared _delaySendParam As DelaySendParam

        ''' <summary>
        ''' 延时发送
        ''' </summary>
        ''' <param name="port"></param>
        ''' <param name="sendText"></param>
        ''' <param name="sendType"></param>
        Friend Shared Sub FillDelaySendParam(port As ComPort, sendText As String, sendType As ComPort.SendTypes)
            ' A second call before any Comm_Read replaces the earlier pending send, so only the
            ' latest is kept.
            _delaySendParam = New DelaySendParam(port, sendText, sendType)
            _delayedSend = True
        End Sub
    End Class

End Namespace
