Imports UTS_Core.Database.Mysql
Imports UTS_Core.Database.Sqlite

Namespace Database

    ''' <summary>
    ''' Builds SQL statement text and returns it as a string; nothing here runs a command. Each
    ''' table, column or database name is wrapped as FiledSuffix + name + FiledPrefix. Conditions,
    ''' order clauses, column expressions, value lists and table definitions are pasted in as given,
    ''' so the caller owns their syntax and escaping. Every builder is Overridable, so a dialect can
    ''' replace single statements while keeping the rest.
    ''' </summary>
    Public MustInherit Class DbCmdHelper
        ''' <summary>
        ''' Written before each identifier, with FiledPrefix written after it. Neither field is
        ''' assigned in this class, so the actual quoting characters depend on the concrete helper.
        ''' </summary>
        Protected FiledSuffix As Char
        Protected FiledPrefix As Char

        ''' <summary>
        ''' Turns a value into a single-quoted SQL literal. A null value becomes the empty literal,
        ''' and each embedded single quote is doubled. For example, O'Brien becomes 'O''Brien'.
        ''' </summary>
        Private Function QuoteValue(value As String) As String
            If value Is Nothing Then value = ""
            ' Only the MySQL helper doubles backslashes, because MySQL string literals treat a
            ' backslash as an escape by default. For example, a\b becomes 'a\\b' there but stays
            ' 'a\b' for the other helpers. This runs before the quote doubling, so the quotes it
            ' adds are not affected.
            If TypeOf Me Is MysqlCmdHelper Then value = value.Replace("\", "\\")
            Return $"'{value.Replace("'", "''")}'"
        End Function

        ''' <summary>
        ''' Maps the executor's database type to the matching helper subclass. Callers pick the
        ''' dialect once and then use only the base-class API.
        ''' </summary>
        Public Shared Function CreateCmdHelper(type As DbExecutor.DbTypeEnum) As DbCmdHelper
            Select Case type
                Case DbExecutor.DbTypeEnum.Mysql
                    Return New MysqlCmdHelper
                Case DbExecutor.DbTypeEnum.Mssql
                    Return New Mssql.MssqlCmdHelper
                Case DbExecutor.DbTypeEnum.Sqlite
                    Return New SqliteCmdHelper
                Case Else
                    ' Any enum value without a case here, including an undefined numeric value,
                    ' fails at once, and the message includes the value.
                    Throw New Exception($"CreateCmdHelper :Unknown Type {type}")
            End Select
        End Function

        ''' <summary>
        ''' A null, empty or whitespace condition drops the WHERE clause and selects every row.
        ''' Otherwise the condition is inserted without a leading WHERE, exactly as written.
        ''' </summary>
        Public Overridable Function SearchAll(tableName As String, Optional condition As String = "") As String
            If String.IsNullOrWhiteSpace(condition) Then
                Return $"Select * FROM {FiledSuffix}{tableName}{FiledPrefix};"
            Else
                Return $"Select * FROM {FiledSuffix}{tableName}{FiledPrefix} WHERE {condition};"
            End If
        End Function

        ''' <summary>
        ''' The column text is not quoted, so it can carry a list or an expression such as count(*),
        ''' which SearchCount relies on. Names that need quoting must be quoted by the caller.
        ''' </summary>
        Public Overridable Function Search(columnName As String, tableName As String, Optional condition As String = "") As String
            If String.IsNullOrWhiteSpace(condition) Then
                Return $"Select {columnName} FROM {FiledSuffix}{tableName}{FiledPrefix};"
            Else
                Return $"Select {columnName} FROM {FiledSuffix}{tableName}{FiledPrefix} WHERE {condition};"
            End If
        End Function

        ''' <summary>
        ''' Unlike the string overload, each name is quoted here. For example, ["id","name"] gives
        ''' the FiledSuffix id FiledPrefix pair, then a comma, then the same pair for name. An empty
        ''' list leaves the column list blank.
        ''' </summary>
        Public Overridable Function Search(columnName As List(Of String), tableName As String, Optional condition As String = "") As String
            Dim sbCols = New System.Text.StringBuilder
            For i As Integer = 0 To columnName.Count - 1
                If i = 0 Then
                    sbCols.Append($"{FiledSuffix}{columnName(i)}{FiledPrefix}")
                Else
                    sbCols.Append($",{FiledSuffix}{columnName(i)}{FiledPrefix}")
                End If
            Next

            If String.IsNullOrWhiteSpace(condition) Then
                Return $"Select {sbCols} FROM {FiledSuffix}{tableName}{FiledPrefix};"
            Else
                Return $"Select {sbCols} FROM {FiledSuffix}{tableName}{FiledPrefix} Where {condition};"
            End If
        End Function

        ''' <summary>
        ''' Same column handling as the list form of Search. The order text is appended after the
        ''' table with a single space, so it must include its own keywords (for example "Order By id
        ''' Desc"). It can also hold a WHERE clause placed before the ordering.
        ''' </summary>
        Public Overridable Function SearchOrder(columnName As List(Of String), tableName As String, Optional orderString As String = "") As String
            Dim sbCols = New System.Text.StringBuilder
            For i As Integer = 0 To columnName.Count - 1
                If i = 0 Then
                    sbCols.Append($"{FiledSuffix}{columnName(i)}{FiledPrefix}")
                Else
                    sbCols.Append($",{FiledSuffix}{columnName(i)}{FiledPrefix}")
                End If
            Next

            If String.IsNullOrWhiteSpace(orderString) Then
                Return $"Select {sbCols} FROM {FiledSuffix}{tableName}{FiledPrefix};"
            Else
                Return $"Select {sbCols} FROM {FiledSuffix}{tableName}{FiledPrefix} {orderString};"
            End If
        End Function

        ''' <summary>
        ''' Reuses the string overload of Search so count(*) stays unquoted, and it shares the same
        ''' empty-condition rule.
        ''' </summary>
        Public Overridable Function SearchCount(tableName As String, Optional condition As String = "") As String
            Return Search("count(*)", tableName, condition)
        End Function

        ''' <summary>
        ''' Matches the table by name in information_schema.tables without narrowing the schema, so
        ''' a name that exists in several databases returns several rows. DbSearchTableInfo adds the
        ''' schema filter.
        ''' </summary>
        Public Overridable Function SearchTableInfo(tableName As String) As String
            Return $"Select * from information_schema.tables where table_name = {QuoteValue(tableName)};"
        End Function

        ''' <summary>
        ''' The count is zero when the table is missing and can exceed one when the name appears in
        ''' more than one schema.
        ''' </summary>
        Public Overridable Function SearchTableExists(tableName As String) As String
            Return $"Select count(*) from information_schema.tables where table_name = {QuoteValue(tableName)};"
        End Function

        ''' <summary>
        ''' Base form that the dictionary and list overloads build on. The column text and value
        ''' text are inserted verbatim, so their counts and order must already match.
        ''' </summary>
        Public Overridable Function Insert(tableName As String, colNames As String, values As String) As String
            Return $"Insert into {FiledSuffix}{tableName}{FiledPrefix} ({colNames}) Values ( {values} );"
        End Function

        ''' <summary>
        ''' Builds the column list and the quoted value list in one loop over the dictionary.
        ''' Because both come from the same pass, the nth column always pairs with the nth value.
        ''' </summary>
        Public Overridable Function Insert(tableName As String, dicNameValues As Dictionary(Of String, String)) As String
            Dim sb1 = New System.Text.StringBuilder
            Dim sb2 = New System.Text.StringBuilder

            For Each keyValuePair As KeyValuePair(Of String, String) In dicNameValues
                ' The first item goes in without a comma. The column builder never stays empty
                ' after an append, since each name is at least wrapped, so only the first pass
                ' takes this branch.
                If sb1.Length = 0 Then
                    sb1.Append($"{FiledSuffix}{keyValuePair.Key}{FiledPrefix}")
                    sb2.Append(QuoteValue(keyValuePair.Value))
                Else
                    sb1.Append($",{FiledSuffix}{keyValuePair.Key}{FiledPrefix}")
                    sb2.Append($",{QuoteValue(keyValuePair.Value)}")
                End If
            Next

            Return Insert(tableName, sb1.ToString, sb2.ToString)
        End Function

        Public Overridable Function InsertParam(tableName As String, dicNameValues As Dictionary(Of String, String)) As String
            Dim sb1 = New System.Text.StringBuilder
            Dim sb2 = New System.Text.StringBuilder

            For Each keyValuePair As KeyValuePair(Of String, String) In dicNameValues
                If sb1.Length = 0 Then
                    sb1.Append($"{FiledSuffix}{keyValuePair.Key}{FiledPrefix}")
                    sb2.Append($"{keyValuePair.Value}")
                Else
                    sb1.Append($",{FiledSuffix}{keyValuePair.Key}{FiledPrefix}")

                    sb2.Append($",{keyValuePair.Value}")

                End If
            Next
            Return Insert(tableName, sb1.ToString, sb2.ToString)
        End Function

        ''' <summary>
        ''' The values here are quoted with QuoteValue, unlike the two-argument dictionary overload.
        ''' The table name is qualified by the database name before the plain Insert wraps it.
        ''' </summary>
        Public Overridable Function InsertParam(dbnema As String, tableName As String, dicNameValues As Dictionary(Of String, String)) As String
            Dim sb1 = New System.Text.StringBuilder
            Dim sb2 = New System.Text.StringBuilder

            For Each keyValuePair As KeyValuePair(Of String, String) In dicNameValues
                If sb1.Length = 0 Then
                    sb1.Append($"{FiledSuffix}{keyValuePair.Key}{FiledPrefix}")
                    sb2.Append(QuoteValue(keyValuePair.Value))
                Else
                    sb1.Append($",{FiledSuffix}{keyValuePair.Key}{FiledPrefix}")
                    sb2.Append($",{QuoteValue(keyValuePair.Value)}")

                End If
            Next
            ' Insert later adds FiledSuffix in front and FiledPrefix at the end, so only the inner
            ' closing and opening characters are added here. With a pair such as [ and ], dbnema
            ' "d" and table "t" end up as [d].[t].
            tableName = $"{dbnema}{FiledPrefix}.{FiledSuffix}{tableName}"
            Return Insert(tableName, sb1.ToString, sb2.ToString)
        End Function

        Public Overridable Function InsertParam(tableName As String, colNames As List(Of String)) As String
            Dim sb1 = New System.Text.StringBuilder
            Dim sb2 = New System.Text.StringBuilder

            For Each keyValuePair In colNames
                If sb1.Length = 0 Then
                    sb1.Append($"{FiledSuffix}{keyValuePair}{FiledPrefix}")
                    sb2.Append($"@{keyValuePair}")
                Else
                    sb1.Append($",{FiledSuffix}{keyValuePair}{FiledPrefix}")
                    sb2.Append($",@{keyValuePair}")

                End If
            Next
            Return Insert(tableName, sb1.ToString, sb2.ToString)
        End Function

        ''' <summary>
        ''' A condition is required, because the text always contains WHERE. An empty condition
        ''' leaves a dangling WHERE rather than updating every row.
        ''' </summary>
        Public Overridable Function Update(tableName As String, destStr As String, condition As String) As String
            Return $"Update {FiledSuffix}{tableName}{FiledPrefix} Set {destStr} Where {condition};"
        End Function

        ''' <summary>
        ''' Each entry becomes a quoted column = 'value' pair, using QuoteValue escaping, joined by
        ''' commas in dictionary order.
        ''' </summary>
        Public Overridable Function Update(tableName As String, dicNameValues As Dictionary(Of String, String), condition As String) As String
            Dim sb2 = New System.Text.StringBuilder

            For Each keyValuePair As KeyValuePair(Of String, String) In dicNameValues
                If sb2.Length = 0 Then
                    sb2.Append($"{FiledSuffix}{keyValuePair.Key}{FiledPrefix} = {QuoteValue(keyValuePair.Value)}")
                Else
                    sb2.Append($",{FiledSuffix}{keyValuePair.Key}{FiledPrefix} = {QuoteValue(keyValuePair.Value)}")

                End If
            Next

            Return Update(tableName, sb2.ToString, condition)
        End Function

        Public Overridable Function UpdateParam(tableName As String, colNames As List(Of String), condition As String) As String
            Dim sb2 = New System.Text.StringBuilder

            For Each row In colNames
                If sb2.Length = 0 Then
                    sb2.Append($"{FiledSuffix}{row}{FiledPrefix} = @{row}")
                Else
                    sb2.Append($",{FiledSuffix}{row}{FiledPrefix} = @{row}")

                End If
            Next
            Return Update(tableName, sb2.ToString, condition)
        End Function

        Public Overridable Function AddCol(tableName As String, colName As String, colType As String, Optional isNull As Boolean = True) As String
            ' When isNull is True the column is added with a Default Null clause; when False, with
            ' Not Null. The column type text is inserted as given.
            Return $"Alter Table {FiledSuffix}{tableName}{FiledPrefix} Add {FiledSuffix}{colName}{FiledPrefix} {colType} {IIf(isNull, "Default Null", "Not Null")};"
        End Function

        ''' <summary>
        ''' Drop Column syntax is used as written for every dialect unless a subclass overrides it.
        ''' </summary>
        Public Overridable Function DropCol(tableName As String, colName As String) As String
            Return $"Alter Table {FiledSuffix}{tableName}{FiledPrefix} Drop Column {FiledSuffix}{colName}{FiledPrefix};"
        End Function

        ''' <summary>
        ''' Like Update, the WHERE clause is always present, so the condition decides which rows are
        ''' removed.
        ''' </summary>
        Public Overridable Function DeleteRows(tableName As String, condition As String) As String
            Return $"Delete From {FiledSuffix}{tableName}{FiledPrefix} Where {condition};"
        End Function

        ''' <summary>
        ''' The definition text inside the parentheses (columns, keys and so on) is passed through
        ''' unchanged.
        ''' </summary>
        Public Overridable Function CreateTable(tableName As String, createStr As String) As String
            Return $"Create Table {FiledSuffix}{tableName}{FiledPrefix} ( {createStr} );"
        End Function

        ''' <summary>
        ''' The if not exists clause makes a repeated call a no-op on dialects that accept it. A
        ''' subclass may override this for dialects that do not.
        ''' </summary>
        Public Overridable Function CreateTableWhenNotExists(tableName As String, createStr As String) As String
            Return $"Create Table if not exists {FiledSuffix}{tableName}{FiledPrefix} ( {createStr} );"
        End Function

        ''' <summary>
        ''' Removes every row but keeps the table and its structure, unlike DropTable.
        ''' </summary>
        Public Overridable Function DeleteTable(tableName As String) As String
            Return $"Delete From {FiledSuffix}{tableName}{FiledPrefix};"
        End Function

        Public Overridable Function DropTable(tableName As String) As String
            Return $"Drop Table {FiledSuffix}{tableName}{FiledPrefix};"
        End Function

        ''' <summary>
        ''' Drop Table If Exists does not fail when the table is missing, while DropTable does.
        ''' </summary>
        Public Overridable Function DropTableWhenExists(tableName As String) As String
            Return $"Drop Table If Exists {FiledSuffix}{tableName}{FiledPrefix};"
        End Function

#Region "Db"

        ''' <summary>
        ''' The database name is optional: null or empty omits the qualifier, giving just the quoted
        ''' table. A whitespace-only name is not treated as empty here, because only IsNullOrEmpty
        ''' is checked.
        ''' </summary>
        Public Overridable Function DbSearch(dbName As String, colsName As String, tableName As String, Optional condition As String = "") As String
            Dim sb = New System.Text.StringBuilder
            sb.Append($"Select {colsName} From ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            If Not String.IsNullOrWhiteSpace(condition) Then
                ' The condition gets the same null, empty or whitespace test as Search, so a blank
                ' condition returns all rows.
                sb.Append($" WHERE {condition}")
            End If
            sb.Append(";")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Same assembly as DbSearch, with Distinct added so duplicate result rows are collapsed.
        ''' </summary>
        Public Overridable Function DbDistinctSearch(dbName As String, colsName As String, tableName As String, Optional condition As String = "") As String
            Dim sb = New System.Text.StringBuilder
            sb.Append($"Select Distinct {colsName} From ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            If Not String.IsNullOrWhiteSpace(condition) Then
                sb.Append($" WHERE {condition}")
            End If
            sb.Append(";")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Quotes each column name, then hands the joined list to the string DbSearch. For example,
        ''' ["id"] with dbName "d" and table "t" gives Select followed by the quoted id, From, the
        ''' quoted d, a dot and the quoted t, ending with a semicolon.
        ''' </summary>
        Public Overridable Function DbSearch(dbName As String, columnName As List(Of String), tableName As String, Optional condition As String = "") As String
            Dim sbCols = New System.Text.StringBuilder
            For i As Integer = 0 To columnName.Count - 1
                If i = 0 Then
                    sbCols.Append($"{FiledSuffix}{columnName(i)}{FiledPrefix}")
                Else
                    sbCols.Append($",{FiledSuffix}{columnName(i)}{FiledPrefix}")
                End If
            Next
            Return DbSearch(dbName, sbCols.ToString, tableName, condition)
        End Function

        Public Overridable Function DbSearchCount(dbName As String, tableName As String, Optional condition As String = "") As String
            Return DbSearch(dbName, "count(*)", tableName, condition)
        End Function

        Public Overridable Function DbSearchAll(dbName As String, tableName As String, Optional condition As String = "") As String
            Return DbSearch(dbName, "*", tableName, condition)
        End Function

        Public Overridable Function DbSearchTableInfo(dbName As String, tableName As String) As String
            ' Goes through DbSearch, so information_schema and tables are quoted like any other
            ' identifier. The schema and table names are compared as escaped literals, giving at
            ' most one matching row per schema and name.
            Return DbSearch("information_schema", "*", "tables", $"table_schema = {QuoteValue(dbName)} and table_name = {QuoteValue(tableName)}")
        End Function

        Public Overridable Function DbSearchTableExists(dbName As String, tableName As String) As String
            ' Returns a count that is 1 when the table exists in that schema and 0 when it does
            ' not.
            Return DbSearch("information_schema", "count(*)", "tables", $"table_schema = {QuoteValue(dbName)} and table_name = {QuoteValue(tableName)}")
        End Function


        ''' <summary>
        ''' The qualified form of Insert; the column and value texts are inserted verbatim and must
        ''' line up.
        ''' </summary>
        Public Overridable Function DbInsert(dbName As String, tableName As String, colNames As String, values As String) As String
            Dim sb = New System.Text.StringBuilder
            sb.Append($"Insert into ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            sb.Append($" ({colNames}) Values ( {values} );")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Builds columns and escaped values in one pass, as Insert does, and then adds the
        ''' optional database qualifier.
        ''' </summary>
        Public Overridable Function DbInsert(dbName As String, tableName As String, dicNameValues As Dictionary(Of String, String)) As String
            Dim sb1 = New System.Text.StringBuilder
            Dim sb2 = New System.Text.StringBuilder

            For Each keyValuePair As KeyValuePair(Of String, String) In dicNameValues
                If sb1.Length = 0 Then
                    sb1.Append($"{FiledSuffix}{keyValuePair.Key}{FiledPrefix}")
                    sb2.Append(QuoteValue(keyValuePair.Value))
                Else
                    sb1.Append($",{FiledSuffix}{keyValuePair.Key}{FiledPrefix}")
                    sb2.Append($",{QuoteValue(keyValuePair.Value)}")
                End If
            Next

            Return DbInsert(dbName, tableName, sb1.ToString, sb2.ToString)
        End Function

        Public Overridable Function DbInsertParam(dbName As String, tableName As String, colNames As List(Of String)) As String
            Dim sb1 = New System.Text.StringBuilder
            Dim sb2 = New System.Text.StringBuilder
            For Each keyValuePair In colNames
                If sb1.Length = 0 Then
                    sb1.Append($"{FiledSuffix}{keyValuePair}{FiledPrefix}")
                    sb2.Append($"@{keyValuePair}")
                Else
                    sb1.Append($",{FiledSuffix}{keyValuePair}{FiledPrefix}")
                    sb2.Append($",@{keyValuePair}")

                End If
            Next
            Return DbInsert(dbName, tableName, sb1.ToString, sb2.ToString)
        End Function

        Public Overridable Function DbUpdate(dbName As String, tableName As String, destStr As String, condition As String) As String
            Dim sb = New System.Text.StringBuilder
            sb.Append("Update ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            ' Like Update, the WHERE clause is always emitted, so an empty condition produces
            ' invalid text rather than a full-table update.
            sb.Append($"  Set {destStr} Where {condition};")
            Return sb.ToString
        End Function

        Public Overridable Function DbUpdateParam(dbName As String, tableName As String, colNames As List(Of String), condition As String) As String
            Dim sb2 = New System.Text.StringBuilder

            For Each row In colNames
                If sb2.Length = 0 Then
                    sb2.Append($"{FiledSuffix}{row}{FiledPrefix} = @{row}")
                Else
                    sb2.Append($",{FiledSuffix}{row}{FiledPrefix} = @{row}")

                End If
            Next

            Return DbUpdate(dbName, tableName, sb2.ToString, condition)
        End Function

        ''' <summary>
        ''' Values are escaped with QuoteValue, so this form needs no parameter binding. Entries are
        ''' written in dictionary enumeration order.
        ''' </summary>
        Public Overridable Function DbUpdate(dbName As String, tableName As String, filedDictionary As Dictionary(Of String, String), condition As String) As String
            Dim sb2 = New System.Text.StringBuilder
            For Each keyValuePair As KeyValuePair(Of String, String) In filedDictionary
                If sb2.Length = 0 Then
                    sb2.Append($"{FiledSuffix}{keyValuePair.Key}{FiledPrefix} = {QuoteValue(keyValuePair.Value)}")
                Else
                    sb2.Append($",{FiledSuffix}{keyValuePair.Key}{FiledPrefix} = {QuoteValue(keyValuePair.Value)}")

                End If
            Next
            Return DbUpdate(dbName, tableName, sb2.ToString, condition)
        End Function

        ''' <summary>
        ''' Same Default Null / Not Null choice as AddCol, with an optional database qualifier.
        ''' </summary>
        Public Overridable Function DbAddCol(dbName As String, tableName As String, colName As String, colType As String, Optional isNull As Boolean = True) As String
            Dim sb = New System.Text.StringBuilder
            sb.Append("Alter Table ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            sb.Append($" Add {FiledSuffix}{colName}{FiledPrefix} {colType} {IIf(isNull, "Default Null", "Not Null")};")

            Return sb.ToString
        End Function

        ''' <summary>
        ''' The qualified form of DropCol; a null or empty dbName gives the same text as DropCol.
        ''' </summary>
        Public Overridable Function DbDropCol(dbName As String, tableName As String, colName As String) As String
            Dim sb = New System.Text.StringBuilder
            sb.Append("Alter Table ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            sb.Append($" Drop Column {FiledSuffix}{colName}{FiledPrefix};")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' The condition limits the deletion; DbDeleteTable is the form with no WHERE.
        ''' </summary>
        Public Overridable Function DbDeleteRows(dbName As String, tableName As String, condition As String) As String
            Dim sb = New System.Text.StringBuilder
            sb.Append("Delete From ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            sb.Append($" Where {condition};")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Fails on an existing table, while DbCreateTableWhenNotExists uses if not exists to avoid
        ''' that.
        ''' </summary>
        Public Overridable Function DbCreateTable(dbName As String, tableName As String, createStr As String) As String
            Dim sb = New System.Text.StringBuilder
            sb.Append("Create Table ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            sb.Append($" ( {createStr} );")
            Return sb.ToString
        End Function

        Public Overridable Function DbCreateTableWhenNotExists(dbName As String, tableName As String, createStr As String) As String
            Dim sb = New System.Text.StringBuilder
            sb.Append("Create Table if not exists ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            sb.Append($" ( {createStr} );")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Empties the table but keeps its structure; DbDropTable removes the table itself.
        ''' </summary>
        Public Overridable Function DbDeleteTable(dbName As String, tableName As String) As String
            Dim sb = New System.Text.StringBuilder
            sb.Append("Delete From ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            sb.Append(";")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Not guarded by If Exists, so a missing table makes the executed statement fail.
        ''' </summary>
        Public Overridable Function DbDropTable(dbName As String, tableName As String) As String
            Dim sb = New System.Text.StringBuilder
            sb.Append("Drop Table ")
            If Not String.IsNullOrEmpty(dbName) Then
                sb.Append($"{FiledSuffix}{dbName}{FiledPrefix}.")
            End If
            sb.Append($"{FiledSuffix}{tableName}{FiledPrefix}")
            sb.Append(";")
            Return sb.ToString
        End Function

#End Region
    End Class

End Namespace
