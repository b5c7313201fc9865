' Opens a serial port by name. A port already known is reused; otherwise one reported by the
' operating system is created with an empty alias and appended to the port list passed to the
' constructor. Its default timeout is then set from the parameters, the settings text is applied
' and the port is opened, and each failure stops with its own tip.
Namespace UTSModule.Test.Command.ComPortCommand
    ''' <summary>
    ''' 打开串口执行器
    ''' </summary>
    Public Class OpenComPortExecutor
        Inherits TestCommandExecutor

        Public Sub New(ByVal command As TestCommand, ByVal portList As List(Of ComPort))
            MyBase.New(command)
            _portList = portList
            _portName = command.Parameter(0)
            _portParam = command.Parameter(1)
            ' Parameters: 0 port name, 1 settings, 2 timeout that becomes the port's default
            ' timeout.
            _receiveTimeout = command.Parameter(2)
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            If ComPortCommandManager.FindComPort(_portName, _comPort) = False Then
                '直接创建新串口
                Dim serialPortNames() As String = IO.Ports.SerialPort.GetPortNames()
                For Each pName As String In serialPortNames
                    ' Names compare case-insensitively; the new entry keeps the name as given in
                    ' the parameter.
                    If String.Compare(_portName, pName, True) = 0 Then
                        _comPort = New ComPort(_portName, String.Empty)
                        _portList.Add(_comPort)
                    End If
                Next
            End If
            ' Without a port object neither the settings nor the timeout are touched.
            If _comPort Is Nothing Then
                CommandReturn.ExecuteResultTipString = $"串口打开失败,未查询到串口[{_portName}]存在"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            '2024 03 05添加超时设置
            _comPort.DefaultTimeout = _receiveTimeout

            ' Settings are applied before opening; invalid settings return without attempting to
            ' open.
            If _comPort.InitializePort(_portParam) = False Then
                CommandReturn.ExecuteResultTipString = "串口打开失败,无效的串口参数"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            Else
                If _comPort.Open = True Then
                    CommandReturn.ExecuteResultTipString = "串口打开成功"
                    CommandReturn.ExecuteResult = True
                Else
                    CommandReturn.ExecuteResultTipString = "串口打开失败"
                    CommandReturn.ExecuteResult = False
                End If
                Return CommandReturn
            End If
        End Function

        Private _comPort As ComPort
        Private ReadOnly _portList As List(Of ComPort)
        Private ReadOnly _portName As String
        Private ReadOnly _portParam As String
        Private ReadOnly _receiveTimeout As Integer

    End Class
End Namespace
