' Wraps one provider-specific connection, command and data adapter, picked at construction by
' DbTypeEnum, and sends every query through that single shared command. Callers construct the
' executor, call Open or OpenAsync, then run statements. Each Execute overload overwrites the
' shared command's text. Overloads taking a parameter collection clear and refill its parameters,
' while the others send whatever parameters are already attached. Provider exceptions are rethrown
' unchanged, and Dispose closes and releases the connection, command and adapter.
Imports System.Data.Common

Namespace Database
    Public Class DbExecutor
        Implements IDisposable

        ''' <summary>
        ''' Only these three values are handled in InitByDbType; any other value cast to this enum
        ''' leaves every provider field Nothing, so Open then returns False.
        ''' </summary>
        Public Enum DbTypeEnum
            Mysql
            Sqlite
            Mssql
        End Enum

        ''' <summary>
        ''' Stored once in the constructor but only assigned to the connection inside Open or
        ''' OpenAsync, so a blank string is caught there rather than here.
        ''' </summary>
        Private ReadOnly _connectionString As String
        Private ReadOnly _dbType As DbTypeEnum

        Private _connection As DbConnection
        ''' <summary>
        ''' The one command reused by every Execute method, so its text and parameters reflect only
        ''' the most recent call.
        ''' </summary>
        Private _command As DbCommand
        Private _dataAdapter As DbDataAdapter
        ''' <summary>
        ''' Holds only the last transaction from BeginTransaction and stays Nothing until that is
        ''' called; Commit and Rollback act on this reference.
        ''' </summary>
        Private _transaction As DbTransaction
        Private _commandHelper As DbCmdHelper

        ''' <summary>
        ''' Builds the provider objects without opening anything, so no connection errors can
        ''' surface until Open is called.
        ''' </summary>
        Public Sub New(ByVal type As DbTypeEnum, ByVal connectionString As String)
            _dbType = type
            _connectionString = connectionString

            InitByDbType(_dbType)
        End Sub

        Private Sub InitByDbType(ByVal type As DbTypeEnum)
            Select Case type
                Case DbTypeEnum.Mysql
                    _connection = New Global.MySql.Data.MySqlClient.MySqlConnection
                    _command = _connection.CreateCommand
                    ' AddWithKey makes Fill also load primary-key and constraint information into
                    ' the DataTable schema, not just column names and types.
                    _dataAdapter = New Global.MySql.Data.MySqlClient.MySqlDataAdapter() With {.MissingSchemaAction = MissingSchemaAction.AddWithKey}
                    _commandHelper = New Mysql.MysqlCmdHelper
                Case DbTypeEnum.Sqlite
                    _connection = New Global.System.Data.SQLite.SQLiteConnection
                    _command = _connection.CreateCommand
                    _dataAdapter = New Global.System.Data.SQLite.SQLiteDataAdapter() With {.MissingSchemaAction = MissingSchemaAction.AddWithKey}
                    _commandHelper = New Sqlite.SqliteCmdHelper
                Case DbTypeEnum.Mssql
                    _connection = New Global.System.Data.SqlClient.SqlConnection
                    _command = _connection.CreateCommand
                    _dataAdapter = New Global.System.Data.SqlClient.SqlDataAdapter() With {.MissingSchemaAction = MissingSchemaAction.AddWithKey}
                    _commandHelper = New Mssql.MssqlCmdHelper
            End Select
        End Sub

        Public ReadOnly Property DatabaseType As DbTypeEnum
            Get
                Return _dbType
            End Get
        End Property

        Public ReadOnly Property Connection As DbConnection
            Get
                Return _connection
            End Get
        End Property

        Public ReadOnly Property Command As DbCommand
            Get
                Return _command
            End Get
        End Property

        Public ReadOnly Property CmdHelper As DbCmdHelper
            Get
                Return _commandHelper
            End Get
        End Property

        ''' <summary>
        ''' Returns False without throwing when no connection object exists or the connection string
        ''' is blank; otherwise it reassigns the string on every call and returns True only after
        ''' Open succeeds.
        ''' </summary>
        Public Function Open() As Boolean
            If _connection Is Nothing Then Return False
            If String.IsNullOrWhiteSpace(_connectionString) Then Return False

            Try
                _connection.ConnectionString = _connectionString
                _connection.Open()
            Catch ex As Exception
                Throw
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Does nothing for a missing or already closed connection, so repeated calls are harmless.
        ''' </summary>
        Public Sub Close()
            If _connection Is Nothing Then Return
            If _connection.State = ConnectionState.Closed Then Return
            _connection.Close()
        End Sub

        ''' <summary>
        ''' Returns a command separate from the shared one, so parameters added through
        ''' AddDbParameter are not attached to it.
        ''' </summary>
        Public Function CreateCommand() As DbCommand
            Return _connection.CreateCommand
        End Function

        Public Function ExecuteNonQuery(ByVal commandText As String) As Integer
            Try
                _command.CommandText = commandText
                Return _command.ExecuteNonQuery
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Function ExecuteNonQuery(ByVal commandText As String, ByVal commandParams As DbParameterCollection) As Integer
            Try
                _command.CommandText = commandText
                ' Clearing first stops parameters from an earlier call from piling up alongside
                ' the new ones on the shared command.
                _command.Parameters.Clear()
                For Each param As DbParameter In commandParams
                    _command.Parameters.Add(param)
                Next
                Return _command.ExecuteNonQuery
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The reader is handed back open, and the caller is responsible for closing or disposing
        ''' it.
        ''' </summary>
        Public Function ExecuteReader(ByVal commandText As String) As DbDataReader
            Try
                _command.CommandText = commandText
                Return _command.ExecuteReader
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Function ExecuteReader(ByVal commandText As String, ByVal commandParams As DbParameterCollection) As DbDataReader
            Try
                _command.CommandText = commandText
                _command.Parameters.Clear()
                For Each param As DbParameter In commandParams
                    _command.Parameters.Add(param)
                Next
                Return _command.ExecuteReader
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Per ADO.NET, the result is the first column of the first row, Nothing when there are no
        ''' rows, and DBNull when that cell is null.
        ''' </summary>
        Public Function ExecuteScalar(ByVal commandText As String) As Object
            Try
                _command.CommandText = commandText
                Return _command.ExecuteScalar
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Function ExecuteScalar(ByVal commandText As String, ByVal commandParams As DbParameterCollection) As Object
            Try
                _command.CommandText = commandText
                _command.Parameters.Clear()
                For Each param As DbParameter In commandParams
                    _command.Parameters.Add(param)
                Next
                Return _command.ExecuteScalar
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The MissingSchemaAction set here stays on the shared adapter, so the parameterized
        ''' overload later fills with whatever the last call to this overload left.
        ''' </summary>
        Public Function ExecuteDataTable(ByVal commandText As String, Optional ByVal withKey As Boolean = True) As DataTable
            ' A fresh table is created on each call. If Fill throws, the exception propagates and
            ' no partly filled table is returned.
            Dim dt As New DataTable
            Try
                _command.CommandText = commandText
                ' The default, True, loads key information. False uses Add, which creates the
                ' columns but no primary key.
                If withKey Then
                    _dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
                Else
                    _dataAdapter.MissingSchemaAction = MissingSchemaAction.Add
                End If
                ' Pointing the adapter at the shared command makes Fill run its current text and
                ' parameters; Fill opens a closed connection itself and closes it again
                ' afterwards.
                _dataAdapter.SelectCommand = _command
                _dataAdapter.Fill(dt)
            Catch ex As Exception
                Throw
            End Try
            Return dt
        End Function

        ''' <summary>
        ''' Unlike the overload above, this one leaves MissingSchemaAction unchanged.
        ''' </summary>
        Public Function ExecuteDataTable(ByVal commandText As String, ByVal commandParams As DbParameterCollection) As DataTable
            Dim dt As New DataTable
            Try
                _command.CommandText = commandText
                _command.Parameters.Clear()
                ' The supplied parameters replace whatever the shared command held, so the filled
                ' table reflects only this collection.
                For Each param As DbParameter In commandParams
                    _command.Parameters.Add(param)
                Next
                _dataAdapter.SelectCommand = _command
                _dataAdapter.Fill(dt)
            Catch ex As Exception
                Throw
            End Try
            Return dt
        End Function

        ''' <summary>
        ''' Needs an open connection. Each call replaces the stored reference, so Commit and
        ''' Rollback only reach the newest transaction.
        ''' </summary>
        Public Function BeginTransaction() As DbTransaction
            _transaction = _connection.BeginTransaction
            Return _transaction
        End Function

        Public Sub CommitTransaction()
            Try
                ' If BeginTransaction was never called, the field is Nothing and this raises a
                ' NullReferenceException to the caller.
                _transaction.Commit()
            Catch ex As Exception
                Throw
            End Try
        End Sub

        Public Sub RollbackTransaction()
            Try
                ' Same dependence on BeginTransaction as CommitTransaction; the error is rethrown
                ' unchanged.
                _transaction.Rollback()
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Creates a provider-specific parameter through the shared command without attaching it,
        ''' for callers to add to a collection themselves.
        ''' </summary>
        Public Function CreateDbParameter(ByVal type As DbType, ByVal parameterName As String, ByVal value As Object) As DbParameter
            Dim param = _command.CreateParameter
            param.DbType = type
            param.ParameterName = parameterName
            param.Value = value
            Return param
        End Function

        ''' <summary>
        ''' The parameter stays on the shared command until ClearDbParameter or a parameterized
        ''' overload clears it, and is sent with every non-parameterized call until then.
        ''' </summary>
        Public Function AddDbParameter(ByVal type As DbType, ByVal parameterName As String, ByVal value As Object) As DbParameter
            Dim param = _command.CreateParameter
            param.DbType = type
            param.ParameterName = parameterName
            param.Value = value
            _command.Parameters.Add(param)
            Return param
        End Function

        Public Sub ClearDbParameter()
            _command.Parameters.Clear()
        End Sub

        ''' <summary>
        ''' Closes an open connection before disposing it, then disposes the command and adapter;
        ''' the transaction and command helper are left untouched, and the instance is unusable
        ''' afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If _connection IsNot Nothing Then
                If _connection.State = ConnectionState.Open Then _connection.Close()
                _connection.Dispose()
            End If
            If _command IsNot Nothing Then
                _command.Dispose()
            End If
            If _dataAdapter IsNot Nothing Then
                _dataAdapter.Dispose()
            End If
            ' Forces a full garbage collection after each dispose, which also pauses the rest of
            ' the process.
            GC.Collect()
        End Sub


        ''' <summary>
        ''' Same guards and True/False meaning as Open, but awaits the provider's asynchronous open.
        ''' </summary>
        Public Async Function OpenAsync() As Task(Of Boolean)
            If _connection Is Nothing Then Return False
            If String.IsNullOrWhiteSpace(_connectionString) Then Return False

            Try
                _connection.ConnectionString = _connectionString
                Await _connection.OpenAsync()
            Catch ex As Exception
                Throw
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Awaiting inside the Try means provider errors surface when the caller awaits the
        ''' returned task.
        ''' </summary>
        Public Async Function ExecuteNonQueryAsync(ByVal commandText As String) As Task(Of Integer)
            Try
                _command.CommandText = commandText
                Return Await _command.ExecuteNonQueryAsync
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Async Function ExecuteNonQueryAsync(ByVal commandText As String, ByVal commandParams As DbParameterCollection) As Task(Of Integer)
            Try
                _command.CommandText = commandText
                _command.Parameters.Clear()
                For Each param As DbParameter In commandParams
                    _command.Parameters.Add(param)
                Next
                Return Await _command.ExecuteNonQueryAsync
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' As with ExecuteReader, the awaited reader is returned open and must be disposed by the
        ''' caller.
        ''' </summary>
        Public Async Function ExecuteReaderAsync(ByVal commandText As String) As Task(Of DbDataReader)
            Try
                _command.CommandText = commandText
                Return Await _command.ExecuteReaderAsync
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Clears and refills the shared command's parameters before the awaited execution, as the
        ''' synchronous overload does.
        ''' </summary>
        Public Async Function ExecuteReaderAsync(ByVal commandText As String, ByVal commandParams As DbParameterCollection) As Task(Of DbDataReader)
            Try
                _command.CommandText = commandText
                _command.Parameters.Clear()
                For Each param As DbParameter In commandParams
                    _command.Parameters.Add(param)
                Next
                Return Await _command.ExecuteReaderAsync
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Async Function ExecuteScalarAsync(ByVal commandText As String) As Task(Of Object)
            Try
                _command.CommandText = commandText
                Return Await _command.ExecuteScalarAsync
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Uses the same scalar result rules as ExecuteScalar, delivered through the awaited task.
        ''' </summary>
        Public Async Function ExecuteScalarAsync(ByVal commandText As String, ByVal commandParams As DbParameterCollection) As Task(Of Object)
            Try
                _command.CommandText = commandText
                _command.Parameters.Clear()
                For Each param As DbParameter In commandParams
                    _command.Parameters.Add(param)
                Next
                Return Await _command.ExecuteScalarAsync
            Catch ex As Exception
                Throw
            End Try
        End Function

    End Class

End Namespace
