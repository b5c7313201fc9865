' Maps a converter command name to a new executor for that command, throwing for names it does not
' know.
Imports UTS_Core.UTSModule.Test.Command.ConverterCommand

Namespace UTSModule.Test.Command.ConverterCommand
    ''' <summary>
    ''' 转换类命令管理者
    ''' </summary>
    Public Class ConverterCommandManager

        ''' <summary>
        ''' 生成命令执行器
        ''' </summary>
        ''' <param name="command"></param>
        ''' <returns></returns>
        Public Shared Function CreateExecutor(ByVal command As TestCommand) As TestCommandExecutor
            ' A string Select Case follows Option Compare, which is binary by default, so names
            ' match case-sensitively unless the project sets Option Compare Text.
            Select Case command.Name
                Case "GetString"
                    Return New GetStringExecutor(command)
                Case "GetUTF8String"
                    Return New GetUTF8StringExecutor(command)
                Case "GetValue"
                    Return New GetValueExecutor(command)
                Case "GetBoolean"
                    Return New GetBooleanExecutor(command)
                Case "SubString"
                    Return New SubStringExecutor(command)
                Case "FormatString"
                    Return New FormatStringExecutor(command)
                Case "Compare"
                    ' Compare is routed to the executor in the CompareCommand namespace.
                    Return New CompareCommand.CompareExecutor(command)
                Case Else
                    ' An unknown name raises an exception instead of returning Nothing, so callers
                    ' never get a null executor.
                    Throw New Exception($"Converter集,未知命令 ：{command.Name}")
            End Select
        End Function

    End Class
End Namespace
