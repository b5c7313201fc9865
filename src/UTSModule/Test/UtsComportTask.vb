Imports System.Threading
Imports UTS_Core.UTSModule.Test.StatusMonitor

Namespace UTSModule.Test
    ''' <summary>
    ''' The one tester port of the process. A test command is sent as a line, and its reply is the
    ''' first received line with the same command.
    ''' </summary>
    Public Class UtsComportTask
        Public Shared ReadOnly Conn As New UtsComPort

        ''' <summary>
        ''' Replies still queued from earlier commands are dropped before sending.
        ''' </summary>
        Public Shared Function SendTestCommand(data As UtsComPortData, sendOnly As Boolean) As TestCommandStatusMonitor.TestCommandStatusEnum
            SyncLock Conn.CacheData
                Conn.CacheData.Clear()
            End SyncLock
            TestCommandStatusMonitor.TestCommandStatus = TestCommandStatusMonitor.TestCommandStatusEnum.WaitingToSend
            If Not Conn.SendTextAppendCrLf(data) Then
                TestCommandStatusMonitor.TestCommandStatus = TestCommandStatusMonitor.TestCommandStatusEnum.SendingFailure
            ElseIf sendOnly Then
                TestCommandStatusMonitor.TestCommandStatus = TestCommandStatusMonitor.TestCommandStatusEnum.None
            Else
                _expectReplyCommand = data.Command
                TestCommandStatusMonitor.TestCommandStatus = TestCommandStatusMonitor.TestCommandStatusEnum.WaitingToReceive
            End If
            Return TestCommandStatusMonitor.TestCommandStatus
        End Function

        Private Shared _expectReplyCommand As String = String.Empty

        ''' <summary>
        ''' Waits up to timeout milliseconds for the reply to the last command sent. The port is
        ''' also read here, because some runtimes never raise its DataReceived event.
        ''' </summary>
        Public Shared Function ReceivedTestCommandReturn(timeout As Integer, ByRef data As UtsComPortData) As TestCommandStatusMonitor.TestCommandStatusEnum
            Dim startTime As Date = Now
            Do
                SyncLock Conn.CacheData
                    Conn.ComPort_DataReceived(Nothing, Nothing)
                    Do While Conn.CacheData.Count > 0
                        Dim reply As UtsComPortData = Conn.CacheData.Dequeue()
                        If String.Compare(reply.Command, _expectReplyCommand, True) = 0 Then
                            data = reply
                            TestCommandStatusMonitor.TestCommandStatus = TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveCompleted
                            Return TestCommandStatusMonitor.TestCommandStatus
                        End If
                    Loop
                End SyncLock
                Thread.Sleep(5)
            Loop While (Now - startTime).TotalMilliseconds < timeout

            TestCommandStatusMonitor.TestCommandStatus = TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveTimeout
            Return TestCommandStatusMonitor.TestCommandStatus
        End Function
    End Class
End Namespace
