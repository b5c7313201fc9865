' Wraps one System.IO.Ports.SerialPort for the test commands and tags it with a port name and an
' alias that the command manager matches against. InitializePort builds a new SerialPort from a
' comma-separated parameter string. It must run after PortName is set and before Open. A port made
' with the two-argument constructor has no SerialPort until it runs. Write sends text as UTF-8,
' optionally ending in CR LF, or as space-separated hex bytes. ReadBytes polls until the timeout,
' or until the line has been silent for longer than the gap InitializePort sets.
Imports System.IO.Ports
Namespace UTSModule.Test.Command.ComPortCommand
    Public Class ComPort

        ''' <summary>
        ''' 串口实例对象
        ''' </summary>
        Private _serialPort As SerialPort

        ''' <summary>
        ''' 串口名称
        ''' </summary>
        Public Property PortName As String

        ''' <summary>
        ''' 串口别名
        ''' </summary>
        Public Property PortAlias As String

        ''' <summary>
        ''' 默认超时
        ''' </summary>
        Public Property DefaultTimeout As Integer

        ''' <summary>
        ''' 接收断帧时间间隔(ms)
        ''' </summary>
        Dim recevieInterval As Integer

        ''' <summary>
        ''' 发送类型
        ''' </summary>
        Public Enum SendTypes
            ''' <summary>
            ''' 字符
            ''' </summary>
            [String] = 0
            ''' <summary>
            ''' 字符加换行
            ''' </summary>
            StringAndCrlf
            ''' <summary>
            ''' 字节序列
            ''' </summary>
            ByteString
        End Enum

        ''' <summary>
        ''' 构造函数
        ''' </summary>
        Public Sub New()
            ' This default SerialPort is discarded when InitializePort replaces it with a
            ' configured one.
            _serialPort = New SerialPort
            PortName = String.Empty
            PortAlias = String.Empty
        End Sub

        ''' <summary>
        ''' 构造函数
        ''' </summary>
        ''' <param name="name"></param>
        ''' <param name="alias"></param>
        Public Sub New(name As String, [alias] As String)
            ' No SerialPort is created here, so until InitializePort runs, IsOpen reports False
            ' and Open returns False.
            PortName = name
            PortAlias = [alias]
        End Sub

        ''' <summary>
        ''' 串口状态
        ''' </summary>
        ''' <returns></returns>
        Public Function IsOpen() As Boolean
            If Me._serialPort Is Nothing Then
                Return False
            Else
                Return Me._serialPort.IsOpen
            End If
        End Function

        ''' <summary>
        ''' 初始化串口 
        ''' </summary>
        ''' <param name="comParam">波特率,校验位,数据位,停止位</param>
        ''' <returns></returns>
        Public Function InitializePort(comParam As String) As Boolean
            ' Fields are split on ASCII or full-width commas and colons, so "9600,N,8,1",
            ' "9600:N:8:1" and "9600，N，8，1" give the same parts. By position these are baud rate,
            ' parity letter, data bits and stop bits.
            Dim parts() As String = comParam.Split({","c, ":"c, "："c, "，"c})
            ' A new SerialPort is created on every call, so all settings come from this string and
            ' PortName rather than from an earlier call.
            Me._serialPort = New SerialPort

            With Me._serialPort
                ' Mono does not implement this setter; 1 is already its default there.
                Try
                .ReceivedBytesThreshold = 1
                Catch ex As NotImplementedException
                End Try
                ' This is the silence gap ReadBytes uses to end a frame early. A port never passed
                ' through here keeps 0, so its read ends on the first empty poll after data has
                ' arrived.
                recevieInterval = 50
                ' PortName must be assigned before this call, because it is copied into the
                ' SerialPort here.
                .PortName = Me.PortName

                If Not Integer.TryParse(parts(0), .BaudRate) Then Return False

                If Not Integer.TryParse(parts(2), .DataBits) Then Return False

                ' Enum.TryParse accepts either the member name or its numeric value, so "1" and
                ' "One" both select StopBits.One.
                If Not [Enum].TryParse(parts(3), .StopBits) Then Return False

                ' Parity is one case-insensitive letter: N, O, E, M or S. For example "9600,e,8,1"
                ' selects Even, and any other letter fails the whole initialization.
                Select Case parts(1).ToUpper
                    Case "N"
                        .Parity = Parity.None
                    Case "O"
                        .Parity = Parity.Odd
                    Case "E"
                        .Parity = Parity.Even
                    Case "M"
                        .Parity = Parity.Mark
                    Case "S"
                        .Parity = Parity.Space
                    Case Else
                        Return False
                End Select
            End With

            ' Success only means the values were accepted. The port is not opened here.
            Return True
        End Function

        ''' <summary>
        ''' 打开串口
        ''' </summary>
        ''' <returns></returns>
        Public Function Open() As Boolean
            If Me._serialPort Is Nothing Then Return False

            ' A port that is already open counts as success, so a repeated Open is not an error.
            If Me._serialPort.IsOpen Then Return True

            Try
                Me._serialPort.Open()
            Catch ex As Exception
                ' Any exception from SerialPort.Open is reported as False instead of being thrown.
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' 关闭串口
        ''' </summary>
        ''' <returns></returns>
        Public Function Close() As Boolean
            ' A port that was never created or is already closed reports success, so closing twice
            ' is not an error.
            If Me._serialPort Is Nothing Then Return True
            If Me.IsOpen = False Then Return True

            Try
                Me._serialPort.Close()
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function


        ''' <summary>
        ''' 写入数据
        ''' </summary>
        ''' <param name="sendText">发送的文本</param>
        ''' <param name="sendType">
        ''' StringAndCrlf:发送文本和^M结尾(默认 回车+换行)
        ''' String:发送原始文本
        ''' ByteString:发送16进制空格分隔的字种序列 如：12 34 56
        ''' </param>
        ''' <returns></returns>
        Public Function Write(sendText As String, Optional sendType As SendTypes = SendTypes.StringAndCrlf) As Boolean
            Dim Result As Boolean = False
            ' StringAndCrlf applies when sendType is omitted. A value outside the three members
            ' matches no case and returns False.
            Select Case sendType
                Case SendTypes.String
                    Result = WriteText(sendText)
                Case SendTypes.StringAndCrlf
                    ' For example "AT" goes out as "AT" followed by CR and LF.
                    sendText += vbCrLf
                    Result = WriteText(sendText)
                Case SendTypes.ByteString
                    Result = WriteBytes(sendText)
            End Select
            Return Result
        End Function

        Public Function WriteText(text As String) As Boolean
            ' Text is encoded as UTF-8, so each non-ASCII character takes several bytes.
            Dim sendBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(text)

            Try
                _serialPort.Write(sendBytes, 0, sendBytes.Length)

                ' This polls every 1 ms until the driver's output buffer is empty, so WriteText
                ' returns only after the bytes have left it. The WriteBytes overloads do not wait
                ' this way.
                While _serialPort.BytesToWrite > 0
                    Threading.Thread.Sleep(1)
                End While

            Catch rd As Exception
                ' Any failure, including a closed port or no SerialPort at all, is returned as
                ' False.
                Return False
            End Try

            Return True
        End Function

        Public Shared Function HexStringToBytes(hexString As String) As Byte()
            ' Only spaces separate tokens, and repeated spaces are skipped. Each token is parsed
            ' as base 16, so "12 34 5" gives &H12, &H34, &H05. A token that is not hex or exceeds
            ' FF throws, and a blank string gives an empty array.
            Dim strArray() As String = hexString.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)

            Dim byteArray(strArray.Length - 1) As Byte

            For i As Integer = 0 To strArray.Length - 1
                byteArray(i) = Convert.ToByte(strArray(i), 16)
            Next

            Return byteArray
        End Function

        Public Function WriteBytes(hexString As String) As Boolean

            Try
                ' Hex parse errors land in the same Catch as write errors, so both return False.
                Dim byteArray() = HexStringToBytes(hexString)

                _serialPort.Write(byteArray, 0, byteArray.Length)

            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

        Public Function WriteBytes(buf() As Byte) As Boolean
            Try
                _serialPort.Write(buf, 0, buf.Length)
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' 读取串口数据
        ''' </summary>
        ''' <param name="timeout">超时时间 单位:毫秒</param>
        ''' <returns></returns>
        Public Function ReadBytes(timeout As Integer) As Byte()
            ' With no SerialPort this returns an empty array at once, the same value callers treat
            ' as a receive failure.
            If _serialPort Is Nothing Then Return New Byte() {}

            Dim buffData As New List(Of Byte)
            Dim bytesRead As Integer
            ' The VB Static local keeps one Stopwatch per ComPort instance across calls. Restart
            ' below resets it for each read.
            Static sw As New Stopwatch
            Dim tmWithOutReceive As Long = 0

            sw.Restart()

            ' The loop runs for at most timeout ms, and with a timeout of 0 or less it returns an
            ' empty array without polling.
            While timeout > sw.ElapsedMilliseconds
                Try
                    bytesRead = _serialPort.BytesToRead

                    ' Only what is buffered right now is read, so one frame may be gathered over
                    ' several passes.
                    If bytesRead > 0 Then
                        Dim recvByte(bytesRead - 1) As Byte
                        '读取数据
                        _serialPort.Read(recvByte, 0, recvByte.Length)
                        buffData.AddRange(recvByte)

                        tmWithOutReceive = sw.ElapsedMilliseconds
                    Else
                        ' Silence is measured only after something has arrived, so before that the
                        ' loop waits out the full timeout. Example with timeout 1000 and a 50 ms
                        ' gap: data at 10 ms and 30 ms, then nothing, ends the loop on the first
                        ' empty poll after 80 ms, with both chunks returned.
                        If buffData.Count > 0 Then

                            '如果接收过数据,但是收完全了,以间隔50毫秒,提前结束读取 后续后接收
                            If sw.ElapsedMilliseconds - tmWithOutReceive > recevieInterval Then
                                Exit While
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' A read error drops everything collected so far and returns an empty array.
                    Return New Byte() {}
                End Try
                Threading.Thread.Sleep(1)
            End While

            sw.Stop()

            Return buffData.ToArray()
        End Function

        ''' <summary>
        ''' 清空接收缓存
        ''' </summary>
        Public Sub ClearRecvCache()
            Try
                ' Both the input and output buffers are dropped, so stale replies and unsent bytes
                ' are lost. An error, such as on a closed port, is only written to the console.
                _serialPort.DiscardInBuffer()
                _serialPort.DiscardOutBuffer()
            Catch ex As Exception
                Console.WriteLine($"ClearRecvCache Error:{ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' 名字相同
        ''' </summary>
        ''' <param name="name"></param>
        ''' <returns></returns>
        Public Function NameEqual(name As String) As Boolean
            ' The comparison ignores case. A blank argument never matches, even against a blank
            ' PortName.
            If String.IsNullOrWhiteSpace(name) Then Return False
            If String.Compare(Me.PortName, name, True) <> 0 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' 别名相同
        ''' </summary>
        ''' <param name="[name]"></param>
        ''' <returns></returns>
        Public Function AliasEqual(name As String) As Boolean
            If String.IsNullOrWhiteSpace(name) Then Return False

            ' Same rules as NameEqual, applied to PortAlias.
            If String.Compare(Me.PortAlias, name, True) <> 0 Then Return False

            Return True
        End Function
    End Class
End Namespace
