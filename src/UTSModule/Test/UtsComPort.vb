' Wraps one serial port set to 8 data bits, no parity, one stop bit and RTS on, sending text
' commands and turning received text lines into parsed records. The SendText overloads all end in
' a single Write, formatting a UtsComPortData or its parts with ":" as the separator and
' optionally appending CR LF. Receiving is driven by the port's DataReceived event: each time it
' fires, the available bytes are read and buffered until a chunk ends in LF. The buffered text is
' then split into lines, and each line is parsed and queued in CacheData. OpenSerialPort must
' succeed before sends or receives can do anything.
Imports System.IO.Ports
Imports System.Runtime.CompilerServices
Imports System.Text
Imports UTS_Core.DebugLog

Namespace UTSModule.Test

    Public Class UtsComPort
        ''' <summary>
        ''' Holds decoded text from chunks that did not end in LF, until a chunk that does completes
        ''' it.
        ''' </summary>
        Private ReadOnly _receiveString As New StringBuilder()
        ''' <summary>
        ''' Set when a partial chunk arrives into an empty buffer and again each time complete lines
        ''' are processed; StartReceiveTime returns it.
        ''' </summary>
        Private _receiveStartTime As DateTime
        ''' <summary>
        ''' Parsed records in arrival order; callers take records straight from this public queue.
        ''' </summary>
        Public CacheData As New Queue(Of UtsComPortData)

        Public Sub New()
            _Comport = New SerialPort()
            ' The handler is attached once here, so reopening through OpenSerialPort reuses it
            ' without adding a second subscription.
            AddHandler Comport.DataReceived, AddressOf ComPort_DataReceived
            _ReceivedData = New UtsComPortData()
        End Sub

        Private ReadOnly Property Comport As SerialPort

        Public Shared Function GetPortNames() As String()
            Return SerialPort.GetPortNames()
        End Function

        ''' <summary>
        ''' Any exception from a setting or from Open is printed and turned into False; an open port
        ''' is closed first so the same object can switch to another port or speed.
        ''' </summary>
        Public Function OpenSerialPort(portName As String, baudRate As Integer) As Boolean
            Try
                ' If the port is already open, close it first
                If Comport.IsOpen Then Comport.Close()

                With Comport
                    ' initialize the port
                    .PortName = portName
                    .BaudRate = baudRate
                    .DataBits = 8
                    .StopBits = StopBits.One
                    .Parity = Parity.None
                    .RtsEnable = True
                    ' open Port...
                    .Open()
                End With
            Catch ex As Exception
                Console.WriteLine(String.Format("打开测试串口失败!原因:{0}。", ex.Message))
                Return False
            End Try

            Return True
        End Function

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
        ''' Write fails when the port is not open, and that failure is reported as False rather than
        ''' thrown.
        ''' </summary>
        Public Function SendText(sendString As String) As Boolean
            Try
                Comport.Write(sendString)
            Catch ex As Exception
                Console.WriteLine(String.Format("Send Error,原因：{0}", ex.Message))
                Return False
            End Try
            Return True
        End Function

        Public Function SendText(sendData As UtsComPortData) As Boolean
            If sendData Is Nothing Then
                ' A missing record throws, unlike a failed write, which only returns False.
                Throw New Exception("SendTest：SendData Is Nothing")
            End If
            Return SendText(sendData.ToString)
        End Function

        Public Function SendText(fromAddress As String, toAddress As String, command As String, params As List(Of String)) As Boolean
            ' No line terminator is added; SendTextAppendCrLf is the variant for a device that
            ' expects CR LF.
            Return SendText(UtsComPortData.ConvertToString(fromAddress, toAddress, command, params, ":"c))
        End Function

        Public Function SendTextAppendCrLf(sendData As UtsComPortData) As Boolean
            If sendData Is Nothing Then
                Throw New Exception("SendTest：SendData Is Nothing")
            End If

            Return SendText($"{sendData}{vbCrLf}")
        End Function

        Public Function SendTextAppendCrLf(fromAddress As String, toAddress As String, command As String, params As List(Of String)) As Boolean
            Return SendText($"{UtsComPortData.ConvertToString(fromAddress, toAddress, command, params, ":"c)}{vbCrLf}")

        End Function

        Private Function ReceiveData() As Byte()
            Static receiveBytes As Integer = 0
            Try
                receiveBytes = Comport.BytesToRead
            Catch ex As Exception
                Console.WriteLine($"UtsComport BytesToRead Error:{ex.Message}")
                Return New Byte() {}
            End Try

            ' With zero bytes available this makes an empty array, which the handler treats as
            ' nothing to do.
            ' Mono's Read waits for data when asked for none, so nothing is read then.
            If receiveBytes = 0 Then Return New Byte() {}
            ' Sized from BytesToRead: 5 available bytes give indices 0 to 4.
            Dim ba(receiveBytes - 1) As Byte
            Try
                receiveBytes = Comport.Read(ba, 0, receiveBytes)
            Catch ex As Exception
                Console.WriteLine($"UtsComport ReceiveData Error:{ex.Message}")
                Return New Byte() {}
            End Try
            ' Read may return fewer bytes than BytesToRead reported, so only those are kept.
            ReDim Preserve ba(receiveBytes - 1)
            Return ba

        End Function

        Private Function DealReceivedData(receiveBuffer() As Byte) As Boolean
            If receiveBuffer.Length <= 0 Then Return True

            ' Only the chunk's last byte is checked, so "OK\r\nPA" is buffered whole, finished
            ' line included, until a later chunk ends in LF. Example: buffered "A:B" plus ":C\r\n"
            ' becomes "A:B:C\r\n", which yields the single line "A:B:C".
            If receiveBuffer(receiveBuffer.Length - 1) = &HA Then
                _receiveString.Append(Encoding.UTF8.GetString(receiveBuffer, 0, receiveBuffer.Length))
                ' Dropping CR first lets both CR LF and bare LF end a line, and RemoveEmptyEntries
                ' discards blank lines.
                Dim dataStrings = _receiveString.ToString().Replace(vbCr, String.Empty).Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                For Each dataString As String In dataStrings
                    Try
                        CacheData.Enqueue(UtsComPortData.ConvertFromString(dataString, ":"c))
                        ' Past 64 entries the oldest record is discarded, so records the caller
                        ' has not taken are lost.
                        If CacheData.Count > 64 Then CacheData.Dequeue()
                    Catch ex As Exception
                        ' A line that fails to parse is logged and skipped, and the remaining
                        ' lines are still processed.
                        ApplicationLog.WriteWarningLog($"ComportData ConvertString Error,String:{dataString} Error:{ex.Message}")
                        Console.WriteLine($"ComportData ConvertString Error,String:{dataString} Error:{ex.Message}")
                    End Try
                Next
                ' Every line in the buffer has been handled by now, so no text carries into the
                ' next message.
                _receiveString.Clear()
                _receiveStartTime = Now()
            Else
                ' The time marks the first fragment of a pending message; later fragments leave it
                ' unchanged.
                If _receiveString.Length = 0 Then _receiveStartTime = Now()
                _receiveString.Append(Encoding.UTF8.GetString(receiveBuffer, 0, receiveBuffer.Length))
            End If

            Return True
        End Function

        ''' <summary>
        ''' SerialPort raises this event on a secondary thread, so CacheData is filled from that
        ''' thread, under the same lock that its readers take.
        ''' </summary>
        Friend Sub ComPort_DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
            ' The lock also serializes overlapping handler calls, so reads and buffer updates do
            ' not interleave.
            SyncLock CacheData
                Dim receiveBuffer() As Byte = ReceiveData()
                DealReceivedData(receiveBuffer)
            End SyncLock
        End Sub

        Public ReadOnly Property ReceivedData As UtsComPortData

        Public Function ComportName() As String
            Return Comport.PortName
        End Function

        Public Function ComportBaudRate() As Integer
            Return Comport.BaudRate
        End Function

        Public Function StartReceiveTime() As DateTime
            ' Holds the default DateTime value until the first data arrives.
            Return _receiveStartTime
        End Function

    End Class
End Namespace
