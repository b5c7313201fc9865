' Builds process executors from command names and runs an external program while capturing one of
' its output streams. RunCmdGetReturn starts the program without a window and reads standard
' output or standard error in the background. It then waits with an optional timeout and decides
' success by whether the captured text contains an expected substring.
Imports System.ComponentModel

Namespace UTSModule.Test.Command.ProcessCommand
Public Class ProcessCommandManager
    Private Const ERROR_FILE_NOT_FOUND = 2 '指定的文件未找到
    Private Const ERROR_ACCESS_DENIED = 5 '访问被拒绝

    ''' <summary>
    ''' 返回测试命令可执行体
    ''' </summary>
    ''' <param name="command"></param>
    ''' <returns></returns>
    Public Shared Function CreateExecutor(command As TestCommand) As TestCommandExecutor

        ' Only "Proc_Execute" is recognised; any other name throws.
        Select Case command.Name
            Case "Proc_Execute"
                Return New ProcessExecuteExecutor(command)
            Case Else
                Throw New Exception("Process集,未知命令 ：" & command.Name)
        End Select
    End Function

    Public Shared Function RunCmdGetReturn(filePath As String, arguments As String, timeout As Integer, sr As Integer, destStr As String, ByRef result As String) As Boolean

        Dim p As New System.Diagnostics.Process
        With p.StartInfo
            .FileName = filePath
            .Arguments = arguments
            .UseShellExecute = False
            ' Only one stream is redirected: sr 1 means standard error, and every other value
            ' means standard output.
            If sr = 1 Then
                .RedirectStandardError = True
            Else
                .RedirectStandardOutput = True
            End If
            .CreateNoWindow = True
        End With

        Try
            p.Start()
            ' The Id is saved now because it can no longer be read from p after Close on the
            ' timeout path.
            Dim pId As Integer = p.Id
            Dim reading As Task(Of String)
            Select Case sr
                Case 0
                    ' The stream is read in the background, so the timeout below counts while the
                    ' process still holds its output open.
                    reading = p.StandardOutput.ReadToEndAsync()
                Case 1
                    reading = p.StandardError.ReadToEndAsync()
                Case Else
                    reading = p.StandardOutput.ReadToEndAsync()
            End Select
            ' A timeout of 0 waits without limit.
            If timeout = 0 Then
                p.WaitForExit()
            Else
                If Not p.WaitForExit(timeout) Then
                    '若进程超时则退出 p.
                    result = "进程超时退出"
                    ' Close releases this Process object but does not end the program, so the
                    ' saved Id is used to find and kill it.
                    p.Close()

                    '杀进程
                    Try
                        Dim proc As Process = Process.GetProcessById(pId)
                        If Not proc Is Nothing Then
                            proc.Kill()
                        End If
                    Catch ex As Exception
                        result = result & $",{ex.Message}"
                    End Try

                    Return False
                End If
            End If

            ' Result waits for the background read to finish and returns all of the captured text.
            result = reading.Result
            p.Close()
            If String.IsNullOrEmpty(destStr) Then
                Return True '命令已执行完成,返回空或成功时不检测结果
            Else
                ' Contains is case-sensitive, so with destStr "OK" an output of "ok" fails.
                Return result.Contains(destStr)
            End If
        Catch ex As Win32Exception
            ' Only these two codes add a hint. Any other Win32 error gives its message alone and
            ' falls through to return False.
            result = ex.Message
            ' Errors from Start land here when the file cannot be run; afterwards control reaches
            ' the final Return False.
            If ex.NativeErrorCode = ERROR_FILE_NOT_FOUND Then
                result = ex.Message & ",检查文件路径."
            End If
            If ex.NativeErrorCode = ERROR_ACCESS_DENIED Then
                result = ex.Message & ",没有权限操作文件."
            End If
        Catch ex As Exception
            result = ex.Message
            p.Close()
            Return False
        End Try

        ' Reached only after the Win32Exception handler.
        Return False

    End Function

End Class
End Namespace
