' Registers one application instance, keyed by service index and app name, in a local and a remote
' database, and buffers log entries for the local log table. The constructor runs InitApp to
' completion. If AppRegistered finds a local row, UpdateAppVersion runs; otherwise RegisterApp
' runs. Both try the remote database first, always write locally, and save the remote command text
' to the local cache table through DbConnector when the remote step fails. The local app list
' table must exist before construction, which CreateAppListTable provides. The Append methods fill
' a locked queue that SaveLogQueueToDb drains.
Imports System.Net.Sockets
Imports System.Text
Imports UTS_Core.UTSModule.DbTableModel.Manage
Imports UTS_Core.UTSModule.DbConnect

Namespace UTSModule.Service

    Public Class AppRegister
        Implements IDisposable
        ''' <summary>
        ''' Values are stored as their names in the LogType column through $"{logType}", so renaming
        ''' a member changes the stored text.
        ''' </summary>
        Public Enum LogTypeEnum
            Debug
            Info
            Warn
            [Error]
            Fatal
        End Enum
#Region "App Info"

        ''' <summary>
        ''' Index for this app,here is same as ServiceIndex
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ServiceIndex As Integer

        Public ReadOnly Property AppName As String
        Public ReadOnly Property AppVersion As String
        Public Property AppMsg As String
        Public Property AppStatus As Integer
        ''' <summary>
        ''' The three fields are assigned before InitApp because the registration queries read them.
        ''' The call blocks until registration finishes, and a failed registration surfaces here as
        ''' an exception naming the failed step.
        ''' </summary>
        Public Sub New(serviceIndex As Integer, appName As String, appVersion As String)
            _ServiceIndex = serviceIndex
            _AppName = appName
            _AppVersion = appVersion
            Call InitApp.GetAwaiter.GetResult
        End Sub

#Region "App Message Info"

        Public Property ProjectName As String
        Public Property StationName As String
        Public Property TestPlan As String

#End Region

        ''' <summary>
        ''' Doubles each single quote so the value can sit inside a single-quoted SQL literal. For
        ''' example, it's becomes it''s. Nothing is returned unchanged.
        ''' </summary>
        Private Shared Function EscapeSqlText(value As String) As String
            If value Is Nothing Then Return value
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Counts local app list rows that match both ServiceIndex and AppName. Any count above
        ''' zero means the app was already registered on this machine.
        ''' </summary>
        Private Function AppRegistered() As Boolean
            Dim count As Integer
            Dim colNames As String = "count(*)"
            Dim table As String = $"{AppListTable.TableName}"
            Dim whereList As String =
                $"`{AppListTable.ColNamesEnum.ServiceID}` = {ServiceIndex} and 
                                    `{AppListTable.ColNamesEnum.AppName}` = '{EscapeSqlText(AppName)}'"
            Using Db = New Database.DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                Db.Open()
                Dim cmdStr As String = Db.CmdHelper.Search(colNames, table, whereList)
                count = Db.ExecuteScalar(cmdStr)
                Db.Close()
            End Using
            Return count > 0
        End Function
        Private Sub RegisterApp()
            Dim table As String = AppListTable.TableName
            Dim dataList =
                New Dictionary(Of String, String) From {
                    {$"{AppListTable.ColNamesEnum.ServiceID}", ServiceIndex.ToString},
                    {$"{AppListTable.ColNamesEnum.AppName}", AppName},
                    {$"{AppListTable.ColNamesEnum.AppVersion}", AppVersion},
                    {$"{AppListTable.ColNamesEnum.RegisterDateTime}", Now.ToString("yyyy-MM-dd HH:mm:ss")},
                    {$"{AppListTable.ColNamesEnum.LastActiveDateTime}", Now.ToString("yyyy-MM-dd HH:mm:ss")}
                }

            ' A remote failure is caught and only flagged, so the local insert below still runs. A
            ' failure in the local insert is not caught and propagates to InitApp.
            Dim remoteSuccess As Boolean
            Try
                Using remoteDb = New Database.DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                    remoteDb.Open()
                    Dim cmStr =
                        $"call `uts_manage`.`RegisterApp` ({ServiceIndex},'{EscapeSqlText(AppName)}','{EscapeSqlText(AppVersion)}','{Now:yyyy-MM-dd HH:mm:ss}')"
                    remoteDb.ExecuteNonQuery(cmStr)
                    remoteDb.Close()
                End Using
                remoteSuccess = True
            Catch ex As Exception
                remoteSuccess = False
                Console.WriteLine("Register Remote App Error:" & ex.Message)
            End Try

            Using localDb = New Database.DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                localDb.Open()
                Dim cmdStr As String = localDb.CmdHelper.Insert(table, dataList)
                localDb.ExecuteNonQuery(cmdStr)
                'save proc cmd in cache table when
                If Not remoteSuccess Then
                    ' The call text is rebuilt here, so its timestamp is taken when it is cached,
                    ' not when the remote call was tried.
                    cmdStr =
                        $"call `uts_manage`.`RegisterApp` ({ServiceIndex},'{EscapeSqlText(AppName)}','{EscapeSqlText(AppVersion)}','{Now:yyyy-MM-dd HH:mm:ss}')"
                    Call DbConnector.SaveCmdStringToCacheTable(localDb, cmdStr)
                End If
                localDb.Close()
            End Using
        End Sub
        ''' <summary>
        ''' Updates only the remote public database. Failures are written to the console and nothing
        ''' is cached, unlike registration. LastInfomation changes only when AppMsg is non-empty and
        ''' AppStatus is 0 or 1. For example, AppMsg "Run 3" with status 1 stores 'Run
        ''' 3,Status:Testing'. Any other status leaves that column as it was.
        ''' </summary>
        Public Sub UpdateAliveTime()
            Dim cmdStr As New StringBuilder
            cmdStr.Append($"update `{UtsDb.RemotePublicDb}`.`{AppListTable.TableName}` set ")
            cmdStr.Append(
                $"`{AppListTable.ColNamesEnum.AppVersion}` = '{EscapeSqlText(AppVersion)}' ")
            cmdStr.Append(
                $",`{AppListTable.ColNamesEnum.LastActiveDateTime}` =  current_timestamp() ")
            If Not String.IsNullOrEmpty(Me.AppMsg) Then
                Select Case AppStatus
                    Case 0
                        cmdStr.Append(
                            $",`{AppListTable.ColNamesEnum.LastInfomation}` = '{EscapeSqlText(AppMsg)},Status:Idle' ")
                    Case 1
                        cmdStr.Append(
                            $",`{AppListTable.ColNamesEnum.LastInfomation}` = '{EscapeSqlText(AppMsg)},Status:Testing'")
                End Select
            End If
            cmdStr.Append(
                $"where `{AppListTable.ColNamesEnum.ServiceID}` = {ServiceIndex} ")
            cmdStr.Append($"and `{AppListTable.ColNamesEnum.AppName}` = '{EscapeSqlText(AppName)}' ")

            Try
                Using remoteDb = New UTS_Core.Database.DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                    remoteDb.Open()
                    remoteDb.ExecuteNonQuery(commandText:=cmdStr.ToString)
                    remoteDb.Close()
                End Using
            Catch ex As Exception
                Console.WriteLine($"Update AppInfo Error:{ex.Message}")
            End Try

        End Sub
        ''' <summary>
        ''' Follows the same pattern as RegisterApp. The remote row is updated first; then the local
        ''' row is always updated, and the remote update text is cached if the remote step threw.
        ''' </summary>
        Private Async Function UpdateAppVersion() As Task
            Dim table As String = AppListTable.TableName
            Dim dataList =
                New Dictionary(Of String, String) From {
                    {$"{AppListTable.ColNamesEnum.AppVersion}", AppVersion},
                    {$"{AppListTable.ColNamesEnum.LastActiveDateTime}", Now.ToString("yyyy-MM-dd HH:mm:ss")}
                }
            Dim whereList As String =
                $"`{AppListTable.ColNamesEnum.ServiceID}` = {ServiceIndex} and `{AppListTable.ColNamesEnum.AppName}` = '{EscapeSqlText(AppName)}'"
            Dim cmdStr As String
            Dim syncSuccess As Boolean
            Try
                Using remoteExecutor = New Database.DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                    cmdStr = remoteExecutor.CmdHelper.DbUpdate(UtsDb.RemotePublicDb, table, dataList, whereList)
                    Await remoteExecutor.OpenAsync()
                    Await remoteExecutor.ExecuteNonQueryAsync(cmdStr)
                    Call remoteExecutor.Close()
                End Using
                syncSuccess = True
            Catch ex As Exception

                syncSuccess = False
                Console.WriteLine("Update Remote AppVersion Error:" & ex.Message)
            End Try


            Using db As New Database.DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                Await db.OpenAsync()
                cmdStr = db.CmdHelper.Update(table, dataList, whereList)
                Await db.ExecuteNonQueryAsync(cmdStr)
                If Not syncSuccess Then
                    cmdStr = New Database.DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString).CmdHelper.DbUpdate(
                        UtsDb.RemotePublicDb, table, dataList, whereList)
                    Call DbConnector.SaveCmdStringToCacheTable(db, cmdStr)
                End If
                Call db.Close()
            End Using


        End Function

        ''' <summary>
        ''' Exceptions from either path are rethrown as a new Exception whose message names the step
        ''' and carries only the original message.
        ''' </summary>
        Private Async Function InitApp() As Task
            If AppRegistered() Then
                Try
                    Await UpdateAppVersion()
                Catch ex As Exception
                    Throw New Exception($"UpdateAppVersion Error: {ex.Message}")
                End Try
            Else
                Try
                    RegisterApp()
                Catch ex As Exception
                    Throw New Exception($"RegisterApp Error: {ex.Message}")
                End Try
            End If
        End Function

#End Region
#Region "App Connection Info"
        ''' <summary>
        ''' Create Necessary Tables on Local Db,On Init
        ''' </summary>
        Public Shared Sub CreateAppLogTable()
            Try
                Using Db = New Database.DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                    Db.Open()
                    ' The statement is always generated for SQLite and qualified with
                    ' RemotePublicDb, whatever LocalDbType is.
                    Dim cmdStr As String = AppLogTable.CreateTableString(UtsDb.RemotePublicDb, Database.DbExecutor.DbTypeEnum.Sqlite)
                    Db.ExecuteNonQuery(cmdStr)
                    Db.Close()
                End Using
            Catch ex As Exception
                Throw New Exception($"CreateAppLogTable Error:{ex.Message}")
            End Try
        End Sub
        Public Shared Sub CreateAppListTable()
            Try
                Using Db = New Database.DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                    Db.Open()
                    ' The same SQLite and RemotePublicDb arguments are used as for the log table.
                    Dim cmdStr As String = AppListTable.CreateTableString(UtsDb.RemotePublicDb, Database.DbExecutor.DbTypeEnum.Sqlite)
                    Db.ExecuteNonQuery(cmdStr)
                    Db.Close()
                End Using
            Catch ex As Exception
                Throw New Exception($"CreateAppListTable Error:{ex.Message}")
            End Try

        End Sub

        ''' <summary>
        ''' Used to record Message from Tester
        ''' </summary>
        Private ReadOnly _logLock As New Object

        ''' <summary>
        ''' Each entry holds only DateTime, LogType and LogText. The app and test columns are added
        ''' when the queue is saved. Every access is guarded by _logLock.
        ''' </summary>
        Private ReadOnly _logQueue As New Queue(Of Dictionary(Of String, String))

        Public Sub AppendDebugLog(logText As String)
            AppendLogToLogQueue(LogTypeEnum.Debug, logText)
        End Sub
        Public Sub AppendTraceLog(logText As String)
            AppendLogToLogQueue(LogTypeEnum.Info, logText)
        End Sub
        Public Sub AppendWarningLog(logText As String)
            AppendLogToLogQueue(LogTypeEnum.Warn, logText)
        End Sub
        Public Sub AppendErrorLog(logText As String)
            AppendLogToLogQueue(LogTypeEnum.Error, logText)
        End Sub
        Public Sub AppendFatalLog(logText As String)
            AppendLogToLogQueue(LogTypeEnum.Fatal, logText)
        End Sub
        ''' <summary>
        ''' The timestamp is taken at enqueue time, so stored rows show when the text was logged,
        ''' not when it was saved.
        ''' </summary>
        Public Sub AppendLogToLogQueue(logType As LogTypeEnum, logText As String)
            Dim log As New Dictionary(Of String, String)
            log.Add($"{AppLogTable.ColNamesEnum.DateTime}", $"{Now:yyyy-MM-dd HH:mm:ss}")
            log.Add($"{AppLogTable.ColNamesEnum.LogType}", $"{logType}")
            log.Add($"{AppLogTable.ColNamesEnum.LogText}", $"{logText}")
            SyncLock _logLock
                _logQueue.Enqueue(log)
            End SyncLock
        End Sub
        Public Sub SaveLogQueueToDb()
            ' When the queue is empty, the method returns without opening a connection or starting
            ' a transaction.
            If _logQueue.Count <= 0 Then Return
            Dim table As String = AppLogTable.TableName
            Using db = New Database.DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                Call db.Open()
                ' Every insert below, local rows and cache rows alike, runs in this one
                ' transaction and is committed only after the queue is drained.
                Call db.BeginTransaction()
                'Insert Multiple(1 To Many)
                Dim dataList As Dictionary(Of String, String)
                Dim cmdStr As String
                Dim publicDbHelper = Database.DbCmdHelper.CreateCmdHelper(UtsDb.RemoteDbType)
                ' The lock is held for the whole drain, so concurrent Append calls wait until
                ' every queued entry has been written.
                SyncLock _logLock
                    Do While _logQueue.Count > 0
                        dataList = _logQueue.Dequeue()
                        ' These values are read at save time. If ProjectName, StationName or
                        ' TestPlan changed after a log entry was queued, the entry gets the newer
                        ' values.
                        dataList.Add($"{AppLogTable.ColNamesEnum.ServiceID}", $"{ServiceIndex}")
                        dataList.Add($"{AppLogTable.ColNamesEnum.AppName}", $"{AppName}")
                        dataList.Add($"{AppLogTable.ColNamesEnum.AppVersion}", $"{AppVersion}")
                        dataList.Add($"{AppLogTable.ColNamesEnum.ProjectName}", $"{ProjectName}")
                        dataList.Add($"{AppLogTable.ColNamesEnum.StationName}", $"{StationName}")
                        dataList.Add($"{AppLogTable.ColNamesEnum.TestPlan}", $"{TestPlan}")

                        Try
                            cmdStr = db.CmdHelper.Insert(table, dataList)
                            db.ExecuteNonQuery(cmdStr)
                        Catch ex As Exception
                            Console.WriteLine($"Write LogQueue To Local DB Error: {ex.Message}")
                            ' The entry is already dequeued, so a failed local insert drops it and
                            ' skips caching it for the public database.
                            Continue Do
                        End Try
                        Try
                            'Insert Log Into Public DB:Tb_App_Log
                            cmdStr = publicDbHelper.DbInsert(UtsDb.RemotePublicDb, table, dataList)
                            Call DbConnector.SaveCmdStringToCacheTable(db, cmdStr)
                        Catch ex As Exception
                            Console.WriteLine($"Write LogQueue To Chche DB Error: {ex.Message}")
                        End Try


                    Loop
                End SyncLock
                Call db.CommitTransaction()
                Call db.Close()
            End Using

        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose

        End Sub
#End Region


    End Class


End Namespace
