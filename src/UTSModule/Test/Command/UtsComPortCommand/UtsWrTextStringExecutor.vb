' Sends one command through UtsComportTask, waits for the reply, and validates the reply's
' parameter text as a string in three stages that must all pass. The stages are a check against
' the raw limits from parameters 4 and 5, a length range, and a per-character mode. The
' constructor stores the command parameters and the optional length and mode settings in fields.
' Execute keeps the latest reply text in a field and writes it to RecordValue on every path that
' got a reply, and each failing stage sets a tip text naming that stage.
Imports UTS_Core.UTSModule.Test.StatusMonitor
Imports UTS_Core.Expression.StringExpression
Namespace UTSModule.Test.Command.UtsComPortCommand
    ''' <summary>
    ''' 读取通用模式命令执行器
    ''' </summary>
    Public Class UtsWrTextStringExecutor
        Inherits TestCommandExecutor

        Private ReadOnly _receiverAddress As String '目标地址
        Private ReadOnly _utsCommand As String '发送的UtsCommand，如 RTN
        Private ReadOnly _utsParamString As String '发送的参数列表，如 "|"
        Private ReadOnly _timeout As Integer '等待接收数据的超时时间

        ''' <inheritdoc/>
        ''' <param name="command">串口命令</param>
        Public Sub New(command As TestCommand)
            MyBase.New(command)

            _receiverAddress = TestCommand.Parameter(0)
            _utsCommand = TestCommand.Parameter(1)
            _utsParamString = UtsComPortCommandManager.ReplaceWriteHexString(_utsCommand, TestCommand.Parameter(2)) '发送的是带占位符的十六进制字符串，如： "{00}|1122|{0055}"
            _timeout = TestCommand.Parameter(3)

            ' The limits are stored as raw text, with no expression evaluation.
            CommandReturn.LowerLimit = TestCommand.Parameter(4)
            CommandReturn.UpperLimit = TestCommand.Parameter(5)

            ' Parameter 6 is the length range written as "min,max", and parameter 7 is the
            ' per-character mode. Each one not given stays empty.
            If TestCommand.Parameter.Count > 6 Then
                ' Trimmed so that spaces around the whole setting do not reach the split in
                ' Execute.
                stringLen_Limit = Trim(TestCommand.Parameter(6))
            End If
            If TestCommand.Parameter.Count > 7 Then
                Char_VerfiyMode = Trim(TestCommand.Parameter(7))
            End If

            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = String.Empty
            CommandReturn.ExecuteResult = True
        End Sub

        ''' <summary>
        ''' Field initializers run right after MyBase.New and before the constructor body, so these
        ''' empty defaults remain only when the matching parameter is missing.
        ''' </summary>
        Private stringLen_Limit As String = ""
        Private Char_VerfiyMode As String = ""
        ''' <summary>
        ''' Overwritten on each Execute call with the latest reply text.
        ''' </summary>
        Private ReturnString_Tobe_Processed As String = ""
        ''' <inheritdoc/>
        Public Overrides Function Execute() As TestCommandReturn
            Dim sendData = New UtsComPortData(_receiverAddress, _utsCommand, _utsParamString)
            Dim sendStatus = UtsComportTask.SendTestCommand(sendData, False)
            If sendStatus = TestCommandStatusMonitor.TestCommandStatusEnum.SendingFailure Then '发送失败
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯发送异常"
                Return CommandReturn
            End If

            Dim receiveData As UtsComPortData = Nothing
            Dim cmdStatus = UtsComportTask.ReceivedTestCommandReturn(_timeout, receiveData)
            If cmdStatus = TestCommandStatusMonitor.TestCommandStatusEnum.ReceiveTimeout Then '接收超时
                CommandReturn.RecordValue = String.Empty
                CommandReturn.ExecuteResult = False
                CommandReturn.ExecuteResultTipString = "执行串口通讯接收异常"
                Return CommandReturn
            End If

            If receiveData Is Nothing Then
                DebugLog.ApplicationLog.WriteFatalLog($"测试器异常情况，串口返回状态：{cmdStatus}")
                CommandReturn.ExecuteResultTipString = $"测试器异常情况，串口返回状态：{cmdStatus}"
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            ReturnString_Tobe_Processed = receiveData.ParamListToString()
            ' Caps the text at 255 characters: a 300-character reply becomes its first 255, while
            ' a reply of 255 or fewer stays unchanged.
            If ReturnString_Tobe_Processed.Length >= 255 Then
                ReturnString_Tobe_Processed = Left(ReturnString_Tobe_Processed, 255)
            End If
            ' StringContain_Momo gets the raw limits; when it fails, the length and character
            ' checks are skipped.
            If CompareFunction.StringContain_Momo(ReturnString_Tobe_Processed, CommandReturn.LowerLimit, CommandReturn.UpperLimit) Then
                '满足包含关系的前提下，做字符串长度校验。
                Dim StringLen_down As String = ""
                Dim stringLen_up As String = ""
                ' For "3,10" the bounds become "3" and "10", and any third element is ignored; an
                ' empty setting, or one without a comma, splits into one element and leaves both
                ' bounds empty.
                Dim str_s() As String = Split(stringLen_Limit, ",")
                If str_s.Count >= 2 Then
                    StringLen_down = Trim(str_s(0))
                    stringLen_up = Trim(str_s(1))
                End If

                ' The bounds are passed as text, possibly empty, and the failure message below
                ' shows them as given.
                If CompareFunction.StringLengthCheck(ReturnString_Tobe_Processed, StringLen_down, stringLen_up) Then
                    '满足长度的范围校验，再做 逐个字符匹配校验
                    If CompareFunction.StringEachCharCheck(ReturnString_Tobe_Processed, Char_VerfiyMode) Then
                        '逐字符匹配校验成功，则返回成功
                        CommandReturn.ExecuteResult = True
                        CommandReturn.RecordValue = (ReturnString_Tobe_Processed)
                        CommandReturn.ExecuteResultTipString = ("输入框显示成功")
                    Else
                        '逐字符匹配校验失败
                        CommandReturn.ExecuteResult = False
                        CommandReturn.RecordValue = (ReturnString_Tobe_Processed)
                        CommandReturn.ExecuteResultTipString = ($"返回值 {ReturnString_Tobe_Processed},长度：{ReturnString_Tobe_Processed.Length}, 逐字符格式匹配失败,匹配模式： {Char_VerfiyMode} ")
                    End If
                Else
                    CommandReturn.ExecuteResult = False
                    CommandReturn.RecordValue = (ReturnString_Tobe_Processed)
                    CommandReturn.ExecuteResultTipString = ($"返回值 {ReturnString_Tobe_Processed},长度：{ReturnString_Tobe_Processed.Length}, 不在 {StringLen_down} ~ {stringLen_up} 之间")
                End If
            Else
                ' The message lists both limits because the containment check above used them
                ' together.
                CommandReturn.ExecuteResult = False
                CommandReturn.RecordValue = (ReturnString_Tobe_Processed)
                CommandReturn.ExecuteResultTipString = ($"执行串口通讯收发正常，返回值 {ReturnString_Tobe_Processed},长度：{ReturnString_Tobe_Processed.Length}, 未包含： {CommandReturn.LowerLimit} 或 {CommandReturn.UpperLimit} ")
            End If

            Return CommandReturn
        End Function
    End Class
End Namespace
