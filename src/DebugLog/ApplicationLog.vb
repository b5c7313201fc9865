' Appends timestamped lines to daily log files under a directory that defaults to the
' application's startup path. Each write builds a line of time, level, process id and thread id
' padded to fixed widths. It then opens, appends to and closes the file under one shared lock, so
' writers within the process take turns. The level helpers route through WriteLog to a file named
' by LogFilePrefix. WriteLogToTypeFile names the file by the level instead. Write failures are
' caught and printed to the console rather than raised.
Imports System.IO
Imports System.Text
Imports System.Threading

Namespace DebugLog
    ''' <summary>
    ''' 程序日志
    ''' </summary>
    Public NotInheritable Class ApplicationLog

        Private Shared _logPath As String = Application.StartupPath
        Private Shared _logFilePrefix As String = Application.ProductName
        ''' <summary>
        ''' Shared initializers run in declaration order, so the two fields above must already hold
        ''' values here. The path is recomputed only when LogDirPath or LogFilePrefix is set. The
        ''' writers rebuild it with the current date, so LogFilePath can still name an earlier day's
        ''' file.
        ''' </summary>
        Private Shared _logFilePath As String = $"{LogDirPath}{Path.DirectorySeparatorChar}{LogFilePrefix}_{Now:yyyyMMdd}.Log"
        Private Shared ReadOnly LogLock As New Object

        Public Enum LogTypes
            Debug
            Info
            Warn
            [Error]
            Fatal
        End Enum

        Public Shared Property LogDirPath() As String
            Get
                ' Only an empty string falls back to the startup path. Nothing passes through
                ' unchanged, because the shared Equals returns False for Nothing against an empty
                ' string.
                If Equals(_logPath, String.Empty) Then
                    _logPath = Application.StartupPath
                End If
                Return _logPath
            End Get
            Set
                _logPath = Value
                _logFilePath = $"{LogDirPath}{Path.DirectorySeparatorChar}{LogFilePrefix}_{Now:yyyyMMdd}.Log"
            End Set
        End Property

        Public Shared Property LogFilePrefix() As String
            Get
                Return _logFilePrefix
            End Get
            Set
                _logFilePrefix = Value
                _logFilePath = $"{LogDirPath}{Path.DirectorySeparatorChar}{LogFilePrefix}_{Now:yyyyMMdd}.Log"
            End Set
        End Property

        Public Shared ReadOnly Property LogFilePath As String
            Get
                Return _logFilePath
            End Get
        End Property

        Public Shared Sub WriteErrorLog(ByVal ex As Exception)
            Dim sb As New StringBuilder
            ' The stack trace comes first, then the message. Inner exceptions are not written.
            sb.Append($"{ex.StackTrace} {ex.Message}")
            WriteLog(ApplicationLog.LogTypes.Error, sb.ToString)
        End Sub

        Public Shared Sub WriteDebugLogToTypeFile(ByVal msg As String)
            ' Goes to a file named Debug_yyyyMMdd.Log in LogDirPath, not to the prefix file.
            WriteLogToTypeFile(ApplicationLog.LogTypes.Debug.ToString, msg.ToString)
        End Sub

        Public Shared Sub WriteDebugLog(ByVal msg As String)
            WriteLog(ApplicationLog.LogTypes.Debug, msg.ToString)
        End Sub

        Public Shared Sub WriteInfoLog(ByVal msg As String)
            WriteLog(ApplicationLog.LogTypes.Info, msg.ToString)
        End Sub

        Public Shared Sub WriteWarningLog(ByVal msg As String)
            WriteLog(ApplicationLog.LogTypes.Warn, msg.ToString)
        End Sub

        Public Shared Sub WriteErrorLog(ByVal msg As String)
            WriteLog(ApplicationLog.LogTypes.Error, msg.ToString)
        End Sub

        Public Shared Sub WriteFatalLog(ByVal msg As String)
            WriteLog(ApplicationLog.LogTypes.Fatal, msg.ToString)
        End Sub

        Public Overloads Shared Sub WriteLog(ByVal logType As String, ByVal msg As String)
            SyncLock LogLock
                Try
                    Dim sb As New StringBuilder()
                    sb.Append($"[{Now:yyyy-MM-dd HH:mm:ss:fff}]")
                    ' The level is left-aligned in six characters, as "[Info  ]". Longer names are
                    ' not cut.
                    sb.Append($"[{logType,-6}]")
                    sb.Append($"[{Process.GetCurrentProcess.Id,-6}]")
                    sb.Append($"[{Thread.CurrentThread.ManagedThreadId,-4}]")
                    sb.Append(msg)
                    ' The file name is taken at write time, e.g. {dir}\MyApp_yyyyMMdd.Log for
                    ' prefix MyApp. A write past midnight therefore starts the next day's file.
                    Using sw As StreamWriter = File.AppendText($"{LogDirPath}{Path.DirectorySeparatorChar}{LogFilePrefix}_{Now:yyyyMMdd}.Log")
                        sw.WriteLine(sb.ToString)
                    End Using
                Catch e As Exception
                    ' The exception is swallowed, so a failed log write never reaches the caller.
                    Console.WriteLine($"Uts WriteLog Error:{e.Message}")
                End Try
            End SyncLock
        End Sub

        Public Overloads Shared Sub WriteLogToTypeFile(ByVal logType As String, ByVal msg As String)
            SyncLock LogLock
                Try
                    Dim sb As New StringBuilder()
                    sb.Append($"[{Now:yyyy-MM-dd HH:mm:ss:fff}]")
                    sb.Append($"[{logType,-6}]")
                    sb.Append($"[{Process.GetCurrentProcess.Id,-6}]")
                    sb.Append($"[{Thread.CurrentThread.ManagedThreadId,-4}]")
                    sb.Append(msg)
                    Using sw As StreamWriter = File.AppendText($"{LogDirPath}{Path.DirectorySeparatorChar}{logType}_{Now:yyyyMMdd}.Log")
                        sw.WriteLine(sb.ToString)
                    End Using
                Catch e As Exception
                    Console.WriteLine($"Uts WriteLog Error:{e.Message}")
                End Try
            End SyncLock
        End Sub

        ''' <summary>
        ''' The enum member's name becomes the level text, e.g. LogTypes.Error gives "Error".
        ''' </summary>
        Public Overloads Shared Sub WriteLog(ByVal type As LogTypes, ByVal msg As String)
            WriteLog(type.ToString, msg)
        End Sub
    End Class
End Namespace
