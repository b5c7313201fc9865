Imports UTS_Core.UTSModule.Test
Imports UTS_Core.UTSModule.Test.StatusMonitor

''' <summary>
''' The port commands against the device stand-in (stubs/Device) at the far end of the virtual
''' cable; the tests open PTY_A, which .ci/test passes in.
''' </summary>
Public Class SerialTests
    ''' <summary>
    ''' This is the path of the cable end the tests open, read once from the environment. It is
    ''' Nothing when the variable is unset.
    ''' </summary>
    Private Shared ReadOnly PortA As String = Environment.GetEnvironmentVariable("PTY_A")

    <Fact>
    Public Sub ComPortCommandsTalkToTheDevice()
        ' The alias DUT is bound to the port first, so every later command in this block names the
        ' alias instead of the path.
        Assert.True(Run("ComPort", "Config_Comm_Alias", PortA, "DUT").ExecuteResult)
        Assert.True(Run("ComPort", "Open_CommPort", "DUT", "115200,N,8,1", "1000").ExecuteResult)
        Assert.True(Run("ComPort", "Comm_Write", "DUT", "hello", "StringAndCrlf", "0").ExecuteResult)
        ' The last two arguments are the same text, so only the exact line "hello" passes, and
        ' RecordValue then holds what was received.
        Dim read = Run("ComPort", "Comm_Read", "DUT", "1000", "StringAndCrlf", "", "hello", "hello")
        Assert.True(read.ExecuteResult)
        Assert.Equal("hello", read.RecordValue)
        ' The expected reply differs from the line sent, so an echo of the sent line fails. Only
        ' the swapped-address reply passes.
        Dim reply = Run("ComPort", "Comm_Write_Read", "DUT", "00:01:VOL:3.3", "StringAndCrlf", "1000", "StringAndCrlf", "", "01:00:VOL:3.3", "01:00:VOL:3.3")
        Assert.True(reply.ExecuteResult)
        Assert.Equal("01:00:VOL:3.3", reply.RecordValue)
        Assert.True(Run("ComPort", "Close_CommPort", "DUT").ExecuteResult)

        ' Get_CommPort sends PING under the new alias PROBE and accepts the port whose reply lies
        ' within the limits. RecordValue must then be the path of the port it found, which is
        ' PTY_A.
        Dim found = Run("ComPort", "Get_CommPort", "PROBE", "115200,N,8,1", "PING", "StringAndCrlf", "300", "StringAndCrlf", "", "PING", "PING")
        Assert.True(found.ExecuteResult)
        Assert.Equal(PortA, found.RecordValue)
        ' PROBE is opened again and then closed with every other port. A read on it must now fail.
        Assert.True(Run("ComPort", "Open_CommPort", "PROBE", "115200,N,8,1", "1000").ExecuteResult)
        Assert.True(Run("ComPort", "Close_All_CommPort").ExecuteResult)
        Assert.False(Run("ComPort", "Comm_Read", "PROBE", "100", "String", "", "", "").ExecuteResult)
    End Sub

    <Fact>
    Public Sub UtsComPortCommandsTalkToTheDeviceThroughTheTesterPort()
        ' UTS commands go through the shared tester connection UtsComportTask.Conn instead of an
        ' alias. That connection is opened directly here and closed in Finally, so later tests can
        ' open the port again.
        Assert.True(UtsComportTask.Conn.OpenSerialPort(PortA, 115200))
        Try
            Assert.True(Run("UtsComPort", "UTS_Write_Text", "01", "LED", "1").ExecuteResult)
            ' The reply abc passes against the limits ABC and empty, with or without the trailing
            ' argument. The limits XYZ and QRS in the third call reject it.
            Dim text = Run("UtsComPort", "UTS_WR_Text_String", "01", "NAME", "abc", "1000", "ABC", "", "2,5", "3")
            Assert.True(text.ExecuteResult)
            Assert.Equal("abc", text.RecordValue)
            Assert.True(Run("UtsComPort", "UTS_WR_Text_String", "01", "NAME", "abc", "1000", "ABC", "", "2,5").ExecuteResult)
            Assert.False(Run("UtsComPort", "UTS_WR_Text_String", "01", "NAME", "abc", "1000", "XYZ", "QRS").ExecuteResult)
            ' The reply 5:7 is compared field by field. It lies between 0:0 and 10:10, but its 7
            ' is above the 6 in the upper limit 10:6, so the next call fails.
            Dim number = Run("UtsComPort", "UTS_WR_Text_Integer", "01", "ADC", "5:7", "1000", "0:0", "10:10")
            Assert.True(number.ExecuteResult)
            Assert.Equal("5:7", number.RecordValue)
            Assert.False(Run("UtsComPort", "UTS_WR_Text_Integer", "01", "ADC", "5:7", "1000", "0:0", "10:6").ExecuteResult)
            ' 3.3 lies inside 3.0 to 3.6 but below the lower limit 3.4 of the next call.
            Assert.True(Run("UtsComPort", "UTS_WR_Text_Double", "01", "VOL", "3.3", "1000", "3.0", "3.6").ExecuteResult)
            Assert.False(Run("UtsComPort", "UTS_WR_Text_Double", "01", "VOL", "3.3", "1000", "3.4", "3.6").ExecuteResult)
            ' B0+B1 adds the reply bytes 0x0A and 0xFF: 10 + 255 = 265. That meets the limits 265
            ' to 265, while the range 0 to 100 of the next call rejects it.
            Dim bytes = Run("UtsComPort", "UTS_WR_Text_Byte", "01", "READHEX", "0AFF", "1000", "B0+B1", "265", "265")
            Assert.True(bytes.ExecuteResult)
            Assert.Equal("265", bytes.RecordValue)
            Assert.False(Run("UtsComPort", "UTS_WR_Text_Byte", "01", "READHEX", "0AFF", "1000", "B0+B1", "0", "100").ExecuteResult)

            ' Nothing answers address 02 within 300, so the command fails with the receive-error
            ' tip instead of a range failure.
            Dim silent = Run("UtsComPort", "UTS_WR_Text_Double", "02", "VOL", "3.3", "300", "", "")
            Assert.False(silent.ExecuteResult)
            Assert.Equal("执行串口通讯接收异常", silent.ExecuteResultTipString)
        Finally
            UtsComportTask.Conn.CloseSerialPort()
        End Try
    End Sub

    <Fact>
    Public Sub ControllerLinkTimesOutATestCommandThatGetsNoAnswer()
        ' The controller task reports only through the shared static monitors. The test therefore
        ' sets the connection status, sync time, command and WaitingToSend status itself before
        ' StartTask.
        Dim controller = ControllerComPortTask.CreateControllerPortTask()
        Assert.True(controller.Conn.OpenSerialPort(PortA, 115200))
        ControllerComPortStatusMonitor.ComportStatus = ComportStatusMonitor.ComPortConnectStatusEnum.Connected
        controller.SendSyncTime = Now
        ' A line for another address, which the device stand-in leaves unanswered.
        controller.TestSendData = New ControllerComPortTask.ControllerComPortData("00:02:PING")
        TestCommandStatusMonitor.ControllerCommandStatus = TestCommandStatusMonitor.TestCommandStatusEnum.WaitingToSend
        controller.StartTask()
        Try
            Dim watch = Stopwatch.StartNew()
            ' The loop polls every 10 ms for at most 2 s. The assert after it tells a real
            ' ReceiveTimeout from the loop giving up.
            Do Until TestCommandStatusMonitor.ControllerCommandStatus = TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveTimeout OrElse watch.ElapsedMilliseconds > 2000
                Threading.Thread.Sleep(10)
            Loop
            Assert.Equal(TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveTimeout, TestCommandStatusMonitor.ControllerCommandStatus)
        Finally
            ' The task is ended and given a moment before its port is closed. The shared
            ' connection status is then set back to UnConnected so it does not carry into other
            ' tests.
            controller.EndTask()
            Threading.Thread.Sleep(100)
            controller.Conn.CloseSerialPort()
            ControllerComPortStatusMonitor.ComportStatus = ComportStatusMonitor.ComPortConnectStatusEnum.UnConnected
        End Try
    End Sub
End Class
