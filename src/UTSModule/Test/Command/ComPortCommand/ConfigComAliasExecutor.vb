' Gives a serial port an alias inside the port list passed to the constructor, which is changed in
' place. A port already in the list gets the alias directly. Otherwise, if the operating system
' reports a port of that name, a new ComPort carrying the alias is appended.
Namespace UTSModule.Test.Command.ComPortCommand
    ''' <summary>
    ''' 重命令串口名称执行器
    ''' </summary>
    Public Class ConfigComAliasExecutor
        Inherits TestCommandExecutor

        Public Sub New(ByVal command As TestCommand, ByVal portList As List(Of ComPort))
            MyBase.New(command)
            _portName = command.Parameter(0)
            _portAlias = command.Parameter(1)
            _portList = portList
        End Sub

        Public Overrides Function Execute() As TestCommandReturn
            ' The first entry matching the name gets the alias and ends the loop; entries visited
            ' before it that already hold the alias lose it, and entries after it are not checked.
            For Each cp As ComPort In _portList
                If cp.NameEqual(_portName) = True Then
                    cp.PortAlias = _portAlias
                    CommandReturn.ExecuteResultTipString = "串口重命名成功"
                    CommandReturn.ExecuteResult = True
                    Return CommandReturn
                End If
                If cp.AliasEqual(_portAlias) = True Then
                    cp.PortAlias = String.Empty
                End If
            Next

            Dim serialPortNames() As String = IO.Ports.SerialPort.GetPortNames()
            For Each pName As String In serialPortNames
                ' Names compare case-insensitively, so com3 matches COM3; the new entry keeps the
                ' name as given in the parameter.
                If String.Compare(_portName, pName, True) = 0 Then
                    _portList.Add(New ComPort(_portName, _portAlias))
                    CommandReturn.ExecuteResultTipString = "串口重命名成功"
                    CommandReturn.ExecuteResult = True
                    Return CommandReturn
                End If
            Next

            CommandReturn.ExecuteResultTipString = $"串口重命名失败,未查询到串口[{_portName}]存在"
            CommandReturn.ExecuteResult = False
            Return CommandReturn
        End Function

        Private ReadOnly _portList As List(Of ComPort)
        Private ReadOnly _portName As String
        Private ReadOnly _portAlias As String
    End Class
End Namespace
