' Holds in-memory caches of test commands and test-plan columns read from the local database,
' along with the command and parameter records they contain. TestCmdManager and PlanColManager
' each build one shared instance on the first CreateManager call and load their table before the
' instance is published. Command rows are grouped into a two-level dictionary keyed first by
' command type, then by command name. Each row becomes a TestCmd whose parameters come from
' numbered column sets. Lookups then read these caches without going back to the database.
Imports UTS_Core.Database

Namespace UTSModule.Production
    Public Class TestCmdManager
        ''' <summary>
        ''' The outer key is CommandType and the inner key is CommandName; only InitCommandHelper
        ''' changes the contents.
        ''' </summary>
        Private ReadOnly _command As Dictionary(Of String, Dictionary(Of String, TestCmd))  '命令字典列表
        Private Shared _manager As TestCmdManager
        Private Shared ReadOnly InitLock As New Object
        Private Sub New()
            _command = New Dictionary(Of String, Dictionary(Of String, TestCmd))
        End Sub
        ''' <summary>
        ''' The instance is assigned only after InitCommandHelper has loaded it, so a failed load
        ''' leaves the field Nothing and the next call tries again.
        ''' </summary>
        Public Shared Function CreateManager() As TestCmdManager
            If (_manager Is Nothing) Then
                SyncLock InitLock
                    If (_manager Is Nothing) Then
                        Dim manager As New TestCmdManager()
                        manager.InitCommandHelper(UtsDb.LocalDbType, UtsDb.LocalConnString)
                        _manager = manager
                    End If
                End SyncLock
            End If
            Return _manager
        End Function

        '<summary>
        '获取所有命令的类型,返回数组
        '</summary>
        Public Function GetCommandTypes() As String()
            Return _command.Keys().ToArray()
        End Function

        '<summary>
        '获取指定命令类型所有的命令名称
        '</summary>
        Public Function GetCommandNames(type As String) As String()
            If (_command.ContainsKey(type)) Then
                Return _command(type).Keys().ToArray()
            End If
            Return {}  '未查询到相应的类型返回空的数组
        End Function
        '<summary>
        '获取指定命令类型所有的命令数量
        '</summary>
        Public Function GetCommandCount(type As String) As Integer
            If _command.ContainsKey(type) Then
                Return _command(type).Count
            End If
            Return 0
        End Function
        '<summary>
        '获取指定命令类型下面的命令项
        '</summary>
        Public Function GetCommand(type As String, index As Integer) As TestCmd
            Dim uc As TestCmd = Nothing
            Try
                ' A missing type gives a count of 0, so Nothing is returned. A negative index
                ' passes this check but makes ElementAt throw; the catch logs to the console and
                ' Nothing is returned. Positions follow the inner dictionary's enumeration order.
                If index < GetCommandCount(type) Then
                    uc = _command(type).Values.ElementAt(index)
                End If
            Catch ex As Exception
                Console.WriteLine($"未查询到 type：{type} index{index} 命令存在！")
            End Try
            Return uc '未查询到相应的命令返回空的命令项
        End Function
        '<summary>
        '获取指定名称的命令,
        '</summary>
        Public Function GetCommand(type As String, name As String) As TestCmd
            Dim uc As TestCmd = Nothing
            If (_command.ContainsKey(type)) Then
                If (_command(type).ContainsKey(name)) Then
                    uc = _command(type)(name)
                End If
            End If
            Return uc '未查询到相应的命令返回空的命令项
        End Function

        Private Function SearchCommand(type As DbExecutor.DbTypeEnum, connString As String) As DataTable
            ' Using disposes the executor even though the table is returned from inside the block.
            Using udb As New DbExecutor(type, connString)
                udb.Open()
                Dim tbname As String = DbTableModel.Manage.UtsCmdListTable.TableName
                Return udb.ExecuteDataTable(udb.CmdHelper.SearchAll(tbname, ""), True)
            End Using
        End Function

        ''' <summary>
        ''' Clears the cache, then groups each row under its type. A second row with the same type
        ''' and name makes Dictionary.Add throw, which leaves the cache holding only the rows added
        ''' before it.
        ''' </summary>
        Public Sub InitCommandHelper(dtCommand As DataTable)
            _command.Clear()
            For i As Integer = 0 To dtCommand.Rows.Count - 1
                Dim temp As New TestCmd()
                temp.InitCommand(dtCommand.Rows(i))
                If (Not _command.ContainsKey(temp.CommandType)) Then
                    ' 添加Key,
                    _command.Add(temp.CommandType, New Dictionary(Of String, TestCmd)())
                End If
                ' 添加命令
                _command(temp.CommandType).Add(temp.CommandName, temp)
            Next
        End Sub

        Public Sub InitCommandHelper(type As DbExecutor.DbTypeEnum, connString As String)
            Dim dtCommand As DataTable = SearchCommand(type, connString)
            InitCommandHelper(dtCommand)
        End Sub
    End Class

    Public Class TestCmdParam
        Property Desc As String
        Property Type As String
        Property LowerLimit As String
        Property UpperLimit As String
        Property Value As String '仅能在测试时设定。
        Sub New()

        End Sub
        ''' <summary>
        ''' Copies every property, Value included, into a new instance, so the copy can be changed
        ''' without changing the source.
        ''' </summary>
        Function Clone() As TestCmdParam
            Return New TestCmdParam With {.Desc = Desc, .Type = Type, .LowerLimit = LowerLimit, .UpperLimit = UpperLimit, .Value = Value}
        End Function
    End Class

    Public Class PlanColManager
        Private Shared _manager As PlanColManager
        Private ReadOnly _planColList As List(Of PlanCol) ' 测试计划列
        Private Shared ReadOnly InitLock As New Object
        Private Sub New()
            _planColList = New List(Of PlanCol)
        End Sub
        Public Shared Function CreateManager() As PlanColManager
            If _manager Is Nothing Then
                SyncLock InitLock
                    If _manager Is Nothing Then
                        Dim manager As New PlanColManager()
                        manager.InitializePlanCol()
                        _manager = manager
                    End If
                End SyncLock
            End If
            Return _manager
        End Function
        Public Sub InitializePlanCol()
            ' Reads the whole plan-column table on each call and clears the list first, so calling
            ' again reloads the list rather than appending to it.
            Dim dtPlanCol As DataTable = SearchPlanCol(UtsDb.LocalDbType, UtsDb.LocalConnString)
            _planColList.Clear()
            For Each dr As DataRow In dtPlanCol.Rows
                Dim colName As String = dr($"{DbTableModel.Manage.TestPlanTipsTable.ColNamesEnum.ColName}").ToString
                Dim colType As String = dr($"{DbTableModel.Manage.TestPlanTipsTable.ColNamesEnum.ColType}").ToString
                Dim colDesc As String = dr($"{DbTableModel.Manage.TestPlanTipsTable.ColNamesEnum.ColDesc}").ToString
                _planColList.Add(New PlanCol(colName, colType, colDesc))
            Next
        End Sub
        ''' <summary>
        ''' Returns the list position of the first column whose NameEqual accepts the code, or -1
        ''' when none does.
        ''' </summary>
        Function IndexOf(code As String) As Integer
            For i As Integer = 0 To _planColList.Count - 1
                If _planColList(i).NameEqual(code) Then
                    Return i
                End If
            Next
            Return -1
        End Function
        Default ReadOnly Property Item(index As Integer) As PlanCol
            Get
                Return _planColList(index)
            End Get
        End Property
        Default ReadOnly Property Item(code As String) As PlanCol
            Get
                ' An unknown code makes IndexOf return -1, and the list indexer then throws
                ' ArgumentOutOfRangeException rather than returning Nothing.
                Return Item(IndexOf(code))
            End Get
        End Property
        Private Function Count() As Integer
            Return _planColList.Count
        End Function

        Private Shared Function SearchPlanCol(type As DbExecutor.DbTypeEnum, connString As String) As DataTable
            Using udb As New DbExecutor(type, connString)
                udb.Open()
                Dim tbname As String = DbTableModel.Manage.TestPlanTipsTable.TableName
                Return udb.ExecuteDataTable(udb.CmdHelper.SearchAll(tbname, ""), True)
            End Using
        End Function
    End Class

    Public Class TestCmd

        Property CommandIndex As String
        Property CommandType As String
        Property CommandName As String
        Property CommandDesc As String
        Property ParamCount As Integer
        Property Params As New List(Of TestCmdParam)
        Function InitCommand(dtRow As DataRow) As Boolean
            CommandIndex = dtRow(DbTableModel.Manage.UtsCmdListTable.ColNamesEnum.ID.ToString()).ToString
            CommandType = dtRow(DbTableModel.Manage.UtsCmdListTable.ColNamesEnum.CmdType.ToString()).ToString
            CommandName = dtRow(DbTableModel.Manage.UtsCmdListTable.ColNamesEnum.CmdName.ToString()).ToString
            CommandDesc = dtRow(DbTableModel.Manage.UtsCmdListTable.ColNamesEnum.CmdDesc.ToString()).ToString
            ' Assigned without an explicit conversion; it sets how many numbered parameter column
            ' sets the loop below reads.
            ParamCount = dtRow(DbTableModel.Manage.UtsCmdListTable.ColNamesEnum.ParamCount.ToString())

            Params.Clear()
            ' Reads ParamDesc1, ParamType1 and so on up to the count, so with ParamCount 3 the
            ' last set read is ParamDesc3 through ParamValue3. A count of zero or less reads
            ' nothing.
            For i = 1 To ParamCount
                Try
                    Dim param As New TestCmdParam() With {
                        .Desc = dtRow("ParamDesc" & i).ToString(),
                        .Type = dtRow("ParamType" & i).ToString(),
                        .LowerLimit = dtRow("ParamLower" & i).ToString(),
                        .UpperLimit = dtRow("ParamUpper" & i).ToString(),
                        .Value = dtRow("ParamValue" & i).ToString()}
                    Params.Add(param)

                Catch ex As Exception
                    ' A failed read, such as a missing numbered column, shows a message box and
                    ' ends the loop, keeping the parameters already added; the method still
                    ' returns True.
                    MsgBox($"CommandName :{CommandName},ParamCount:{ParamCount},Error:{ex.Message}")
                    Exit For
                End Try
            Next
            Return True
        End Function

    End Class
End Namespace
