' Binds a tree of RowNode test steps to a FlexCell grid so that each grid row shows one step: grid
' row r maps to _headNode.RowList(r - NodeStartRow + 1), and a node's RowListIndex is used
' directly as its grid row. Cell edits go through Grid_CellChange into the node, the label and
' record name tables and the RowNodeTextChanged event. Structural edits (add, delete, move up,
' down, left and right) are wrapped in commands run by CommandManager, which call back into the
' Friend and Public ...Command methods. Edits that arrive within 300 ms of each other are gathered
' by row into one undo step. Code that writes cells itself sets _uploading so its own writes are
' not taken for user edits, and nested drawing work shares one redraw lock counter. Grid must be
' assigned before the other members are used, since the members that touch the grid read _grd
' without checking it.
Imports FlexCell
Imports UTS_Core.UTSModule.Production
Imports UTS_Core.UTSModule.Test.StatusMonitor

Namespace UTSModule.Station
    ''' <summary>
    ''' Holds no grid or tree of its own: the host assigns Grid and HeadNode, calls UpdateGrid to
    ''' draw, and listens to the three events. SkipEvent mutes PlanNodeSelectChanged and
    ''' RowNodeTextChanged while it is set, and for cell edits it also stops the after snapshot from
    ''' being taken.
    ''' </summary>
    Public Class StationPlanGrid
        ''' <summary>
        ''' 生产站点
        ''' </summary>

#Region "预定义变量"

        ''' <summary>
        ''' Set to the node of the first selected row on each selection change, even while SkipEvent
        ''' is set; Grid_ComboDropDown and Grid_ComboClick read it, so they act on the row that was
        ''' selected last rather than on the combo's own row.
        ''' </summary>
        Public ActiveNode As RowNode
        ''' <summary>
        ''' Raised after a selection change and after UpdateGrid2; LineNumber carries the grid row
        ''' and LineActionEn the node's Action flag at that moment.
        ''' </summary>
        Public Event PlanNodeSelectChanged(ByVal sender As Object, ByVal e As PlanNodeSelectChangedEventArgs)
        ''' <summary>
        ''' Raised after a cell edit changed a node, carrying the node, a clone taken before the
        ''' edit and the kind of change; Grid_RowNodeTextChanged is the matching handler that writes
        ''' such a change back into the cells.
        ''' </summary>
        Public Event RowNodeTextChanged(ByVal sender As Object, ByVal e As RowNodeChangedEventArgs)
        ''' <summary>
        ''' Raised with no sender or arguments after a command is run, undone or redone, after the
        ''' history is cleared and after a batch of text edits is added, so CanUndo and CanRedo may
        ''' return new values.
        ''' </summary>
        Public Event PlanGridCommandChanged(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Each value is a grid column index and Max is the column count. Code depends on this
        ''' order: Result through ErrorMessage is the span colored as one row, FrozenCols = 8
        ''' freezes Step through Label, and Grid_CellChange tracks undo for Action and every column
        ''' from Label on. Reordering the members changes all three.
        ''' </summary>
        Enum ColNames
            [Step] = 0    '步骤行号
            Pause      '步骤暂停
            Action      '执行动作
            Result      '测试记录
            LowerLimit  '下限
            UpperLimit  '上限
            TimeElapsed '持续时间
            Label       '标签
            Description '说明
            ControlType '控制
            CommandType '命令类型
            Command     '命令
            Parameters  '参数
            Retry       '重试次数
            RetryInterval '重试间隔
            SaveToDb    '保存数据
            RecordName  '记录名称
            ErrorCode   '故障代码
            ErrorMessage '故障描述
            ''' <summary>
            ''' One past the last column; InitializeGrid sets Cols to it and writes headers for
            ''' columns 0 to Max - 1.
            ''' </summary>
            Max
        End Enum
        ''' <summary>
        ''' Restarted by each tracked edit, so it ticks only once edits pause for UserActionTimeout;
        ''' the tick closes the current batch of snapshots.
        ''' </summary>
        Private WithEvents _userActionTimer As Timer = New Timer
        ''' <summary>
        ''' Timer interval in milliseconds. Example: edits at 0, 200 and 450 ms each restart the
        ''' timer, so the batch closes once, at 750 ms.
        ''' </summary>
        Private Const UserActionTimeout = 300
        ''' <summary>
        ''' Snapshots of the current batch keyed by the edited node's RowListIndex. BeforeRowNode is
        ''' taken at the first edit of a row in the batch and AfterRowNode is replaced at each
        ''' completed edit, so a row edited three times yields one before/after pair.
        ''' </summary>
        Private _dicTextChangedRowNode As New Dictionary(Of Integer, TextChangedRowNode)
#End Region

#Region "构造函数"
        ''' <summary>
        ''' Only configures the timer; the grid is not touched until the Grid property is assigned.
        ''' </summary>
        Sub New()
            _userActionTimer.Interval = UserActionTimeout
            _userActionTimer.Stop()

        End Sub
        ''' <summary>
        ''' Opens or extends the batch: restarts the timer and, for a row not yet in the batch,
        ''' stores a clone of the node as it stood before the edit. Does nothing while
        ''' CommandManager reports a command running, so changes made by a running command are not
        ''' recorded a second time.
        ''' </summary>
        Private Sub OnUserAction(node As RowNode)
            If CommandManager.IsRuning Then Return
            _userActionTimer.Stop()
            _userActionTimer.Start()
            ' Later edits of the same row keep the first snapshot, so the batch's before state is
            ' the row as it was when the batch began.
            If Not _dicTextChangedRowNode.ContainsKey(node.RowListIndex) Then
                _dicTextChangedRowNode.Add(node.RowListIndex, New TextChangedRowNode() With {
                    .BeforeRowNode = node.Clone
                })
            End If
        End Sub
        ''' <summary>
        ''' Stores the row's state after an accepted edit; a row that has no before snapshot in the
        ''' batch is ignored, so an end without a matching start adds nothing.
        ''' </summary>
        Private Sub OnUserActionEnd(node As RowNode)
            If CommandManager.IsRuning Then Return
            If _dicTextChangedRowNode.ContainsKey(node.RowListIndex) Then
                _dicTextChangedRowNode(node.RowListIndex).AfterRowNode = node.Clone
            End If
        End Sub
        ''' <summary>
        ''' Stops the timer first so the batch is closed once, then hands it to OnUserActionTimeout.
        ''' </summary>
        Private Sub _userActionTimer_Tick(sender As Object, e As EventArgs) Handles _userActionTimer.Tick
            _userActionTimer.Stop()
            OnUserActionTimeout()
        End Sub
        ''' <summary>
        ''' Turns the batch into one GridNodeTextChangedCommand on the undo stack and starts an
        ''' empty batch. Example: rows 4 and 6 edited within one pause, row 4 twice, become a single
        ''' undo step holding two before/after pairs.
        ''' </summary>
        Private Sub OnUserActionTimeout()
            ' A refused edit leaves its row with no after snapshot, and records no step.
            For Each key In _dicTextChangedRowNode.Where(Function(pair) pair.Value.AfterRowNode Is Nothing).Select(Function(pair) pair.Key).ToList()
                _dicTextChangedRowNode.Remove(key)
            Next
            ' Nothing is recorded while a command runs, or when every snapshot was dropped for
            ' lack of an after state.
            If Not CommandManager.IsRuning AndAlso _dicTextChangedRowNode.Count > 0 Then
                CommandManager.AddUndoCommand(New GridNodeTextChangedCommand(Me, _dicTextChangedRowNode))
                RaiseEvent PlanGridCommandChanged(Nothing, Nothing)
            End If
            ' A new dictionary is assigned rather than clearing the old one, because the old one
            ' may just have been handed to the command and must keep its entries.
            _dicTextChangedRowNode = New Dictionary(Of Integer, TextChangedRowNode)
        End Sub
        ''' <summary>
        ''' While True, cell edits and selection changes still update nodes, ActiveNode and the
        ''' navigation history, but raise no event, and the edit's undo snapshot gets no after
        ''' state, so the timeout drops it.
        ''' </summary>
        Public Property SkipEvent() As Boolean

        ''' <summary>
        ''' Shows or hides the Pause, Result, limit and time columns at once; Grid must already be
        ''' set, because the setter writes to _grd.
        ''' </summary>
        Public Property DebugMode() As Boolean
            Get
                Return _debugMode
            End Get
            Set(ByVal Value As Boolean)
                _debugMode = Value
                UpdateColVisible()
            End Set
        End Property

        ''' <summary>
        ''' Assigning a grid rebuilds its header layout, attaches this class's handlers and refills
        ''' the CommandType and ErrorCode combo lists from the two managers.
        ''' </summary>
        Public Property Grid() As Grid
            Get
                Return _grd
            End Get
            Set(ByVal Value As Grid)
                _grd = Value
                InitializeGrid()
                ' Each handler is removed before it is added, so assigning the same grid twice
                ' leaves one subscription per event; in VB, removing a handler that is not
                ' attached does nothing.
                RemoveHandler _grd.CellChange, AddressOf Grid_CellChange
                RemoveHandler _grd.SelChange, AddressOf Grid_SelChange
                RemoveHandler _grd.LeaveCell, AddressOf Grid_LeaveCell
                RemoveHandler _grd.ComboDropDown, AddressOf Grid_ComboDropDown
                RemoveHandler _grd.ComboClick, AddressOf Grid_ComboClick
                RemoveHandler _grd.MouseMove, AddressOf Grid_MouseMove
                RemoveHandler CType(_grd, Control).MouseLeave, AddressOf Grid_MouseLeave
                RemoveHandler CType(_grd, Control).MouseEnter, AddressOf Grid_MouseEnter
                RemoveHandler _grd.Click, AddressOf Grid_Click
                AddHandler _grd.CellChange, AddressOf Grid_CellChange
                AddHandler _grd.SelChange, AddressOf Grid_SelChange
                AddHandler _grd.LeaveCell, AddressOf Grid_LeaveCell
                AddHandler _grd.ComboDropDown, AddressOf Grid_ComboDropDown
                AddHandler _grd.ComboClick, AddressOf Grid_ComboClick
                AddHandler _grd.MouseMove, AddressOf Grid_MouseMove
                AddHandler CType(_grd, Control).MouseLeave, AddressOf Grid_MouseLeave
                AddHandler CType(_grd, Control).MouseEnter, AddressOf Grid_MouseEnter
                AddHandler _grd.Click, AddressOf Grid_Click
                ' Only the CommandType and ErrorCode lists are filled here; the Command and
                ' ControlType lists depend on the row and are built in Grid_ComboDropDown.
                _grd.ComboBox(ColNames.CommandType).Items.Clear()
                _grd.ComboBox(ColNames.CommandType).Items.AddRange(_testCmdManager.GetCommandTypes())
                _grd.ComboBox(ColNames.ErrorCode).Items.Clear()
                _grd.ComboBox(ColNames.ErrorCode).Items.AddRange(_errCodeManager.GetAllCodeAndMsg())
            End Set
        End Property

#End Region

#Region "私有变量"
        ''' <summary>
        ''' Nothing until the Grid property is set; every drawing call and row lookup in this class
        ''' goes through it.
        ''' </summary>
        Private _grd As Grid                            ' 所属的Grid
        ''' <summary>
        ''' Created once per instance; supplies the command types, the command names of a type and
        ''' each command's parameter template.
        ''' </summary>
        Private ReadOnly _testCmdManager As TestCmdManager = TestCmdManager.CreateManager()
        ''' <summary>
        ''' Supplies the combined code-and-message list for the ErrorCode combo, and the message and
        ''' color looked up by code.
        ''' </summary>
        Private ReadOnly _errCodeManager As ErrCodeManager = ErrCodeManager.CreateManager()
#End Region

#Region "其他函数"
        ''' <summary>
        ''' Nesting depth of redraw locks. Example: NodeMoveRightCommand locks (1),
        ''' NodeRowTypeChanged inside it reaches NodeActionChanged, which locks (2) and unlocks (1),
        ''' and only the outer unlock back to 0 turns AutoRedraw on and refreshes.
        ''' </summary>
        Private _autoRedraw As Int32 = 0
        ''' <summary>
        ''' Each call must be paired with one UnLockGridAutoRedraw on every path; an unpaired lock
        ''' keeps AutoRedraw off for all later calls too.
        ''' </summary>
        Private Sub LockGridAutoRedraw()
            If _autoRedraw = 0 Then _grd.AutoRedraw = False
            _autoRedraw += 1
        End Sub
        Private Sub UnLockGridAutoRedraw()
            _autoRedraw -= 1
            If _autoRedraw = 0 Then
                _grd.AutoRedraw = True
                _grd.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Backward, Forward and their checks delegate to GridNavigationManager, whose history is
        ''' written by Grid_SelChange.
        ''' </summary>
        Public Sub BackwardNavigation()
            GridNavigationManager.Backward()
        End Sub

        Public Sub ForwardNavigation()
            GridNavigationManager.Forward()
        End Sub

        Public Function CanBackward() As Boolean
            Return GridNavigationManager.CanBackward
        End Function

        Public Function CanForward() As Boolean
            Return GridNavigationManager.CanForward
        End Function

        ''' <summary>
        ''' Also forgets the last two selections, so the next selection change starts a fresh
        ''' history instead of linking to a range from before the clear.
        ''' </summary>
        Public Sub ClearNavigation()
            GridNavigationManager.Clear()
            _lastSelction = Nothing
            _lastTempSelction = Nothing
        End Sub
        ''' <summary>
        ''' Moves focus to the label cell of the module that a System/Call step names in its first
        ''' parameter; other steps are ignored, and a blank or unknown name only shows a message.
        ''' The lookup ignores case, so a call to "Init" finds a module labelled "INIT".
        ''' </summary>
        Public Sub JumpCall()
            If _grd.ActiveCell Is Nothing Then
                Return
            End If
            Dim gridrow As Integer = _grd.ActiveCell.Row
            ' With NodeStartRow at its default of 1, grid row r is RowList(r).
            Dim node As RowNode = _headNode.RowList(gridrow - _drawStartRow + 1)
            If node.CommandType = "System" AndAlso node.Command = "Call" Then
                Dim paramValue As String = node.Parameters(0).Value
                If String.IsNullOrWhiteSpace(paramValue) Then
                    MsgBox("请填写有效的模块名！")
                    Return
                End If
                ' Rows move on add, delete and move, so the label table is read afresh.
                ReflushLabelNames()
                If IsExistLabelName(paramValue) Then
                    Dim labelRow As Integer = GetLabelNameGridRow(paramValue)
                    ' The stored row is the module's RowListIndex, used directly as the grid row.
                    _grd.Cell(labelRow, ColNames.Label).SetFocus()
                Else
                    MsgBox(String.Format("未发现当前模块名[{0}]匹配的模块！", paramValue))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Drops the undo and redo history only; the grid and the tree are left as they are.
        ''' </summary>
        Public Sub ClearCommand()
            CommandManager.ClearCommands()
            RaiseEvent PlanGridCommandChanged(Nothing, Nothing)
        End Sub
        Public Function CanUndo() As Boolean
            Return CommandManager.CanUndo
        End Function
        Public Function CanRedo() As Boolean
            Return CommandManager.CanRedo
        End Function
        ''' <summary>
        ''' Undo and redo raise PlanGridCommandChanged only when there was a step to apply.
        ''' </summary>
        Public Sub UndoCommand()
            If CommandManager.CanUndo Then
                CommandManager.Undo()
                RaiseEvent PlanGridCommandChanged(Nothing, Nothing)
            End If
        End Sub
        Public Sub RedoCommand()
            If CommandManager.CanRedo Then
                CommandManager.Redo()
                RaiseEvent PlanGridCommandChanged(Nothing, Nothing)
            End If
        End Sub
        ''' <summary>
        ''' Keys are stored lower-cased, so the lookup ignores case; labelName must not be Nothing
        ''' because ToLower is called on it.
        ''' </summary>
        Public Function IsExistLabelName(labelName As String) As Boolean
            labelName = labelName.ToLower
            Return _labelNames.ContainsKey(labelName)
        End Function
        ''' <summary>
        ''' Same case-insensitive lookup as labels, against the record name table.
        ''' </summary>
        Public Function IsExistRecordName(recordName As String) As Boolean
            recordName = recordName.ToLower
            Return _recordNames.ContainsKey(recordName)
        End Function
        Private Sub ClearLabelNames()
            _labelNames.Clear()
        End Sub
        Private Sub ClearRecordNames()
            _recordNames.Clear()
        End Sub
        ''' <summary>
        ''' Keeps the first row for a name: a later row with the same name, in any case, is not
        ''' added, so lookups report the earlier row.
        ''' </summary>
        Private Sub AddLabelName(labelName As String, row As Integer)
            labelName = labelName.ToLower
            If Not _labelNames.ContainsKey(labelName) Then
                _labelNames.Add(labelName, row)
            End If
        End Sub
        Private Sub AddRecordName(recordName As String, row As Integer)
            recordName = recordName.ToLower
            If Not _recordNames.ContainsKey(recordName) Then
                _recordNames.Add(recordName, row)
            End If
        End Sub
        ''' <summary>
        ''' Removing a name that is not in the table does nothing.
        ''' </summary>
        Private Sub RemoveLabelName(labelName As String)
            labelName = labelName.ToLower
            If _labelNames.ContainsKey(labelName) Then
                _labelNames.Remove(labelName)
            End If
        End Sub
        Private Sub RemoveRecordName(recordName As String)
            recordName = recordName.ToLower
            If _recordNames.ContainsKey(recordName) Then
                _recordNames.Remove(recordName)
            End If
        End Sub
        ''' <summary>
        ''' Throws KeyNotFoundException for an absent name; JumpCall and Grid_CellChange call
        ''' IsExistLabelName first.
        ''' </summary>
        Private Function GetLabelNameGridRow(labelName As String) As Integer
            labelName = labelName.ToLower
            Return _labelNames(labelName)
        End Function
        Private Function GetRecordNameGridRow(recordName As String) As Integer
            recordName = recordName.ToLower
            Return _recordNames(recordName)
        End Function
        ''' <summary>
        ''' Rebuilds the label table from scratch. Only Module and FixedModule rows with a non-blank
        ''' label are indexed, each lower-cased label mapped to its row's RowListIndex with the
        ''' first row winning on duplicates; a label typed on a Flow row is not indexed here.
        ''' </summary>
        Private Sub ReflushLabelNames()
            ClearLabelNames()
            If _headNode Is Nothing Then
                Return
            End If
            For Each node As RowNode In _headNode.RowList
                If node.RowType = RowNode.RowTypeEnum.Module OrElse
                    node.RowType = RowNode.RowTypeEnum.FixedModule Then
                    If Not String.IsNullOrWhiteSpace(node.Label) AndAlso
                        Not IsExistLabelName(node.Label) Then
                        AddLabelName(node.Label, node.RowListIndex)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Rebuilds the record table from every row with a non-blank RecordName, whether or not
        ''' SaveToDb is set; duplicates keep the first row.
        ''' </summary>
        Private Sub ReflushRecordNames()
            ClearRecordNames()
            If _headNode Is Nothing Then
                Return
            End If
            For Each node As RowNode In _headNode.RowList
                If Not String.IsNullOrWhiteSpace(node.RecordName) AndAlso
                    Not IsExistRecordName(node.RecordName) Then
                    AddRecordName(node.RecordName, node.RowListIndex)
                End If
            Next

        End Sub

#End Region

#Region "Grid事件"

        ''' <summary>
        ''' 点击行标题处理事件
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Grid_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)

            ' When the pointer leaves the grid, the active row's Result-to-ErrorMessage span is
            ' tinted LightCyan and the active cell's previous back color is kept, so
            ' Grid_MouseEnter can paint that one color back over the whole span. Nothing happens
            ' while an editor is open or on the header row.
            If _grd.EditorVisible Then                              ' 编辑框在显示可改状态时不进行处理
                Exit Sub
            End If

            If (_grd.ActiveCell IsNot Nothing AndAlso _grd.ActiveCell.Row > 0) Then
                leaveRow = _grd.ActiveCell.Row
                leaveColor = _grd.ActiveCell.BackColor '记录一下移出前单元格的原背景色
                _grd.Range(leaveRow, ColNames.Result, leaveRow, ColNames.ErrorMessage).BackColor = Color.LightCyan
            End If

        End Sub

        ''' <summary>
        ''' Written by Grid_MouseLeave and read by Grid_MouseEnter; leaveRow 0 means there is
        ''' nothing to restore.
        ''' </summary>
        Public leaveColor As Color = Color.White
        Public leaveRow As Integer = 0

        '设置背景颜色 
        Public Sub Grid_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)

            If _grd.EditorVisible Then                              ' 编辑框在显示可改状态时不进行处理
                Exit Sub
            End If

            ' Every cell of the span gets leaveColor back, even if the cells had differed; an
            ' exception from the range call is swallowed.
            If (leaveRow > 0) Then
                Try
                    _grd.Range(leaveRow, ColNames.Result, leaveRow, ColNames.ErrorMessage).BackColor = leaveColor
                Catch ex As Exception

                End Try

            End If

        End Sub

        ''' <summary>
        ''' For a Module row, paints the row and its subtree from Result to ErrorMessage; other row
        ''' types are left alone. It scans down until a row's level is not greater than the start
        ''' row's level, and GetRowNodeLevel returns 0 for rows past the list, which also stops the
        ''' scan. Example: a level-1 module at row 3, rows 4 and 5 at level 2 and row 6 at level 1
        ''' paints rows 3 to 5.
        ''' </summary>
        Private Sub Mouse_MoveOnNode_BackColorRepain(ByVal grd As Grid, ByVal rowType As Integer, ByVal startRowIdx As Integer, ByVal backColor As Color)
            Dim startLstRowIdx As Integer = GetRowNodeLevel(grd, startRowIdx)
            Dim rowIDX As Integer
            Dim nextRowIdx As Integer = startRowIdx
            Dim nextLstRowIdx As Integer = GetRowNodeLevel(grd, nextRowIdx)
            If (rowType = RowNode.RowTypeEnum.Module) Then
                Do
                    If (nextRowIdx < Grid.Rows) Then
                        nextRowIdx += 1
                        nextLstRowIdx = GetRowNodeLevel(grd, nextRowIdx)
                    Else
                        Exit Sub
                    End If
                Loop Until (nextLstRowIdx <= startLstRowIdx Or nextRowIdx >= Grid.Rows)
                rowIDX = nextRowIdx - 1
                LockGridAutoRedraw()
                grd.Range(startRowIdx, ColNames.Result, rowIDX, ColNames.ErrorMessage).BackColor = backColor
                UnLockGridAutoRedraw()
            End If

        End Sub

        ''' <summary>
        ''' True only when every ancestor of node at level 1 or deeper has Action set, stopping at
        ''' the first inactive one. Example: a level-3 step whose level-2 parent is on but whose
        ''' level-1 grandparent is off gives False. node must have a parent.
        ''' </summary>
        Private Function GetRowNodeAction(ByVal node As RowNode) As Boolean
            If (node.ParentNode.RowLever > 1) Then
                If (node.ParentNode.Action) Then
                    Return GetRowNodeAction(node.ParentNode)
                Else
                    Return False
                End If

            Else
                Return node.ParentNode.Action
            End If
        End Function
        ''' <summary>
        ''' Picks a row's text color: LightGray for an inactive step or one below an inactive
        ''' ancestor, DarkGray for a flow step still missing its command type or command, a color
        ''' per command type for other flow steps with Blue for System/Call, DeepPink for modules,
        ''' Blue for fixed modules and Black for any other row type.
        ''' </summary>
        Private Function GetRowNodeForeColor(ByVal node As RowNode) As Color
            If (node.Action) Then
                ' Level-1 rows skip the ancestor check; deeper rows take the disabled look from
                ' any inactive ancestor.
                If node.RowLever > 1 AndAlso Not GetRowNodeAction(node) Then
                    Return Color.LightGray
                End If
                Select Case node.RowType
                    Case RowNode.RowTypeEnum.Flow
                        If String.IsNullOrEmpty(node.CommandType) OrElse
                            String.IsNullOrEmpty(node.Command) Then
                            Return Color.DarkGray
                        Else
                            Select Case node.CommandType
                                Case "System"
                                    If (node.Command = "Call") Then
                                        Return Color.Blue
                                    Else
                                        Return Color.DarkSlateGray
                                    End If
                                Case "ComPort"
                                    Return Color.Olive
                                Case "UtsComPort"
                                    Return Color.SeaGreen
                                Case "Converter"
                                    Return Color.DarkOrange
                                Case "Process"
                                    Return Color.DarkBlue
                                Case Else
                                    Return Color.Black
                            End Select
                        End If
                    Case RowNode.RowTypeEnum.Module
                        Return Color.DeepPink
                    Case RowNode.RowTypeEnum.FixedModule
                        Return Color.Blue
                    Case Else
                        Return Color.Black
                End Select
            Else
                Return Color.LightGray
            End If

        End Function
        ''' <summary>
        ''' Restyles the label cell for the node's row type, 10pt bold for fixed modules, 8pt bold
        ''' for modules and 8pt regular for flow steps, then recolors the row and its subtree;
        ''' Control rows keep their label font.
        ''' </summary>
        Private Sub NodeRowTypeChanged(ByVal node As RowNode)
            Dim rowIdx As Integer = node.RowListIndex
            With _grd
                If (node.RowType = RowNode.RowTypeEnum.FixedModule) Then
                    .Cell(rowIdx, ColNames.Label).FontSize = 10
                    .Cell(rowIdx, ColNames.Label).FontBold = True
                ElseIf (node.RowType = RowNode.RowTypeEnum.Module) Then
                    .Cell(rowIdx, ColNames.Label).FontSize = 8
                    .Cell(rowIdx, ColNames.Label).FontBold = True
                ElseIf (node.RowType = RowNode.RowTypeEnum.Flow) Then
                    .Cell(rowIdx, ColNames.Label).FontSize = 8
                    .Cell(rowIdx, ColNames.Label).FontBold = False
                End If
                Call NodeActionChanged(node)
            End With
        End Sub
        ''' <summary>
        ''' 节点行动作改变
        ''' 同时更新父节点的动作状态
        ''' 应用于用户UI调整节点动作状态
        ''' </summary>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Private Sub NodeActionChanged(ByVal node As RowNode)
            ' Recolors the node's row and then every descendant row through the two-argument
            ' overload, all under one redraw lock, so a change of Action on a module shows at once
            ' across its whole subtree.
            Dim rowIdx As Integer = node.RowListIndex
            LockGridAutoRedraw()
            Dim foreClr As Color = GetRowNodeForeColor(node)
            With _grd
                .Range(rowIdx, ColNames.Result, rowIdx, ColNames.ErrorMessage).ForeColor = foreClr
                ' A row that is not saved to the database shows its record name in DarkGray,
                ' overriding the row color set just above.
                If Not node.SaveToDb Then
                    .Cell(rowIdx, ColNames.RecordName).ForeColor = Color.DarkGray
                End If
                ' A row with neither command type nor description gets its text colored like the
                ' CommandType cell's background, so it does not stand out from it.
                If (node.CommandType = "" And node.Description = "") Then
                    .Range(rowIdx, ColNames.Result, rowIdx, ColNames.ErrorMessage).ForeColor = .Cell(rowIdx, ColNames.CommandType).BackColor
                End If
                ' Fixed modules get the same treatment from CommandType to ErrorMessage, leaving
                ' their label and description readable.
                If node.RowType = RowNode.RowTypeEnum.FixedModule Then
                    .Range(rowIdx, ColNames.CommandType, rowIdx, ColNames.ErrorMessage).ForeColor = .Cell(rowIdx, ColNames.CommandType).BackColor
                End If
                For i As Integer = 0 To node.RowNodes.Count - 1
                    Call NodeActionChanged(node.RowNodes(i), node.Action)
                Next
            End With
            UnLockGridAutoRedraw()
        End Sub

        ''' <summary>
        ''' 节点行动作改变
        ''' 同时更新父节点的动作状态
        ''' </summary>
        ''' <param name="node"></param>
        ''' <remarks></remarks>
        Private Sub NodeActionChanged(ByVal node As RowNode, ByVal action As Boolean)
            ' Same coloring as the one-argument form but without its own redraw lock, so it runs
            ' under the caller's; the recursion covers the whole subtree.
            Dim rowIdx As Integer = node.RowListIndex
            Dim foreClr As Color = GetRowNodeForeColor(node)
            With _grd
                .Range(rowIdx, ColNames.Result, rowIdx, ColNames.ErrorMessage).ForeColor = foreClr
                If Not node.SaveToDb Then
                    .Cell(rowIdx, ColNames.RecordName).ForeColor = Color.DarkGray
                End If
                If (node.CommandType = "" And node.Description = "") Then
                    .Range(rowIdx, ColNames.Result, rowIdx, ColNames.ErrorMessage).ForeColor = .Cell(rowIdx, ColNames.CommandType).BackColor
                End If
                If node.RowType = RowNode.RowTypeEnum.FixedModule Then
                    .Range(rowIdx, ColNames.CommandType, rowIdx, ColNames.ErrorMessage).ForeColor = .Cell(rowIdx, ColNames.CommandType).BackColor
                End If
                For i As Integer = 0 To node.RowNodes.Count - 1
                    Call NodeActionChanged(node.RowNodes(i), action)
                Next
            End With
        End Sub
        ''' <summary>
        ''' Writes Boolean.ToString text, "True" or "False", into the Action cells of rows startRow
        ''' through endRow inclusive; a range with endRow below startRow does nothing.
        ''' </summary>
        Public Sub Check_Uncheck_Action(ByVal grd As Grid, ByVal startRow As Integer, ByVal endRow As Integer, ByVal IsCheck As Boolean)
            If (endRow < startRow) Then
                Exit Sub
            End If
            Dim RowIdx As Integer
            For RowIdx = startRow To endRow
                grd.Cell(RowIdx, ColNames.Action).Text = IsCheck.ToString
            Next
        End Sub

        ''' <summary>
        ''' 与树节点事件处理涉及左右切换耦合
        ''' </summary>
        Private gMouseOldRow As Integer
        ''' <summary>
        ''' Cell under the pointer at the previous mouse move; both start at 0.
        ''' </summary>
        Private gMouseOldCol As Integer
        ''' <summary>
        ''' Row types of the previous and current pointer rows, refreshed on each move; unmappable
        ''' rows read as Flow.
        ''' </summary>
        Private gOldRowType As Integer
        Private gRowType As Integer
        Private gDescTextColor As Brush
        ''' <summary>
        ''' Checked at entry and set back to True at the end of Grid_MouseMove, and also after a
        ''' caught exception.
        ''' </summary>
        Private gIsGri_MouseMove_EventReady As Boolean = True
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>

        Private Sub Grid_MouseMove(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            If _grd.EditorVisible Then                              ' 编辑框在显示可改状态时不进行处理
                Exit Sub
            End If

            ' Hover highlight in two steps: a move onto a new cell clears the old row (white back
            ' color, old cell not bold, and for a module its whole subtree) and records the new
            ' cell; the next move that stays on that cell lights the row with a faint LemonChiffon
            ' of alpha 40 and bolds the cell. Fixed module rows keep their own background both
            ' ways.
            If (gIsGri_MouseMove_EventReady = True) Then
                Dim RowIdx As Integer = _grd.MouseRow
                Dim ColIdx As Integer = _grd.MouseCol
                ' The header row and the row-number column are ignored.
                If (RowIdx <= 0 Or ColIdx <= 0) Then
                    Exit Sub
                End If
                Dim rowIdx2 As Integer = GetRowNodeIdx(_grd, RowIdx)
                Dim rowLstLvl As Integer = GetRowNodeLevel(_grd, RowIdx)
                Dim rowLstIdx As Integer = GetRowNodeLstIdx(_grd, RowIdx)
                gRowType = GetRowType(_grd, RowIdx)
                ' gOldRowType is read before gMouseOldRow is replaced below, so it describes the
                ' row being cleared.
                gOldRowType = GetRowType(_grd, gMouseOldRow)
                Try
                    If ((RowIdx <> gMouseOldRow) Or (ColIdx <> gMouseOldCol)) Then
                        If (gOldRowType <> RowNode.RowTypeEnum.FixedModule) Then
                            _grd.Range(gMouseOldRow, ColNames.Result, gMouseOldRow, ColNames.ErrorMessage).BackColor = Color.White
                            _grd.Cell(gMouseOldRow, gMouseOldCol).FontBold = False
                            If gOldRowType = RowNode.RowTypeEnum.Module Then
                                Mouse_MoveOnNode_BackColorRepain(_grd, gOldRowType, gMouseOldRow, Color.White)
                            End If
                        End If
                        gMouseOldRow = RowIdx
                        gMouseOldCol = ColIdx
                    Else
                        If (gRowType <> RowNode.RowTypeEnum.FixedModule) Then
                            _grd.Range(RowIdx, ColNames.Result, RowIdx, ColNames.ErrorMessage).BackColor = Color.FromArgb(40, Color.LemonChiffon)
                            _grd.Cell(RowIdx, ColIdx).FontBold = True
                            If gRowType = RowNode.RowTypeEnum.Module Then
                                Mouse_MoveOnNode_BackColorRepain(_grd, gRowType, RowIdx, Color.FromArgb(40, Color.LemonChiffon))
                            End If
                        End If
                    End If
                Catch ex As Exception
                    gIsGri_MouseMove_EventReady = True
                End Try

            End If
            gIsGri_MouseMove_EventReady = True

        End Sub
        ''' <summary>
        ''' Maps a grid row to its node's RowListIndex; any failure, such as a row past the end of
        ''' the list, yields 0.
        ''' </summary>
        Public Function GetRowNodeLstIdx(ByVal grd As Grid, ByVal cellRow As Integer) As Integer
            Dim lstNodeIdx As Integer
            Try
                Dim node As RowNode = _headNode.RowList(cellRow - _drawStartRow + 1)
                lstNodeIdx = node.RowListIndex
            Catch ex As Exception
                lstNodeIdx = 0
            End Try

            Return lstNodeIdx
        End Function
        ''' <summary>
        ''' Level of the node behind a grid row, or 0 for any row that cannot be mapped; the subtree
        ''' scan in Mouse_MoveOnNode_BackColorRepain stops on that 0.
        ''' </summary>
        Public Function GetRowNodeLevel(ByVal grd As Grid, ByVal cellRow As Integer) As Integer
            Dim rowLevel As Integer
            Try
                Dim node As RowNode = _headNode.RowList(cellRow - _drawStartRow + 1)
                rowLevel = node.RowLever
            Catch ex As Exception
                rowLevel = 0
            End Try

            Return rowLevel
        End Function
        ''' <summary>
        ''' Returns the node's RowIndex, its position among its siblings rather than its grid row,
        ''' or 0 when the row cannot be mapped.
        ''' </summary>
        Public Function GetRowNodeIdx(ByVal grd As Grid, ByVal cellRow As Integer) As Integer
            Dim rowIdx As Integer
            Try
                Dim node As RowNode = _headNode.RowList(cellRow - _drawStartRow + 1)
                rowIdx = node.RowIndex
            Catch ex As Exception
                rowIdx = 0
            End Try

            Return rowIdx
        End Function
        ''' <summary>
        ''' Unmappable rows count as Flow, so the hover code treats them as plain rows.
        ''' </summary>
        Public Function GetRowType(ByVal grd As Grid, ByVal cellRow As Integer) As Integer
            Dim rowType As Integer
            Try
                Dim node As RowNode = _headNode.RowList(cellRow - _drawStartRow + 1)
                rowType = node.RowType
            Catch ex As Exception
                rowType = RowNode.RowTypeEnum.Flow
            End Try
            Return rowType
        End Function
#End Region

#Region "绘制表格"

        ''' <summary>
        ''' Root of the step tree: its RowList is the flat, row-ordered list every grid row maps
        ''' into, and its RowNodes are the top-level steps that UpdateGrid draws.
        ''' </summary>
        Private _headNode As RowNode                    ' 参数级树状根节点
        ''' <summary>
        ''' Column holding the tree lines and the expander box; Grid_Click only reacts to clicks in
        ''' this column.
        ''' </summary>
        Private _drawCol As Int32 = ColNames.Description    ' 运算符号在Grid的显示列
        ''' <summary>
        ''' First grid row that shows a node; the row-to-node lookups subtract it and add 1, so with
        ''' the default of 1 grid row r maps to RowList(r).
        ''' </summary>
        Private _drawStartRow As Int32 = 1              ' 显示树节点的起始行
        Private _debugMode As Boolean

        ''' <summary>
        ''' Selects the indent per level used to place the expander box in Grid_Click: 20 pixels
        ''' with icons, 10 without.
        ''' </summary>
        Private ReadOnly _showNodeIcon As Boolean = False       ' 显示节点图标（Root和默认Icon）

        ''' <summary>
        ''' Setting the root does not redraw anything; UpdateGrid must be called afterwards.
        ''' </summary>
        Public Property HeadNode() As RowNode
            Get
                Return _headNode
            End Get
            Set(ByVal Value As RowNode)
                _headNode = Value
            End Set
        End Property

        Public Property NodeCol() As Int32
            Get
                Return _drawCol
            End Get
            Set(ByVal Value As Int32)
                _drawCol = Value
            End Set
        End Property

        Public Property NodeStartRow() As Int32
            Get
                Return _drawStartRow
            End Get
            Set(ByVal Value As Int32)
                _drawStartRow = Value
            End Set
        End Property

        ''' <summary>
        ''' Resets the grid to its header row and lays out the columns: the three checkbox columns
        ''' get the one-letter headers P, A and S, the rest take their ColNames name, ControlType is
        ''' given width 0, and the four combo boxes are locked. Called by the Grid setter and at the
        ''' start of every full UpdateGrid, so any rows shown before are dropped.
        ''' </summary>
        Public Sub InitializeGrid()
            With _grd
                LockGridAutoRedraw()
                .Rows = 1
                .Cols = ColNames.Max
                .DrawMode = DrawModeEnum.DrawModeDisplay  ' 自动绘制Range样式和Tree
                .DisplayRowNumber = True
                .ExtendLastCol = True
                ' Freezes the first eight columns, Step through Label, so they stay in view while
                ' scrolling sideways.
                .FrozenCols = 8
                .BorderStyle = BorderStyleEnum.BorderStyleNone
                .DefaultRowHeight = 22
                .DefaultFont = New Font("微软雅黑", 8)
                .Range(0, 0, 0, .Cols - 1).Font = New Font("幼圆", 8)

                ' The FlexCell tree is drawn in the Description column, and its nodes are cleared
                ' along with the rows.
                .Tree.Row = 2                       ' 树参数的行
                .Tree.Col = ColNames.Description    ' 树参数的列
                .Tree.ShowLines = True              ' 显示结构线
                .Tree.CheckBoxes = False            ' 使用复选框
                .Tree.Nodes.Clear()

                Dim colIdx As Integer
                For colIdx = 0 To ColNames.Max - 1
                    Select Case (colIdx)
                        Case ColNames.Pause
                            .Cell(0, colIdx).Text = "P"
                        Case ColNames.Action
                            .Cell(0, colIdx).Text = "A"
                        Case ColNames.SaveToDb
                            .Cell(0, colIdx).Text = "S"
                        Case Else
                            .Cell(0, colIdx).Text = [Enum].GetName(GetType(ColNames), colIdx)
                    End Select
                Next

                .Column(ColNames.Step).Width = 40
                .Column(ColNames.Label).Width = 80
                .Column(ColNames.Result).Width = 80
                .Column(ColNames.LowerLimit).Width = 80
                .Column(ColNames.UpperLimit).Width = 80
                .Column(ColNames.TimeElapsed).Width = 80
                .Column(ColNames.Pause).Width = 20
                .Column(ColNames.Action).Width = 20
                .Column(ColNames.Description).Width = 200
                .Column(ColNames.ControlType).Width = 0
                .Column(ColNames.CommandType).Width = 80
                .Column(ColNames.Command).Width = 120
                .Column(ColNames.Parameters).Width = 340
                .Column(ColNames.SaveToDb).Width = 20
                .Column(ColNames.RecordName).Width = 100
                .Column(ColNames.Retry).Width = 40
                .Column(ColNames.RetryInterval).Width = 40
                .Column(ColNames.ErrorCode).Width = 100
                .Column(ColNames.Pause).CellType = CellTypeEnum.ControlTypeCheckBox
                .Column(ColNames.Action).CellType = CellTypeEnum.ControlTypeCheckBox
                .Column(ColNames.SaveToDb).CellType = CellTypeEnum.ControlTypeCheckBox
                .Column(ColNames.ControlType).CellType = CellTypeEnum.ControlTypeComboBox
                .Column(ColNames.CommandType).CellType = CellTypeEnum.ControlTypeComboBox
                .Column(ColNames.Command).CellType = CellTypeEnum.ControlTypeComboBox
                .Column(ColNames.ErrorCode).CellType = CellTypeEnum.ControlTypeComboBox

                .ComboBox(ColNames.ControlType).Locked = True
                .ComboBox(ColNames.CommandType).Locked = True
                .ComboBox(ColNames.Command).Locked = True
                .ComboBox(ColNames.ErrorCode).Locked = True

                .GridColor = Color.WhiteSmoke

                UpdateColVisible()
                UpdateColAlignment()
                UnLockGridAutoRedraw()
            End With
            Console.WriteLine(_grd.DefaultRowHeight)
        End Sub

        Private Sub UpdateColAlignment()
            With _grd
                .Column(ColNames.Step).Alignment = AlignmentEnum.AlignRightCenter
                .Column(ColNames.Label).Alignment = AlignmentEnum.AlignLeftCenter

                .Column(ColNames.Pause).Alignment = AlignmentEnum.AlignRightCenter
                .Column(ColNames.Action).Alignment = AlignmentEnum.AlignRightCenter

                .Column(ColNames.Description).Alignment = AlignmentEnum.AlignLeftTop
                .Column(ColNames.ControlType).Alignment = AlignmentEnum.AlignLeftTop
                .Column(ColNames.CommandType).Alignment = AlignmentEnum.AlignLeftTop
                .Column(ColNames.Command).Alignment = AlignmentEnum.AlignLeftTop

                .Column(ColNames.Parameters).Alignment = AlignmentEnum.AlignLeftTop
                .Column(ColNames.SaveToDb).Alignment = AlignmentEnum.AlignRightCenter
                .Column(ColNames.RecordName).Alignment = AlignmentEnum.AlignLeftTop
                .Column(ColNames.Retry).Alignment = AlignmentEnum.AlignLeftCenter
                .Column(ColNames.RetryInterval).Alignment = AlignmentEnum.AlignLeftCenter
                .Column(ColNames.ErrorCode).Alignment = AlignmentEnum.AlignLeftCenter
            End With
        End Sub

        ''' <summary>
        ''' Called by InitializeGrid and by the DebugMode setter; the run-only columns follow
        ''' _debugMode.
        ''' </summary>
        Private Sub UpdateColVisible()
            With _grd
                .Column(ColNames.Pause).Visible = _debugMode
                .Column(ColNames.Result).Visible = _debugMode
                .Column(ColNames.LowerLimit).Visible = _debugMode
                .Column(ColNames.UpperLimit).Visible = _debugMode
                .Column(ColNames.TimeElapsed).Visible = _debugMode
            End With
        End Sub

        ''' <summary>
        ''' Separator between parameter values in the Parameters cell: ParamsToString writes it with
        ''' a space on each side, and Grid_CellChange splits on it and trims each piece.
        ''' </summary>
        Private ReadOnly _paramChar As Char = "#"c

        ''' <summary>
        ''' Example: parameter values COM3 and 9600 become "COM3 # 9600"; an empty list gives an
        ''' empty string.
        ''' </summary>
        Private Function ParamsToString(params As List(Of TestCmdParam)) As String
            Dim paramStr As String = String.Format(" {0} ", _paramChar)
            Return String.Join(paramStr, params.Select(Function(p) p.Value))
        End Function

#End Region

#Region "ROOT ROOT"
        ''' <summary>
        ''' True while this class writes cells itself; Grid_CellChange returns at once while it is
        ''' set, so programmatic writes are neither treated as user edits nor recorded for undo.
        ''' </summary>
        Private _uploading As Boolean = False
        ''' <summary>
        ''' Copies an edited node into the stored node at the same RowListIndex, redraws that row
        ''' with CellChange muted, then reports the row as selected unless SkipEvent is set. The
        ''' node passed in must carry the RowListIndex of an existing row.
        ''' </summary>
        Public Sub UpdateGrid2(node As RowNode)
            Dim rowIdx As Integer = node.RowListIndex
            Dim upNode As RowNode = _headNode.RowList(rowIdx)
            upNode.CopyFrom(node)

            _uploading = True
            UpdateGrid(_grd, rowIdx, upNode)
            _uploading = False
            If SkipEvent Then Return
            Dim evtArg As PlanNodeSelectChangedEventArgs = New PlanNodeSelectChangedEventArgs With {
            .Node = upNode,
            .LineNumber = rowIdx,
            .LineActionEn = node.Action
            }
            RaiseEvent PlanNodeSelectChanged(_grd, evtArg)

        End Sub
        ''' <summary>
        ''' Writes every editable column of one row from the node and styles the row by type: fixed
        ''' modules get a locked, bold, 10pt PeachPuff row in Blue; modules are DeepPink when the
        ''' Action cell reads true and DarkGray otherwise; other rows take GetRowNodeForeColor.
        ''' Result, limits and elapsed time are not written here.
        ''' </summary>
        Public Sub UpdateGrid(ByVal grd As Grid, ByVal row As Integer, ByVal node As RowNode)
            With grd
                ' Pause and Action are written as "1" or "0", while SaveToDb below is written with
                ' Boolean formatting.
                .Cell(row, ColNames.Pause).Text = IIf(node.Pause, "1", "0").ToString
                .Cell(row, ColNames.Action).Text = IIf(node.Action, "1", "0").ToString
                .Cell(row, ColNames.Label).Text = String.Format("{0}", node.Label)
                .Cell(row, ColNames.Description).Text = String.Format("{0}", node.Description)
                .Cell(row, ColNames.ControlType).Text = node.ControlType
                .Cell(row, ColNames.CommandType).Text = String.Format("{0}", node.CommandType)
                .Cell(row, ColNames.Command).Text = String.Format("{0}", node.Command)
                .Cell(row, ColNames.Parameters).Text = String.Format("{0}", ParamsToString(node.Parameters))
                .Cell(row, ColNames.SaveToDb).Text = String.Format("{0}", node.SaveToDb)
                .Cell(row, ColNames.RecordName).Text = String.Format("{0}", node.RecordName)
                .Cell(row, ColNames.ErrorCode).Text = String.Format("{0}", node.ErrorCode)
                .Cell(row, ColNames.ErrorMessage).Text = String.Format("{0}", node.ErrorMessage)

                ' Retry values belong to flow steps only; every other row shows them blank.
                If node.RowType = RowNode.RowTypeEnum.Flow Then
                    .Cell(row, ColNames.Retry).Text = String.Format("{0}", node.Retry)
                    .Cell(row, ColNames.RetryInterval).Text = String.Format("{0}", node.RetryInterval)
                Else
                    .Cell(row, ColNames.Retry).Text = String.Empty
                    .Cell(row, ColNames.RetryInterval).Text = String.Empty
                End If

                Dim str As String = .Cell(row, ColNames.CommandType).Text
                Dim actionb As Boolean = .Cell(row, ColNames.Action).BooleanValue
                Dim foreClr As Color = GetRowNodeForeColor(node)
                If node.RowType = RowNode.RowTypeEnum.FixedModule Then
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).FontSize = 10
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).BackColor = Color.PeachPuff
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).ForeColor = Color.Blue
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).FontBold = True
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).Locked = True
                ElseIf node.RowType = RowNode.RowTypeEnum.Module Then
                    If .Cell(row, ColNames.Action).BooleanValue Then
                        .Range(row, ColNames.Result, row, ColNames.ErrorMessage).ForeColor = Color.DeepPink
                    Else
                        .Range(row, ColNames.Result, row, ColNames.ErrorMessage).ForeColor = Color.DarkGray
                    End If
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).FontSize = 8
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).FontBold = False
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).Locked = False
                Else
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).ForeColor = foreClr
                    .Range(row, ColNames.Result, row, ColNames.ErrorMessage).Locked = False
                End If

            End With
        End Sub
        ''' <summary>
        ''' Appends one row per node, depth first with each parent before its children, so the grid
        ''' rows come out in parent-then-children order; the new row is always the last one, Rows -
        ''' 1.
        ''' </summary>
        Public Sub UpdateGrid(ByVal grd As Grid, ByVal nodes As RowNodeCollection)
            For Each node As RowNode In nodes
                grd.AddItem(node.RowLever, node.Description, String.Empty)
                Dim rowIdx As Integer = grd.Rows - 1
                UpdateGrid(grd, rowIdx, node)
                If (node.RowNodes.Count > 0) Then UpdateGrid(grd, node.RowNodes)
            Next
        End Sub

        ''' <summary>
        ''' Lower-cased label and record names mapped to the RowListIndex of the first row using
        ''' them; rebuilt by the Reflush methods and kept current by Grid_CellChange.
        ''' </summary>
        Private ReadOnly _labelNames As New Dictionary(Of String, Integer)
        Private ReadOnly _recordNames As New Dictionary(Of String, Integer)

        ''' <summary>
        ''' Full redraw: clears the grid back to its header, fills rows for the whole tree under one
        ''' redraw lock and rebuilds both name tables. _uploading covers the whole fill so no
        ''' CellChange is taken as an edit.
        ''' </summary>
        Public Sub UpdateGrid()
            _uploading = True
            Call InitializeGrid()
            With _grd
                LockGridAutoRedraw()
                UpdateGrid(_grd, _headNode.RowNodes)
                ReflushLabelNames()
                ReflushRecordNames()
                UnLockGridAutoRedraw()
            End With
            _uploading = False
        End Sub

        ''' <summary>
        ''' 点击行标题处理事件
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Grid_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            ' Toggles a node's expansion when a click lands on its expander box in NodeCol; clicks
            ' elsewhere, on rows above NodeStartRow, or while an editor is open do nothing.
            If _grd.EditorVisible Then                              ' 编辑框在显示可改状态时不进行处理
                Exit Sub
            End If

            Dim pt As Point = _grd.PointToClient(Cursor.Position)
            Dim cell As Cell = _grd.HitTest(pt.X, pt.Y)
            If (cell Is Nothing) OrElse
               (cell.Row < NodeStartRow) OrElse
               (cell.Col <> NodeCol) OrElse
               (_headNode Is Nothing) Then
                Exit Sub
            End If

            Dim node As RowNode = _headNode.RowList(cell.Row - NodeStartRow + 1)
            If (node Is Nothing) Then
                Exit Sub
            End If
            Dim nodeIcon As Integer = IIf(_showNodeIcon, 20, 10)
            ' An 8 by 8 pixel box, indented 2 pixels plus the level times nodeIcon, centred
            ' vertically. Example: a level-2 node in a cell whose left edge is at 300 gets a box
            ' from x 322 to 330.
            Dim rect As Rectangle = New Rectangle(cell.Bounds.Left + 2 + (node.RowLever * nodeIcon), cell.Bounds.Top + ((cell.Bounds.Height - 9) \ 2), 8, 8)

            If Not rect.Contains(pt) Then
                Exit Sub
            End If

            ' Collapsing hides the AllChildCount rows right after the node, which are its
            ' descendants in RowList order; expanding goes through ExpandRows so that sub-branches
            ' which were collapsed stay hidden.
            If node.Expanded Then
                node.Collapse()
                LockGridAutoRedraw()
                For i As Integer = 1 To node.AllChildCount
                    _grd.Row(node.RowListIndex + i).Visible = False
                Next
                UnLockGridAutoRedraw()
            Else
                node.Expand()
                LockGridAutoRedraw()
                Call ExpandRows(node)
                UnLockGridAutoRedraw()
            End If

        End Sub

        ''' <summary>
        ''' Shows each direct child and recurses only into children that are themselves expanded, so
        ''' the visible rows match each node's own Expanded state.
        ''' </summary>
        Public Sub ExpandRows(node As RowNode)
            For Each child As RowNode In node.Children
                _grd.Row(child.RowListIndex).Visible = True
                If child.Children.Count > 0 Then
                    If child.Expanded Then
                        Call ExpandRows(child)
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Refreshes the Action and Parameters cells once a new command has filled the parameter
        ''' list from its template.
        ''' </summary>
        Private Sub CommandChanged(node As RowNode)
            _grd.Cell(node.RowListIndex, ColNames.Action).Text = IIf(node.Action, "1", "0").ToString
            _grd.Cell(node.RowListIndex, ColNames.Parameters).Text = String.Format("{0}", ParamsToString(node.Parameters))
        End Sub
        ''' <summary>
        ''' After a command type change has cleared the command and its parameters, shows the
        ''' cleared Command and Parameters cells along with Action.
        ''' </summary>
        Private Sub CommandTypeChanged(node As RowNode)
            _grd.Cell(node.RowListIndex, ColNames.Action).Text = IIf(node.Action, "1", "0").ToString
            _grd.Cell(node.RowListIndex, ColNames.Command).Text = node.Command
            _grd.Cell(node.RowListIndex, ColNames.Parameters).Text = String.Format("{0}", ParamsToString(node.Parameters))
        End Sub
        ''' <summary>
        ''' Only the message cell is refreshed here; the code cell and both back colors are set by
        ''' the caller.
        ''' </summary>
        Private Sub ErrCodeChanged(node As RowNode)
            _grd.Cell(node.RowListIndex, ColNames.ErrorMessage).Text = node.ErrorMessage
        End Sub

        ''' <summary>
        ''' Propagates IsRunning down the tree: below a running node each child runs exactly when
        ''' its Action is set, and below a node that is not running every descendant is marked not
        ''' running. Example: a running module with children whose Action is True and False yields
        ''' True and False, and the second child's whole subtree becomes False.
        ''' </summary>
        Private Sub UpdateNode_ActionChanged(node As RowNode)

            If node.IsRunning Then
                For i As Integer = 0 To node.RowNodes.Count - 1
                    node.Children(i).IsRunning = node.Children(i).Action
                    UpdateNode_ActionChanged(node.Children(i))
                Next
            Else
                For i As Integer = 0 To node.RowNodes.Count - 1
                    node.Children(i).IsRunning = node.IsRunning
                    UpdateNode_ActionChanged(node.Children(i))
                Next
            End If

        End Sub

#End Region

#Region "Grid事件"
        ''' <summary>
        ''' Cell whose combo was last dropped; Grid_ComboClick acts on this row and column rather
        ''' than on the click's own arguments.
        ''' </summary>
        Private _dropCol As Integer = 0
        Private _dropRow As Integer = 0
        Private Sub Grid_CellChange(ByVal sender As Object, ByVal e As Grid.CellChangeEventArgs)
            ' Applies one cell edit to its node, keeps the name tables and row styling in step,
            ' and, when something changed, closes the undo snapshot, marks the station as changed
            ' and raises RowNodeTextChanged. Returns immediately while the class itself is writing
            ' cells.
            If _uploading Then Return
            If _headNode Is Nothing Then
                Exit Sub
            End If

            Dim Node As RowNode = _headNode.RowList(e.Row - NodeStartRow + 1)
            If (Node Is Nothing) Then
                Exit Sub
            End If
            Dim funcFlg As RowNodeChangedEventArgs.RowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.None
            ' The clone is taken before any field changes; it becomes both the undo batch's before
            ' state and the event's BeforeNode.
            Dim nodeBefore As RowNode = Node.Clone
            ' Only Action and the columns from Label on are tracked for undo; Step, Pause and the
            ' result columns are not.
            If e.Col = ColNames.Action OrElse e.Col >= ColNames.Label Then
                OnUserAction(nodeBefore)
            End If
            Select Case e.Col
                Case ColNames.Pause
                    Node.Pause = _grd.Cell(e.Row, e.Col).BooleanValue
                    ' A Pause change is not reported: funcFlg stays None, so neither event nor
                    ' undo step follows, and only the cell's color changes to red or white.
                    If Node.Pause Then
                        _grd.Cell(e.Row, e.Col).BackColor = Color.Red
                    Else
                        _grd.Cell(e.Row, e.Col).BackColor = Color.White
                    End If
                Case ColNames.Action
                    Node.Action = _grd.Cell(e.Row, e.Col).BooleanValue
                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.Action
                    ' A fixed module cannot be switched off: the cell is forced back to "1" and
                    ' the node is read from it again.
                    If Node.RowType = RowNode.RowTypeEnum.FixedModule Then
                        _grd.Cell(e.Row, e.Col).Text = "1"
                        Node.Action = _grd.Cell(e.Row, e.Col).BooleanValue
                    End If
                    NodeActionChanged(Node)
                Case ColNames.Description
                    Node.Description = _grd.Cell(e.Row, e.Col).Text
                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.Description
                Case ColNames.Label
                    Dim labelName As String = _grd.Cell(e.Row, e.Col).Text

                    ' The duplicate check ignores case and covers all labels but the row's own. The
                    ' old text is restored under _uploading so the restore does not re-enter this
                    ' handler. Exits without raising RowNodeTextChanged and records no undo step.
                    If (IsExistLabelName(labelName)) AndAlso String.Compare(labelName, Node.Label, True) <> 0 Then
                        MsgBox(String.Format("标签名称[{0}]已存在于{1}行，请重新输入！",
                                       labelName, GetLabelNameGridRow(labelName)), MsgBoxStyle.Critical, "提示")
                        _uploading = True
                        _grd.Cell(e.Row, e.Col).Text = Node.Label
                        _grd.Cell(e.Row, e.Col).SetFocus()
                        _uploading = False
                        Exit Sub

                    Else
                        ' 如果原来已经设置过递归名称，将原来的删除
                        If Not String.IsNullOrEmpty(Node.Label) Then RemoveLabelName(Node.Label)
                    End If

                    ' An empty label turns the row into a flow step; a non-empty one makes it a
                    ' module, registers the name at this row and recolors the row with its
                    ' subtree.
                    Node.Label = labelName
                    If (String.IsNullOrWhiteSpace(Node.Label)) Then
                        Node.RowType = RowNode.RowTypeEnum.Flow
                    Else
                        Node.RowType = RowNode.RowTypeEnum.Module
                        AddLabelName(Node.Label, e.Row)
                        NodeActionChanged(Node)
                    End If
                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.Label
                Case ColNames.ControlType
                    Node.ControlType = _grd.Cell(e.Row, e.Col).Text
                    ' Any non-blank control type makes the row a Control row; clearing the cell
                    ' returns it to Flow.
                    If (String.IsNullOrWhiteSpace(Node.ControlType)) Then
                        Node.RowType = RowNode.RowTypeEnum.Flow
                    Else
                        Node.RowType = RowNode.RowTypeEnum.Control
                    End If

                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.ControlType
                Case ColNames.CommandType
                    ' Only a real change of command type clears the command and its parameters;
                    ' choosing the same type again leaves them and reports nothing.
                    If (String.Compare(Node.CommandType, _grd.Cell(e.Row, e.Col).Text) <> 0) Then
                        Node.CommandType = _grd.Cell(e.Row, e.Col).Text
                        Node.Command = ""
                        Node.Parameters.Clear()
                        CommandTypeChanged(Node)
                        funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.CommandType
                    End If
                    NodeActionChanged(Node)
                Case ColNames.Command
                    ' A new command replaces the parameter list with clones of its template's
                    ' parameters. Example: picking a command whose template has two parameters
                    ' leaves the step with two parameter entries cloned from that template.
                    If Node.Command <> _grd.Cell(e.Row, e.Col).Text Then
                        Node.Command = _grd.Cell(e.Row, e.Col).Text
                        Node.Parameters.Clear()
                        Dim testCmdInfo As TestCmd = _testCmdManager.GetCommand(Node.CommandType, Node.Command)
                        ' An unknown command leaves the node with the new name and no parameters
                        ' and returns before the event; its undo snapshot gets no after state and
                        ' is dropped at the timeout.
                        If testCmdInfo Is Nothing Then
                            Return
                        End If
                        For Each Param As TestCmdParam In testCmdInfo.Params
                            Node.Parameters.Add(Param.Clone)
                        Next
                        CommandChanged(Node)
                        funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.Command
                    End If
                    NodeActionChanged(Node)
                Case ColNames.Parameters
                    ' Values are matched by position to the existing parameters: extra pieces are
                    ' ignored and missing ones become empty. Example: "A # B" on a three-parameter
                    ' step gives "A", "B" and an empty third value; the parameter count is not
                    ' changed here.
                    Dim paramValues() As String = _grd.Cell(e.Row, e.Col).Text.Split(_paramChar)
                    For i As Integer = 0 To Node.Parameters.Count - 1
                        If i < paramValues.Length Then
                            Node.Parameters(i).Value = paramValues(i).Trim
                        Else
                            Node.Parameters(i).Value = String.Empty
                        End If
                    Next
                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.Parameters
                Case ColNames.SaveToDb
                    Node.SaveToDb = _grd.Cell(e.Row, e.Col).BooleanValue
                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.SaveToDb
                    ' For a fixed module the SaveToDb cell is set back to "0" after the node has
                    ' been updated from it.
                    If Node.RowType = RowNode.RowTypeEnum.FixedModule Then
                        _grd.Cell(e.Row, e.Col).Text = "0"
                    End If
                    NodeActionChanged(Node)
                Case ColNames.RecordName
                    Dim recordName As String = _grd.Cell(e.Row, e.Col).Text

                    ' Same duplicate rule as for labels: case is ignored, the row's own name
                    ' passes, and a clash restores the old text under _uploading and leaves
                    ' without event or undo step.
                    If (IsExistRecordName(recordName)) AndAlso String.Compare(recordName, Node.RecordName, True) <> 0 Then
                        MsgBox(String.Format("记录名称[{0}]已存在于{1}行，请重新输入！",
                                       recordName, GetRecordNameGridRow(recordName)), MsgBoxStyle.Critical, "提示")
                        _uploading = True
                        _grd.Cell(e.Row, e.Col).Text = Node.RecordName
                        _grd.Cell(e.Row, e.Col).SetFocus()
                        _uploading = False
                        Exit Sub
                    Else
                        ' 如果原来已经设置过记录名称，将原来的删除
                        If (IsExistRecordName(Node.RecordName)) Then
                            RemoveRecordName(Node.RecordName)
                        End If
                    End If

                    Node.RecordName = recordName
                    If Not String.IsNullOrWhiteSpace(recordName) Then
                        AddRecordName(Node.RecordName, e.Row)
                    End If

                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.RecordName

                Case ColNames.Retry
                    Node.Retry = _grd.Cell(e.Row, e.Col).IntegerValue
                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.Retry
                Case ColNames.RetryInterval
                    Node.RetryInterval = _grd.Cell(e.Row, e.Col).IntegerValue
                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.RetryInterval
                Case ColNames.ErrorCode
                    Node.ErrorCode = _grd.Cell(e.Row, e.Col).Text
                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.ErrorCode
                Case ColNames.ErrorMessage
                    Node.ErrorMessage = _grd.Cell(e.Row, e.Col).Text
                    funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.ErrorMessage

            End Select

            ' OnUserActionEnd must run after the node is updated, so that the after snapshot holds
            ' the new values.
            If SkipEvent Then Exit Sub
            If funcFlg = RowNodeChangedEventArgs.RowNodeChangeType.None Then Exit Sub

            OnUserActionEnd(Node)
            ' Any reported edit marks the station as changed for the status monitor.
            StationEditStatusMonitor.StationEditStatus = StationEditStatusMonitor.StationEditStatusEnum.Changed
            Dim evtArg As New RowNodeChangedEventArgs With {.Node = Node, .BeforeNode = nodeBefore, .ChangeType = funcFlg}
            RaiseEvent RowNodeTextChanged(sender, evtArg)
        End Sub

        Private Sub Grid_SelChange(ByVal sender As Object, ByVal e As Grid.SelChangeEventArgs)
            ' Keeps ActiveNode and a navigation history of selections, then reports the newly
            ' selected first row through PlanNodeSelectChanged.
            If _headNode Is Nothing Then
                Exit Sub
            End If

            Dim Node As RowNode = _headNode.RowList(e.FirstRow - NodeStartRow + 1)
            If (Node Is Nothing) Then
                Exit Sub
            End If
            Console.WriteLine("Grid_SelChange: row:{0} col:{1} end row{2} {3}", e.FirstRow, e.FirstCol, e.LastRow, e.LastCol)
            ' Selection changes caused by GridNavigationManager itself are not written into the
            ' history.
            If Not GridNavigationManager.IsRunning Then
                Dim selection As New GridSelectRange
                selection.StartRow = e.FirstRow
                selection.StartCol = e.FirstCol
                selection.EndRow = e.LastRow
                selection.EndCol = e.LastCol
                ' The first change only seeds both fields. Later, when the new range starts at the
                ' same cell as the previous one, a range being extended, forward history is cut
                ' and a step from the anchor _lastSelction to the new range is appended. A new
                ' start cell appends a step from the previous range; if an extension was in
                ' progress, the extended range is first closed with its own step and becomes the
                ' anchor.
                If _lastSelction IsNot Nothing AndAlso
                    _lastTempSelction IsNot Nothing Then
                    If _lastTempSelction IsNot Nothing AndAlso
                        _lastTempSelction.StartRow = selection.StartRow AndAlso
                        _lastTempSelction.StartCol = selection.StartCol Then
                        _isSelection = True

                        GridNavigationManager.RemoveForward()
                        GridNavigationManager.Append(New GridNavigation(_grd, _lastSelction, selection))
                    Else
                        If _isSelection Then
                            GridNavigationManager.RemoveForward()
                            GridNavigationManager.Append(New GridNavigation(_grd, _lastSelction, _lastTempSelction))
                            GridNavigationManager.Append(New GridNavigation(_grd, _lastTempSelction, selection))
                            _lastSelction = _lastTempSelction
                            _isSelection = False
                        Else
                            GridNavigationManager.Append(New GridNavigation(_grd, _lastTempSelction, selection))
                            ' The anchor moves to the previous range only when none is set or when
                            ' both its start row and its start column differ.
                            If _lastSelction Is Nothing OrElse
                                (_lastSelction.StartRow <> _lastTempSelction.StartRow AndAlso
                                _lastSelction.StartCol <> _lastTempSelction.StartCol) Then
                                _lastSelction = _lastTempSelction
                            End If
                        End If
                    End If
                    ' The current range is kept as the previous one for the next change.
                    _lastTempSelction = selection
                Else
                    _lastTempSelction = selection
                    _lastSelction = _lastTempSelction
                End If

            End If

            ' ActiveNode is updated before the SkipEvent check, so it follows the selection even
            ' while events are muted.
            Me.ActiveNode = Node
            Dim line As Integer = e.FirstRow
            Dim preAction As Boolean = Node.Action
            If SkipEvent Then Exit Sub

            Dim evtArg As PlanNodeSelectChangedEventArgs = New PlanNodeSelectChangedEventArgs With {
                .Node = Node,
                .LineNumber = line,
                .LineActionEn = preAction
            }
            RaiseEvent PlanNodeSelectChanged(sender, evtArg)
        End Sub
        ''' <summary>
        ''' _lastSelction is the anchor of navigation steps, _lastTempSelction the range selected
        ''' last, and _isSelection tells whether the last change extended a range from the same
        ''' start cell.
        ''' </summary>
        Private _lastSelction As GridSelectRange
        Private _lastTempSelction As GridSelectRange
        Private _isSelection As Boolean = False
        Private Sub Grid_LeaveCell(sender As Object, e As Grid.LeaveCellEventArgs)
        End Sub

        Private Sub Grid_ComboDropDown(sender As Object, e As Grid.ComboDropDownEventArgs)
            ' Remembers the dropped cell for Grid_ComboClick before filling the lists that depend
            ' on the row.
            _dropRow = e.Row
            _dropCol = e.Col
            Select Case e.Col
                ' Command names are read on each drop-down from this row's CommandType text, so
                ' each row lists only the commands of its own type.
                Case ColNames.Command
                    _grd.ComboBox(ColNames.Command).Items.Clear()
                    If _testCmdManager Is Nothing Then
                        Exit Sub
                    End If
                    Dim selectCommandType As String = _grd.Cell(e.Row, ColNames.CommandType).Text
                    _grd.ComboBox(ColNames.Command).Items.AddRange(_testCmdManager.GetCommandNames(selectCommandType))
                Case ColNames.ControlType
                    _grd.ComboBox(ColNames.ControlType).Items.Clear()
                    ' Under an If parent only the branch keywords Then, ElseIf and Else are
                    ' offered; elsewhere a blank entry, If and While. The parent comes from
                    ' ActiveNode, the row selected last.
                    If (ActiveNode.ParentNode.ControlType = "If") Then
                        _grd.ComboBox(ColNames.ControlType).Items.Add("Then")
                        _grd.ComboBox(ColNames.ControlType).Items.Add("ElseIf")
                        _grd.ComboBox(ColNames.ControlType).Items.Add("Else")
                    Else
                        _grd.ComboBox(ColNames.ControlType).Items.Add("")
                        _grd.ComboBox(ColNames.ControlType).Items.Add("If")
                        _grd.ComboBox(ColNames.ControlType).Items.Add("While")
                    End If

            End Select
        End Sub

        Private Sub Grid_ComboClick(sender As Object, e As Grid.ComboClickEventArgs)
            ' Only the ErrorCode combo is handled. Its text holds code and message together, which
            ' ErrCodeManager.CodeMsgToCode reduces to the code; on a real change the node's code
            ' and message are set, the cell shows the bare code, and both error cells take the
            ' code's color.
            Select Case _dropCol
                Case ColNames.ErrorCode
                    Dim errCodeMsg As String = _grd.Cell(_dropRow, ColNames.ErrorCode).Text
                    Dim errCode As String = ErrCodeManager.CodeMsgToCode(errCodeMsg)
                    If String.Compare(ActiveNode.ErrorCode, errCode) <> 0 Then
                        ActiveNode.ErrorCode = errCode
                        ActiveNode.ErrorMessage = _errCodeManager(ActiveNode.ErrorCode).Msg
                        _grd.Cell(ActiveNode.RowListIndex, ColNames.ErrorCode).Text = ActiveNode.ErrorCode
                        _grd.Cell(ActiveNode.RowListIndex, ColNames.ErrorCode).BackColor = _errCodeManager(ActiveNode.ErrorCode).Color
                        _grd.Cell(ActiveNode.RowListIndex, ColNames.ErrorMessage).BackColor = _grd.Cell(ActiveNode.RowListIndex, ColNames.ErrorCode).BackColor
                        Call ErrCodeChanged(ActiveNode)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' With action True, hides each inactive row, an inactive module together with all its
        ''' descendants, and shows active ones; with action False, shows every row. Fixed modules
        ''' are shown either way. The loop index i is used directly as the grid row.
        ''' </summary>
        Public Sub SetNodeActionShowMode(ByVal action As Boolean)
            If _headNode Is Nothing Then
                Exit Sub
            End If

            LockGridAutoRedraw()

            Dim i As Integer
            For i = 0 To _headNode.RowList.Count - 1
                If (_headNode.RowList(i).RowType = RowNode.RowTypeEnum.FixedModule) Then
                    SetRowVisible(i, True)
                ElseIf _headNode.RowList(i).RowType = RowNode.RowTypeEnum.Module Then
                    If Not action Then
                        SetRowVisible(i, True)
                    Else
                        If _headNode.RowList(i).Action Then
                            SetRowVisible(i, True)
                        Else
                            SetRowVisible(i, False)
                            ' move to last child
                            Dim j As Integer
                            For j = 1 To _headNode.RowList(i).AllChildCount
                                SetRowVisible(i + j, False)
                            Next
                            ' Skips over the hidden subtree; with Next this resumes after it.
                            ' Example: an inactive module at row 4 with 3 descendants hides rows 4
                            ' to 7, and the loop continues at row 8.
                            i = i + _headNode.RowList(i).AllChildCount
                        End If
                    End If
                Else
                    If action Then
                        If _headNode.RowList(i).Action Then
                            SetRowVisible(i, True)
                        Else
                            SetRowVisible(i, False)
                        End If
                    Else
                        SetRowVisible(i, True)
                    End If
                End If
            Next
            UnLockGridAutoRedraw()

        End Sub
        ''' <summary>
        ''' Hides a row by setting its height to 0 and shows it by copying the header row's height,
        ''' rather than by Row.Visible as Grid_Click and ExpandRows do.
        ''' </summary>
        Public Sub SetRowVisible(row As Integer, visible As Boolean)
            If visible Then
                _grd.Row(row).Height = _grd.Row(0).Height
            Else
                _grd.Row(row).Height = 0
            End If
        End Sub
        ''' <summary>
        ''' With recode True, shows only fixed modules and the non-module rows saved to the
        ''' database, hiding every module; with False, shows every row.
        ''' </summary>
        Public Sub SetNodeRecordShowMode(ByVal recode As Boolean)
            If _headNode Is Nothing Then
                Exit Sub
            End If

            LockGridAutoRedraw()
            Dim i As Integer
            For i = 0 To _headNode.RowList.Count - 1
                If _headNode.RowList(i).RowType = RowNode.RowTypeEnum.FixedModule Then
                    SetRowVisible(i, True)
                ElseIf (_headNode.RowList(i).RowType = RowNode.RowTypeEnum.Module) Then
                    SetRowVisible(i, Not recode)
                Else
                    If recode Then
                        If _headNode.RowList(i).SaveToDb Then
                            SetRowVisible(i, True)
                        Else
                            SetRowVisible(i, False)
                        End If
                    Else
                        SetRowVisible(i, True)
                    End If
                End If
            Next
            UnLockGridAutoRedraw()
        End Sub

        ''' <summary>
        ''' Expands or collapses all modules at once, starting from row 1: each module's Expanded
        ''' flag is set and its direct children shown or hidden. Non-module rows are all shown on
        ''' expand; on collapse only those with an empty description are hidden, and the rest keep
        ''' what an earlier iteration gave them.
        ''' </summary>
        Public Sub SetNodeExpand(ByVal expand As Boolean)
            If _headNode Is Nothing Then
                Exit Sub
            End If

            LockGridAutoRedraw()
            Dim i As Integer
            For i = 1 To _headNode.RowList.Count - 1
                If _headNode.RowList(i).RowType = RowNode.RowTypeEnum.FixedModule Then
                    SetRowVisible(i, True)
                ElseIf _headNode.RowList(i).RowType = RowNode.RowTypeEnum.Module Then
                    _headNode.RowList(i).Expanded = expand
                    For Each child As RowNode In _headNode.RowList(i).Children
                        SetRowVisible(child.RowListIndex, expand)
                    Next
                Else
                    If expand Then
                        SetRowVisible(i, True)
                    Else
                        If String.IsNullOrEmpty(_headNode.RowList(i).Description) Then
                            SetRowVisible(i, expand)
                        End If
                    End If
                End If
            Next
            UnLockGridAutoRedraw()
        End Sub
#End Region

#Region "节点操作"
        ''' <summary>
        ''' Appends childNode under the node of the active row and draws it with NodesAdd2; this
        ''' runs directly rather than as a command through CommandManager.
        ''' </summary>
        Public Sub NodesAdd(ByVal childNode As RowNode)
            If (_grd.ActiveCell Is Nothing) OrElse
               (_headNode Is Nothing) Then
                Exit Sub
            End If

            Dim node As RowNode = _headNode.RowList(_grd.ActiveCell.Row - NodeStartRow + 1)
            If (node Is Nothing) Then
                Exit Sub
            End If
            node.AddNode(childNode)

            ' 插入Grid得行中
            NodesAdd2(childNode)
        End Sub
        ''' <summary>
        ''' Creates a grid row at the node's RowListIndex, appending when that index equals Rows and
        ''' inserting otherwise, fills it, then does the same for each child in order, so a whole
        ''' subtree lands in consecutive rows.
        ''' </summary>
        Public Sub NodesAdd2(ByVal node As RowNode)
            If node.RowListIndex = _grd.Rows Then
                _grd.AddItem("", True)
            Else
                _grd.InsertRow(node.RowListIndex, 1)
            End If
            UpdateGrid(_grd, node.RowListIndex, node)

            If node.Children.Count > 0 Then
                For Each child As RowNode In node.Children
                    NodesAdd2(child)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Inserts rows new empty flow steps through a GridNodeAddCommand, so the insert can be
        ''' undone; a count below 1 or an unloaded tree does nothing.
        ''' </summary>
        Public Sub NodeAdd(ByVal startMoveRow As Integer, ByVal rows As Integer)
            If rows < 1 Then Return
            If _headNode Is Nothing Then Return
            Dim command As New GridNodeAddCommand(Me, startMoveRow, rows)
            CommandManager.RunCommand(command)
            RaiseEvent PlanGridCommandChanged(Nothing, Nothing)
        End Sub
        ''' <summary>
        ''' Inserts the new steps as siblings at the selected row's position and mirrors each one in
        ''' the FlexCell tree. When nodes is given (the undo of a delete), it supplies the steps in
        ''' order and they go back under the parent and at the index the first one left, and any
        ''' shortfall is filled with empty flow steps.
        ''' </summary>
        Friend Sub NodeAddCommand(startMoveRow As Integer, rows As Integer, Optional ByVal nodes As List(Of RowNode) = Nothing)
            ' The insertion point is the selected row's node, or the first restored node when
            ' nodes is given; its parent and sibling index decide where the new steps go.
            Dim currNode As RowNode = If(nodes Is Nothing, _headNode.RowList(startMoveRow - NodeStartRow + 1), nodes(0))
            Dim parentNode As RowNode = currNode.ParentNode
            Dim rowIndex As Integer = currNode.RowIndex

            Dim lastMoveRow As Integer = startMoveRow + rows
            ' The parent's FlexCell tree node, found by the parent's grid row, receives a matching
            ' tree node for each inserted step.
            Dim parentUIFlowNode As Node = _grd.Tree.FindNode(parentNode.RowListIndex)

            LockGridAutoRedraw()
            _uploading = True

            For i As Integer = 1 To rows

                Dim newNode As RowNode
                If nodes Is Nothing OrElse nodes.Count < i Then
                    newNode = New RowNode
                    newNode.RowType = RowNode.RowTypeEnum.Flow
                Else
                    newNode = nodes(i - 1)
                End If

                ' Sibling index rowIndex + i - 1 places the new steps in order in front of the old
                ' step. Example: if the selected step is its parent's third child, index 2, and
                ' rows is 2, the new steps take indexes 2 and 3 and the old one moves to 4.
                parentNode.InsertNode(rowIndex + i - 1, newNode)
                parentUIFlowNode.Nodes.Insert(newNode.RowIndex, "")

                UpdateGrid(_grd, newNode.RowListIndex, newNode)

                ' Once the row is filled, any children a restored node brings with it are added
                ' below it by AddGridTreeNode.
                Dim newUIFlowNode As Node = _grd.Tree.FindNode(newNode.RowListIndex)
                AddGridTreeNode(newUIFlowNode, newNode)
            Next

            ' Focus goes to startMoveRow + rows. For example, inserting 2 rows at row 5 focuses
            ' row 7; past the last row it falls back to row 0.
            SetFocus(lastMoveRow, _drawCol)

            _uploading = False
            UnLockGridAutoRedraw()

        End Sub

        ''' <summary>
        ''' Checks the selected rows before creating the delete command: each must allow deletion
        ''' and share the first row's level, otherwise a message is shown and nothing is deleted.
        ''' Since child rows follow their parent in RowList, a range that reaches into a node's
        ''' child rows fails the level check.
        ''' </summary>
        Public Sub NodeDel(ByVal startMoveRow As Integer, ByVal rows As Integer)
            If rows < 1 Then Return
            If _headNode Is Nothing Then Return
            Dim nodes As New List(Of RowNode)
            Dim node As RowNode
            Dim preNode As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + 1)

            For i As Integer = 1 To rows
                node = _headNode.RowList(startMoveRow - NodeStartRow + i)
                If Not node.CanDelete Then
                    MsgBox("当前级别节点不允许删除")
                    Exit Sub
                End If
                If preNode.RowLever <> node.RowLever Then
                    MsgBox("请选择同一级别节点再尝试此操作")
                    Exit Sub
                End If
                nodes.Add(node)
            Next

            Dim command As New GridNodeDeleteCommand(Me, startMoveRow, rows, nodes)
            CommandManager.RunCommand(command)
            RaiseEvent PlanGridCommandChanged(Nothing, Nothing)

        End Sub

        ''' <summary>
        ''' Deletes by removing, rows times, whatever node sits at startMoveRow at that moment; the
        ''' same row is read on each pass, so each removal must close up the list for the next step
        ''' to be reached there.
        ''' </summary>
        Friend Sub NodeDeleteCommand(startMoveRow As Integer, rows As Integer)

            LockGridAutoRedraw()
            _uploading = True

            ' Focus ends on the row just above the deleted range.
            Dim lastRow As Integer = startMoveRow - 1
            Dim preNode As RowNode
            Dim tvNode As Node

            For i As Integer = 1 To rows

                preNode = _headNode.RowList(startMoveRow - NodeStartRow + 1)
                If preNode Is Nothing Then Exit For

                tvNode = _grd.Tree.FindNode(preNode.RowListIndex)
                tvNode.Remove()                 ' 先删除Grid中显示的节点，否则此节点的RowListIdx和GridIdx同时变化后无法查找节点删除TV中对应的节点！

                If Not preNode.CanDelete Then
                    Exit For
                End If

                preNode.Remove()
                StationEditStatusMonitor.StationEditStatus = StationEditStatusMonitor.StationEditStatusEnum.Changed

            Next

            _grd.Cell(lastRow, _drawCol).SetFocus()
            _uploading = False
            UnLockGridAutoRedraw()

        End Sub

        ''' <summary>
        ''' A row or column past the end falls back to 0, so focusing beyond the last row goes to
        ''' the header row rather than failing.
        ''' </summary>
        Public Sub SetFocus(ByVal row As Integer, ByVal col As Integer)
            If row >= _grd.Rows Then
                row = 0
            End If

            If col >= _grd.Cols Then
                col = 0
            End If
            _grd.Cell(row, col).SetFocus()

        End Sub

        ''' <summary>
        ''' Selects the whole row; a row past the end becomes row 0.
        ''' </summary>
        Public Sub SetRowFocus(ByVal row As Integer)
            If row >= _grd.Rows Then
                row = 0
            End If

            _grd.Range(row, 0, row, _grd.Cols - 1).SelectCells()
        End Sub

        Public Sub NodeClear()
            ' Requires an active cell, a selected tree node and a loaded tree.
            If (_grd.ActiveCell Is Nothing) OrElse (_grd.Tree.SelectedNode Is Nothing) OrElse
               (_headNode Is Nothing) Then
                Exit Sub
            End If

            Dim node As RowNode = _headNode.RowList(_grd.ActiveCell.Row - NodeStartRow + 1)

            If (node Is Nothing) Then
                Exit Sub
            End If

            ' Clearing is deleting the child rows, so it runs as a delete command and is undone
            ' like one.
            If (node.Children.Count > 0) Then
                ' The command starts at the row after the node and runs once per direct child;
                ' each pass removes what sits at that row, which is the next child once the
                ' previous one's rows are gone.
                Dim command As New GridNodeDeleteCommand(Me, node.RowListIndex + 1, node.Children.Count, New List(Of RowNode)(node.Children))
                CommandManager.RunCommand(command)
                RaiseEvent PlanGridCommandChanged(Nothing, Nothing)
            End If
        End Sub


        ''' <summary>
        ''' Checks that the first selected step has an earlier sibling and that every further
        ''' selected row can move and shares its level, then runs a GridNodeMoveUpCommand aimed at
        ''' that earlier sibling's row.
        ''' </summary>
        Public Sub NodeMoveUp(ByVal startMoveRow As Integer, ByVal moveRows As Integer)
            If _headNode Is Nothing Then
                Exit Sub
            End If

            Dim node As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + 1)
            Dim preNode As RowNode = node.PrevNode
            If preNode Is Nothing Then
                Exit Sub
            End If

            If Not node.CanMove Then
                Exit Sub
            End If

            For i As Integer = 2 To moveRows
                Dim nextNode As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + i)
                If node.RowLever <> nextNode.RowLever Then
                    MsgBox("请选择同一级别节点再尝试此操作")
                    Exit Sub
                End If
                If Not nextNode.CanMove Then
                    MsgBox("当前选择节点不允许移动")
                    Exit Sub
                End If
            Next
            Dim preMoveRow As Integer = preNode.RowListIndex
            Dim command As New GridNodeMoveUpCommand(Me, startMoveRow, moveRows, preMoveRow)
            CommandManager.RunCommand(command)
            RaiseEvent PlanGridCommandChanged(Nothing, Nothing)

        End Sub

        ''' <summary>
        ''' toNode is the last selected row and nextNode its next sibling, which the selection moves
        ''' past.
        ''' </summary>
        Public Sub NodeMoveDown(ByVal startMoveRow As Integer, ByVal moveRows As Integer)
            If _headNode Is Nothing Then
                Exit Sub
            End If

            Dim node As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + 1)
            Dim toNode As RowNode = _headNode.RowList(startMoveRow + moveRows - NodeStartRow)
            Dim nextNode As RowNode = toNode.NextNode
            If nextNode Is Nothing Then
                Exit Sub
            End If

            If Not node.CanMove Then
                Exit Sub
            End If

            For i As Integer = 2 To moveRows
                Dim moveNode As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + i)
                If node.RowLever <> moveNode.RowLever Then
                    MsgBox("请选择同一级别节点再尝试此操作")
                    Exit Sub
                End If
                If Not moveNode.CanMove Then
                    MsgBox("当前选择节点不允许移动")
                    Exit Sub
                End If
            Next

            ' Row the selection starts on after the move, since the next sibling's block of
            ' AllChildCount + 1 rows moves above it. Example: a selection starting at row 5 whose
            ' next sibling has 3 descendants starts at row 9.
            Dim nextMoveRow As Integer = startMoveRow + nextNode.AllChildCount + 1
            Dim command As New GridNodeMoveDownCommand(Me, startMoveRow, moveRows, nextMoveRow)
            CommandManager.RunCommand(command)
            RaiseEvent PlanGridCommandChanged(Nothing, Nothing)

        End Sub
        ''' <summary>
        ''' Swaps the selected steps with the sibling just before them. maxLevelRowCount adds up the
        ''' rows the selected nodes cover, children included, and decides which side is removed and
        ''' reinserted; both ways give the same final order.
        ''' </summary>
        Friend Sub NodeMoveUpCommand(ByVal startMoveRow As Integer, ByVal moveRows As Integer)
            Dim node As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + 1)
            Dim preNode As RowNode = node.PrevNode

            Dim toNode As RowNode = _headNode.RowList(startMoveRow + moveRows - NodeStartRow)
            Dim nextNode As RowNode = toNode.NextNode

            Dim iNode As RowNode = node
            Dim maxLevelRowCount As Integer = iNode.AllChildCount + 1
            Dim maxLevelNodes As New List(Of RowNode)
            Dim preMaxLevelNodes As New List(Of RowNode)
            Dim bMoveDown As Boolean = True

            maxLevelNodes.Add(iNode)
            For i As Integer = 2 To moveRows
                iNode = _headNode.RowList(startMoveRow - NodeStartRow + i)
                If (iNode.RowLever < iNode.RowLever) Then
                    Exit For
                End If
                If (iNode.RowLever > iNode.RowLever) Then
                    Continue For
                End If
                maxLevelRowCount += (iNode.AllChildCount + 1)
                maxLevelNodes.Add(iNode)
            Next

            preMaxLevelNodes.Add(preNode)
            ' When the selection covers fewer rows than the previous sibling has descendants, the
            ' selection is moved up in front of it; otherwise the previous sibling is moved down
            ' behind the selection.
            bMoveDown = maxLevelRowCount < preNode.AllChildCount
            If bMoveDown Then
                Call NodeMoveUp(preMaxLevelNodes, maxLevelNodes)
            Else
                Call NodeMoveDown(preMaxLevelNodes, maxLevelNodes)
            End If
        End Sub

        ''' <summary>
        ''' Mirror of NodeMoveUpCommand with the next sibling: the selection moves down behind it
        ''' when it covers fewer rows than that sibling has descendants, otherwise the sibling moves
        ''' up in front of the selection.
        ''' </summary>
        Friend Sub NodeMoveDownCommand(ByVal startMoveRow As Integer, ByVal moveRows As Integer)
            Dim node As RowNode = _headNode.RowList(startMoveRow + moveRows - NodeStartRow)
            Dim nextNode As RowNode = node.NextNode

            Dim iNode As RowNode = node
            Dim maxNodeRowCount As Integer = 0
            Dim maxLevelNodes As New List(Of RowNode)
            Dim nextMaxLevelNodes As New List(Of RowNode)
            Dim bMoveDown As Boolean = True

            For i As Integer = 1 To moveRows
                iNode = _headNode.RowList(startMoveRow - NodeStartRow + i)
                If (iNode.RowLever < iNode.RowLever) Then
                    Exit For
                End If
                If (iNode.RowLever > iNode.RowLever) Then
                    Continue For
                End If
                maxNodeRowCount += (iNode.AllChildCount + 1)
                maxLevelNodes.Add(iNode)
            Next

            nextMaxLevelNodes.Add(nextNode)
            bMoveDown = maxNodeRowCount < nextNode.AllChildCount
            If bMoveDown Then
                Call NodeMoveDown(maxLevelNodes, nextMaxLevelNodes)
            Else
                Call NodeMoveUp(maxLevelNodes, nextMaxLevelNodes)
            End If

        End Sub
        ''' <summary>
        ''' Moves each node of upNode, in order, to just after the one moved before it, starting
        ''' after the last node of downNode, so the block lands behind downNode in its original
        ''' order. Each move removes and reinserts both the RowNode and its FlexCell tree node and
        ''' redraws the subtree; afterwards downNode.Count rows from downNode's first row are
        ''' selected.
        ''' </summary>
        Private Sub NodeMoveDown(ByVal upNode As List(Of RowNode), ByVal downNode As List(Of RowNode))
            LockGridAutoRedraw()

            _uploading = True

            Dim newUpNode As RowNode = downNode(downNode.Count - 1)

            For Each node As RowNode In upNode
                ' The tree node and its parent are looked up before node.Remove, because the
                ' lookup goes by the grid row that the removal changes.
                Dim tvNode As Node = _grd.Tree.FindNode(node.RowListIndex)
                Dim parentNode As Node = tvNode.Parent
                node.Remove()
                ' Inserted right after newUpNode within newUpNode's parent; newUpNode then
                ' advances to this node so the next one follows it.
                newUpNode.ParentNode.InsertNode(newUpNode.RowIndex + 1, node)
                tvNode.Remove()
                parentNode.Nodes.Insert(node.RowIndex, "")
                UpdateGrid(_grd, node.RowListIndex, node)
                Dim newTvNode As Node = _grd.Tree.FindNode(node.RowListIndex)
                AddGridTreeNode(newTvNode, node)

                newUpNode = node
            Next

            _grd.Range(downNode(0).RowListIndex, 0, downNode(0).RowListIndex + downNode.Count - 1,
                _grd.Cols - 1).SelectCells()
            StationEditStatusMonitor.StationEditStatus = StationEditStatusMonitor.StationEditStatusEnum.Changed
            _uploading = False
            UnLockGridAutoRedraw()
        End Sub

        ''' <summary>
        ''' Moves each node of downNode in front of upNode(0), keeping their order, then selects
        ''' upNode.Count rows from upNode(0)'s new row.
        ''' </summary>
        Private Sub NodeMoveUp(ByVal upNode As List(Of RowNode), ByVal downNode As List(Of RowNode))
            LockGridAutoRedraw()
            _uploading = True

            Dim newDownNode As RowNode = upNode(0)

            For Each node As RowNode In downNode
                Dim newTvNode As Node = _grd.Tree.FindNode(node.RowListIndex)
                Dim parentNode As Node = newTvNode.Parent
                node.Remove()

                ' Inserting at upNode(0)'s current index pushes upNode(0) one place down, so the
                ' next node lands between this one and upNode(0).
                newDownNode.ParentNode.InsertNode(newDownNode.RowIndex, node)
                newTvNode.Remove()

                parentNode.Nodes.Insert(node.RowIndex, String.Empty)
                UpdateGrid(_grd, node.RowListIndex, node)

                Dim TvChildNode As Node = _grd.Tree.FindNode(node.RowListIndex)
                AddGridTreeNode(TvChildNode, node)
            Next

            _grd.Range(upNode(0).RowListIndex, 0, upNode(0).RowListIndex + upNode.Count - 1,
                _grd.Cols - 1).SelectCells()
            StationEditStatusMonitor.StationEditStatus = StationEditStatusMonitor.StationEditStatusEnum.Changed
            _uploading = False
            UnLockGridAutoRedraw()
        End Sub

        ''' <summary>
        ''' Rebuilds the tree nodes and rows of srcNode's descendants below pNode, depth first,
        ''' inserting each at its sibling index and finding it again by its grid row before
        ''' recursing.
        ''' </summary>
        Private Sub AddGridTreeNode(ByVal pNode As Node, ByVal srcNode As RowNode)
            For Each sNode As RowNode In srcNode.RowNodes
                pNode.Nodes.Insert(sNode.RowIndex, "")
                UpdateGrid(_grd, sNode.RowListIndex, sNode)

                Dim tvNode As Node = _grd.Tree.FindNode(sNode.RowListIndex)
                AddGridTreeNode(tvNode, sNode)
            Next
        End Sub

        ''' <summary>
        ''' Outdents the selected steps, which must be at level 2 or deeper, share one level and
        ''' allow a level change. lastMoveRow is where the block starts once moved behind its
        ''' parent. Example: a parent at row 10 with 6 descendants ends before row 17; moving two
        ''' childless steps out gives 17 - 2 = 15.
        ''' </summary>
        Public Sub NodeMoveLeft(ByVal startMoveRow As Integer, ByVal moveRows As Integer)
            If _headNode Is Nothing Then
                Exit Sub
            End If

            Dim node As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + 1)

            If node.RowLever <= 1 Then
                Exit Sub
            End If
            Dim command As GridNodeMoveLeftCommand
            Dim rowIndex As Integer = node.RowIndex
            Dim lastMoveRow As Integer = node.ParentNode.RowListIndex + node.ParentNode.AllChildCount + 1
            Dim nextNode As RowNode
            For i As Integer = 1 To moveRows
                nextNode = _headNode.RowList(startMoveRow - NodeStartRow + i)
                If node.RowLever <> nextNode.RowLever Then
                    MsgBox("请选择同一级别节点再尝试此操作")
                    Exit Sub
                End If
                If Not nextNode.CanChangeLever Then
                    MsgBox("当前选择节点不允许修改级别")
                    Exit Sub
                End If
                lastMoveRow -= (nextNode.AllChildCount + 1)

            Next
            command = New GridNodeMoveLeftCommand(Me, startMoveRow, moveRows, lastMoveRow, rowIndex)
            CommandManager.RunCommand(command)
            RaiseEvent PlanGridCommandChanged(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Moves the selected steps, last first, out of their parent to just behind it. Working
        ''' backwards keeps their order, since each insert goes right after the parent and ahead of
        ''' those moved before, and keeps the rows still to be read in place, since a move only
        ''' shifts rows from the moved one on. Stops at a level-0 node or a fixed module; a parent
        ''' left without children becomes a flow step.
        ''' </summary>
        Public Sub NodeMoveLeftCommand(ByVal startMoveRow As Integer, ByVal moveRows As Integer)
            LockGridAutoRedraw()
            _uploading = True
            Dim upNodeTvNode, saveNodeTvNode As Node

            Dim preNode As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + 1).ParentNode

            Dim node As RowNode
            For i As Integer = moveRows To 1 Step -1
                node = _headNode.RowList(startMoveRow - NodeStartRow + i)
                If (node Is Nothing) Then
                    Exit For
                End If
                If node.RowLever = 0 Then
                    Exit For
                End If
                If node.RowType = RowNode.RowTypeEnum.FixedModule Then
                    Exit For
                End If

                upNodeTvNode = _grd.Tree.FindNode(node.RowListIndex)
                saveNodeTvNode = upNodeTvNode.Parent
                node.MoveLeft()
                upNodeTvNode.Remove()

                ' The new tree node goes right after the old parent's tree node, among the
                ' parent's siblings.
                saveNodeTvNode.Parent.Nodes.Insert(saveNodeTvNode.Index + 1, "")
                UpdateGrid(_grd, node.RowListIndex, node)
                Dim newTvNode As Node = _grd.Tree.FindNode(node.RowListIndex)
                AddGridTreeNode(newTvNode, node)
                StationEditStatusMonitor.StationEditStatus = StationEditStatusMonitor.StationEditStatusEnum.Changed
            Next

            If (preNode.Children.Count = 0) Then
                preNode.RowType = RowNode.RowTypeEnum.Flow
                NodeRowTypeChanged(preNode)
            End If

            _uploading = False
            UnLockGridAutoRedraw()
        End Sub

        ''' <summary>
        ''' Indents the selected steps under the sibling just before the first one, appending them
        ''' after its existing children. tgtRowIndex is the row right after that sibling's block,
        ''' which is where the first moved step ends up.
        ''' </summary>
        Public Sub NodeMoveRight(ByVal startMoveRow As Integer, ByVal moveRows As Integer)
            If _headNode Is Nothing Then
                Exit Sub
            End If

            Dim node As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + 1)

            If node.RowLever < 1 Then
                Exit Sub
            End If
            If node.PrevNode Is Nothing Then
                Exit Sub
            End If
            For i As Integer = 1 To moveRows
                Dim nextNode As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + i)
                If node.RowLever <> nextNode.RowLever Then
                    MsgBox("请选择同一级别节点再尝试此操作")
                    Exit Sub
                End If
                If Not nextNode.CanChangeLever Then
                    MsgBox("当前选择节点不允许修改级别")
                    Exit Sub
                End If

            Next
            Dim tgtNodeIndex As Integer = node.PrevNode.Children.Count
            Dim tgtRowIndex As Integer = node.PrevNode.RowListIndex + node.PrevNode.AllChildCount + 1
            Dim command As New GridNodeMoveRightCommand(Me, startMoveRow, moveRows, tgtRowIndex, tgtNodeIndex)
            CommandManager.RunCommand(command)
            RaiseEvent PlanGridCommandChanged(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Moves each selected step to child index nodeIndex + i - 1 of the previous sibling. A
        ''' moved step already sits right after the target's block, so becoming its last child
        ''' leaves its grid row unchanged and the next step is still found at startMoveRow + i. A
        ''' flow target becomes a module afterwards.
        ''' </summary>
        Public Sub NodeMoveRightCommand(ByVal startMoveRow As Integer, ByVal moveRows As Integer, ByVal nodeIndex As Integer)
            Dim node As RowNode = _headNode.RowList(startMoveRow - NodeStartRow + 1)

            Dim tgtNode As RowNode = node.PrevNode
            Dim tvNode As Node = _grd.Tree.FindNode(node.RowListIndex)
            Dim tgtTvNode As Node = tvNode.PrevNode

            LockGridAutoRedraw()
            _uploading = True

            For i As Integer = 1 To moveRows

                node = _headNode.RowList(startMoveRow - NodeStartRow + i)
                If (node Is Nothing) Then
                    Exit For
                End If
                If (tgtNode.RowLever > node.RowLever) Then
                    Continue For
                End If
                If (tgtNode.RowLever < node.RowLever) Then
                    Exit For
                End If
                tvNode = _grd.Tree.FindNode(node.RowListIndex)
                node.Remove()
                tgtNode.InsertNode(nodeIndex + i - 1, node)
                tvNode.Remove()
                tgtTvNode.Nodes.Insert(nodeIndex + i - 1, "")
                UpdateGrid(_grd, node.RowListIndex, node)
                Dim newTvNode As Node = _grd.Tree.FindNode(node.RowListIndex)
                AddGridTreeNode(newTvNode, node)
                StationEditStatusMonitor.StationEditStatus = StationEditStatusMonitor.StationEditStatusEnum.Changed

            Next

            If (tgtNode.RowType = RowNode.RowTypeEnum.Flow) Then
                tgtNode.RowType = RowNode.RowTypeEnum.Module
                NodeRowTypeChanged(tgtNode)
            End If

            _uploading = False
            UnLockGridAutoRedraw()

        End Sub

        ''' <summary>
        ''' Writes a node change described by RowNodeChangedEventArgs back into the row's cells
        ''' under _uploading, so the writes do not come back as edits, then records the before and
        ''' after states into the current undo batch and marks the station as changed. Command and
        ''' command type cells are rewritten only when their text differs from the node.
        ''' </summary>
        Public Sub Grid_RowNodeTextChanged(ByVal sender As Object, ByVal e As RowNodeChangedEventArgs)
            Dim rowIdx As Integer = e.Node.RowListIndex
            Dim node As RowNode = e.Node
            _uploading = True
            With _grd
                Select Case e.ChangeType
                    Case RowNodeChangedEventArgs.RowNodeChangeType.Action
                        .Cell(rowIdx, ColNames.Action).Text = IIf(node.Action, "1", "0").ToString
                        Call NodeActionChanged(node)
                    Case RowNodeChangedEventArgs.RowNodeChangeType.RowType
                        Call NodeRowTypeChanged(node)
                    Case RowNodeChangedEventArgs.RowNodeChangeType.Label
                        .Cell(rowIdx, ColNames.Label).Text = String.Format("{0}", node.Label)
                    Case RowNodeChangedEventArgs.RowNodeChangeType.ControlType
                        .Cell(rowIdx, ColNames.ControlType).Text = String.Format("{0}", node.ControlType)
                    Case RowNodeChangedEventArgs.RowNodeChangeType.Description
                        .Cell(rowIdx, ColNames.Description).Text = String.Format("{0}", node.Description)
                    Case RowNodeChangedEventArgs.RowNodeChangeType.SaveToDb
                        .Cell(rowIdx, ColNames.SaveToDb).Text = IIf(node.SaveToDb, "1", "0").ToString
                    Case RowNodeChangedEventArgs.RowNodeChangeType.RecordName
                        .Cell(rowIdx, ColNames.RecordName).Text = String.Format("{0}", node.RecordName)
                    Case RowNodeChangedEventArgs.RowNodeChangeType.Retry
                        .Cell(rowIdx, ColNames.Retry).Text = String.Format("{0}", node.Retry)
                    Case RowNodeChangedEventArgs.RowNodeChangeType.RetryInterval
                        .Cell(rowIdx, ColNames.RetryInterval).Text = String.Format("{0}", node.RetryInterval)
                    Case RowNodeChangedEventArgs.RowNodeChangeType.ErrorCode
                        .Cell(rowIdx, ColNames.ErrorCode).Text = String.Format("{0}", node.ErrorCode)
                        ' A non-blank code colors both error cells with that code's color; a blank
                        ' code resets them to white.
                        If Not String.IsNullOrWhiteSpace(node.ErrorCode) Then
                            .Cell(rowIdx, ColNames.ErrorCode).BackColor = _errCodeManager(node.ErrorCode).Color
                            .Cell(rowIdx, ColNames.ErrorMessage).BackColor = .Cell(rowIdx, ColNames.ErrorCode).BackColor
                        Else
                            .Cell(rowIdx, ColNames.ErrorCode).BackColor = Color.White
                            .Cell(rowIdx, ColNames.ErrorMessage).BackColor = Color.White
                        End If
                    Case RowNodeChangedEventArgs.RowNodeChangeType.ErrorMessage
                        .Cell(rowIdx, ColNames.ErrorMessage).Text = String.Format("{0}", node.ErrorMessage)
                    Case RowNodeChangedEventArgs.RowNodeChangeType.CommandType
                        If String.Compare(.Cell(rowIdx, ColNames.CommandType).Text, node.CommandType) <> 0 Then
                            .Cell(rowIdx, ColNames.CommandType).Text = String.Format("{0}", node.CommandType)
                            Call CommandTypeChanged(node)
                            NodeActionChanged(node)
                        End If
                    Case RowNodeChangedEventArgs.RowNodeChangeType.Command
                        If String.Compare(.Cell(rowIdx, ColNames.Command).Text, node.Command) <> 0 Then
                            .Cell(rowIdx, ColNames.Command).Text = String.Format("{0}", node.Command)
                            Call CommandChanged(node)
                            NodeActionChanged(node)
                        End If
                    Case RowNodeChangedEventArgs.RowNodeChangeType.Parameters
                        .Cell(rowIdx, ColNames.Parameters).Text = String.Format("{0}", ParamsToString(node.Parameters))
                End Select
            End With
            OnUserAction(e.BeforeNode)
            OnUserActionEnd(e.Node)
            StationEditStatusMonitor.StationEditStatus = StationEditStatusMonitor.StationEditStatusEnum.Changed
            _uploading = False
        End Sub
#End Region

#Region "检查节点记录参数"

        ''' <summary>
        ''' 检查节点记录参数重名
        ''' </summary>
        ''' <remarks></remarks>
        Public Function CheckRecordDuplicateName() As Boolean
            ' Checks every row saved to the database: a blank record name, or a name already used
            ' by an earlier saved row, asks whether to go on, and Cancel returns False. Names
            ' compare case-sensitively here, unlike the lower-cased _recordNames table. Returns
            ' True once every prompt was accepted or none was needed.
            Dim recordNames As New Dictionary(Of String, Integer)
            For Each node As RowNode In _headNode.RowList
                If node.SaveToDb Then
                    If String.IsNullOrWhiteSpace(node.RecordName) Then
                        If MsgBox("Record Name 无效！" + vbCrLf +
                                    "行号： " + CStr(node.RowListIndex) + vbCrLf +
                                    "RecordName: [" + node.RecordName + "]" + vbCrLf +
                                    "是否继续操作？", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                            Return False
                        End If
                    Else
                        If recordNames.ContainsKey(node.RecordName) Then
                            If MsgBox("Record Name 重名！" + vbCrLf +
                                       "当前行号： " + CStr(node.RowListIndex) + vbCrLf +
                                       "冲突行号： " + CStr(recordNames(node.RecordName)) + vbCrLf +
                                       "RecordName: " + node.RecordName + vbCrLf +
                                       vbCrLf +
                                       "请注意，记录名不能重复，否则前面的数据将会被覆盖！" +
                                       "是否继续操作？", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                                Return False
                            End If
                        Else
                            ' Only the first row of each name is stored, so every later clash
                            ' points back to that row.
                            recordNames.Add(node.RecordName, node.RowListIndex)
                        End If
                    End If
                End If
            Next

            Return True
        End Function

#End Region

#Region "跟踪测试"

        ''' <summary>
        ''' Marks the step being executed: scrolls its Action cell into view, colors it blue and
        ''' selects the row from column 1 on.
        ''' </summary>
        Public Sub TestNodeChanged(ByVal node As RowNode)
            _grd.Cell(node.RowListIndex, ColNames.Action).EnsureVisible()
            _grd.Cell(node.RowListIndex, ColNames.Action).BackColor = Color.Blue
            _grd.Range(node.RowListIndex, 1, node.RowListIndex, _grd.Cols - 1).SelectCells()
        End Sub

        ''' <summary>
        ''' Shows a finished step: the Action cell turns green on success and red on failure, then
        ''' the recorded value, limits and elapsed time are written. Time is whole milliseconds in
        ''' N0 format, so 1234.6 ms shows as 1,235 under an English culture.
        ''' </summary>
        Public Sub NodeCompleted(ByVal node As RowNode, ByVal testReturn As UTS_Core.UTSModule.Test.Command.TestCommandReturn)
            Dim rowIdx As Integer = node.RowListIndex
            _grd.Cell(rowIdx, ColNames.Action).BackColor = IIf(testReturn.ExecuteResult, Color.Green, Color.Red)
            _grd.Cell(rowIdx, ColNames.Result).Text = testReturn.RecordValue
            _grd.Cell(rowIdx, ColNames.LowerLimit).Text = testReturn.LowerLimit
            _grd.Cell(rowIdx, ColNames.UpperLimit).Text = testReturn.UpperLimit
            _grd.Cell(rowIdx, ColNames.TimeElapsed).Text = testReturn.StepTimeSpan.TotalMilliseconds.ToString("N0")
        End Sub

        ''' <summary>
        ''' Clears the run marks and values from every data row; the nodes themselves are not
        ''' touched.
        ''' </summary>
        Public Sub ClearDebug()
            For rowIdx As Integer = 1 To _grd.Rows - 1
                _grd.Cell(rowIdx, ColNames.Action).BackColor = Color.White
                _grd.Cell(rowIdx, ColNames.LowerLimit).Text = ""
                _grd.Cell(rowIdx, ColNames.UpperLimit).Text = ""
                _grd.Cell(rowIdx, ColNames.TimeElapsed).Text = ""
                _grd.Cell(rowIdx, ColNames.Result).Text = ""
            Next
        End Sub

#End Region

    End Class
End Namespace
