Imports System.Data.Common
Imports System.IO
Imports System.Net
Imports System.Text
Imports UTS_Core.Database
Imports UTS_Core.Security
Imports UTS_Core.UTSModule.DbTableModel
Imports UTS_Core.UTSModule.DbTableModel.Customer
Imports UTS_Core.UTSModule.DbTableModel.Manage
Imports UTS_Core.UTSModule.Production
Imports UTS_Core.UTSModule.Service
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.Test

Namespace UTSModule.DbConnect
    Public Class DbConnector

        ''' <summary>
        ''' Reports whether the machine has any network connection at all, via
        ''' My.Computer.Network.IsAvailable. It does not contact the remote server, so a True result
        ''' can still be followed by a failed remote open. That is why SaveTestLog and
        ''' SaveUniqueTestLog wrap their remote step in Try.
        ''' </summary>
        Public Shared Function CanConnectToRemote() As Boolean
            Return My.Computer.Network.IsAvailable
        End Function

        ''' <summary>
        ''' Runs against an already open executor; the caller owns opening, closing and any
        ''' transaction. field maps column names to values, and condition is handed to
        ''' CmdHelper.DbUpdate unchanged.
        ''' </summary>
        Public Shared Sub Update(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), ByVal condition As String)
            Dim cmd As String = db.CmdHelper.DbUpdate(dbName, tbName, field, condition)
            db.ExecuteNonQuery(cmd)
        End Sub

        ''' <summary>
        ''' Same contract as Update: the executor must be open. The statement comes from the
        ''' executor's own CmdHelper, whereas cached remote commands elsewhere are built with a
        ''' helper created for UtsDb.RemoteDbType.
        ''' </summary>
        Public Shared Sub Insert(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String))
            Dim cmd As String = db.CmdHelper.DbInsert(dbName, tbName, field)
            db.ExecuteNonQuery(cmd)
        End Sub

        ''' <summary>
        ''' Upsert by counting first. The same condition selects the rows to count and the rows to
        ''' update, so it must identify the target row. Example: condition "ID = 5" counting 1 leads
        ''' to Update of that row, while counting 0 leads to Insert of field as a new row. The count
        ''' and the write are two separate statements on the same connection.
        ''' </summary>
        Public Shared Sub InsetOrUpdate(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), ByVal condition As String)
            Dim result As Integer
            Dim cmd As String = db.CmdHelper.DbSearchCount(dbName, tbName, condition)
            result = db.ExecuteScalar(cmd)
            ' Any positive count, including several matching rows, takes the update path, so every
            ' matching row receives the new values.
            If result > 0 Then
                Update(db, dbName, tbName, field, condition)
            Else
                Insert(db, dbName, tbName, field)
            End If
        End Sub

        ''' <summary>
        ''' Counts rows through SearchCount, which takes no database name, so it uses whatever
        ''' database the executor's connection points at. The default empty condition is passed
        ''' through as is.
        ''' </summary>
        Public Shared Function SearchRowCount(ByVal db As DbExecutor, ByVal tbName As String, Optional ByVal condition As String = "") As Integer
            Dim cmd As String = db.CmdHelper.SearchCount(tbName, condition)
            Return db.ExecuteScalar(cmd)
        End Function

        ''' <summary>
        ''' Opens its own local connection and builds the test-log table name from the project and
        ''' station indexes via TestLogTable.TableName. It passes String.Empty as the database name,
        ''' the same value UtsFilterDbName yields for SQLite.
        ''' </summary>
        Public Shared Sub UtsCreateTestLogTableToLocal(projectIndex As Integer, stationIndex As Integer)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                db.ExecuteNonQuery(TestLogTable.CreateTableString(String.Empty, TestLogTable.TableName(projectIndex, stationIndex), db.DatabaseType))
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Same as the index overload but with a ready table name. The create statement is built
        ''' for db.DatabaseType, the local database type.
        ''' </summary>
        Public Shared Sub UtsCreateTestLogTableToLocal(tbName As String)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                db.ExecuteNonQuery(TestLogTable.CreateTableString(String.Empty, tbName, db.DatabaseType))
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Variant for callers that already hold an open executor, for example inside their own
        ''' transaction; it neither opens nor closes db.
        ''' </summary>
        Public Shared Sub UtsCreateTestLogTableToLocal(db As DbExecutor, tbName As String)
            db.ExecuteNonQuery(TestLogTable.CreateTableString(String.Empty, tbName, db.DatabaseType))
        End Sub

        ''' <summary>
        ''' Returns the names in fieldName that are not columns of tbName. The query with the
        ''' condition "1 = 0" returns no rows, so the DataTable carries only the column schema,
        ''' which is what Columns.Contains checks against. Blank or whitespace names are skipped. A
        ''' name listed twice and missing is returned twice.
        ''' </summary>
        Public Shared Function GetUnExistsColList(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal fieldName As List(Of String)) As List(Of String)
            Dim unExistsCols As List(Of String) = New List(Of String)
            Dim dt As DataTable = db.ExecuteDataTable(db.CmdHelper.DbSearchAll(dbName, tbName, "1 = 0"), True)
            For Each key As String In fieldName
                If (String.IsNullOrWhiteSpace(key)) Then
                    Continue For
                End If
                ' The Then branch is empty: existing columns are simply not added to the result.
                If (dt.Columns.Contains(key)) Then
                Else
                    unExistsCols.Add(key)
                End If
            Next
            Return unExistsCols
        End Function

        ''' <summary>
        ''' Prepares the remote table for a write of field. Each value's length is rounded up by
        ''' GetFiledLength. When the column is missing, or is a string column shorter than the
        ''' value, the remote stored procedure AlterTestLogFiled is called with that length.
        ''' Non-string columns are only logged to the console. A value longer than 2048 characters
        ''' throws for that key, though earlier keys may already have been altered.
        ''' </summary>
        Public Shared Sub CheckTestLogFiledToRemote(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String))
            Dim colType As String
            Dim len As Integer
            Dim dt As DataTable = db.ExecuteDataTable(db.CmdHelper.DbSearchAll(dbName, tbName, "1 = 0"), True)
            ' Keys.ToList iterates a copy of the keys, so the loop does not run on the
            ' dictionary's own enumerator.
            For Each key As String In field.Keys.ToList
                If (String.IsNullOrWhiteSpace(key)) Then
                    Continue For
                End If
                If (dt.Columns.Contains(key)) Then
                    Dim colTypeName As String = dt.Columns(key).DataType.Name
                    ' DataType.Name is the CLR type name, so only columns read back as
                    ' System.String are length-checked.
                    If colTypeName = "String" Then
                        ' Example: a 13-character value against a column of MaxLength 10 is
                        ' widened to varchar(16). A DataColumn whose MaxLength was never set
                        ' reports -1, in which case every value, even an empty one, exceeds it.
                        If field(key).Length > dt.Columns(key).MaxLength Then
                            len = GetFiledLength(field(key).Length)
                            If len = -1 Then
                                Throw New Exception($"字段[{key}] 超过最大长度2048的限制,无法入库!")
                            End If
                            colType = $"varchar({len})"
                            ' The same procedure call is used for both cases here: widening an
                            ' existing column and, below, a column not yet present. The length is
                            ' passed as a quoted string.
                            db.ExecuteNonQuery($"Call `{dbName}`.`AlterTestLogFiled`('{dbName}','{tbName}','{key}','{len}')")
                        End If
                    Else
                        Console.WriteLine(key & ":" & dt.Columns(key).DataType.Name)
                    End If
                Else
                    ' For a missing column, the length comes from the current value, so the first
                    ' value written decides the initial width; an empty value gives 8.
                    len = GetFiledLength(field(key).Length)
                    If len = -1 Then
                        Throw New Exception($"字段[{key}] 超过最大长度4096的限制,无法入库!")
                    End If
                    colType = $"varchar({len})"
                    db.ExecuteNonQuery($"Call `{dbName}`.`AlterTestLogFiled`('{dbName}','{tbName}','{key}','{len}')")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Local counterpart of CheckTestLogFiledToRemote. The rounded length is computed for every
        ''' key before the column is looked at, so any value over 2048 characters throws even when
        ''' the column already exists. Missing columns are added locally as varchar(len). Too-short
        ''' string columns are tolerated only on SQLite and throw on other local database types.
        ''' With saveCache True, each change also queues an AlterTestLogFiled call against
        ''' UtsDb.RemotePrivateDb, so the remote table receives the same change later.
        ''' </summary>
        Public Shared Sub CheckTestLogFiledToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), Optional ByVal saveCache As Boolean = True)
            Dim colType As String
            Dim len As Integer
            Dim dt As DataTable = db.ExecuteDataTable(db.CmdHelper.DbSearchAll(dbName, tbName, "1 = 0"), True)
            For Each key As String In field.Keys.ToList
                If (String.IsNullOrWhiteSpace(key)) Then
                    Continue For
                End If
                len = GetFiledLength(field(key).Length)
                If len = -1 Then
                    Throw New Exception($"字段[{key}] 超过最大长度2048的限制,无法入库!")
                End If
                colType = $"varchar({len})"

                If (dt.Columns.Contains(key)) Then
                    Dim colTypeName As String = dt.Columns(key).DataType.Name
                    If colTypeName = "String" Then
                        If field(key).Length > dt.Columns(key).MaxLength Then
                            ' SQLite does not enforce declared varchar lengths, so the longer
                            ' value can be stored without altering the local column. This branch
                            ' only lets execution continue to the caching step.
                            If db.DatabaseType = DbExecutor.DbTypeEnum.Sqlite Then
                            Else
                                Throw New Exception($"暂未支持[{db.DatabaseType}]该类型数据库，请联系管理员添加支持！")
                            End If
                            If saveCache = True Then
                                ' The cached call always names UtsDb.RemotePrivateDb, independent
                                ' of the dbName argument, which for SQLite is empty anyway after
                                ' UtsFilterDbName.
                                Dim sqlCmd As String = $"Call `{UtsDb.RemotePrivateDb}`.`AlterTestLogFiled`('{UtsDb.RemotePrivateDb}','{tbName}','{key}','{len}')"
                                SaveCmdStringToCacheTable(db, sqlCmd)
                            End If
                        End If
                    Else
                        Console.WriteLine("Other ColName - " & key & ":" & dt.Columns(key).DataType.Name)
                    End If
                Else
                    ' The column type passed here is the varchar(len) computed above from the
                    ' current value.
                    db.ExecuteNonQuery(db.CmdHelper.DbAddCol(dbName, tbName, key, colType, True))
                    If saveCache = True Then
                        Dim sqlCmd As String = $"Call `{UtsDb.RemotePrivateDb}`.`AlterTestLogFiled`('{UtsDb.RemotePrivateDb}','{tbName}','{key}','{len}')"
                        SaveCmdStringToCacheTable(db, sqlCmd)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Maps a value length to a column width that is a multiple of 8, capped at 2048. Examples:
        ''' 0 gives 8, so empty values still get a usable column; 13 gives (13 \ 8 + 1) * 8 = 16; 16
        ''' stays 16; 2048 stays 2048. 2049 gives -1, which the callers turn into an exception.
        ''' </summary>
        Private Shared Function GetFiledLength(len As Integer) As Integer
            Dim resultLen As Integer
            If len = 0 Then
                resultLen = 8
            ElseIf len > 2048 Then
                resultLen = -1
            Else
                If len Mod 8 = 0 Then
                    resultLen = len
                Else
                    ' Integer division, then one more block of 8: for 2047, 2047 \ 8 = 255, so
                    ' (255 + 1) * 8 = 2048, still inside the cap.
                    resultLen = (len \ 8 + 1) * 8
                End If
            End If
            Return resultLen
        End Function

        ''' <summary>
        ''' Opens a remote connection just for this call and resolves the database name for the
        ''' remote type. It then widens or adds columns so the values fit, and upserts by condition.
        ''' Any failure propagates after the Using block disposes the connection.
        ''' </summary>
        Public Shared Sub UtsInsetOrUpdateToRemote(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), ByVal condition As String)
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                ' For a SQLite remote the name becomes empty; for any other type it is passed on
                ' unchanged.
                Dim remoteDb As String = UtsFilterDbName(db.DatabaseType, dbName)
                CheckTestLogFiledToRemote(db, remoteDb, tbName, field)
                InsetOrUpdate(db, remoteDb, tbName, field, condition)
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Insert-only variant of the remote write, with the same column preparation step before
        ''' the insert.
        ''' </summary>
        Public Shared Sub UtsInsertToRemote(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String))
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                Dim remoteDb As String = UtsFilterDbName(db.DatabaseType, dbName)
                CheckTestLogFiledToRemote(db, remoteDb, tbName, field)
                Insert(db, remoteDb, tbName, field)
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Overload for callers that already hold an open remote executor; it does not open or
        ''' close db.
        ''' </summary>
        Public Shared Sub UtsInsertToRemote(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String))
            Dim remoteDb As String = UtsFilterDbName(db.DatabaseType, dbName)
            CheckTestLogFiledToRemote(db, remoteDb, tbName, field)
            Insert(db, remoteDb, tbName, field)
        End Sub

        ''' <summary>
        ''' Update-only remote variant. Column preparation runs before the update, so values longer
        ''' than the current columns still fit.
        ''' </summary>
        Public Shared Sub UtsUpdateToRemote(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), ByVal condition As String)
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                Dim remoteDb As String = UtsFilterDbName(db.DatabaseType, dbName)
                CheckTestLogFiledToRemote(db, remoteDb, tbName, field)
                Update(db, remoteDb, tbName, field, condition)
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Adds each key of field as a local column, using the dictionary value as the column type
        ''' rather than as data. When saveCache is True, the same ADD COLUMN is also built with a
        ''' helper for UtsDb.RemoteDbType against the unfiltered dbName. That text is stored in the
        ''' cache table so the remote schema can catch up.
        ''' </summary>
        Public Shared Sub UtsAddColsToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), Optional ByVal saveCache As Boolean = True)
            Dim localDb = UtsFilterDbName(db.DatabaseType, dbName)
            Dim remoteDb = dbName
            For Each keyValuePair In field
                db.ExecuteNonQuery(db.CmdHelper.DbAddCol(localDb, tbName, keyValuePair.Key, keyValuePair.Value, True))
                If saveCache = False Then
                    Continue For
                End If
                ' The helper is created per column from the remote type, so the cached text
                ' follows the remote database type rather than the local one.
                Dim remoteCmdHelper As DbCmdHelper = DbCmdHelper.CreateCmdHelper(UtsDb.RemoteDbType)
                SaveCmdStringToCacheTable(db, remoteCmdHelper.DbAddCol(remoteDb, tbName, keyValuePair.Key, keyValuePair.Value, True))
            Next
        End Sub

        ''' <summary>
        ''' Local upsert with its own connection. The count uses the filtered local name. The
        ''' db-taking overloads receive the raw dbName (remoteDb) because they filter it themselves
        ''' for the local statement and need the raw one for the cached remote statement.
        ''' </summary>
        Public Shared Sub UtsInsetOrUpdateToLocal(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), ByVal condition As String, Optional ByVal saveCache As Boolean = True)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                Dim localDb As String = UtsFilterDbName(db.DatabaseType, dbName)
                Dim remoteDb As String = dbName
                Dim cmd As String = db.CmdHelper.DbSearchCount(localDb, tbName, condition)
                Dim result As Integer = db.ExecuteScalar(cmd)
                If result > 0 Then
                    UtsUpdateToLocal(db, remoteDb, tbName, field, condition, saveCache)
                Else
                    UtsInsertToLocal(db, remoteDb, tbName, field, saveCache)
                End If
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Opens a local connection and delegates to the executor overload, passing saveCache
        ''' through.
        ''' </summary>
        Public Shared Sub UtsInsertToLocal(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), Optional ByVal saveCache As Boolean = True)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                UtsInsertToLocal(db, dbName, tbName, field, saveCache)
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Order matters. Columns are checked or added first so the insert finds every key; then
        ''' the local insert runs; only then, if saveCache is True, is the remote-dialect insert
        ''' text queued. With saveCache False nothing is cached, which is the path used after a
        ''' successful remote write.
        ''' </summary>
        Public Shared Sub UtsInsertToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), Optional ByVal saveCache As Boolean = True)
            Dim localDb As String = UtsFilterDbName(db.DatabaseType, dbName)
            Dim remoteDb As String = dbName

            CheckTestLogFiledToLocal(db, localDb, tbName, field, saveCache)
            Dim cmd As String = db.CmdHelper.DbInsert(localDb, tbName, field)
            db.ExecuteNonQuery(cmd)

            If saveCache = False Then
                Exit Sub
            End If

            Dim remoteCmdHelper As DbCmdHelper = DbCmdHelper.CreateCmdHelper(UtsDb.RemoteDbType)
            SaveCmdStringToCacheTable(db, remoteCmdHelper.DbInsert(remoteDb, tbName, field))
        End Sub

        ''' <summary>
        ''' Opens a local connection and delegates to the executor overload below.
        ''' </summary>
        Public Shared Sub UtsUpdateToLocal(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), ByVal condition As String, Optional ByVal saveCache As Boolean = True)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                UtsUpdateToLocal(db, dbName, tbName, field, condition, saveCache)
                db.Close()
            End Using
        End Sub


        ''' <summary>
        ''' Gives the database qualifier to use for a store type: String.Empty for SQLite, the given
        ''' name otherwise. Example: (Sqlite, RemotePrivateDb) returns String.Empty, while a
        ''' non-SQLite type with "x" returns "x".
        ''' </summary>
        Public Shared Function UtsFilterDbName(ByVal dbType As DbExecutor.DbTypeEnum, ByVal dbName As String) As String
            If dbType = DbExecutor.DbTypeEnum.Sqlite Then
                Return String.Empty
            End If
            Return dbName
        End Function

        ''' <summary>
        ''' Escapes text with MySqlHelper.EscapeString so it can sit inside a single-quoted literal
        ''' of a cached command. The cache table stores only command text, so those commands cannot
        ''' carry @-parameters. Nothing becomes String.Empty.
        ''' </summary>
        Private Shared Function EscapeRemoteText(ByVal value As String) As String
            If value Is Nothing Then Return String.Empty
            Return Global.MySql.Data.MySqlClient.MySqlHelper.EscapeString(value)
        End Function
        ''' <summary>
        ''' Same sequence as the insert overload: column check first, then the local update with the
        ''' filtered name. If saveCache is True, the remote-dialect update with the raw dbName and
        ''' the same condition is queued.
        ''' </summary>
        Public Shared Sub UtsUpdateToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), ByVal condition As String, Optional ByVal saveCache As Boolean = True)

            Dim localDb As String = UtsFilterDbName(db.DatabaseType, dbName)
            Dim remoteDb As String = dbName

            CheckTestLogFiledToLocal(db, localDb, tbName, field, saveCache)
            Dim cmd As String = db.CmdHelper.DbUpdate(localDb, tbName, field, condition)
            db.ExecuteNonQuery(cmd)

            If saveCache = False Then
                Exit Sub
            End If

            Dim remoteCmdHelper As DbCmdHelper = DbCmdHelper.CreateCmdHelper(UtsDb.RemoteDbType)
            SaveCmdStringToCacheTable(db, remoteCmdHelper.DbUpdate(remoteDb, tbName, field, condition))
        End Sub

        ''' <summary>
        ''' Stores commandText as one row of LocalPrivate.CacheTable with the current time and
        ''' IsUpload False. The three parameter names are the column names themselves, which lets
        ''' InsertParam pair each column with its parameter. ClearDbParameter discards any
        ''' parameters already on db, so callers must run their own parameterised statements before
        ''' calling this. A failing insert is logged and swallowed, so it never aborts the caller or
        ''' its transaction.
        ''' </summary>
        Public Shared Sub SaveCmdStringToCacheTable(ByVal db As DbExecutor, ByVal commandText As String)
            Dim paramName As String
            Dim colNames As List(Of String) = New List(Of String)

            db.ClearDbParameter()
            paramName = $"{LocalPrivate.CacheTable.ColNamesEnum.DateTime}"
            colNames.Add(paramName)
            ' The time is bound as a string formatted "yyyy-MM-dd HH:mm:ss" even though the
            ' parameter type is DateTime.
            db.AddDbParameter(DbType.DateTime, paramName, $"{Now:yyyy-MM-dd HH:mm:ss}")

            paramName = $"{LocalPrivate.CacheTable.ColNamesEnum.SqlCmd}"
            colNames.Add(paramName)
            db.AddDbParameter(DbType.AnsiString, paramName, commandText)

            paramName = $"{LocalPrivate.CacheTable.ColNamesEnum.IsUpload}"
            colNames.Add(paramName)
            db.AddDbParameter(DbType.Boolean, paramName, False)
            Try
                db.ExecuteNonQuery(db.CmdHelper.InsertParam(LocalPrivate.CacheTable.TableName, colNames))
            Catch ex As Exception
                Console.WriteLine($"SaveCmdStringToCacheTable DbType:{db.DatabaseType} Error:{ex.Message}")
                '保存到本地缓存也失败，不再处理
            End Try
        End Sub

        ''' <summary>
        ''' Convenience overload that opens a local connection only to store one cached command.
        ''' </summary>
        Public Shared Sub SaveCmdStringToCacheTable(ByVal commandText As String)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                SaveCmdStringToCacheTable(db, commandText)
                db.Close()
            End Using
        End Sub

        Public Shared Function SearchProjectIndex(ByVal db As DbExecutor, ByVal dbName As String, ByVal projectName As String) As Integer
            Dim tbName As String = ProjectTable.TableName
            Dim fields As String = $"`{ProjectTable.ColNames.ID}`"
            Dim condition As String = $"`{ProjectTable.ColNames.ProjectName}` = @projectName"
            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "projectName", projectName)
            Return db.ExecuteScalar(db.CmdHelper.DbSearch(dbName, fields, tbName, condition))
        End Function

        ''' <summary>
        ''' Looks up a station ID within one project. projectIndex is an Integer, so it is written
        ''' into the condition directly, while the station name is bound as a parameter.
        ''' </summary>
        Public Shared Function SearchStationIndex(ByVal db As DbExecutor, ByVal dbName As String, ByVal projectIndex As Integer, ByVal stationName As String) As Integer
            Dim tbName As String = StationListTable.TableName
            Dim fields As String = $"`{StationListTable.ColNames.ID}`"
            Dim condition As String = $"`{StationListTable.ColNames.ProjectID}` = {projectIndex} and `{StationListTable.ColNames.StationName}` = @stationName"
            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "stationName", stationName)
            Return db.ExecuteScalar(db.CmdHelper.DbSearch(dbName, fields, tbName, condition))
        End Function
        ''' <summary>
        ''' Same lookup as the dbName overload but through Search, which takes no database name, so
        ''' it runs in the connection's default database.
        ''' </summary>
        Public Shared Function SearchProjectIndex(ByVal db As DbExecutor, ByVal projectName As String) As Integer
            Dim tbName As String = ProjectTable.TableName
            Dim fields As String = $"`{ProjectTable.ColNames.ID}`"
            Dim condition As String = $"`{ProjectTable.ColNames.ProjectName}` = @projectName"
            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "projectName", projectName)
            Return db.ExecuteScalar(db.CmdHelper.Search(fields, tbName, condition))
        End Function

        ''' <summary>
        ''' Station lookup without a database name, mirroring the overload above.
        ''' </summary>
        Public Shared Function SearchStationIndex(ByVal db As DbExecutor, ByVal projectIndex As Integer, ByVal stationName As String) As Integer
            Dim tbName As String = StationListTable.TableName
            Dim fields As String = $"`{StationListTable.ColNames.ID}`"
            Dim condition As String = $"`{StationListTable.ColNames.ProjectID}` = {projectIndex} and `{StationListTable.ColNames.StationName}` = @stationName"
            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "stationName", stationName)
            Return db.ExecuteScalar(db.CmdHelper.Search(fields, tbName, condition))
        End Function

        Public Shared Function SearchStationIndex(ByVal db As DbExecutor, ByVal projectName As String, ByVal stationName As String) As Integer
            Return SearchStationIndex(db, SearchProjectIndex(db, projectName), stationName)
        End Function

        ''' <summary>
        ''' Remote-first upsert. When the network is up: remote, then local without caching. When it
        ''' is down: local with caching. No exception is caught here, so a remote failure propagates
        ''' and the local write does not run.
        ''' </summary>
        Public Shared Sub UtsInsertOrUpdate(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), ByVal condition As String)
            If CanConnectToRemote() Then
                UtsInsetOrUpdateToRemote(dbName, tbName, field, condition)
                UtsInsetOrUpdateToLocal(dbName, tbName, field, condition, False)
            Else
                UtsInsetOrUpdateToLocal(dbName, tbName, field, condition, True)
            End If
        End Sub

        ''' <summary>
        ''' Insert with the same remote-first, local-second pattern as UtsInsertOrUpdate.
        ''' </summary>
        Public Shared Sub UtsInsert(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String))
            If CanConnectToRemote() Then
                UtsInsertToRemote(dbName, tbName, field)
                UtsInsertToLocal(dbName, tbName, field, False)
            Else
                UtsInsertToLocal(dbName, tbName, field, True)
            End If
        End Sub

        ''' <summary>
        ''' Update with the same remote-first, local-second pattern.
        ''' </summary>
        Public Shared Sub UtsUpdate(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), ByVal condition As String)
            If CanConnectToRemote() Then
                UtsUpdateToRemote(dbName, tbName, field, condition)
                UtsUpdateToLocal(dbName, tbName, field, condition, False)
            Else
                UtsUpdateToLocal(dbName, tbName, field, condition, True)
            End If
        End Sub

        Public Shared Function UtsGetUserInfo(ByVal userAccount As String, ByVal userPassword As String) As DataTable
            Dim dt As DataTable
            Dim tbName As String = UserListTable.TableName
            Dim pwdmd5 As String = Md5.GetStringMd5(Md5.GetStringMd5(userPassword))
            Dim condition As String = "UserName = @user And Password = @pwd"
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                db.AddDbParameter(DbType.AnsiString, "user", userAccount)
                db.AddDbParameter(DbType.AnsiString, "pwd", pwdmd5)
                dt = db.ExecuteDataTable(db.CmdHelper.SearchAll(tbName, condition), True)
                db.Close()
            End Using

            If dt.Rows.Count <> 0 Then
                Return dt
            End If

            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                db.AddDbParameter(DbType.AnsiString, "user", userAccount)
                db.AddDbParameter(DbType.AnsiString, "pwd", pwdmd5)
                dt = db.ExecuteDataTable(db.CmdHelper.DbSearchAll(UtsDb.RemotePublicDb, tbName, condition), True)
                db.Close()
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Inserts a record into tbName of UtsDb.RemotePrivateDb: remote first when online,
        ''' otherwise locally with the remote insert cached.
        ''' </summary>
        Public Shared Sub SaveTestRecord(ByVal tbName As String, ByVal field As Dictionary(Of String, String))
            If CanConnectToRemote() Then
                UtsInsertToRemote(UtsDb.RemotePrivateDb, tbName, field)
                UtsInsertToLocal(UtsDb.RemotePrivateDb, tbName, field, False)
            Else
                UtsInsertToLocal(UtsDb.RemotePrivateDb, tbName, field, True)
            End If
        End Sub

        ''' <summary>
        ''' Registers the DUT serial in the remote SN list, but only for stations whose SnType is
        ''' Test. An existing row with the same barcode and the Test type stops the call, so
        ''' repeated tests do not create duplicates. Otherwise the procedure AlterSnListBarcode is
        ''' called with -1, -1, the project index, the barcode parameter and the type code.
        ''' </summary>
        Public Shared Sub InsertBarcodeToRemote(ByVal db As DbExecutor, ByVal dbName As String, ByVal station As ProcessStation, ByVal result As TestResult)
            If Not (station.SnType = ProcessStation.SnTypeEnum.Test) Then
                Exit Sub
            End If

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "barcode", result.DUT_SN)
            Dim condition As String = $"`{SnListTable.ColNames.BarCode}` = @barcode and `{SnListTable.ColNames.SnType}` = " & CInt(ProcessStation.SnTypeEnum.Test)
            Dim cmd As String = db.CmdHelper.DbSearchCount(dbName, SnListTable.TableName, condition)
            If db.ExecuteScalar(cmd) > 0 Then Exit Sub
            Dim snTypeStr = "0"
            ' After the guard above, SnType is Test, so this yields "2"; the codes 0 to 3 follow
            ' the order None, Auto, Test, Excel.
            Select Case station.SnType
                Case ProcessStation.SnTypeEnum.None
                    snTypeStr = "0"
                Case ProcessStation.SnTypeEnum.Auto
                    snTypeStr = "1"
                Case ProcessStation.SnTypeEnum.Test
                    snTypeStr = "2"
                Case ProcessStation.SnTypeEnum.Excel
                    snTypeStr = "3"
                Case Else
                    snTypeStr = "0"
            End Select
            ' The barcode is still the @barcode parameter bound above, so no parameter reset may
            ' happen between the count and this call.
            cmd = $"Call {dbName}.AlterSnListBarcode(-1,-1,{station.ParentProject.Index},@barcode,'{snTypeStr}')"
            db.ExecuteNonQuery(cmd)
        End Sub

        ''' <summary>
        ''' Local counterpart of InsertBarcodeToRemote. It ignores dbName and always addresses the
        ''' local SN list with an empty database name. A new row gets the project index, barcode,
        ''' creation and update time, type code, and -1 for both order IDs. With saveCache True, the
        ''' remote AlterSnListBarcode call is queued with the barcode escaped into a literal.
        ''' </summary>
        Public Shared Sub InsertBarcodeToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal station As ProcessStation, ByVal result As TestResult, Optional ByVal saveCache As Boolean = True)
            If Not (station.SnType = ProcessStation.SnTypeEnum.Test) Then
                Exit Sub
            End If

            Dim snTypeStr = "0"
            Select Case station.SnType
                Case ProcessStation.SnTypeEnum.None
                    snTypeStr = "0"
                Case ProcessStation.SnTypeEnum.Auto
                    snTypeStr = "1"
                Case ProcessStation.SnTypeEnum.Test
                    snTypeStr = "2"
                Case ProcessStation.SnTypeEnum.Excel
                    snTypeStr = "3"
                Case Else
                    snTypeStr = "0"
            End Select

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "barcode", result.DUT_SN)
            ' Here the type is compared as the quoted code string, '2', rather than as an integer.
            Dim condition As String = $"`{SnListTable.ColNames.BarCode}` = @barcode and `{SnListTable.ColNames.SnType}` = '{snTypeStr}'"
            Dim cmd As String = db.CmdHelper.DbSearchCount("", SnListTable.TableName, condition)
            If db.ExecuteScalar(cmd) > 0 Then Exit Sub

            Dim field As Dictionary(Of String, String) = New Dictionary(Of String, String)

            field.Add($"{SnListTable.ColNames.ProductID}", station.ParentProject.Index.ToString)
            field.Add($"{SnListTable.ColNames.BarCode}", result.DUT_SN)
            ' Now is read separately for the two time fields, both formatted "yyyy-MM-dd
            ' HH:mm:ss".
            field.Add($"{SnListTable.ColNames.CreateTime}", $"{Now:yyyy-MM-dd HH:mm:ss}")
            field.Add($"{SnListTable.ColNames.UpdateTime}", $"{Now:yyyy-MM-dd HH:mm:ss}")
            field.Add($"{SnListTable.ColNames.SnType}", snTypeStr)
            field.Add($"{SnListTable.ColNames.OrderID}", "-1")
            field.Add($"{SnListTable.ColNames.OrderInternalID}", "-1")

            cmd = db.CmdHelper.DbInsert("", SnListTable.TableName, field)
            db.ExecuteNonQuery(cmd)

            If saveCache = True Then
                cmd = $"Call {UtsDb.RemotePrivateDb}.AlterSnListBarcode(-1,-1,{station.ParentProject.Index},'{EscapeRemoteText(result.DUT_SN)}','{snTypeStr}')"
                SaveCmdStringToCacheTable(db, cmd)
            End If
        End Sub

        ''' <summary>
        ''' Records one station's test outcome for a serial on the remote SN list via the
        ''' UpdateSnListBarcode procedure, then notifies the app form with a SnListChanged message.
        ''' SnListOrder is passed as the second argument, and the result flag is 1 for Pass and 0
        ''' otherwise. The message is sent before the caller's transaction is committed.
        ''' </summary>
        Public Shared Sub UpdateSnListTableToRemote(ByVal db As DbExecutor, ByVal dbName As String, ByVal station As ProcessStation, ByVal result As TestResult)
            Dim testTime As String
            Dim resultFlag As Integer
            Dim a1String As String
            Dim internolNo As String
            Dim cmdtext As String

            testTime = $"{result.StartTime:yyyy-MM-dd HH:mm:ss}"
            resultFlag = IIf(result.TestResult = TestResult.TestResultEnum.Pass, 1, 0)
            a1String = ""
            internolNo = "-1"

            If station.StationType = ProcessStation.StationTypeEnum.Assem Then
                ' Assembly stations must carry an "AssemblySn" custom record; its value is passed
                ' as @a1String.
                a1String = result.CustomRecord("AssemblySn")
            End If

            cmdtext = $"Call `{dbName}`.`UpdateSnListBarcode`(@barcode,{station.SnListOrder},'{testTime}',{resultFlag},@a1String);"
            ' Only a passing result with an OrderID record switches to the _MO procedure, which
            ' takes the order ID as an extra trailing argument. Both conditions are evaluated,
            ' since And does not short-circuit.
            If (result.CustomRecord.ContainsKey("OrderID") And result.TestResult = TestResult.TestResultEnum.Pass) Then
                internolNo = result.CustomRecord("OrderID")
                cmdtext = $"Call `{dbName}`.`UpdateSnListBarcode_MO`(@barcode,{station.SnListOrder},'{testTime}',{resultFlag},@a1String,{internolNo});"
            End If

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "barcode", result.DUT_SN)
            ' If(a1String, String.Empty) keeps a Nothing custom record from binding a null
            ' parameter.
            db.AddDbParameter(DbType.AnsiString, "a1String", If(a1String, String.Empty))
            db.ExecuteNonQuery(cmdtext)

            Dim AppFormSingleton As UtsAppForm = UtsAppForm.CreateSingleton()
            Dim AppMsg As Dictionary(Of String, String) = New Dictionary(Of String, String)

            AppMsg.Add("DB", dbName)
            AppMsg.Add("Barcode", result.DUT_SN)
            AppMsg.Add("SnListOrder", station.SnListOrder.ToString)
            AppMsg.Add("StartTime", testTime)
            AppMsg.Add("Result", resultFlag.ToString)
            AppMsg.Add("A1String", a1String)
            AppFormSingleton.SendAppMsg(TaskJsonParam.AppMsgTypes.SnListChanged, AppMsg)
        End Sub

        ''' <summary>
        ''' Local stage update on the SN list. The SET clause names the column pair chosen by
        ''' SnListOrder: for SnListOrder 2 and a pass it begins `S2` = start time, `Result2` = 1.
        ''' Assembly stations also set AssemblySn and AssemblyTime, and a passing result with an
        ''' OrderID also sets OrderInternalID. Rows are matched by project index and barcode. Only
        ''' with saveCache True is the remote procedure call queued and the SnListChanged message
        ''' sent from here.
        ''' </summary>
        Public Shared Sub UpdateSnListTableToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal station As ProcessStation, ByVal result As TestResult, Optional ByVal saveCache As Boolean = True)
            Dim testTime As String
            Dim resultFlag As Integer
            Dim filedTarget As String
            Dim filedCondition As String
            Dim a1String As String
            Dim orderID As String
            Dim cmd As String
            Dim dbFilter As String

            testTime = $"{result.StartTime:yyyy-MM-dd HH:mm:ss}"
            resultFlag = IIf(result.TestResult = TestResult.TestResultEnum.Pass, 1, 0)
            a1String = ""
            dbFilter = UtsFilterDbName(db.DatabaseType, dbName)
            filedTarget = $"`S{station.SnListOrder}` = '{testTime}',`Result{station.SnListOrder}` = {resultFlag}"
            orderID = "-1"

            If (station.StationType = ProcessStation.StationTypeEnum.Assem) Then
                a1String = result.CustomRecord("AssemblySn")
                filedTarget = filedTarget & $",`{SnListTable.ColNames.AssemblySn}` = '{a1String}',`{SnListTable.ColNames.AssemblyTime}` = '{testTime}'"
            End If
            If (result.CustomRecord.ContainsKey("OrderID") And result.TestResult = TestResult.TestResultEnum.Pass) Then
                orderID = result.CustomRecord("OrderID")
                ' OrderInternalID is bound through @orderID; that parameter is added below in
                ' every case, even when the clause does not use it.
                filedTarget = filedTarget & $",`{SnListTable.ColNames.OrderInternalID}` = @orderID"
            End If
            filedCondition = $"`{SnListTable.ColNames.ProductID}` = '{station.ParentProject.Index}' and `{SnListTable.ColNames.BarCode}` = @barcode"
            cmd = db.CmdHelper.DbUpdate(dbFilter, SnListTable.TableName, filedTarget, filedCondition)
            ' Parameters are cleared and rebound after DbUpdate built the text, so @barcode and
            ' @orderID are the only parameters present when it runs.
            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "barcode", result.DUT_SN)
            db.AddDbParameter(DbType.AnsiString, "orderID", orderID)
            db.ExecuteNonQuery(cmd)

            If saveCache = True Then
                cmd = $"Call `{UtsDb.RemotePrivateDb}`.`UpdateSnListBarcode`('{EscapeRemoteText(result.DUT_SN)}',{station.SnListOrder},'{testTime}',{resultFlag},'{EscapeRemoteText(a1String)}');"
                ' The cached call switches to UpdateSnListBarcode_MO whenever an OrderID record
                ' exists, regardless of the test result, and that variant is addressed to dbName.
                If (result.CustomRecord.ContainsKey("OrderID") = True) Then
                    orderID = result.CustomRecord("OrderID")
                    cmd = $"Call `{dbName}`.`UpdateSnListBarcode_MO`('{EscapeRemoteText(result.DUT_SN)}',{station.SnListOrder},'{testTime}',{resultFlag},'{EscapeRemoteText(a1String)}',{orderID});"
                End If
                SaveCmdStringToCacheTable(db, cmd)
                Dim AppFormSingleton As UtsAppForm = UtsAppForm.CreateSingleton()
                Dim AppMsg As Dictionary(Of String, String) = New Dictionary(Of String, String)

                AppMsg.Add("DB", dbName)
                AppMsg.Add("Barcode", result.DUT_SN)
                AppMsg.Add("SnListOrder", station.SnListOrder.ToString)
                AppMsg.Add("StartTime", testTime)
                AppMsg.Add("Result", resultFlag.ToString)
                AppMsg.Add("A1String", a1String)
                AppFormSingleton.SendAppMsg(TaskJsonParam.AppMsgTypes.SnListChanged, AppMsg)
            End If
        End Sub

        Public Shared Sub UpdateSnListTableToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal filedNames As List(Of String), ByVal filedValues As List(Of String), Optional ByVal saveCache As Boolean = True)

        End Sub

        Public Shared Sub UpdateLocalSnList(ByVal barcode As String, ByVal snListOrder As String, ByVal timeString As String, ByVal result As String, ByVal a1String As String)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                Dim filed As String = $"`S{snListOrder}` = @timeString,`Result{snListOrder}` = {result}"
                db.ClearDbParameter()
                db.AddDbParameter(DbType.AnsiString, "timeString", If(timeString, String.Empty))
                If String.IsNullOrEmpty(a1String) = False Then
                    filed = filed & $",`{SnListTable.ColNames.AssemblySn}` = @a1String,`{SnListTable.ColNames.AssemblyTime}` = @timeString"
                    db.AddDbParameter(DbType.AnsiString, "a1String", a1String)
                End If
                Dim condition As String = $"`{SnListTable.ColNames.BarCode}` = @barcode"
                db.AddDbParameter(DbType.AnsiString, "barcode", If(barcode, String.Empty))
                Dim cmd As String = db.CmdHelper.DbUpdate("", SnListTable.TableName, filed, condition)
                db.ExecuteNonQuery(cmd)
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Moves an internal order to ProductionPlan when a station with ArtworkOrder 1 tests one
        ''' of its units. OrderID -1 means the result belongs to no order. The manager from
        ''' CreateManager is reinitialised only when it holds a different order, so consecutive
        ''' units of one order reuse its state. If the status is already past SnRules nothing
        ''' changes. Otherwise the remote row and the manager's OrderStatus are set, and the data
        ''' service is asked to clear its cache.
        ''' </summary>
        Public Shared Sub UpdateInternalOrderTableToRemote(ByVal db As DbExecutor, ByVal dbName As String, ByVal station As ProcessStation, ByVal result As TestResult)
            If result.OrderID = -1 Then Exit Sub
            Dim orderManager As InternalOrderManager = InternalOrderManager.CreateManager()
            If (orderManager.ID <> result.OrderID) Then
                orderManager.Initialize(result.OrderID)
            End If
            Dim cmd As String
            Dim field As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Dim condition As String = $"`{OrderInternalTable.ColNames.ID}` = {result.OrderID}"
            If (station.ArtworkOrder = 1) Then
                ' The comparison uses the numeric order of OrderStatusEnum: only statuses up to
                ' and including SnRules are advanced.
                If (orderManager.OrderStatus > OrderStatusEnum.SnRules) Then Exit Sub
                field.Add($"{OrderInternalTable.ColNames.OrderStatus}", CInt(OrderStatusEnum.ProductionPlan).ToString)
                cmd = db.CmdHelper.DbUpdate(dbName, OrderInternalTable.TableName, field, condition)
                db.ExecuteNonQuery(cmd)
                ' The in-memory status is set right after the statement runs, before the caller
                ' commits, so later units of the same order skip the update.
                orderManager.OrderStatus = OrderStatusEnum.ProductionPlan
                Try
                    ' The cache-clearing request is outside the database work; its failure is only
                    ' logged, so it never rolls back the status change.
                    GetData("http://data-service.example/api/Common/ClearCache")
                Catch ex As Exception
                    Console.WriteLine($"更新缓存数据失败,{ex.Message}")
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Local counterpart of UpdateInternalOrderTableToRemote with the same guards. Instead of
        ''' calling the data service, it queues the same update when saveCache is True, built for
        ''' the remote database type against the raw dbName.
        ''' </summary>
        Public Shared Sub UpdateInternalOrderTableToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal station As ProcessStation, ByVal result As TestResult, Optional ByVal saveCache As Boolean = True)
            If result.OrderID = -1 Then Exit Sub
            Dim orderManager As InternalOrderManager = InternalOrderManager.CreateManager()
            If (orderManager.ID <> result.OrderID) Then
                orderManager.Initialize(result.OrderID)
            End If
            Dim localDb As String = UtsFilterDbName(db.DatabaseType, dbName)
            Dim remoteDb As String = dbName
            Dim cmd As String
            Dim field As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Dim condition As String = $"`{OrderInternalTable.ColNames.ID}` = {result.OrderID}"
            If (station.ArtworkOrder = 1) Then
                If (orderManager.OrderStatus > OrderStatusEnum.SnRules) Then Exit Sub
                field.Add($"{OrderInternalTable.ColNames.OrderStatus}", CInt(OrderStatusEnum.ProductionPlan).ToString)
                cmd = db.CmdHelper.DbUpdate(localDb, OrderInternalTable.TableName, field, condition)
                db.ExecuteNonQuery(cmd)
                orderManager.OrderStatus = OrderStatusEnum.ProductionPlan
                If saveCache = True Then
                    Dim remoteCmdHelper As DbCmdHelper = DbCmdHelper.CreateCmdHelper(UtsDb.RemoteDbType)
                    cmd = remoteCmdHelper.DbUpdate(remoteDb, OrderInternalTable.TableName, field, condition)
                    SaveCmdStringToCacheTable(db, cmd)
                End If
            End If
        End Sub

        Public Shared Sub UpdateUniqueTestLogToRemote(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal result As TestResult)
            Dim field As Dictionary(Of String, String) = result.ToStringDictionary
            CheckTestLogFiledToRemote(db, dbName, tbName, field)
            Dim sqlCmd As String
            Dim condition As String = $"`{TestLogTable.ColNames.DUT_SN}` = @barcode"
            sqlCmd = db.CmdHelper.DbDeleteRows(dbName, tbName, condition)
            sqlCmd = sqlCmd & db.CmdHelper.DbInsert(dbName, tbName, field)
            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "barcode", result.DUT_SN)
            db.ExecuteNonQuery(sqlCmd)
        End Sub

        ''' <summary>
        ''' Appends a new remote test-log row without removing earlier ones for the same serial;
        ''' columns are prepared first so every key of the result fits.
        ''' </summary>
        Public Shared Sub UpdateTestLogToRemote(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal result As TestResult)
            Dim field As Dictionary(Of String, String) = result.ToStringDictionary
            CheckTestLogFiledToRemote(db, dbName, tbName, field)
            Dim sqlCmd As String = db.CmdHelper.DbInsert(dbName, tbName, field)
            db.ExecuteNonQuery(sqlCmd)
        End Sub

        Public Shared Sub UpdateUniqueTestLogToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal result As TestResult, Optional ByVal saveCache As Boolean = True)
            Dim field As Dictionary(Of String, String) = result.ToStringDictionary
            Dim localDb As String = UtsFilterDbName(db.DatabaseType, dbName)
            Dim remoteDb As String = dbName
            CheckTestLogFiledToLocal(db, localDb, tbName, field, saveCache)
            Dim sqlCmd As String
            Dim condition As String = $"`{TestLogTable.ColNames.DUT_SN}` = @barcode"
            sqlCmd = db.CmdHelper.DbDeleteRows(localDb, tbName, condition)
            sqlCmd = sqlCmd & db.CmdHelper.DbInsert(localDb, tbName, field)
            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, "barcode", result.DUT_SN)
            db.ExecuteNonQuery(sqlCmd)

            If saveCache = False Then
                Exit Sub
            End If

            Dim remoteCmdHelper As DbCmdHelper = DbCmdHelper.CreateCmdHelper(UtsDb.RemoteDbType)
            Dim remoteCondition As String = $"`{TestLogTable.ColNames.DUT_SN}` = '{EscapeRemoteText(result.DUT_SN)}'"
            sqlCmd = remoteCmdHelper.DbDeleteRows(remoteDb, tbName, remoteCondition)
            sqlCmd = sqlCmd & remoteCmdHelper.DbInsert(remoteDb, tbName, field)
            SaveCmdStringToCacheTable(db, sqlCmd)
        End Sub

        ''' <summary>
        ''' Appends a local test-log row after the column check and, with saveCache True, queues the
        ''' same insert built for the remote database type.
        ''' </summary>
        Public Shared Sub UpdateTestLogToLocal(ByVal db As DbExecutor, ByVal dbName As String, ByVal tbName As String, ByVal result As TestResult, Optional ByVal saveCache As Boolean = True)
            Dim field As Dictionary(Of String, String) = result.ToStringDictionary
            Dim localDb As String = UtsFilterDbName(db.DatabaseType, dbName)
            Dim remoteDb As String = dbName
            CheckTestLogFiledToLocal(db, localDb, tbName, field, saveCache)
            Dim sqlCmd As String = db.CmdHelper.DbInsert(localDb, tbName, field)
            db.ExecuteNonQuery(sqlCmd)

            If saveCache = False Then
                Exit Sub
            End If
            Dim remoteCmdHelper As DbCmdHelper = DbCmdHelper.CreateCmdHelper(UtsDb.RemoteDbType)
            sqlCmd = remoteCmdHelper.DbInsert(remoteDb, tbName, field)
            SaveCmdStringToCacheTable(db, sqlCmd)

        End Sub

        ''' <summary>
        ''' Writes a result to the remote store in one transaction. The test log comes first; then,
        ''' for stations with an SN type, come the barcode registration, stage update and order
        ''' status. A failed open, or any failure inside the block, returns False (after rollback
        ''' for the latter) instead of throwing. The callers read False as the signal to cache
        ''' locally.
        ''' </summary>
        Public Shared Function SaveTestLogToRemote(ByVal dbName As String, ByVal tbName As String, ByVal station As ProcessStation, ByVal result As TestResult) As Boolean
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                Try
                    db.Open()
                Catch ex As Exception
                    Console.WriteLine($"Open remote db error,{ex.Message}")
                    Return False
                End Try

                Dim transaction As DbTransaction = db.BeginTransaction()
                Try

                    UpdateTestLogToRemote(db, dbName, tbName, result)

                    ' Stations with SnType None only log the test; the SN list and order tables
                    ' are left untouched.
                    If (station.SnType <> ProcessStation.SnTypeEnum.None) Then
                        InsertBarcodeToRemote(db, dbName, station, result)
                        UpdateSnListTableToRemote(db, dbName, station, result)
                        UpdateInternalOrderTableToRemote(db, dbName, station, result)
                    End If
                Catch ex As Exception
                    Console.WriteLine($"save remote db error,{ex.Message}")
                    transaction.Rollback()
                    db.Close()
                    Return False
                End Try

                ' Commit is reached only when every step above succeeded.
                transaction.Commit()
                db.Close()
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Unique-row variant of SaveTestLogToRemote: the test log keeps one row per serial. The
        ''' filtered name goes to the test-log and SN-list steps, while the barcode and order steps
        ''' receive dbName unchanged.
        ''' </summary>
        Public Shared Function SaveUniqueTestLogToRemote(ByVal dbName As String, ByVal tbName As String, ByVal station As ProcessStation, ByVal result As TestResult) As Boolean
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                Try
                    db.Open()
                Catch ex As Exception
                    Console.WriteLine($"Open remote db error,{ex.Message}")
                    Return False
                End Try
                Dim remoteDb As String = UtsFilterDbName(db.DatabaseType, dbName)

                Dim transaction As DbTransaction = db.BeginTransaction()
                Try
                    UpdateUniqueTestLogToRemote(db, remoteDb, tbName, result)
                    If (station.SnType <> ProcessStation.SnTypeEnum.None) Then
                        InsertBarcodeToRemote(db, dbName, station, result)
                        UpdateSnListTableToRemote(db, remoteDb, station, result)
                        UpdateInternalOrderTableToRemote(db, dbName, station, result)
                    End If
                Catch ex As Exception
                    Console.WriteLine($"Save unique remote db error,{ex.Message}")
                    transaction.Rollback()
                    db.Close()
                    Return False
                End Try

                transaction.Commit()
                db.Close()
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Local transaction for the same steps as SaveTestLogToRemote. Unlike the remote version
        ''' it throws on failure: an open error or any step error becomes a new Exception carrying
        ''' only the original message. saveCache is forwarded to every step, so either all of them
        ''' queue remote commands or none do.
        ''' </summary>
        Public Shared Sub SaveTestLogToLocal(ByVal dbName As String, ByVal tbName As String, ByVal station As ProcessStation, ByVal result As TestResult, Optional ByVal saveCache As Boolean = True)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                Dim transaction As DbTransaction
                Try
                    db.Open()
                Catch ex As Exception
                    Throw New Exception($"Open local db error,{ex.Message}")
                End Try
                transaction = db.BeginTransaction()

                Try
                    UpdateTestLogToLocal(db, dbName, tbName, result, saveCache)
                    If (station.SnType <> ProcessStation.SnTypeEnum.None) Then
                        InsertBarcodeToLocal(db, dbName, station, result, saveCache)
                        UpdateSnListTableToLocal(db, dbName, station, result, saveCache)
                        UpdateInternalOrderTableToLocal(db, dbName, station, result, saveCache)
                    End If
                Catch ex As Exception
                    ' Rollback and close errors are swallowed, so the step's own error message is
                    ' the one rethrown.
                    Try
                        transaction.Rollback()
                        db.Close()
                    Catch err As Exception
                    End Try
                    Throw New Exception($"Save test log error,{ex.Message}")
                End Try

                transaction.Commit()
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Local transaction for the unique-row variant, with the same failure handling as
        ''' SaveTestLogToLocal.
        ''' </summary>
        Public Shared Sub SaveUniqueTestLogToLocal(ByVal dbName As String, ByVal tbName As String, ByVal station As ProcessStation, ByVal result As TestResult, Optional ByVal saveCache As Boolean = True)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                Dim transaction As DbTransaction
                Try
                    db.Open()
                Catch ex As Exception
                    Throw New Exception($"Open local db error,{ex.Message}")
                End Try
                transaction = db.BeginTransaction()

                Try
                    UpdateUniqueTestLogToLocal(db, dbName, tbName, result, saveCache)
                    If (station.SnType <> ProcessStation.SnTypeEnum.None) Then
                        InsertBarcodeToLocal(db, dbName, station, result, saveCache)
                        UpdateSnListTableToLocal(db, dbName, station, result, saveCache)
                        UpdateInternalOrderTableToLocal(db, dbName, station, result, saveCache)
                    End If
                Catch ex As Exception
                    Try
                        transaction.Rollback()
                        db.Close()
                    Catch err As Exception

                    End Try
                    Throw New Exception($"Save unique test log error,{ex.Message}")
                End Try

                transaction.Commit()
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Entry point for saving a test result with one log row per serial; a blank DUT_SN saves
        ''' nothing. The remote result decides local caching: a False return or an exception from
        ''' the remote save sets saveRemoteError. That flag is passed as saveCache, so the local
        ''' write then queues the remote commands. Local failures are not caught and reach the
        ''' caller.
        ''' </summary>
        Public Shared Sub SaveUniqueTestLog(ByVal tbName As String, ByVal station As ProcessStation, ByVal result As TestResult)
            If String.IsNullOrWhiteSpace(result.DUT_SN) Then
                Exit Sub
            End If

            Dim saveRemoteError As Boolean
            If CanConnectToRemote() Then
                Try
                    saveRemoteError = Not SaveUniqueTestLogToRemote(UtsDb.RemotePrivateDb, tbName, station, result)
                Catch ex As Exception
                    saveRemoteError = True
                    Console.WriteLine($"SaveUniqueTestLogToRemote Error:{ex.Message}")
                End Try
                ' The local write runs on both branches, so the local store gets each result
                ' whether or not the remote one does.
                SaveUniqueTestLogToLocal(UtsDb.RemotePrivateDb, tbName, station, result, saveRemoteError)
            Else
                saveRemoteError = True
                SaveUniqueTestLogToLocal(UtsDb.RemotePrivateDb, tbName, station, result, saveRemoteError)
            End If
        End Sub

        ''' <summary>
        ''' Same flow as SaveUniqueTestLog, but it appends test-log rows instead of replacing the
        ''' serial's row.
        ''' </summary>
        Public Shared Sub SaveTestLog(ByVal tbName As String, ByVal station As ProcessStation, ByVal result As TestResult)
            If String.IsNullOrWhiteSpace(result.DUT_SN) Then
                Exit Sub
            End If
            Dim saveRemoteError As Boolean
            If CanConnectToRemote() Then
                Try
                    saveRemoteError = Not SaveTestLogToRemote(UtsDb.RemotePrivateDb, tbName, station, result)
                Catch ex As Exception
                    Console.WriteLine($"Save TestLogToRemote Error:{ex.Message}")
                    saveRemoteError = True
                End Try
                SaveTestLogToLocal(UtsDb.RemotePrivateDb, tbName, station, result, saveRemoteError)
            Else
                saveRemoteError = True
                SaveTestLogToLocal(UtsDb.RemotePrivateDb, tbName, station, result, saveRemoteError)
            End If
        End Sub

        ''' <summary>
        ''' Records a pass for an extra serial on the local store without a transaction: test-log
        ''' insert, barcode registration, then the stage update. Each step returns False on error,
        ''' leaving earlier steps in place. With saveCache True, the test-log insert and the SN-list
        ''' update are queued for the remote store; the barcode registration queues its own call
        ''' inside InsertBarcodeToLocal.
        ''' </summary>
        Public Shared Function SaveOtherSnToLocal(ByVal station As ProcessStation, ByVal result As TestResult, Optional ByVal saveCache As Boolean = True) As Boolean
            Dim cmd As String
            Dim filed As String
            Dim condition As String

            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                Try
                    db.Open()
                Catch ex As Exception
                    Console.WriteLine($"Open local db error,{ex.Message}")
                    Return False
                End Try

                ' Insert takes no database name, and the table name comes from the station's
                ' project index and StationID.
                cmd = db.CmdHelper.Insert(TestLogTable.TableName(station.ParentProject.Index, station.StationID), result.ToStringDictionary)
                Try
                    db.ExecuteNonQuery(cmd)
                Catch ex As Exception
                    Return False
                End Try

                Try
                    InsertBarcodeToLocal(db, "", station, result, saveCache)
                Catch ex As Exception
                    Return False
                End Try

                ' This SET text holds only literals, a formatted time and 1 or 0, so it is reused
                ' unchanged in the cached remote update below.
                filed = $"`S{station.SnListOrder}` = '{result.StartTime:yyyy-MM-dd HH:mm:ss}',`Result{station.SnListOrder}` = {IIf(result.TestResult = TestResult.TestResultEnum.Pass, 1, 0)}"
                condition = $"`{SnListTable.ColNames.ProductID}` = '{station.ParentProject.Index}' and `{SnListTable.ColNames.BarCode}` = @barcode"
                cmd = db.CmdHelper.Update(SnListTable.TableName, filed, condition)
                db.ClearDbParameter()
                db.AddDbParameter(DbType.AnsiString, "barcode", result.DUT_SN)
                Try
                    db.ExecuteNonQuery(cmd)
                Catch ex As Exception
                    Return False
                End Try

                If saveCache = True Then
                    Dim remodeCmdHelper As DbCmdHelper = DbCmdHelper.CreateCmdHelper(UtsDb.RemoteDbType)
                    cmd = remodeCmdHelper.DbInsert(UtsDb.RemotePrivateDb, TestLogTable.TableName(station.ParentProject.Index, station.StationID), result.ToStringDictionary)
                    SaveCmdStringToCacheTable(db, cmd)
                    ' The cached condition embeds the escaped serial instead of @barcode, because
                    ' the cache holds text only.
                    condition = $"`{SnListTable.ColNames.ProductID}` = '{station.ParentProject.Index}' and `{SnListTable.ColNames.BarCode}` = '{EscapeRemoteText(result.DUT_SN)}'"
                    cmd = remodeCmdHelper.DbUpdate(UtsDb.RemotePrivateDb, SnListTable.TableName, filed, condition)
                    SaveCmdStringToCacheTable(db, cmd)
                End If
                db.Close()
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Remote counterpart of SaveOtherSnToLocal with the same three steps and the same early
        ''' False returns; nothing is cached and no transaction is used.
        ''' </summary>
        Public Shared Function SaveOtherSnToRemote(ByVal dbName As String, ByVal station As ProcessStation, ByVal result As TestResult) As Boolean
            Dim cmd As String
            Dim filed As String
            Dim condition As String

            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                Try
                    db.Open()
                Catch ex As Exception
                    Console.WriteLine($"Open remote db error,{ex.Message}")
                    Return False
                End Try

                cmd = db.CmdHelper.DbInsert(dbName, TestLogTable.TableName(station.ParentProject.Index, station.StationID), result.ToStringDictionary)
                Try
                    db.ExecuteNonQuery(cmd)
                Catch ex As Exception
                    Return False
                End Try

                Try
                    InsertBarcodeToRemote(db, dbName, station, result)
                Catch ex As Exception
                    Return False
                End Try

                filed = $"`S{station.SnListOrder}` = '{result.StartTime:yyyy-MM-dd HH:mm:ss}',`Result{station.SnListOrder}` = {IIf(result.TestResult = TestResult.TestResultEnum.Pass, 1, 0)}"
                condition = $"`{SnListTable.ColNames.ProductID}` = '{station.ParentProject.Index}' and `{SnListTable.ColNames.BarCode}` = @barcode"
                cmd = db.CmdHelper.DbUpdate(dbName, SnListTable.TableName, filed, condition)
                db.ClearDbParameter()
                db.AddDbParameter(DbType.AnsiString, "barcode", result.DUT_SN)
                Try
                    db.ExecuteNonQuery(cmd)
                Catch ex As Exception
                    Return False
                End Try

                db.Close()
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Saves every serial in snLst except index 0 as a passing extra unit of this station.
        ''' Example: three serials process indexes 1 and 2, while an empty or one-element list
        ''' processes none. result is reused and changed in place: DUT_SN, TestResult and AssemblySn
        ''' are overwritten, and the caller sees the last serial's values afterwards. A serial is
        ''' saved when it is unknown locally and the station's SnType is Test, or when it already
        ''' belongs to the station's project. A serial from another project is skipped.
        ''' </summary>
        Public Shared Sub SaveOtherSn(ByVal snLst As List(Of String), ByVal station As ProcessStation, ByVal result As TestResult)
            Dim remoteDb As String = UtsDb.RemotePrivateDb
            Dim saveRemoteError As Boolean
            For i As Integer = 1 To snLst.Count - 1
                result.DUT_SN = snLst(i)
                result.TestResult = TestResult.TestResultEnum.Pass
                result.AddCustomRecord("AssemblySn", String.Empty)

                ' The project is looked up in the local SN list only; -1 means the serial has no
                ' row there yet.
                Dim projectIndex As Integer = SearchProjectIndex(result.DUT_SN)
                ' An unknown serial is saved only for SnType Test, the one type for which
                ' InsertBarcodeToLocal and InsertBarcodeToRemote create the SN-list row that the
                ' stage update then targets.
                If (projectIndex = -1) Then
                    If station.SnType = ProcessStation.SnTypeEnum.Test Then
                        If CanConnectToRemote() Then
                            ' A False remote result makes the local save also queue its remote
                            ' commands; the local call's return value is not checked.
                            saveRemoteError = Not SaveOtherSnToRemote(remoteDb, station, result)
                            SaveOtherSnToLocal(station, result, saveRemoteError)
                        Else
                            saveRemoteError = True
                            SaveOtherSnToLocal(station, result, saveRemoteError)
                        End If
                    End If
                ElseIf (projectIndex = station.ParentProject.Index) Then
                    If CanConnectToRemote() Then
                        saveRemoteError = Not SaveOtherSnToRemote(remoteDb, station, result)
                        SaveOtherSnToLocal(station, result, saveRemoteError)
                    Else
                        saveRemoteError = True
                        SaveOtherSnToLocal(station, result, saveRemoteError)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds the keys of field that the remote table lacks, using each value as the column type.
        ''' Columns are looked up with the filtered name, while DbAddCol receives dbName as given.
        ''' An open failure throws. A failure while adding rolls back and returns False, so the
        ''' caller caches the change locally.
        ''' </summary>
        Public Shared Function AddTestLogColsToRemote(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String)) As Boolean
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                Dim transaction As DbTransaction
                Try
                    db.Open()
                Catch ex As Exception
                    Throw New Exception($"Open remote db error,{ex.Message}")
                End Try
                transaction = db.BeginTransaction()

                Try
                    Dim remoteDb = UtsFilterDbName(db.DatabaseType, dbName)
                    Dim unExistsCols As List(Of String) = GetUnExistsColList(db,
                                                                         remoteDb,
                                                                         tbName,
                                                                         field.Keys.ToList)
                    For Each key As String In unExistsCols
                        db.ExecuteNonQuery(db.CmdHelper.DbAddCol(dbName, tbName, key, field(key), True))
                    Next
                Catch ex As Exception
                    transaction.Rollback()
                    db.Close()
                    Return False
                End Try

                transaction.Commit()
                db.Close()
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Local counterpart of AddTestLogColsToRemote. It collects only the missing keys into
        ''' unExistsField and passes them to UtsAddColsToLocal, which adds them and, with saveCache
        ''' True, queues one remote ADD COLUMN per key. Failures roll back and are rethrown with the
        ''' message wrapped.
        ''' </summary>
        Public Shared Sub AddTestLogColsToLocal(ByVal dbName As String, ByVal tbName As String, ByVal field As Dictionary(Of String, String), Optional ByVal saveCache As Boolean = True)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                Dim transaction As DbTransaction
                Try
                    db.Open()
                Catch ex As Exception
                    Throw New Exception($"Open local db error,{ex.Message}")
                End Try
                transaction = db.BeginTransaction()

                Try
                    Dim localDb = UtsFilterDbName(db.DatabaseType, dbName)
                    Dim unExistsCols As List(Of String) = GetUnExistsColList(db,
                                                                         localDb,
                                                                         tbName,
                                                                         field.Keys.ToList)
                    Dim unExistsField As Dictionary(Of String, String) = New Dictionary(Of String, String)
                    For Each key As String In unExistsCols
                        unExistsField.Add(key, field(key))
                    Next

                    ' The raw dbName is passed because UtsAddColsToLocal filters it itself and
                    ' needs the raw name for the cached remote command.
                    UtsAddColsToLocal(db, dbName, tbName, unExistsField, saveCache)
                Catch ex As Exception
                    transaction.Rollback()
                    db.Close()
                    Throw New Exception($"Add test log cols error,{ex.Message}")
                End Try

                transaction.Commit()
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Adds test-log columns, remote first when online; a False remote result leads the local
        ''' call to cache the change. An exception from the remote open is not caught here and stops
        ''' the local step.
        ''' </summary>
        Public Shared Sub AddTestLogCols(ByVal tbName As String, ByVal field As Dictionary(Of String, String))
            Dim saveRemoteError As Boolean
            If CanConnectToRemote() Then
                saveRemoteError = Not AddTestLogColsToRemote(UtsDb.RemotePrivateDb, tbName, field)
                AddTestLogColsToLocal(UtsDb.RemotePrivateDb, tbName, field, saveRemoteError)
            Else
                saveRemoteError = True
                AddTestLogColsToLocal(UtsDb.RemotePrivateDb, tbName, field, saveRemoteError)
            End If
        End Sub

        ''' <summary>
        ''' Reads one internal order's main columns from the local store by ID; the returned table
        ''' is empty when no such order exists.
        ''' </summary>
        Public Shared Function GetInternalOrder(ByVal orderID As Integer) As DataTable
            Dim dt As DataTable
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                Dim fields As List(Of String) = New List(Of String)

                fields.Add($"{OrderInternalTable.ColNames.ID}")
                fields.Add($"{OrderInternalTable.ColNames.OrderID}")
                fields.Add($"{OrderInternalTable.ColNames.OrderStatus}")
                fields.Add($"{OrderInternalTable.ColNames.CompanyID}")
                fields.Add($"{OrderInternalTable.ColNames.ProductID}")
                fields.Add($"{OrderInternalTable.ColNames.ProductTypeID}")
                fields.Add($"{OrderInternalTable.ColNames.CreateTime}")
                fields.Add($"{OrderInternalTable.ColNames.DeliveryTime}")
                fields.Add($"{OrderInternalTable.ColNames.InternalNo}")
                fields.Add($"{OrderInternalTable.ColNames.ObjectiveYield}")
                fields.Add($"{OrderInternalTable.ColNames.ObjectiveYieldTotal}")

                Dim condition As StringBuilder = New StringBuilder

                condition.Append($"`{OrderInternalTable.ColNames.ID}` = {orderID}")
                Dim cmd As String = db.CmdHelper.Search(fields, OrderInternalTable.TableName, condition.ToString)
                dt = db.ExecuteDataTable(cmd, True)
                db.Close()
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Builds a CustomerOrderManager from the local orders table, reading only the first
        ''' matching row. When no row matches, the new manager comes back with its defaults and
        ''' OrderID is not set. OrderStatus must parse as an OrderStatusEnum name or number,
        ''' otherwise an exception is thrown.
        ''' </summary>
        Public Shared Function SearchCustomerOrder(ByVal id As Integer) As CustomerOrderManager
            Dim order As New CustomerOrderManager
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                Dim fields As List(Of String) = New List(Of String)

                fields.Add($"{OrdersTable.ColNames.CompanyID}")
                fields.Add($"{OrdersTable.ColNames.CostPrice}")
                fields.Add($"{OrdersTable.ColNames.TransactPrice}")
                fields.Add($"{OrdersTable.ColNames.CreateTime}")
                fields.Add($"{OrdersTable.ColNames.DeliveryTime}")
                fields.Add($"{OrdersTable.ColNames.OrderCount}")
                fields.Add($"{OrdersTable.ColNames.OrderNo}")
                fields.Add($"{OrdersTable.ColNames.OrderStatus}")
                fields.Add($"{OrdersTable.ColNames.ProductID}")

                Dim condition As StringBuilder = New StringBuilder
                condition.Append($"`{OrdersTable.ColNames.ID}` = {id}")

                Dim cmd As String = db.CmdHelper.Search(fields, OrdersTable.TableName, condition.ToString)
                Using dr As DbDataReader = db.ExecuteReader(cmd)
                    While dr.Read
                        ' Enum.TryParse writes straight into order.OrderStatus; the value read
                        ' from the reader is converted to String for parsing.
                        If Not [Enum].TryParse(Of OrderStatusEnum)(dr($"{OrdersTable.ColNames.OrderStatus}"), order.OrderStatus) Then
                            Throw New Exception($"Invalid OrderStatus :{dr($"{OrdersTable.ColNames.OrderStatus}")}.")
                        End If
                        order.OrderID = id
                        order.CompanyID = dr($"{OrdersTable.ColNames.CompanyID}")
                        order.OrderCount = dr($"{OrdersTable.ColNames.OrderCount}")
                        order.ProductID = dr($"{OrdersTable.ColNames.ProductID}")
                        order.CostPrice = dr($"{OrdersTable.ColNames.CostPrice}")
                        order.TransactPrice = dr($"{OrdersTable.ColNames.TransactPrice}")
                        order.CreateTime = dr($"{OrdersTable.ColNames.CreateTime}")
                        order.DeliveryTime = dr($"{OrdersTable.ColNames.DeliveryTime}")
                        order.OrderNo = dr($"{OrdersTable.ColNames.OrderNo}")
                        Exit While
                    End While
                End Using
                db.Close()
            End Using
            Return order
        End Function

        ''' <summary>
        ''' Returns the internal order ID of the newest SN-list row (by descending ID) for this
        ''' project and barcode, or -1 when there is no row.
        ''' </summary>
        Public Shared Function SearchOrderID(ByVal projectIndex As Integer, ByVal barcode As String) As Integer
            Dim orderID As Integer = -1
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                db.AddDbParameter(DbType.AnsiString, "barcode", barcode)
                Dim cmd As String = db.CmdHelper.Search(SnListTable.ColNames.OrderInternalID.ToString, SnListTable.TableName, $"`{SnListTable.ColNames.ProductID}` = {projectIndex} and `{SnListTable.ColNames.BarCode}` = @barcode Order by `{SnListTable.ColNames.ID}` Desc limit 1")
                Dim obj As Object = db.ExecuteScalar(cmd)
                If Not IsNothing(obj) Then
                    orderID = obj
                End If
                db.Close()
            End Using
            Return orderID
        End Function

        ''' <summary>
        ''' Reads the ID and InternalNo of all internal orders, remote first. Any remote error is
        ''' logged and the local table is tried; if that fails too, Nothing is returned.
        ''' </summary>
        Public Shared Function SearchMoTable() As DataTable
            Dim dt As DataTable = Nothing
            Try
                Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                    db.Open()
                    Dim fields As List(Of String) = New List(Of String) _
                    From {
                        OrderInternalTable.ColNames.ID.ToString,
                        OrderInternalTable.ColNames.InternalNo.ToString
                    }
                    Dim cmd As String = db.CmdHelper.DbSearch(UtsDb.RemotePrivateDb, fields, OrderInternalTable.TableName, "")
                    dt = db.ExecuteDataTable(cmd, True)
                    db.Close()
                End Using
                Return dt
            Catch ex As Exception
                Console.WriteLine($"Search Remote MoTable Error:{ex.Message}")
            End Try
            Try
                Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                    db.Open()
                    Dim fields As List(Of String) = New List(Of String) _
                    From {
                        OrderInternalTable.ColNames.ID.ToString,
                        OrderInternalTable.ColNames.InternalNo.ToString
                    }
                    Dim cmd As String = db.CmdHelper.Search(fields, OrderInternalTable.TableName, "")
                    dt = db.ExecuteDataTable(cmd, True)
                    db.Close()
                End Using
                Return dt
            Catch ex As Exception
                Console.WriteLine($"Search MoTable Error:{ex.Message}")
            End Try
            Return dt
        End Function


        ''' <summary>
        ''' Returns the project index of the first local SN-list row with this barcode, or -1 when
        ''' there is none; SaveOtherSn relies on -1 for unknown serials.
        ''' </summary>
        Public Shared Function SearchProjectIndex(ByVal barcode As String) As Integer
            Dim projectIndex As Integer = -1
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                db.AddDbParameter(DbType.AnsiString, "barcode", barcode)
                Dim cmd As String = db.CmdHelper.Search(SnListTable.ColNames.ProductID.ToString, SnListTable.TableName, $"`{SnListTable.ColNames.BarCode}` = @barcode")
                Dim obj As Object = db.ExecuteScalar(cmd)
                If Not IsNothing(obj) Then
                    projectIndex = obj
                End If
                db.Close()
            End Using
            Return projectIndex
        End Function

        ''' <summary>
        ''' True when the local SN list has at least one row with this barcode; a failing count
        ''' yields False rather than an exception.
        ''' </summary>
        Public Shared Function SearchBarcodeExists(ByVal barcode As String) As Boolean
            Dim exists As Boolean = False
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                db.AddDbParameter(DbType.AnsiString, "barcode", barcode)
                Dim cmd As String = db.CmdHelper.SearchCount(SnListTable.TableName, $"`{SnListTable.ColNames.BarCode}` = @barcode")
                Try
                    Dim obj As Object = db.ExecuteScalar(cmd)
                    If obj > 0 Then
                        exists = True
                    End If
                Catch ex As Exception
                    exists = False
                End Try
                db.Close()
            End Using
            Return exists
        End Function

        ''' <summary>
        ''' Returns all rows of the local error-code table.
        ''' </summary>
        Public Shared Function GetAllErrCode() As DataTable
            Dim dt As DataTable
            Using hdb As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                hdb.Open()
                Dim cmd As String = hdb.CmdHelper.SearchAll(ErrCodeTable.TableName, "")
                dt = hdb.ExecuteDataTable(cmd, True)
                hdb.Close()
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Returns all rows of the local product-type table.
        ''' </summary>
        Public Shared Function GetAllProductTypes() As DataTable
            Dim dt As DataTable
            Using hdb As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                hdb.Open()
                Dim cmd As String = hdb.CmdHelper.SearchAll(ProductTypesTable.TableName, "")
                dt = hdb.ExecuteDataTable(cmd, True)
                hdb.Close()
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Reads today's local results for one project and station. The LIKE prefix matches
        ''' StartTime text stored as "yyyy-MM-dd HH:mm:ss", so only rows whose date part equals
        ''' today's local date are returned.
        ''' </summary>
        Public Shared Function GetTodayTestResult(ByVal pid As Integer, ByVal sid As Integer) As DataTable
            Dim dt As DataTable
            Using hdb As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                hdb.Open()
                Dim tbName As String = TestLogTable.TableName(pid, sid)
                Dim condition As String = $"`{TestLogTable.ColNames.StartTime}` like '{Now:yyyy-MM-dd}%'"
                Dim fields As List(Of String) =
                    New List(Of String) From {
                    $"{TestLogTable.ColNames.StartTime}",
                    $"{TestLogTable.ColNames.DUT_SN}",
                    $"{TestLogTable.ColNames.TestResult}",
                    $"{TestLogTable.ColNames.ErrCode}"
                    }
                Dim cmd As String = hdb.CmdHelper.Search(fields, tbName, condition)
                dt = hdb.ExecuteDataTable(cmd, False)
                hdb.Close()
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Returns every remote test-log row of this serial for the given project and station.
        ''' </summary>
        Public Shared Function GetTestResult(ByVal pid As Integer, ByVal sid As Integer, ByVal barcode As String) As DataTable
            Dim dt As DataTable
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                Dim tbName As String = TestLogTable.TableName(pid, sid)
                Dim condition As String = $"`{TestLogTable.ColNames.DUT_SN}` = @barcode"
                db.AddDbParameter(DbType.AnsiString, "barcode", barcode)
                Dim cmd As String = db.CmdHelper.DbSearchAll(UtsDb.RemotePrivateDb, tbName, condition)
                dt = db.ExecuteDataTable(cmd, True)
                db.Close()
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Returns the remote SN-list rows for a barcode, from UtsDb.RemotePrivateDb.
        ''' </summary>
        Public Shared Function GetRemoteBarcode(ByVal barcode As String) As DataTable
            Dim dt As DataTable
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                Dim tbName As String = SnListTable.TableName
                Dim condition As String = $"`{SnListTable.ColNames.BarCode}` = @barcode"
                db.AddDbParameter(DbType.AnsiString, "barcode", barcode)
                Dim cmd As String = db.CmdHelper.DbSearchAll(UtsDb.RemotePrivateDb, tbName, condition)
                dt = db.ExecuteDataTable(cmd, True)
                db.Close()
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Local counterpart of GetRemoteBarcode, through SearchAll without a database name.
        ''' </summary>
        Public Shared Function GetLocalBarcode(ByVal barcode As String) As DataTable
            Dim dt As DataTable
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                Dim tbName As String = SnListTable.TableName
                Dim condition As String = $"`{SnListTable.ColNames.BarCode}` = @barcode"
                db.AddDbParameter(DbType.AnsiString, "barcode", barcode)
                Dim cmd As String = db.CmdHelper.SearchAll(tbName, condition)
                dt = db.ExecuteDataTable(cmd, True)
                db.Close()
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Updates one row of the remote public data-service list; dsIndex is written into the
        ''' condition unquoted, so it must be a numeric ID.
        ''' </summary>
        Public Shared Sub UpdateServiceTable(ByVal dsIndex As String, ByVal filed As Dictionary(Of String, String))
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                Dim tbName As String = $"{DataServiceListTable.TableName}"
                Dim condition As String = $"{DataServiceListTable.ColNames.ID} = {dsIndex}"
                db.ExecuteNonQuery(db.CmdHelper.DbUpdate(UtsDb.RemotePublicDb, tbName, filed, condition))
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Returns the remote repair-log rows for a serial.
        ''' </summary>
        Public Shared Function GetBarcodeRepairLog(ByVal barcode As String) As DataTable
            Dim dt As DataTable
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                Dim tbName As String = RepairLogTable.TableName
                Dim condition As String = $"`{RepairLogTable.ColNames.DUT_SN}` = @barcode"
                db.AddDbParameter(DbType.AnsiString, "barcode", barcode)
                Dim cmd As String = db.CmdHelper.DbSearchAll(UtsDb.RemotePrivateDb, tbName, condition)
                dt = db.ExecuteDataTable(cmd, True)
                db.Close()
            End Using
            Return dt
        End Function
        ''' <summary>
        ''' Sends an HTTP GET to url with the fixed query "cmd=UP&amp;dbName=" (empty value) and
        ''' returns the whole response body as text. The result of WebRequest.Create is narrowed to
        ''' HttpWebRequest, so the URL must use an HTTP scheme. Error statuses surface as
        ''' WebException from GetResponse.
        ''' </summary>
        Public Shared Function GetData(url As String) As String

            Dim request As HttpWebRequest = WebRequest.Create(url & "?" & $"cmd=UP&dbName={String.Empty}")
            request.Accept = "text/html,application/xhtml+xml,*/*"
            request.ContentType = "application/json"
            request.Method = "GET"

            Using webResponse As WebResponse = request.GetResponse()
                Dim webStream As Stream = webResponse.GetResponseStream()
                Dim responseReader As StreamReader = New StreamReader(webStream)
                Return responseReader.ReadToEnd()
            End Using
        End Function


    End Class

End Namespace
