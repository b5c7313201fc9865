Imports UTS_Core.Database
Imports UTS_Core.UTSModule.Test.Controls

Namespace UTSModule.Test.Command.SystemCommand
	''' <summary>
	''' 从本地或者远程数据库读取数据
	''' </summary>
	Public Class GetDBDataExecutor
		Inherits TestCommandExecutor

		''' <summary>
		''' A value of "1" selects the remote database connection; any other value, including an
		''' empty one, selects the local connection.
		''' </summary>
		Private _searchType As String
		Private _dbName As String
		Private _tbName As String
		Private _colNames As String
		Private _condition As String


		''' <summary>
		''' The parameter positions are fixed: 0 is the search type, 1 the database name, 2 the
		''' table, 3 the column list and 4 the WHERE condition.
		''' </summary>
		Public Sub New(command As TestCommand)
			MyBase.New(command)
			_searchType = command.Parameter(0)
			_dbName = command.Parameter(1)
			_tbName = command.Parameter(2)
			_colNames = command.Parameter(3)
			_condition = command.Parameter(4)
		End Sub

		Public Overrides Function Execute() As TestCommandReturn
			Dim db As DbExecutor
			Select Case _searchType
				Case "1"
					db = New UTS_Core.Database.DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
				Case Else
					db = New UTS_Core.Database.DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
			End Select

			' The parameters are pasted into the SQL text as they are. For example, "SN", "uts",
			' "dev" and "ID=3" give "Select SN From  uts.dev WHERE ID=3;".
			Dim cmd As New Text.StringBuilder
			cmd.Append($"Select {_colNames} From ")
			' If the database name is empty, the table name is used without a qualifier.
			If Not String.IsNullOrEmpty(_dbName) Then
				cmd.Append($" {_dbName}.")
			End If
			cmd.Append($"{_tbName}")
			If Not String.IsNullOrWhiteSpace(_condition) Then
				cmd.Append($" WHERE {_condition}")
			End If

			cmd.Append(";")


			Try

				db.Open()

				Dim ret As Object = db.ExecuteScalar(cmd.ToString())

				' A query that runs but returns Nothing still counts as a failed step and records
				' an empty value.
				If ret Is Nothing Then
					CommandReturn.ExecuteResult = False
					CommandReturn.RecordValue = ""
					CommandReturn.ExecuteResultTipString = "查询数据成功,返回值为空"
				Else
					CommandReturn.ExecuteResult = True
					CommandReturn.RecordValue = ret.ToString
					CommandReturn.ExecuteResultTipString = "查询数据成功"
				End If

				db.ClearDbParameter()
				db.Close()

			Catch ex As Exception
				CommandReturn.ExecuteResult = False
				CommandReturn.RecordValue = String.Empty
				CommandReturn.ExecuteResultTipString = ex.Message
			End Try

			' Dispose runs in its own Try, so an error while releasing the connection cannot
			' replace the result already written.
			Try
				db.Dispose()
			Catch ex As Exception
				'Ignore
			End Try

			Return CommandReturn
		End Function

	End Class

End Namespace
