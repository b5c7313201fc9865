' Builds a FlexCell grid with one row per active step of a station test plan, then fills those
' rows in as steps run. Assigning Grid, or StationPlan once a grid is set, rebuilds the rows.
' Modules are first indexed by label. The Main fixed module is then walked depth-first, and each
' "Call" row is expanded into the called module's steps with {name} placeholders substituted. The
' resulting row numbers go into shared node/row maps, which the update methods use to find the row
' of an executing node. ClearRecode resets the per-run counters, so repeated calls map back to
' their first expanded rows.
Imports System.Drawing
Imports System.Text
Imports FlexCell
Imports UTS_Core.UTSModule.DbTableModel
Imports UTS_Core.UTSModule.Station

Namespace UTSModule.Test
    Public Class TestRecordGrid

        ''' <summary>
        ''' Column order of the grid. Values index _colWidth and _colType, and Max is the column
        ''' count assigned to Cols.
        ''' </summary>
        Public Enum ColNames
            No = 0
            Description
            Record
            Elapsed
            Lower
            Upper
            Result
            Max
        End Enum

        ''' <summary>
        ''' Indexed by ColNames value; the setup loops read entries 0 to Max - 1.
        ''' </summary>
        Private ReadOnly _colWidth() As Short = {30, 120, 70, 50, 50, 50, 50, 50}
        Private ReadOnly _colType() As CellTypeEnum = {CellTypeEnum.TextBox, CellTypeEnum.TextBox, CellTypeEnum.TextBox, CellTypeEnum.Normal, CellTypeEnum.Normal, CellTypeEnum.Normal, CellTypeEnum.Normal, CellTypeEnum.Normal}

        Private _grd As Grid
        Private _plan As StationTestPlan
        ''' <summary>
        ''' Module and FixedModule rows keyed by Label. When labels repeat, the first occurrence is
        ''' kept.
        ''' </summary>
        ReadOnly _testModules As New Dictionary(Of String, RowNode)
        ''' <summary>
        ''' Modules found under the node labelled Custom; GetModule checks these before
        ''' _testModules.
        ''' </summary>
        ReadOnly _customModules As New Dictionary(Of String, RowNode)
        ''' <summary>
        ''' Maps every data row to its node, including rows expanded from calls. Grid_SelChange
        ''' relies on each row 1..Rows-1 being present.
        ''' </summary>
        Private ReadOnly _rowList As Dictionary(Of Integer, RowNode)
        ''' <summary>
        ''' Row of each node reached directly from Main. Add throws if the same node is walked twice
        ''' outside a call.
        ''' </summary>
        Private ReadOnly _nodeList As Dictionary(Of RowNode, Integer)
        ''' <summary>
        ''' For nodes reached through Call, every row where the node was expanded, in creation
        ''' order. A module called twice gives each of its nodes two rows.
        ''' </summary>
        Private _callNodeList As New Dictionary(Of RowNode, List(Of Integer))
        ''' <summary>
        ''' Per call-expanded node, the position in its _callNodeList entry used during the current
        ''' run.
        ''' </summary>
        Private _callNodeUpdateCount As New Dictionary(Of RowNode, Integer)
        ''' <summary>
        ''' Rows whose node has SaveToDb set; ShowRecordRows leaves only these visible.
        ''' </summary>
        Private ReadOnly _recodeRow As List(Of Integer)
        Public Sub New()
            _rowList = New Dictionary(Of Integer, RowNode)
            _nodeList = New Dictionary(Of RowNode, Integer)
            _recodeRow = New List(Of Integer)
        End Sub

        Public Property Grid() As Grid
            Get
                Return _grd
            End Get
            Set(ByVal Value As Grid)
                ' The rebuild runs first. Removing the handler before adding it keeps a single
                ' subscription when the same grid is assigned again.
                _grd = Value
                UpdateStepTestRecord()
                RemoveHandler _grd.SelChange, AddressOf Grid_SelChange
                AddHandler _grd.SelChange, AddressOf Grid_SelChange
            End Set
        End Property

        Public Property StationPlan As StationTestPlan
            Get
                Return _plan
            End Get
            Set(value As StationTestPlan)
                _plan = value
                ' Without a grid only the plan is stored; the Grid setter later builds from it but
                ' does not call ShowRecordRows, so all rows stay visible on that path.
                If _grd IsNot Nothing Then
                    UpdateStepTestRecord(_plan)
                    ShowRecordRows()
                End If
            End Set
        End Property

        Public Property ActiveNode As RowNode

        ''' <summary>
        ''' Row 0 is the header and rows at or past Rows do not exist, so both are ignored.
        ''' </summary>
        Private Sub Grid_SelChange(sender As Object, e As Grid.SelChangeEventArgs)
            If _grd.ActiveCell Is Nothing Then Return
            If _grd.ActiveCell.Row <= 0 Then Return
            If _grd.ActiveCell.Row >= _grd.Rows Then Return
            ActiveNode = _rowList(_grd.ActiveCell.Row)
        End Sub

        ''' <summary>
        ''' Names without a mapping come back unchanged but without their braces, so "{X}" with no
        ''' entry yields "X".
        ''' </summary>
        Private Function ReplaceVar(varName As String, Optional localVariable As Dictionary(Of String, String) = Nothing) As String
            If localVariable IsNot Nothing AndAlso localVariable.ContainsKey(varName) Then
                Return localVariable(varName)
            End If
            Return varName
        End Function

        ''' <summary>
        ''' Example: "V{a}-{b}" with a→1 yields "V1-b". "{{" yields a literal "{", a "}" outside a
        ''' variable is copied as is, and text after an unclosed "{" is not emitted.
        ''' </summary>
        Private Function ReplaceString(sourceString As String, Optional localVariable As Dictionary(Of String, String) = Nothing) As String
            Dim sb As New StringBuilder
            Dim sbVar As New StringBuilder
            Dim isVar As Boolean
            For Each ch In sourceString
                Select Case ch
                    Case "{"c
                        If isVar Then
                            isVar = False
                            sb.Append("{")
                        Else
                            isVar = True
                        End If
                    Case "}"c
                        If isVar Then
                            sb.Append(ReplaceVar(sbVar.ToString, localVariable))
                            sbVar.Clear()
                            isVar = False
                        Else
                            sb.Append("}")
                        End If
                    Case Else
                        If isVar Then
                            sbVar.Append(ch)
                        Else
                            sb.Append(ch)
                        End If
                End Select
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Depth-first walk that adds a row for the node, then its children, then, for a Call, the
        ''' called module's steps. Nodes with Action off are skipped together with their children.
        ''' </summary>
        Private Sub SearchRecordName(nodes As RowNodeCollection, Optional isCallNode As Boolean = False, Optional localVariable As Dictionary(Of String, String) = Nothing)
            For Each node As RowNode In nodes
                If Not node.Action Then Continue For
                _grd.AddItem("", True)
                ' AddItem appends, so the new row is the last one.
                Dim i As Integer = _grd.Rows - 1
                _grd.Cell(i, ColNames.Record).Text = ReplaceString(node.RecordName, localVariable)
                _grd.Cell(i, ColNames.Description).Text = ReplaceString(node.Description, localVariable)
                ' Call-expanded nodes can appear in several rows and are kept as lists; direct
                ' nodes get a single row.
                If isCallNode Then
                    If _callNodeList.ContainsKey(node) Then
                        _callNodeList(node).Add(i)
                    Else
                        _callNodeList.Add(node, New List(Of Integer) From {i})
                    End If
                Else
                    _nodeList.Add(node, i)
                End If
                _rowList.Add(i, node)
                If node.SaveToDb Then
                    _recodeRow.Add(i)
                    ' At this point the range from row i to the last row is just row i. Recorded
                    ' steps are black and unrecorded steps gray.
                    _grd.Range(i, ColNames.No, _grd.Rows - 1, _grd.Cols - 1).ForeColor = Color.Black
                Else
                    _grd.Range(i, ColNames.No, _grd.Rows - 1, _grd.Cols - 1).ForeColor = Color.Gray
                End If

                If node.RowNodes.Count > 0 Then
                    SearchRecordName(node.RowNodes, isCallNode, localVariable)
                End If
                If node.RowType = RowNode.RowTypeEnum.Flow AndAlso node.Command = "Call" Then
                    ' Parameter 0 is the module name; parameters 1 and 2 are colon-separated names
                    ' and values paired by position, so "A:B" with "1:2" gives A→1, B→2. Names
                    ' must be unique because Dictionary.Add throws on duplicates.
                    Dim fileName As String = node.Parameters(0).Value
                    Dim localVarFrom As String() = node.Parameters(1).Value.Split(":"c)
                    Dim localVarTo As String() = node.Parameters(2).Value.Split(":"c)
                    Dim dicVar As New Dictionary(Of String, String)
                    For index As Integer = 0 To localVarTo.Count - 1
                        dicVar.Add(localVarFrom(index), localVarTo(index))
                    Next
                    Dim callModule = GetModule(fileName)
                    ' An unknown module shows a message with the row index and skips only this
                    ' call. The nested walk receives dicVar alone, so placeholders of an enclosing
                    ' call are not inherited.
                    If callModule Is Nothing Then MsgBox($"行号:{node.RowListIndex} 未找到可调用模块：{fileName}") : Continue For
                    SearchRecordName(callModule.RowNodes, True, dicVar)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Both indexes are rebuilt from scratch for the current plan.
        ''' </summary>
        Private Sub UpdateTestModule(rowNodes As RowNodeCollection)
            _testModules.Clear()
            _customModules.Clear()
            GetTestModule(_testModules, rowNodes)
        End Sub

        ''' <summary>
        ''' Recursion happens only under a node labelled Custom, and clearing _customModules there
        ''' means only the last Custom node's modules remain. Blank labels are skipped.
        ''' </summary>
        Private Sub GetTestModule(modules As Dictionary(Of String, RowNode), nodes As RowNodeCollection)
            For Each node As RowNode In nodes
                If node.RowType = RowNode.RowTypeEnum.FixedModule OrElse node.RowType = RowNode.RowTypeEnum.Module Then
                    If String.IsNullOrWhiteSpace(node.Label) Then Continue For
                    If modules.ContainsKey(node.Label) Then Continue For
                    modules.Add(node.Label, node)
                End If

                If node.Label = $"{StationTestPlan.FixedModuleEnum.Custom}" Then
                    _customModules.Clear()
                    GetTestModule(_customModules, node.RowNodes)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Looked up by the enum member's name text; returns Nothing if the plan has no such
        ''' module.
        ''' </summary>
        Public Function GetFixedModule(name As StationTestPlan.FixedModuleEnum) As RowNode
            If Not _testModules.ContainsKey($"{name}") Then
                Return Nothing
            End If
            Return _testModules($"{name}")
        End Function

        ''' <summary>
        ''' Custom modules shadow top-level modules with the same label.
        ''' </summary>
        Public Function GetModule(name As String) As RowNode
            If _customModules.ContainsKey(name) Then
                Return _customModules(name)
            End If
            If _testModules.ContainsKey(name) Then
                Return _testModules(name)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Resets the grid to the header row, reapplies column setup, clears the row maps and
        ''' rebuilds from Main. Redraw is off during the build and refreshed once at the end. The
        ''' call counters are reset by ClearRecode, not here.
        ''' </summary>
        Public Sub UpdateStepTestRecord()
            With _grd
                .AutoRedraw = False
                .AutoSize = True
                .Cols = ColNames.Max
                .Rows = 1
                .ExtendLastCol = True
                .DisplayRowNumber = True

                For i As Integer = 0 To ColNames.Max - 1
                    .Cell(0, i).Text = [Enum].GetName(GetType(ColNames), i)
                    .Column(i).CellType = _colType(i)
                    .Column(i).Width = _colWidth(i)
                    If i = ColNames.Elapsed Then
                        .Column(i).Alignment = AlignmentEnum.RightCenter
                    End If
                Next
                .ForeColorComment = Color.Blue
                .FrozenCols = 1
                ' This runs after the loop, so Elapsed ends up RightBottom aligned.
                .Column(ColNames.Elapsed).Alignment = AlignmentEnum.RightBottom
                _nodeList.Clear()
                _rowList.Clear()
                _recodeRow.Clear()
                _callNodeList.Clear()
                If StationPlan IsNot Nothing Then
                    UpdateTestModule(StationPlan.RowNodes)
                    Dim main = GetFixedModule(StationTestPlan.FixedModuleEnum.Main)
                    SearchRecordName(main.RowNodes)
                End If
                .AutoRedraw = True
                .Refresh()
            End With
        End Sub


        ''' <summary>
        ''' Called from the StationPlan setter after _plan is assigned, so StationPlan already
        ''' returns the new plan here.
        ''' </summary>
        Private Sub UpdateStepTestRecord(plan As StationTestPlan)
            With _grd
                .AutoRedraw = False
                .AutoSize = True
                .Cols = ColNames.Max
                .Rows = 1
                .ExtendLastCol = True
                .DisplayRowNumber = True

                For i As Integer = 0 To ColNames.Max - 1
                    .Cell(0, i).Text = [Enum].GetName(GetType(ColNames), i)
                    .Column(i).CellType = _colType(i)
                    .Column(i).Width = _colWidth(i)
                Next
                .ForeColorComment = Color.Blue
                .FrozenCols = 1
                .Column(ColNames.Elapsed).Alignment = AlignmentEnum.RightBottom
                _nodeList.Clear()
                _rowList.Clear()
                _recodeRow.Clear()
                _callNodeList.Clear()
                If StationPlan IsNot Nothing Then
                    UpdateTestModule(StationPlan.RowNodes)
                    Dim main = GetFixedModule(StationTestPlan.FixedModuleEnum.Main)
                    SearchRecordName(main.RowNodes)
                End If
                .AutoRedraw = True
                .Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Returns 0 when the node has no row, and callers stop on values ≤ 0. A call-expanded node
        ''' starts at its first row. It moves to the next row when the previous lookup was for a
        ''' different row (RowListIndex differs) and the node is not a retry. Example: X expanded at
        ''' rows [5, 12] gives 5 first, stays 5 for UpdateTestRow then UpdateTestRecord, and gives
        ''' 12 when X recurs after other steps. The count must stay below the list length or the
        ''' indexer throws.
        ''' </summary>
        Public Function GetRowByNode(node As RowNode) As Integer
            Dim idx As Integer = 0
            If _nodeList.ContainsKey(node) Then
                idx = _nodeList(node)
            ElseIf _callNodeList.ContainsKey(node) Then 'call 同一个moudle时，获取到行列表的正确位置
                If _callNodeUpdateCount.ContainsKey(node) Then
                    If _lastNode IsNot Nothing Then
                        If _lastNode.RowListIndex <> node.RowListIndex AndAlso node.IsRetry = False Then
                            _callNodeUpdateCount(node) += 1
                            Console.WriteLine($"Node:{node.Description} Count:{_callNodeUpdateCount(node)}")
                        End If
                    End If

                Else
                    _callNodeUpdateCount.Add(node, 0)
                    Console.WriteLine($"Node:{node.Description} Count:{_callNodeUpdateCount(node)}")
                End If
                idx = _callNodeList(node)(_callNodeUpdateCount(node))
            End If
            ' Updated on every lookup, including for nodes without a row, because the next
            ' call-node decision compares against it.
            _lastNode = node
            Return idx
        End Function

        ''' <summary>
        ''' Highlights the node's row from Description to the last column. The selection is
        ''' marshalled to the grid's thread when needed, while the row lookup runs on the caller's
        ''' thread.
        ''' </summary>
        Public Sub UpdateTestRow(node As RowNode)
            Dim idx As Integer = GetRowByNode(node)
            If idx <= 0 Then Return
            If _grd.InvokeRequired Then
                _grd.Invoke(New Action(Of Integer)(Sub(i)
                                                       _grd.Range(idx, ColNames.Description, idx, _grd.Cols - 1).SelectCells()
                                                   End Sub), New Object() {idx})
            Else
                _grd.Range(idx, ColNames.Description, idx, _grd.Cols - 1).SelectCells()
            End If
        End Sub

        ''' <summary>
        ''' When called off the UI thread the whole method is re-run through Invoke, so GetRowByNode
        ''' and the cell writes both happen on the grid's thread.
        ''' </summary>
        Public Sub UpdateTestRecord(node As RowNode, recordValue As Command.TestCommandReturn)
            If _grd.InvokeRequired Then
                _grd.Invoke(New Action(Of RowNode, Command.TestCommandReturn)(AddressOf UpdateTestRecord), New Object() {node, recordValue})
            Else
                Dim idx As Integer = GetRowByNode(node)
                If idx <= 0 Then Return
                If recordValue.ExecuteResult Then
                    _grd.Cell(idx, ColNames.Result).ForeColor = Color.Green
                Else
                    _grd.Cell(idx, ColNames.Result).ForeColor = Color.Red
                End If
                ' Milliseconds rounded with group separators, e.g. 1234.6 → "1,235" in an en-US
                ' culture.
                _grd.Cell(idx, ColNames.Elapsed).Text = recordValue.StepTimeSpan.TotalMilliseconds.ToString("N0")
                _grd.Cell(idx, ColNames.Lower).Text = recordValue.LowerLimit
                _grd.Cell(idx, ColNames.Upper).Text = recordValue.UpperLimit
                _grd.Cell(idx, ColNames.Result).Text = recordValue.RecordValue
            End If
        End Sub

        ''' <summary>
        ''' Updates every row whose Record text matches case-insensitively, without touching
        ''' Elapsed. Off the UI thread, the first match re-invokes the whole method and exits, and
        ''' the UI-thread run then handles all matches.
        ''' </summary>
        Public Sub UpdateTestRecord(recordName As String, recordValue As Command.TestCommandReturn)
            If _grd Is Nothing Then Return
            Dim rows As Integer = _grd.Rows - 1
            For i As Integer = 1 To rows
                If String.Compare(recordName, _grd.Cell(i, ColNames.Record).Text, True) = 0 Then
                    If _grd.InvokeRequired Then
                        _grd.Invoke(New Action(Of String, Command.TestCommandReturn)(AddressOf UpdateTestRecord), New Object() {recordName, recordValue})
                        Exit For
                    End If

                    If recordValue.ExecuteResult Then
                        _grd.Cell(i, ColNames.Result).ForeColor = Color.Green
                    Else
                        _grd.Cell(i, ColNames.Result).ForeColor = Color.Red
                    End If
                    _grd.Cell(i, ColNames.Lower).Text = recordValue.LowerLimit
                    _grd.Cell(i, ColNames.Upper).Text = recordValue.UpperLimit
                    _grd.Cell(i, ColNames.Result).Text = recordValue.RecordValue
                    _grd.Range(i, ColNames.Description, i, _grd.Cols - 1).SelectCells()
                End If
            Next
        End Sub
        ''' <summary>
        ''' Prepares for a new run: clearing _lastNode and the counters maps call-expanded nodes
        ''' back to their first rows. Elapsed and Result are blanked, while Lower and Upper stay as
        ''' they were.
        ''' </summary>
        Public Sub ClearRecode()
            If _grd Is Nothing Then Return
            _lastNode = Nothing
            _callNodeUpdateCount.Clear()
            Dim rows As Integer = _grd.Rows - 1
            For i As Integer = 1 To rows
                _grd.Cell(i, ColNames.Elapsed).Text = ""
                _grd.Cell(i, ColNames.Result).Text = ""
                _grd.Cell(i, ColNames.Result).ForeColor = Color.Black
            Next
        End Sub

        Public Sub ShowAllRows()
            Dim rows As Integer = _grd.Rows - 1
            For i As Integer = 1 To rows
                _grd.Row(i).Visible = True
            Next
        End Sub

        ''' <summary>
        ''' Hides every data row not marked SaveToDb; ShowAllRows undoes this.
        ''' </summary>
        Public Sub ShowRecordRows()
            Dim rows As Integer = _grd.Rows - 1
            For i As Integer = 1 To rows
                _grd.Row(i).Visible = _recodeRow.Contains(i)
            Next
        End Sub

        ''' <summary>
        ''' Node of the previous GetRowByNode call; it decides whether a call-expanded node advances
        ''' to its next row.
        ''' </summary>
        Private _lastNode As RowNode

    End Class
End Namespace
