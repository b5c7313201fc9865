' Builds and runs executors for UtsComPort test commands, which send a command through
' UtsComportTask; UtsWrTextBytesExecutor also waits for a reply and judges it. CreateExecutor
' picks the executor by command name, and each executor reads its settings from
' TestCommand.Parameter by position in its constructor, so a parameter list that is too short
' fails at construction. For hex-style commands, the parameter text is normalised into
' space-separated byte pairs before sending. Execute fills the inherited CommandReturn, which the
' base-class getters then expose.
Imports System.ComponentModel
Imports System.Text
Imports UTS_Core.UTSModule.Test.StatusMonitor
Imports UTS_Core.Expression
Imports UTS_Core.DebugLog

Namespace UTSModule.Test.Command.UtsComPortCommand
Public Class UtsComPortCommandManager


    ''' <summary>
    ''' Unknown names throw an exception that includes the name.
    ''' </summary>
    Public Shared Function CreateExecutor(command As TestCommand) As TestCommandExecutor

        Select Case command.Name
            Case "UTS_Write_Text" : Return New UtsWriteTextExecutor(command)
            Case "UTS_WR_Text_String" : Return New UtsWrTextStringExecutor(command)
            Case "UTS_WR_Text_Integer" : Return New UtsWrTextIntegerExecutor(command)
            Case "UTS_WR_Text_Double" : Return New UtsWrTextDoubleExecutor(command)
            Case "UTS_WR_Text_Byte" : Return New UtsWrTextBytesExecutor(command)
            Case Else
                Throw New Exception(String.Format("UtsComPort集,未知命令 ：{0}", command.Name))
        End Select

    End Function

    ''' <summary>
    ''' Only commands whose name ends in "hex", ignoring case, are rewritten; other parameters pass
    ''' through unchanged. Spaces are removed, an odd-length string gets a leading "0", and a space
    ''' is inserted before each even index, so the text splits into two-character pairs. Example:
    ''' "ABC" becomes "0ABC" and then "0A BC".
    ''' </summary>
    Public Shared Function ReplaceWriteHexString(cmd As String, param As String) As String
        cmd = cmd.ToLower()
        Dim endWithHex As Boolean = cmd.EndsWith("hex")
        If Not endWithHex Then
            Return param
        End If

        Dim sb As New StringBuilder()
        param = param.Replace(" ", "")
        If param.Length Mod 2 <> 0 Then
            param = "0" & param
        End If
        sb.Append(param(0))
        For i = 1 To param.Length - 1
            If i Mod 2 = 0 Then
                sb.Append(" ")
                sb.Append(param(i))
            Else
                sb.Append(param(i))
            End If
        Next
        Return sb.ToString
    End Function

End Class


''' <summary>
''' Send-only command with three parameters: receiver address, command and parameter text. No limits
''' and no reply are involved.
''' </summary>
Public Class UtsWriteTextExecutor
    Inherits TestCommandExecutor

    Private ReadOnly _receiverAddress As String
    Private ReadOnly _utsCommand As String
    Private ReadOnly _utsParamString As String

    Public Sub New(command As TestCommand)
        MyBase.New(command)
        _receiverAddress = Me.TestCommand.Parameter(0)
        _utsCommand = Me.TestCommand.Parameter(1)
        _utsParamString = UtsComPortCommandManager.ReplaceWriteHexString(_utsCommand, Me.TestCommand.Parameter(2))

        Me.CommandReturn.LowerLimit = String.Empty
        Me.CommandReturn.UpperLimit = String.Empty
        Me.CommandReturn.RecordValue = String.Empty
        Me.CommandReturn.ExecuteResultTipString = String.Empty
        Me.CommandReturn.ExecuteResult = True
    End Sub

    ''' <summary>
    ''' Passes whenever the send does not report SendingFailure, and RecordValue stays empty.
    ''' </summary>
    Public Overrides Function Execute() As TestCommandReturn

        Dim data As New UtsComPortData(_receiverAddress, _utsCommand, _utsParamString)

        Dim sendingResult As TestCommandStatusMonitor.TestCommandStatusEnum = UtsComportTask.SendTestCommand(data, True)

        If sendingResult = TestCommandStatusMonitor.TestCommandStatusEnum.SendingFailure Then
            Me.CommandReturn.RecordValue = String.Empty
            Me.CommandReturn.ExecuteResult = False
            Me.CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
            Return CommandReturn
        End If

        Me.CommandReturn.RecordValue = String.Empty
        Me.CommandReturn.ExecuteResult = True
        Me.CommandReturn.ExecuteResultTipString = "执行串口通讯发送完成"
        Return CommandReturn
    End Function
End Class


''' <summary>
''' Sends a command and judges the reply with expressions. The parameters, in order, are: receiver
''' address, command, parameter text, receive timeout (converted with CInt, so it must be numeric),
''' a colon-separated expression list, then colon-separated lower limits and upper limits.
''' </summary>
Public Class UtsWrTextBytesExecutor
    Inherits TestCommandExecutor

    Private ReadOnly _receiverAddress As String
    Private ReadOnly _utsCommand As String
    Private ReadOnly _utsExpression As String
    Private ReadOnly _utsParamString As String
    Private ReadOnly _timeout As Integer

    Public Sub New(command As TestCommand)
        MyBase.New(command)
        _receiverAddress = Me.TestCommand.Parameter(0)
        _utsCommand = Me.TestCommand.Parameter(1)
        _utsParamString = UtsComPortCommandManager.ReplaceWriteHexString(_utsCommand, Me.TestCommand.Parameter(2))
        _timeout = CInt(Me.TestCommand.Parameter(3))
        _utsExpression = Me.TestCommand.Parameter(4)
        Me.CommandReturn.LowerLimit = Me.TestCommand.Parameter(5)
        Me.CommandReturn.UpperLimit = Me.TestCommand.Parameter(6)
        Me.CommandReturn.RecordValue = String.Empty
        Me.CommandReturn.ExecuteResultTipString = String.Empty
        Me.CommandReturn.ExecuteResult = True
    End Sub


    ''' <summary>
    ''' The steps are: send, wait up to _timeout for a reply, reject a missing or parameterless
    ''' reply, evaluate each expression against the reply bytes, then compare the results with the
    ''' limits.
    ''' </summary>
    Public Overrides Function Execute() As TestCommandReturn
        Dim data As New UtsComPortData(_receiverAddress, _utsCommand, _utsParamString)

        Dim sendingResult As TestCommandStatusMonitor.TestCommandStatusEnum = UtsComportTask.SendTestCommand(data, False)

        If sendingResult = TestCommandStatusMonitor.TestCommandStatusEnum.SendingFailure Then
            Me.CommandReturn.RecordValue = String.Empty
            Me.CommandReturn.ExecuteResult = False
            Me.CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
            Return CommandReturn
        End If

        Dim receivedData As UtsComPortData = Nothing

        Dim receivedResult As TestCommandStatusMonitor.TestCommandStatusEnum = UtsComportTask.ReceivedTestCommandReturn(Me._timeout, receivedData)

        If receivedResult = TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveTimeout Then
            If String.IsNullOrEmpty(_utsExpression) Then '没有表达式默认通过
                Me.CommandReturn.RecordValue = String.Empty
                Me.CommandReturn.ExecuteResult = True
                Me.CommandReturn.ExecuteResultTipString = "执行串口通讯发送正常,接受超时，无表达式默认通过"
            Else
                Me.CommandReturn.RecordValue = String.Empty
                Me.CommandReturn.ExecuteResult = False
                Me.CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
            End If

            Return CommandReturn
        End If

        ' If the receive call leaves receivedData as Nothing without a timeout, the returned
        ' status is logged and shown in the tip, so the failure carries its cause.
        If receivedData Is Nothing Then
            ApplicationLog.WriteFatalLog(String.Format("测试器异常情况，串口返回状态：{0}", receivedResult))
            Me.CommandReturn.ExecuteResultTipString = String.Format("测试器异常情况，串口返回状态：{0}", receivedResult)
            Me.CommandReturn.RecordValue = ""
            Me.CommandReturn.ExecuteResult = False
            Return CommandReturn
        End If

        If receivedData.Params.Count = 0 Then
            ApplicationLog.WriteFatalLog("测试器异常情况，串口返回正常，参数为空")
            Me.CommandReturn.ExecuteResultTipString = "测试器异常情况，串口返回正常，参数为空"
            Me.CommandReturn.RecordValue = ""
            Me.CommandReturn.ExecuteResult = False
            Return CommandReturn
        End If

        ' With no expressions, the whole parameter list is recorded as text and the step passes
        ' without any limit check.
        If String.IsNullOrEmpty(_utsExpression) Then
            Me.CommandReturn.RecordValue = receivedData.ParamListToString
            Me.CommandReturn.ExecuteResult = True
            Me.CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常,无表达式默认通过"
        Else
            Dim utsExpressionList As New List(Of String)
            utsExpressionList.AddRange(_utsExpression.Split(":"c))

            Dim calculateValueList As New List(Of String)
            ' Only the first reply parameter is used. It is read as space-separated hex byte text,
            ' and each token is parsed by CByte with an "&H" prefix, so a token that is not hex or
            ' is above FF throws. Example: "0A 1F" gives the bytes 10 and 31.
            Dim bytesValue As String = receivedData.Params(0)
            Dim bytesValueArray As Byte()
            Dim bytesHexArray As String() = bytesValue.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            ReDim bytesValueArray(bytesHexArray.Length - 1)
            For index = 0 To bytesHexArray.Length - 1
                bytesValueArray(index) = CByte(String.Format("&H{0}", bytesHexArray(index)))
            Next

            Dim sb As New StringBuilder()
            ' calculateValueList keeps one entry per expression, using "" for a blank,
            ' unresolvable or invalid one, so its indices stay aligned with the colon-separated
            ' limits; a "" entry then fails DoubleCompare wherever its limits are numeric. sb
            ' gathers only expressions that reached evaluation, so RecordValue can hold fewer
            ' fields than there are expressions.
            For index = 0 To utsExpressionList.Count - 1
                Dim expressionString As String = utsExpressionList(index)
                If String.IsNullOrWhiteSpace(expressionString) Then
                    calculateValueList.Add(String.Empty)
                Else
                    expressionString = expressionString.Replace(" ", String.Empty)
                    ' The expression text goes through StringExpression.ReplaceBytes with the
                    ' reply bytes before it is checked and evaluated, and a blank outcome counts
                    ' as no value.
                    expressionString = StringExpression.ReplaceBytes(bytesValueArray, expressionString)
                    If String.IsNullOrWhiteSpace(expressionString) Then
                        calculateValueList.Add(String.Empty)
                    Else
                        If Not StringExpression.CheckExpressionString(expressionString) Then
                            calculateValueList.Add(String.Empty)
                        Else
                            Dim value As String
                            ' An evaluation error becomes an empty value. Unlike the skipped
                            ' cases, it is still appended to RecordValue together with its
                            ' separator.
                            Try
                                value = StringExpression.GetDoubleExpressionResult(expressionString).ToString
                            Catch ex As Exception
                                value = String.Empty
                            End Try
                            calculateValueList.Add(value)
                            sb.Append(value)
                            If index < utsExpressionList.Count - 1 Then
                                sb.Append(":"c)
                            End If
                        End If
                    End If
                End If
            Next

            Me.CommandReturn.RecordValue = sb.ToString
            ' Only the first limit range is used. The empty second range means each value is
            ' judged by DoubleCompare against its own lower and upper field.
            Me.CommandReturn.ExecuteResult = CompareFunction.ParamDoubleListCompare(calculateValueList, Me.CommandReturn.LowerLimit, Me.CommandReturn.UpperLimit, "", "")
            If Me.CommandReturn.ExecuteResult Then
                Me.CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围内"
            Else
                Me.CommandReturn.ExecuteResultTipString = "执行串口通讯收发正常，数据在有效范围外"
            End If
        End If

        Return CommandReturn
    End Function

End Class
End Namespace
