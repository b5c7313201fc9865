' Runs an external executable named by the command and passes or fails according to its captured
' output. The constructor reads the path, arguments, timeout in milliseconds, stream choice and
' expected text from parameters 0 to 4. Execute checks that the file exists and delegates the run
' to ProcessCommandManager.RunCmdGetReturn.
Namespace UTSModule.Test.Command.ProcessCommand
''' <summary>
'''     【外部动态库执行命令】
'''     开始执行外部exe文件
'''     设定文件位置的exe文件，设置附属的参数，并等待exe文件的执行时间，返回文件的执行结果
''' </summary>
Public Class ProcessExecuteExecutor
    Inherits TestCommandExecutor

    Private ReadOnly _exePath As String '文件名称
    Private ReadOnly _exeArgs As String '文件参数
    Private ReadOnly _timeout As Integer '等待时间 单位:毫秒
    ''' <summary>
    ''' Stream choice: 1 captures standard error, and any other value captures standard output.
    ''' </summary>
    Private ReadOnly _stream As Integer
    ''' <summary>
    ''' Text that the captured output must contain; an empty value accepts any output.
    ''' </summary>
    Private ReadOnly _destSrc As String

    ''' <summary>
    ''' Run cmd command
    ''' </summary>
    ''' <param name="command">Running command object</param>
    Public Sub New(command As TestCommand)
        MyBase.New(command)

        _exePath = TestCommandManger.ReplacePath(command.Parameter(0))
        _exeArgs = command.Parameter(1)
        ' A non-numeric timeout falls back to 0, which RunCmdGetReturn treats as no limit.
        If IsNumeric(command.Parameter(2)) Then
            _timeout = CInt(command.Parameter(2))
        Else
            _timeout = 0
        End If

        If IsNumeric(command.Parameter(3)) Then
            _stream = CInt(command.Parameter(3))
        Else
            _stream = 0
        End If

        _destSrc = command.Parameter(4)
    End Sub

    Public Overrides Function Execute() As TestCommandReturn
        ' Checking first gives a clear missing-file message instead of a Win32 error from process
        ' start.
        If Not IO.File.Exists(_exePath) Then
            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = $"[{_exePath}]文件不存在"
            CommandReturn.ExecuteResult = False
            Return CommandReturn
        End If

        Dim w_result As String = ""

        If Not ProcessCommandManager.RunCmdGetReturn(_exePath, _exeArgs, _timeout, _stream, _destSrc, w_result) Then
            CommandReturn.ExecuteResultTipString = $"进程执行失败,{w_result}"
            CommandReturn.ExecuteResult = False
        Else
            ' On success the whole captured stream becomes the record value.
            CommandReturn.RecordValue = w_result '保存输出信息
            CommandReturn.ExecuteResultTipString = $"进程执行完成"
            CommandReturn.ExecuteResult = True
        End If

        Return CommandReturn
    End Function

End Class
End Namespace
