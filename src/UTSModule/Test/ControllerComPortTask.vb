' Runs a background state machine that finds the serial port the controller is on, keeps it alive
' with timed status messages, sends test commands and waits for their replies. ControllerComPort
' reads bytes on the serial port's event thread, splits them into lines and queues parsed
' ControllerComPortData in CacheData. Each pass of StateMachine first pretreats that queue under
' its lock, then runs the handler for the current state, and that handler sets the next state.
' Shared status monitors carry the connection and command status to and from the rest of the
' program. Callers set TestSendData and mark the command WaitingToSend, then read TestReceiveData
' once the status turns ReceiveCompleted or ReceiveTimeout.
Imports System.IO.Ports
Imports System.Threading
Imports UTS_Core.UTSModule.Test.StatusMonitor
Imports UTS_Core.UTSModule.Test.StatusMonitor.UtsKeyValueMonitor

Namespace UTSModule.Test
    Public Class ControllerComPortTask
        ''' <summary>
        ''' Holds the current state. It is written by the task thread and by EndTask on the caller's
        ''' thread. Its default is Quit, the enum's first value, so nothing runs until StartTask
        ''' sets Idle.
        ''' </summary>
        Private _stateMachineTaskStatus As StateMachineStatus
        ''' <summary>
        ''' Resets the state to Idle before the loop starts, so a restart after EndTask begins with
        ''' a fresh port check.
        ''' </summary>
        Public Sub StartTask()
            _stateMachineTaskStatus = StateMachineStatus.Idle
            Try
                ' The Try only covers creating and starting the task. Exceptions thrown inside
                ' StateMachine are not caught here. The task runs one pass every
                ' StateMachineInterval ms until EndTask sets Quit.
                Dim task = New Task(Sub()
                                        Do
                                            StateMachine()
                                            Thread.Sleep(StateMachineInterval)
                                        Loop Until _stateMachineTaskStatus = StateMachineStatus.Quit
                                    End Sub)
                task.Start()
            Catch ex As Exception
                Console.WriteLine($"Utsport StartTask Error: {ex.Message},{ex.StackTrace}")
            End Try
        End Sub
        ''' <summary>
        ''' Only sets Quit. The loop sees it after the current pass and its sleep, and StateMachine
        ''' also returns at once on Quit.
        ''' </summary>
        Public Sub EndTask()
            _stateMachineTaskStatus = StateMachineStatus.Quit
        End Sub
        ''' <summary>
        ''' Holds candidate port names shared by all instances. GetComPortFunction tries one name
        ''' per pass and refills the queue from GetPortNames when it is empty.
        ''' </summary>
        Private Shared ReadOnly ComportNames As New Queue(Of String)

        Public ReadOnly Conn As New ControllerComPort
        Public Property ComportBaudRate As Integer = 115200
        ''' <summary>
        ''' Gives the milliseconds WaitReply allows for a reply to a heartbeat or to the *IDN?
        ''' probe.
        ''' </summary>
        Public Property NormalWaitReplyMaxTime As Integer = 100
        Public Property ComportWriteFailCount As Integer = 0
        ''' <summary>
        ''' Sets how many failed sends or missed replies in a row mark the port disconnected. All
        ''' send paths share ComportWriteFailCount, so the failures add up across message kinds.
        ''' </summary>
        Public Property ComportWriteMaxFailCount As Integer = 5
        Public Property StateMachineInterval As Integer = 10
        ''' <summary>
        ''' Gives the milliseconds between timed heartbeats while nothing else is pending.
        ''' </summary>
        Public SendSyncInterval As Integer = 1000
        ''' <summary>
        ''' IdleFunction clears this flag and sends a heartbeat at once instead of waiting for
        ''' SendSyncInterval.
        ''' </summary>
        Public TestStatusChanged As Boolean '可用于控制发送HearBeat
        ''' <summary>
        ''' Pretreatment sets this when a KEY_EVENT arrives, and IdleFunction clears it and sends
        ''' the TRUE acknowledgement.
        ''' </summary>
        Public WaitReplyKeyStatusAck As Boolean '收到按键事件上传回复
        ''' <summary>
        ''' Holds the time of the last successful heartbeat. It starts at the default Date, so the
        ''' first connected Idle pass sends a heartbeat right away.
        ''' </summary>
        Public SendSyncTime As Date

#Region "stateMachine"
        ''' <summary>
        ''' Set whenever a message is written; WaitReply measures its timeout from this time.
        ''' </summary>
        Public WaitReplyStartTime As Date
        Private Shared _controller As ControllerComPortTask
        Private Shared ReadOnly InitLock As New Object
        Public ExpectReplyTestCommand As String = ""
        Public TestSendData As ControllerComPortData
        Public TestReceiveData As ControllerComPortData
        ''' <summary>
        ''' Gives the milliseconds WaitReply allows for a reply to a test command.
        ''' </summary>
        Public TestWaitReplyMaxTime As Integer = 100
        ''' <summary>
        ''' Uses double-checked locking. The outer check skips the lock once the instance exists,
        ''' and the inner check stops two first callers from each creating one.
        ''' </summary>
        Public Shared Function CreateControllerPortTask() As ControllerComPortTask

            If _controller Is Nothing Then
                SyncLock InitLock
                    If _controller Is Nothing Then
                        _controller = (New ControllerComPortTask)

                    End If
                End SyncLock
            End If
            Return _controller
        End Function
        ''' <summary>
        ''' Private, so CreateControllerPortTask is the only way to get an instance.
        ''' </summary>
        Private Sub New()

        End Sub
        ''' <summary>
        ''' Pretreatment holds the CacheData lock, the same lock the receive handler takes, so no
        ''' lines are added while the queue is walked. An unknown state throws, and since the loop
        ''' catches nothing, the task ends.
        ''' </summary>
        Private Sub StateMachine()
            SyncLock Conn.CacheData
                Pretreatment()
            End SyncLock
            Select Case _stateMachineTaskStatus
                Case StateMachineStatus.Quit
                    Exit Sub
                Case StateMachineStatus.Idle
                    IdleFunction()
                Case StateMachineStatus.GetComport
                    ' Adds half a second to each pass that tries a port, which slows the scan
                    ' down.
                    Thread.Sleep(500)
                    GetComPortFunction()
                Case StateMachineStatus.SendHearBeat
                    SendHearBeat()
                Case StateMachineStatus.WaitReply
                    WaitReply()
                Case StateMachineStatus.SendCommand
                    SendCommand()
                Case StateMachineStatus.ReplyKeyStatusAck
                    ReplyKeyStatusAck()
                Case StateMachineStatus.ComportConnected
                    ComportConnected()
                Case StateMachineStatus.ComportDisconnected
                    ComportDisconnected()
                Case Else
                    Throw New Exception($"Unknown ControllerStatus {_stateMachineTaskStatus}")
            End Select

        End Sub
        ''' <summary>
        ''' Peek always looks at the head of the queue. Once the head is left in place
        ''' (INPUT_CHANGE_CH, or any other line during WaitReply), the remaining iterations see that
        ''' same item and change nothing. So only leading KEY_EVENTs and, outside WaitReply, other
        ''' leading lines are removed. Example in WaitReply: with [KEY_EVENT:A, TRUE], the first
        ''' iteration dequeues the key event, and TRUE stays for WaitReply.
        ''' </summary>
        Private Sub Pretreatment()
            If Conn.CacheData.Count = 0 Then Exit Sub

            For i = 0 To Conn.CacheData.Count - 1
                Dim cacheData = Conn.CacheData.Peek()
                If String.Compare(cacheData.Command, "KEY_EVENT", True) = 0 Then
                    ' The key text goes to a pool thread, so the monitor update does not run while
                    ' the queue lock is held.
                    ThreadPool.QueueUserWorkItem(AddressOf UpdateKeyValue, cacheData.Params(0))
                    WaitReplyKeyStatusAck = True
                    Conn.CacheData.Dequeue()
                ElseIf String.Compare(cacheData.Command, "INPUT_CHANGE_CH", True) = 0 Then
                    'INPUT_CHANGE事件需要状态机处理，跳过pre处理
                    Continue For
                Else
                    If _stateMachineTaskStatus = StateMachineStatus.WaitReply Then
                        Continue For
                    End If
                    '实际中其他情况不应由串口接收到，如果有则把串口数据丢弃
                    Conn.CacheData.Dequeue()
                End If

            Next

        End Sub
        ''' <summary>
        ''' Parses the text as a UtsKeyValueEnum member name or number. Text that does not parse
        ''' leaves the monitor value unchanged.
        ''' </summary>
        Private Sub UpdateKeyValue(obj As Object)
            Dim strKey = obj.ToString
            Dim keyValue As UtsKeyValueEnum = UtsKeyValueEnum.None
            If [Enum].TryParse(strKey, keyValue) Then
                StatusMonitor.UtsKeyValueMonitor.UtsKeyValue = keyValue

            End If
        End Sub
        #Region "stateMachineFunction"
        ''' <summary>
        ''' Checks in priority order: a waiting test command first, then a key acknowledgement, then
        ''' a forced heartbeat, then a timed heartbeat. Any status other than Connected leads to the
        ''' port search. Example: if the last heartbeat was 1000 ms ago with the default interval,
        ''' 1000 &gt;= 1000, so a heartbeat is sent.
        ''' </summary>
        Private Sub IdleFunction()
            If StatusMonitor.ControllerComPortStatusMonitor.ComportStatus = ComportStatusMonitor.ComPortConnectStatusEnum.Connected Then
                If StatusMonitor.TestCommandStatusMonitor.ControllerCommandStatus = TestCommandStatusMonitor.TestCommandStatusEnum.WaitingToSend Then
                    _stateMachineTaskStatus = StateMachineStatus.SendCommand
                ElseIf WaitReplyKeyStatusAck Then
                    WaitReplyKeyStatusAck = False
                    _stateMachineTaskStatus = StateMachineStatus.ReplyKeyStatusAck
                ElseIf TestStatusChanged Then
                    TestStatusChanged = False
                    _stateMachineTaskStatus = StateMachineStatus.SendHearBeat
                Else
                    ' Static keeps the variable between calls, but it is assigned fresh every
                    ' time, so it acts as a plain local.
                    Static ts As TimeSpan
                    ts = Now - SendSyncTime
                    If ts.TotalMilliseconds >= SendSyncInterval Then
                        _stateMachineTaskStatus = StateMachineStatus.SendHearBeat
                    End If
                End If
            Else
                _stateMachineTaskStatus = StateMachineStatus.GetComport
            End If
        End Sub
        ''' <summary>
        ''' Marks the status Connecting. While it is not Connected, each Idle pass comes back here,
        ''' so the names are tried one per pass. A missed probe reply sends the machine through Idle
        ''' to the next name.
        ''' </summary>
        Private Sub GetComPortFunction()
            StatusMonitor.ControllerComPortStatusMonitor.ComportStatus = ComportStatusMonitor.ComPortConnectStatusEnum.Connecting
            If ComportNames.Count > 0 Then
                Dim comportName = ComportNames.Dequeue()

                ' A name is skipped when ComportStatusMonitor reports Connected and UtsComportTask
                ' already holds that exact name, compared case-sensitively.
                If ComportStatusMonitor.ComportStatus = ComportStatusMonitor.ComPortConnectStatusEnum.Connected Then
                    If String.Compare(UtsComportTask.Conn.ComportName, comportName) = 0 Then
                        _stateMachineTaskStatus = StateMachineStatus.Idle
                        Return
                    End If
                End If
                If Conn.OpenSerialPort(comportName, ComportBaudRate) = False Then
                    _stateMachineTaskStatus = StateMachineStatus.Idle
                Else
                    ' The probe is accepted only when the reply "AUTS J_Controller V1.0" arrives
                    ' in WaitReply, which moves to ComportConnected.
                    Dim testCmd = New ControllerComPortData("*IDN?")
                    If Conn.SendTextAppendCrLf(testCmd) Then
                        ComportWriteFailCount = 0
                        WaitReplyStartTime = Now
                        _stateMachineTaskStatus = StateMachineStatus.WaitReply
                    Else
                        _stateMachineTaskStatus = StateMachineStatus.Idle
                    End If

                End If
            Else
                ' An empty queue is refilled with every port name, and this pass only returns to
                ' Idle; trying the names starts on the next pass.
                Dim portNames = UtsComPort.GetPortNames()
                For Each cn In portNames
                    ComportNames.Enqueue(cn)
                Next
                _stateMachineTaskStatus = StateMachineStatus.Idle
            End If
        End Sub
        Sub SendHearBeat()
            ' Choose is 1-based, so TestStatus 0 to 3 maps to the four strings; for example,
            ' status 2 gives "PASS".
            Dim statusString = Choose(StatusMonitor.TestStatusMonitor.TestStatus + 1, "IDEL", "TESTING", "PASS", "FAIL").ToString()
            Dim statusData = New ControllerComPortData("TEST_STATUS", statusString)
            If Conn.SendTextAppendCrLf(statusData) Then
                ComportWriteFailCount = 0
                ' Resetting SendSyncTime restarts the heartbeat interval from this send.
                SendSyncTime = Now
                WaitReplyStartTime = Now
                _stateMachineTaskStatus = StateMachineStatus.WaitReply
            Else
                ' Example with the default limit of 5: four failures go back to Idle, and the
                ' fifth in a row resets the count and marks the port disconnected.
                ComportWriteFailCount += 1
                If ComportWriteFailCount >= ComportWriteMaxFailCount Then
                    ComportWriteFailCount = 0
                    _stateMachineTaskStatus = StateMachineStatus.ComportDisconnected
                Else
                    _stateMachineTaskStatus = StateMachineStatus.Idle
                End If
            End If
        End Sub
        ''' <summary>
        ''' The limit depends on whether a test command is awaiting a reply. On timeout, a test
        ''' command only gets ReceiveTimeout. A missed heartbeat or probe reply counts as a failure
        ''' only while Connected, so silent ports during a scan just lead to the next name. Before
        ''' the timeout, one queued line is taken per pass, and lines other than the two matched are
        ''' dropped while the state stays WaitReply.
        ''' </summary>
        Sub WaitReply()
            Dim maxWaitTime As Integer
            If StatusMonitor.TestCommandStatusMonitor.ControllerCommandStatus = StatusMonitor.TestCommandStatusMonitor.TestCommandStatusEnum.WaitingToReceive Then
                maxWaitTime = TestWaitReplyMaxTime
            Else
                maxWaitTime = NormalWaitReplyMaxTime
            End If
            Dim waitTime = Now - WaitReplyStartTime
            ' The comparison is strictly greater. With a 100 ms limit, exactly 100 ms elapsed
            ' still waits another pass.
            If waitTime.TotalMilliseconds > maxWaitTime Then
                If StatusMonitor.TestCommandStatusMonitor.ControllerCommandStatus = StatusMonitor.TestCommandStatusMonitor.TestCommandStatusEnum.WaitingToReceive Then
                    StatusMonitor.TestCommandStatusMonitor.ControllerCommandStatus = StatusMonitor.TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveTimeout
                    _stateMachineTaskStatus = StateMachineStatus.Idle
                Else
                    If StatusMonitor.ControllerComPortStatusMonitor.ComportStatus = ComportStatusMonitor.ComPortConnectStatusEnum.Connected Then
                        ComportWriteFailCount += 1
                        If ComportWriteFailCount >= ComportWriteMaxFailCount Then
                            ComportWriteFailCount = 0
                            _stateMachineTaskStatus = StateMachineStatus.ComportDisconnected
                        Else
                            _stateMachineTaskStatus = StateMachineStatus.Idle
                        End If
                    Else
                        _stateMachineTaskStatus = StateMachineStatus.Idle
                    End If
                End If

            Else
                If Conn.CacheData.Count > 0 Then
                    Dim cacheData As ControllerComPortData
                    SyncLock Conn.CacheData
                        cacheData = Conn.CacheData.Dequeue()
                    End SyncLock

                    ' Command is the text before the first colon, so "TRUE" matches only a line
                    ' with no parameters or "TRUE:..." lines. A TRUE completes the command status
                    ' whatever message was sent last.
                    Select Case cacheData.Command
                        Case "AUTS J_Controller V1.0"
                            _stateMachineTaskStatus = StateMachineStatus.ComportConnected
                        Case "TRUE"
                            StatusMonitor.TestCommandStatusMonitor.ControllerCommandStatus = StatusMonitor.TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveCompleted
                            TestReceiveData = cacheData
                            ComportWriteFailCount = 0
                            _stateMachineTaskStatus = StateMachineStatus.Idle
                    End Select
                End If
            End If
        End Sub
        ''' <summary>
        ''' Reads TestSendData once. If it is Nothing, the state returns to Idle with the command
        ''' status still WaitingToSend, so Idle comes back here on the next pass.
        ''' </summary>
        Sub SendCommand()
            Dim sendData = TestSendData
            If sendData Is Nothing Then
                _stateMachineTaskStatus = StateMachineStatus.Idle
                Exit Sub
            End If
            ExpectReplyTestCommand = sendData.Command
            If Conn.SendTextAppendCrLf(sendData) Then
                ComportWriteFailCount = 0
                WaitReplyStartTime = Now
                ' WaitingToReceive makes WaitReply use TestWaitReplyMaxTime and report
                ' ReceiveTimeout instead of counting a failure.
                StatusMonitor.TestCommandStatusMonitor.ControllerCommandStatus = StatusMonitor.TestCommandStatusMonitor.TestCommandStatusEnum.WaitingToReceive
                _stateMachineTaskStatus = StateMachineStatus.WaitReply
            Else
                ' SendingFailure replaces WaitingToSend, so Idle does not retry this command on
                ' its own.
                StatusMonitor.TestCommandStatusMonitor.ControllerCommandStatus = StatusMonitor.TestCommandStatusMonitor.TestCommandStatusEnum.SendingFailure
                ComportWriteFailCount += 1
                If ComportWriteFailCount >= ComportWriteMaxFailCount Then
                    ComportWriteFailCount = 0
                    _stateMachineTaskStatus = StateMachineStatus.ComportDisconnected
                Else
                    _stateMachineTaskStatus = StateMachineStatus.Idle
                End If

            End If
        End Sub
        ''' <summary>
        ''' Acknowledges a key event with TRUE and does not wait for any reply.
        ''' </summary>
        Sub ReplyKeyStatusAck()
            Dim sendData = New ControllerComPortData("TRUE")
            If Conn.SendTextAppendCrLf(sendData) Then
                ComportWriteFailCount = 0
                _stateMachineTaskStatus = StateMachineStatus.Idle
            Else
                ComportWriteFailCount += 1
                If ComportWriteFailCount >= ComportWriteMaxFailCount Then
                    ComportWriteFailCount = 0
                    _stateMachineTaskStatus = StateMachineStatus.ComportDisconnected
                Else
                    _stateMachineTaskStatus = StateMachineStatus.Idle
                End If

            End If
        End Sub
        Sub ComportConnected()
            StatusMonitor.ControllerComPortStatusMonitor.ComportStatus = ComportStatusMonitor.ComPortConnectStatusEnum.Connected
            _stateMachineTaskStatus = StateMachineStatus.Idle
        End Sub
        ''' <summary>
        ''' The port stays open. The next Idle pass sees UnConnected and starts scanning, and
        ''' OpenSerialPort closes the open port before reusing the object.
        ''' </summary>
        Sub ComportDisconnected()
            StatusMonitor.ControllerComPortStatusMonitor.ComportStatus = ComportStatusMonitor.ComPortConnectStatusEnum.UnConnected
            _stateMachineTaskStatus = StateMachineStatus.Idle

        End Sub
        Public Enum StateMachineStatus
            Quit
            Idle
            GetComport
            SendHearBeat
            WaitReply
            SendCommand
            ReplyKeyStatusAck
            ComportConnected
            ComportDisconnected
        End Enum
#End Region


#End Region

        ''' <summary>
        ''' Wraps one SerialPort. It turns the incoming byte stream into queued
        ''' ControllerComPortData lines and writes outgoing lines ending in CRLF.
        ''' </summary>
        Public Class ControllerComPort
            ''' <summary>
            ''' DataReceived is raised on a pool thread, not on the state machine's thread, so
            ''' CacheData is filled and read under its own lock.
            ''' </summary>
            Private WithEvents Comport As SerialPort = New SerialPort
            ''' <summary>
            ''' Keeps partial text across DataReceived events until a chunk ends in a line feed.
            ''' </summary>
            Private ReadOnly _receiveString As New System.Text.StringBuilder
            ''' <summary>
            ''' Capped at 64 entries by DealReceivedData, which drops the oldest entry.
            ''' </summary>
            Public CacheData As New Queue(Of ControllerComPortData)

            Private _receiveStartTime As Date
            ''' <summary>
            ''' Closing first lets the same SerialPort object move to a new name. The settings are 8
            ''' data bits, no parity, one stop bit, with RTS on. Any failure is logged and returns
            ''' False.
            ''' </summary>
            Public Function OpenSerialPort(portName As String, baudRate As Integer) As Boolean
                Try
                    If Comport.IsOpen Then
                        Comport.Close()
                    End If
                    With Comport
                        .PortName = portName
                        .BaudRate = baudRate
                        .DataBits = 8
                        .StopBits = StopBits.One
                        .Parity = Parity.None
                        .RtsEnable = True
                        .Open()
                    End With
                Catch ex As Exception
                    Console.WriteLine($"打开控制串口失败!原因:{ex.Message}。")
                    Return False
                End Try
                Return True
            End Function
            ''' <summary>
            ''' A failed Close returns False instead of throwing.
            ''' </summary>
            Public Function CloseSerialPort() As Boolean
                If Comport Is Nothing Then Return True
                Try
                    Comport.Close()
                Catch ex As Exception
                    Return False
                End Try
                Return True
            End Function
            ''' <summary>
            ''' The buffered text is parsed only when a chunk's last byte is a line feed (10). CR
            ''' characters are removed, the text is split on LF and empty lines are dropped.
            ''' Example: "TRUE\r" and then "\nKEY_EVENT:A\r\n" yield "TRUE" and "KEY_EVENT:A". A
            ''' chunk with an LF in the middle but not at the end is only appended.
            ''' </summary>
            Private Function DealReceivedData(receiveBuffer() As Byte) As Boolean
                If (receiveBuffer.Length <= 0) Then
                    Return True
                End If
                If receiveBuffer(receiveBuffer.Length - 1) = 10 Then
                    _receiveString.Append(Text.Encoding.UTF8.GetString(receiveBuffer, 0, receiveBuffer.Length))
                    Dim cmdList = _receiveString.ToString().Replace(vbCr, String.Empty).Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                    For Each cmd In cmdList
                        Try
                            CacheData.Enqueue(ControllerComPortData.ConvertFromString(cmd))
                            If CacheData.Count > 64 Then
                                CacheData.Dequeue()
                            End If
                        Catch ex As Exception
                            Console.WriteLine($"ControllerPort ConvertString Error,String:{cmd} Error:{ex.Message}")
                        End Try

                    Next
                    _receiveString.Clear()
                Else
                    If _receiveString.Length = 0 Then
                        _receiveStartTime = Now
                    End If
                    _receiveString.Append(Text.Encoding.UTF8.GetString(receiveBuffer, 0, receiveBuffer.Length))

                End If

                Return True
            End Function
            ''' <summary>
            ''' Reads whatever is buffered right now. When zero bytes are available, the array has
            ''' length zero, and DealReceivedData ignores it.
            ''' </summary>
            Private Function ReceiveData() As Byte()
                Static receiveBytes As Integer = 0
                Try
                    receiveBytes = Comport.BytesToRead
                Catch ex As Exception
                    Console.WriteLine($"Controler BytesToRead Error:{ex.Message}")
                    Return {}
                End Try

                Dim receiveBuffer(receiveBytes - 1) As Byte


                Try
                    receiveBytes = Comport.Read(receiveBuffer, 0, receiveBytes)
                Catch ex As Exception
                    Console.WriteLine($"Controler ReceiveData Error:{ex.Message}")
                    Return {}
                End Try

                ' Read may return fewer bytes than BytesToRead reported, so only those are kept.
                ReDim Preserve receiveBuffer(receiveBytes - 1)
                Return receiveBuffer
            End Function
            ''' <summary>
            ''' Reading and parsing both happen inside the CacheData lock that Pretreatment and
            ''' WaitReply also take.
            ''' </summary>
            Private Sub ComPort_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles Comport.DataReceived
                SyncLock CacheData
                    Dim receiveBuffer = ReceiveData()
                    DealReceivedData(receiveBuffer)
                End SyncLock

            End Sub
            ''' <summary>
            ''' Any write error is logged and returns False; callers count it toward
            ''' ComportWriteMaxFailCount.
            ''' </summary>
            Public Function SendText(sendString As String) As Boolean
                Try
                    Comport.Write(sendString)
                Catch ex As Exception
                    Console.WriteLine($"Controller SendString Error,原因：{ex.Message}")
                    Return False
                End Try
                Return True
            End Function

            ''' <summary>
            ''' Throws on Nothing instead of returning False. The text sent is ToString's
            ''' "cmd:p1:p2" followed by CRLF.
            ''' </summary>
            Public Function SendTextAppendCrLf(sendData As ControllerComPortData) As Boolean
                If sendData Is Nothing Then Throw New Exception($"Controller SendTest：SendData Is Nothing")
                Return SendText($"{sendData}{vbCrLf}")
            End Function
            ''' <summary>
            ''' params must not be Nothing, because ConvertToString iterates over it.
            ''' </summary>
            Public Function SendTextAppendCrLf(command As String, params As List(Of String)) As Boolean
                Return SendText($"{ControllerComPortData.ConvertToString(command, params)}{vbCrLf}")
            End Function
        End Class

        ''' <summary>
        ''' Holds one protocol line: a command followed by parameters joined with colons.
        ''' </summary>
        Public Class ControllerComPortData
            Public Property Command As String
            Public Property Params As List(Of String)
            Private Shared _separator As Char = ":"c
            ''' <summary>
            ''' Example: "TEST_STATUS" with ["PASS"] gives "TEST_STATUS:PASS", and an empty list
            ''' gives the command alone.
            ''' </summary>
            Shared Function ConvertToString(cmd As String, params As List(Of String)) As String
                Dim output As New System.Text.StringBuilder
                output.Append(cmd)
                For Each param In params
                    output.Append(_separator)
                    output.Append(param)
                Next

                Return output.ToString
            End Function

            ''' <summary>
            ''' Splits on every colon, so a parameter cannot contain ':'. For example, "KEY_EVENT:A"
            ''' gives Command "KEY_EVENT" and Params ["A"]. Blank text throws, and DealReceivedData
            ''' catches that.
            ''' </summary>
            Shared Function ConvertFromString(str As String) As ControllerComPortData
                If String.IsNullOrWhiteSpace(str) Then Throw New Exception("ControllerComPort ConvertFromString Invalid String!")

                Dim parts = str.Split(_separator)
                Dim data As New ControllerComPortData
                data.Command = parts(0)
                data.Params.Clear()
                For i = 1 To parts.Length - 1
                    data.Params.Add(parts(i))
                Next
                Return data
            End Function
            ''' <summary>
            ''' Split always returns at least one element, so an empty string gives a list holding
            ''' one empty string.
            ''' </summary>
            Shared Function StringToParamList(paramString As String) As List(Of String)
                Dim parts = paramString.Split(_separator)
                Return New List(Of String)(parts)
            End Function
            Public Overrides Function ToString() As String
                Return ConvertToString(Command, Params)
            End Function
            ''' <summary>
            ''' Each constructor creates Params, because ConvertToString iterates over it without a
            ''' null check.
            ''' </summary>
            Public Sub New()
                Command = String.Empty
                Params = New List(Of String)
            End Sub
            Public Sub New(cmd As String)
                Command = cmd
                Params = New List(Of String)
            End Sub
            Public Sub New(cmd As String, param As String)
                Command = cmd
                Params = New List(Of String) From {param}
            End Sub


        End Class
    End Class
End Namespace
