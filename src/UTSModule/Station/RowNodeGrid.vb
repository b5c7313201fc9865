' Shows one test-plan row node as a vertical property grid. Each grid row holds one node field,
' taken from RowNames, and each command parameter gets a row of its own; names sit in column 1 and
' values in column 2. A plan-node selection reaches Grid_PlanNodeSelectChanged, which stores the
' node and fills the grid through AfterSelectUpdateGrid. A user edit reaches Grid_CellChange,
' which snapshots the node, writes the new value to it and raises RowNodeTextChanged. A change
' coming from outside arrives through Grid_RowNodeTextChanged and rewrites only the affected cell.
' The shared _cellChanged flag lets one of these paths run at a time, and row selection shows a
' field or parameter tip in RtxColTip.
Imports UTS_Core.UTSModule.Production
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Namespace UTSModule.Station


Public Class RowNodeGrid
    ''' <summary>
    ''' Grid row whose name cell is currently bold. It starts at 0, so a first selection of row 0 is
    ''' skipped by SingleRowSelChange.
    ''' </summary>
    Dim _lastSingleRowSelRow As Integer
    ''' <summary>
    ''' Row and column of the cell that last opened the shared combo list, recorded each time
    ''' Grid_ComboDropDown runs.
    ''' </summary>
    Dim _grdSingleRowDropRow As Integer        'Grid ComboDropDown 下拉触发行
    Dim _grdSingleRowDropCol As Integer        'Grid Combox 下拉触发列

    Private _grd As FlexCell.Grid

    ''' <summary>
    ''' Tells which entry point is working right now: a cell edit, a node selection or an outside
    ''' text change. Each handler claims it only when it is None and resets it when done. While one
    ''' path is writing to the grid or raising events, the other handlers see a different value and
    ''' return without acting.
    ''' </summary>
    Private _cellChanged As GridCellChangedEnum = GridCellChangedEnum.None
    Enum GridCellChangedEnum
        None = 0
        TestPlan = 1
        RowNodeInfo = 2

        SelectChange = 3
        TextChange = 4
    End Enum

    ''' <summary>
    ''' Column indexes: 0 holds the grid's row number, 1 the field name and 2 the editable value.
    ''' Max, which is 3, is the column count.
    ''' </summary>
    Enum ColNames
        Sn
        ColName
        ColValue
        Max
    End Enum

    ''' <summary>
    ''' Values are grid row indexes: InitializeGrid writes each member's name into its row, and the
    ''' parameter rows run from Parameters on. Max is the fixed row count.
    ''' </summary>
    Enum RowNames
        ColName
        LineNumber
        RowType
        Label
        ControlType
        Description
        ActionEn
        Action
        SaveToDb
        RecordName
        Retry
        RetryInterval
        ErrorCode
        ErrorMessage
        CommandType
        Command
        Parameters
        Max
    End Enum


    ''' <summary>
    ''' The three managers come from their CreateManager factories in the constructor. The
    ''' error-code manager supplies messages and colours, the command manager supplies command
    ''' types, names and parameter definitions, and the plan-column manager supplies the tips for
    ''' field names.
    ''' </summary>
    Private ReadOnly _errCodeManager As ErrCodeManager
    Private ReadOnly _testCmdManager As TestCmdManager
    Private ReadOnly _planColManager As PlanColManager
    ''' <summary>
    ''' Target of the selection tips. It must be assigned before the user moves the selection,
    ''' because UpdatePlanColNameTip and UpdateCommandTip write to it directly.
    ''' </summary>
    Public Property RtxColTip As RichTextBox

    ''' <summary>
    ''' Node that the grid is editing. Only Grid_PlanNodeSelectChanged sets it, and Grid_CellChange
    ''' does nothing while it is Nothing.
    ''' </summary>
    Private Property ActiveRowNode As RowNode

    ''' <summary>
    ''' Raised after a user edit in column 2 has been written to ActiveRowNode. The event args carry
    ''' the changed node, a clone taken before the edit and the kind of field that changed.
    ''' </summary>
    Public Event RowNodeTextChanged(sender As Object, e As RowNodeChangedEventArgs)

    Public Sub New()
        _errCodeManager = ErrCodeManager.CreateManager()
        _testCmdManager = TestCmdManager.CreateManager()
        _planColManager = PlanColManager.CreateManager()
    End Sub


    ''' <summary>
    ''' 计划表单 左侧栏
    ''' </summary>
    ''' <returns>Grid控件</returns>
    Public Property Grid As FlexCell.Grid
        Get
            Return _grd
        End Get
        Set(value As FlexCell.Grid)
            _grd = value

            ' Each assignment rebuilds the layout, so setting Grid also resets its row count to
            ' RowNames.Max and wipes earlier formatting.
            InitializeGrid()

            ''先移除后绑定 事件只能绑定一次 避免被重复绑定，触发两次事件
            RemoveHandler _grd.CellChange, AddressOf Grid_CellChange
            RemoveHandler _grd.ComboClick, AddressOf Grid_ComboClick
            RemoveHandler _grd.ComboDropDown, AddressOf Grid_ComboDropDown
            RemoveHandler _grd.SelChange, AddressOf Grid_SelChange

            AddHandler _grd.CellChange, AddressOf Grid_CellChange
            AddHandler _grd.ComboClick, AddressOf Grid_ComboClick
            AddHandler _grd.ComboDropDown, AddressOf Grid_ComboDropDown
            AddHandler _grd.SelChange, AddressOf Grid_SelChange
        End Set
    End Property

    ''' <summary>
    ''' 初始化单行表单控件
    ''' </summary>
    Public Sub InitializeGrid()
        With _grd
            .AutoRedraw = False 'Disable grid redraws for faster initailization.

            ' 17 rows: rows 0 through 15 hold the fixed fields and row 16 is the first parameter
            ' row. Command and node changes later grow or shrink this count.
            .Rows = RowNames.Max 'Set the cols and rows.
            .Cols = ColNames.Max

            .DisplayRowNumber = True


            .ExtendLastCol = True 'Make last col to expand when control size is bigger.
            .MultiSelect = False

            .BorderStyle = FlexCell.BorderStyleEnum.None
            Dim fontDef As New Font("微软雅黑", 8)
            .DefaultFont = fontDef

            '---------标题行---------
            Dim fontTitle As New Font("幼圆", 8)
            ' Row 0 serves as the header and also as the RowNames.ColName row. The column-name
            ' loop writes "ColName" into cell (0,1), and the row-name loop then writes that same
            ' text into it again.
            .Range(0, 0, 0, .Cols - 1).Font = fontTitle
            For i = 0 To ColNames.Max - 1
                .Cell(0, i).Text = System.Enum.GetName(GetType(ColNames), i)
            Next

            For i = 0 To RowNames.Max - 1
                .Cell(i, 1).Text = System.Enum.GetName(GetType(RowNames), i)
            Next

            ' Column 1 holds only field names and parameter descriptions, so it is locked. Column
            ' 2 is the only column that Grid_CellChange acts on.
            .Column(1).Locked = True

            'Initialize combobox cell
            .Cell(RowNames.RowType, 2).CellType = FlexCell.CellTypeEnum.ComboBox
            .Cell(RowNames.ControlType, 2).CellType = FlexCell.CellTypeEnum.ComboBox
            .Cell(RowNames.ErrorCode, 2).CellType = FlexCell.CellTypeEnum.ComboBox
            .Cell(RowNames.Command, 2).CellType = FlexCell.CellTypeEnum.ComboBox
            .Cell(RowNames.CommandType, 2).CellType = FlexCell.CellTypeEnum.ComboBox

            'Set the cells to checkbox style
            .Cell(RowNames.ActionEn, 2).CellType = FlexCell.CellTypeEnum.CheckBox
            ' Action and SaveToDb are read back through BooleanValue in Grid_CellChange and
            ' AfterSelectUpdateGrid. The node's values are written into these cells as text.
            .Cell(RowNames.Action, 2).CellType = FlexCell.CellTypeEnum.CheckBox
            .Cell(RowNames.SaveToDb, 2).CellType = FlexCell.CellTypeEnum.CheckBox

            '保存为True的时候 行动单元才有效
            '选中保存或不保存，设置行文本颜色前景 如果保存 颜色跟随action，不保存的话，用灰色

            .Cell(RowNames.ActionEn, 2).Locked = True


            ''设置部分颜色：单元格控制行
            .Range(RowNames.CommandType, 2, RowNames.CommandType, 2).BackColor = Color.LemonChiffon
            .Range(RowNames.Command, 2, RowNames.Command, 2).BackColor = Color.Beige
            .Range(RowNames.Command, 2, RowNames.Command, 2).FontSize = 10
            .Range(RowNames.Command, 2, RowNames.Command, 2).FontBold = True


            .Range(RowNames.Description, 2, RowNames.Description, 2).BackColor = Color.MistyRose
            .Range(RowNames.Description, 2, RowNames.Description, 2).FontSize = 10


            ' One combo editor, index 0, is shared by every ComboBox cell. Grid_ComboDropDown
            ' clears and refills its items for whichever row opened it.
            .ComboBox(0).Locked = True


            .AutoRedraw = True 'Enable redraws

            .Refresh()
        End With
    End Sub

    Private _beforeNode As RowNode
    Private _isUpload As Boolean
    ''' <summary>
    ''' Handles an edit in the value column. It copies the cell into the matching RowNode property
    ''' and then announces the change. Changing CommandType or Command also resets the dependent
    ''' fields and resizes the parameter rows.
    ''' </summary>
    Private Sub Grid_CellChange(sender As Object, e As FlexCell.Grid.CellChangeEventArgs)
        If Me.ActiveRowNode Is Nothing Then
            Exit Sub
        End If

        ' Claims the guard for a cell edit. If a selection or an outside update is busy filling
        ' the grid, the guard holds another value and the edit is ignored.
        If Me._cellChanged = GridCellChangedEnum.None Then
            Me._cellChanged = GridCellChangedEnum.RowNodeInfo
        End If

        If Me._cellChanged <> GridCellChangedEnum.RowNodeInfo Then
            Exit Sub
        End If

        ' The snapshot is taken only on the first pass of an edit. A nested CellChange that occurs
        ' while _isUpload is True keeps the node state from before the user's change, and that
        ' state becomes BeforeNode.
        If Me._isUpload = False Then
            Me._beforeNode = Me.ActiveRowNode.Clone()
        End If

        Me._isUpload = True

        If e.Col = 2 Then
            Dim txt As String = _grd.Cell(e.Row, e.Col).Text
            Dim rowNodeChangeType As RowNodeChangedEventArgs.RowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.None
            Select Case e.Row
                Case RowNames.Action '0/1 按钮
                    Me.ActiveRowNode.Action = _grd.Cell(e.Row, e.Col).BooleanValue
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.Action
                Case RowNames.Label '标签 文字修改
                    Me.ActiveRowNode.Label = txt
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.Label
                ' A different command type makes the old command and its parameters invalid. The
                ' handler empties them, which also turns Action off because Command is now blank,
                ' and drops the grid back to the 17-row layout.
                Case RowNames.CommandType '指令种类 下拉修改 if 与控制关联
                    Dim cmdType As String = _grd.Cell(RowNames.CommandType, 2).Text
                    If Not String.Compare(Me.ActiveRowNode.CommandType, cmdType) = 0 Then
                        Me.ActiveRowNode.CommandType = cmdType
                        Me.ActiveRowNode.Command = ""
                        Me.ActiveRowNode.Parameters.Clear()
                        Me.ActiveRowNode.Action = Not String.IsNullOrWhiteSpace(Me.ActiveRowNode.Command)
                        Me.CommandTypeChanged(Me.ActiveRowNode)
                    End If
                    Me.ActiveRowNode.CommandType = txt
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.CommandType
                Case RowNames.ControlType '控制类型
                    Me.ActiveRowNode.ControlType = _grd.Cell(RowNames.ControlType, 2).Text
                Case RowNames.Command
                    Dim cmdName As String = _grd.Cell(RowNames.Command, 2).Text
                    ' A different command rebuilds Parameters from the command definition, one
                    ' cloned entry per defined parameter; a command with no definition gets none.
                    ' Action follows whether a command name is set.
                    If Not String.Compare(Me.ActiveRowNode.Command, cmdName) = 0 Then
                        Me.ActiveRowNode.Command = cmdName
                        Me.ActiveRowNode.Parameters.Clear()
                        Me.ActiveRowNode.Action = Not String.IsNullOrWhiteSpace(Me.ActiveRowNode.Command)
                        Dim cmd = Me._testCmdManager.GetCommand(Me.ActiveRowNode.CommandType, Me.ActiveRowNode.Command)
                        If cmd IsNot Nothing Then
                            For Each param In cmd.Params
                                Me.ActiveRowNode.Parameters.Add(param.Clone())
                            Next
                        End If
                        CommandChanged(Me.ActiveRowNode)
                    End If
                    Me.ActiveRowNode.Command = txt
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.Command
                Case RowNames.ErrorCode '错误码
                    ' The combo list shows code-and-message entries. Only the code part is kept,
                    ' and the cell text is replaced by that bare code. The message and the row
                    ' colour then come from the error-code manager.
                    Dim errCodeMsg = _grd.Cell(RowNames.ErrorCode, 2).Text
                    Dim errCode = ErrCodeManager.CodeMsgToCode(errCodeMsg)
                    If Not String.Compare(Me.ActiveRowNode.ErrorCode, errCode) = 0 Then
                        Me.ActiveRowNode.ErrorCode = errCode
                        Me.ActiveRowNode.ErrorMessage = Me._errCodeManager(Me.ActiveRowNode.ErrorCode).Msg
                        _grd.Cell(RowNames.ErrorCode, 2).Text = errCode

                        _grd.Cell(RowNames.ErrorCode, 2).BackColor = _errCodeManager(ActiveRowNode.ErrorCode).Color
                        _grd.Cell(RowNames.ErrorMessage, 2).BackColor = _grd.Cell(RowNames.ErrorCode, 2).BackColor
                        Me.ErrCodeChanged(Me.ActiveRowNode)
                    End If

                    Me.ActiveRowNode.ErrorCode = errCode
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.ErrorCode
                Case RowNames.ErrorMessage
                    Me.ActiveRowNode.ErrorMessage = txt
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.ErrorMessage
                Case RowNames.RowType
                    ' The text must match a RowTypeEnum member name. The RowType combo offers only
                    ' Control, Flow and Module.
                    Me.ActiveRowNode.RowType = [Enum].Parse(GetType(RowNode.RowTypeEnum), txt)
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.RowType
                Case RowNames.Description
                    Me.ActiveRowNode.Description = txt
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.Description
                Case RowNames.SaveToDb
                    Me.ActiveRowNode.SaveToDb = _grd.Cell(e.Row, e.Col).BooleanValue
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.SaveToDb
                Case RowNames.RecordName
                    Me.ActiveRowNode.RecordName = txt
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.RecordName
                Case RowNames.Retry
                    Me.ActiveRowNode.Retry = txt
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.Retry
                Case RowNames.RetryInterval
                    Me.ActiveRowNode.RetryInterval = txt
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.RetryInterval
                Case Is >= RowNames.Parameters
                    ' Parameter rows start at 16, so row 18 edits Parameters(2). The placeholder
                    ' row 16 shown for a node without parameters falls outside the list and is
                    ' ignored like a row with no change type.
                    Dim i As Integer = e.Row - RowNames.Parameters
                    If i > Me.ActiveRowNode.Parameters.Count - 1 Then
                        Exit Select
                    End If
                    Me.ActiveRowNode.Parameters(i).Value = txt
                    rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.Parameters
            End Select


            ' Rows that set no change type include ColName, LineNumber, ActionEn, ControlType and
            ' a parameter row beyond the list. For these the flags are cleared and no event is
            ' raised.
            If rowNodeChangeType = RowNodeChangedEventArgs.RowNodeChangeType.None Then
                Me._isUpload = False
                Me._cellChanged = GridCellChangedEnum.None
                Exit Sub
            End If

            ' The event goes out only when a snapshot exists. Its Node is the live ActiveRowNode,
            ' and BeforeNode is the clone taken before the edit.
            If Me._beforeNode IsNot Nothing Then
                Dim argsRowNode As New RowNodeChangedEventArgs() With {
                    .Node = Me.ActiveRowNode,
                    .BeforeNode = Me._beforeNode,
                    .ChangeType = rowNodeChangeType
                }

                RaiseEvent RowNodeTextChanged(sender, argsRowNode)
            End If
        End If

        ' Reached after an edit in any column. Clearing both flags lets the next edit take a fresh
        ' snapshot and lets other handlers claim the guard again.
        Me._isUpload = False
        Me._cellChanged = GridCellChangedEnum.None
    End Sub

    ''' <summary>
    ''' Resizes the grid to one row per parameter after the fixed rows and fills those rows with
    ''' description and value. For example, 3 parameters give Rows = 16 + 3 = 19, which covers rows
    ''' 16 to 18. Column 1 is restyled because the rows may be new.
    ''' </summary>
    Private Sub CommandChanged(node As RowNode)
        ' With zero parameters this gives 16 rows, so the Parameters placeholder row is dropped,
        ' unlike the 17-row layout used elsewhere.
        _grd.Rows = RowNames.Parameters + node.Parameters.Count
        For i = 0 To node.Parameters.Count - 1
            Dim row = RowNames.Parameters + i
            _grd.Cell(row, 1).Text = node.Parameters(i).Desc
            _grd.Cell(row, 2).Text = node.Parameters(i).Value
        Next

        _grd.Range(1, 1, _grd.Rows - 1, 1).BackColor = Color.LightGray
        _grd.Range(1, 1, _grd.Rows - 1, 1).Alignment = FlexCell.AlignmentEnum.CenterMiddle
    End Sub

    ''' <summary>
    ''' Returns to the base 17-row layout with an empty Parameters placeholder. It also shows the
    ''' node's Command, which the caller has just cleared.
    ''' </summary>
    Private Sub CommandTypeChanged(node As RowNode)
        _grd.Rows = RowNames.Max
        _grd.Cell(RowNames.Command, 2).Text = node.Command
        _grd.Cell(RowNames.Parameters, 1).Text = RowNames.Parameters.ToString()
        _grd.Cell(RowNames.Parameters, 2).Text = ""


        _grd.Range(1, 1, _grd.Rows - 1, 1).BackColor = Color.LightGray
        _grd.Range(1, 1, _grd.Rows - 1, 1).Alignment = FlexCell.AlignmentEnum.CenterMiddle
    End Sub
    Private Sub ErrCodeChanged(node As RowNode)
        _grd.Cell(RowNames.ErrorMessage, 2).Text = node.ErrorMessage
    End Sub

    Private Sub Grid_ComboClick(sender As Object, e As FlexCell.Grid.ComboClickEventArgs)
    End Sub
    ''' <summary>
    ''' Fills the shared combo just before it opens, choosing the items from the row that opened it.
    ''' The ControlType case relies on ActiveRowNode and its ParentNode being set.
    ''' </summary>
    Private Sub Grid_ComboDropDown(sender As Object, e As FlexCell.Grid.ComboDropDownEventArgs)
        _grdSingleRowDropRow = e.Row
        _grdSingleRowDropCol = e.Col
        Select Case e.Row
            Case RowNames.ControlType
                _grd.ComboBox(0).Items.Clear()
                ' Under an If parent the only choices are branch keywords. Any other parent offers
                ' While and If as block starts.
                If ActiveRowNode.ParentNode.ControlType = "If" Then
                    _grd.ComboBox(0).Items.Add("Then")
                    _grd.ComboBox(0).Items.Add("ElseIf")
                    _grd.ComboBox(0).Items.Add("Else")
                Else
                    _grd.ComboBox(0).Items.Add("While")
                    _grd.ComboBox(0).Items.Add("If")
                End If
            Case RowNames.CommandType
                _grd.ComboBox(0).Items.Clear()
                _grd.ComboBox(0).Items.AddRange(Me._testCmdManager.GetCommandTypes())
            Case RowNames.Command
                _grd.ComboBox(0).Items.Clear()
                _grd.ComboBox(0).Items.AddRange(Me._testCmdManager.GetCommandNames(ActiveRowNode.CommandType))
            Case RowNames.ErrorCode
                _grd.ComboBox(0).Items.Clear()
                _grd.ComboBox(0).Items.AddRange(Me._errCodeManager.GetAllCodeAndMsg())
            Case RowNames.RowType
                _grd.ComboBox(0).Items.Clear()
                ' FixedModule is not offered here as a row type.
                _grd.ComboBox(0).Items.Add(RowNode.RowTypeEnum.Control)
                _grd.ComboBox(0).Items.Add(RowNode.RowTypeEnum.Flow)
                _grd.ComboBox(0).Items.Add(RowNode.RowTypeEnum.Module)

            ' Only the first parameter row lists module names. AfterSelectUpdateGrid makes that
            ' cell a ComboBox only when the command is "Call"; other parameter rows stay text
            ' boxes.
            Case RowNames.Parameters
                _grd.ComboBox(0).Items.Clear()
                _grd.ComboBox(0).Items.AddRange(Test.UtsTester.CreateTester().GetCustomModuleName())

            Case RowNames.ErrorMessage
        End Select
    End Sub

    ''' <summary>
    ''' Looks up the field name from column 1 in the plan-column definitions. It writes three lines
    ''' to the tip: the name, its type and its description. Layout is suspended while the box is
    ''' cleared and refilled.
    ''' </summary>
    Private Sub UpdatePlanColNameTip(colName As String)
        ' Only a known name shows a tip; an unknown one leaves the previous tip text in place.
        If Me._planColManager.IndexOf(colName) >= 0 Then
            Dim cellDef = Me._planColManager(colName)
            Me.RtxColTip.SuspendLayout()
            Me.RtxColTip.Clear()
            Me.RtxColTip.AppendText(
                String.Format(
                    "{0}{1}",
                    cellDef.ColName,
                    vbCrLf
                )
            )
            Me.RtxColTip.AppendText(
                String.Format(
                    "类型：{0}{1}",
                    cellDef.ColType,
                    vbCrLf
                )
            )
            Me.RtxColTip.AppendText(
                String.Format(
                    "描述：{0}{1}",
                    cellDef.ColDesc,
                    vbCrLf
                )
            )

            Me.RtxColTip.ResumeLayout(False)
        End If
    End Sub

    ''' <summary>
    ''' paramIndex comes from the grid row minus 16. Past the command's Params, as on the
    ''' placeholder row of a command with none, only the row name is shown.
    ''' </summary>
    Private Sub UpdateCommandTip(colName As String, commandType As String, commandName As String, paramIndex As Integer)

        Dim cellDef = Me._testCmdManager.GetCommand(commandType, commandName)
        ' A blank or unknown command, or an index beyond the defined parameters, falls to the Else
        ' branch. That branch adds the row name to the tip without clearing it first.
        If cellDef IsNot Nothing AndAlso paramIndex < cellDef.Params.Count Then
            Me.RtxColTip.SuspendLayout()
            Me.RtxColTip.Clear()
            Me.RtxColTip.AppendText(
                String.Format(
                    "{0}{1}",
                    colName,
                    vbCrLf
                )
            )
            Me.RtxColTip.AppendText(
                String.Format(
                    "类型：{0}{1}",
                    cellDef.Params(paramIndex).Type,
                    vbCrLf
                )
            )
            Me.RtxColTip.AppendText(
                String.Format(
                    "上限：{0}{1}",
                    cellDef.Params(paramIndex).UpperLimit,
                    vbCrLf
                )
            )
            Me.RtxColTip.AppendText(
                String.Format(
                    "下限：{0}{1}",
                    cellDef.Params(paramIndex).LowerLimit,
                    vbCrLf
                )
            )
            Me.RtxColTip.AppendText(
                String.Format(
                    "描述：{0}{1}",
                    cellDef.Params(paramIndex).Desc,
                    vbCrLf
                )
            )

            Me.RtxColTip.ResumeLayout(False)
        Else
            Me.RtxColTip.AppendText(
                String.Format(
                    "{0}{1}",
                    colName,
                    vbCrLf
                )
            )
        End If
    End Sub

    ''' <summary>
    ''' Chooses which tip to show for a selected row. Parameter rows with a command set get the
    ''' command's definition for that parameter, found by its offset from row 16. Every other row,
    ''' including parameter rows with no command, is looked up by its name text in the plan-column
    ''' definitions.
    ''' </summary>
    Private Sub UpdateSingleRowTip(row As Integer)
        Dim colName As String = _grd.Cell(row, 1).Text
        If row >= RowNames.Parameters Then
            Dim commandType = _grd.Cell(RowNames.CommandType, 2).Text
            Dim commandName = _grd.Cell(RowNames.Command, 2).Text
            If String.IsNullOrEmpty(commandName) Then
                UpdatePlanColNameTip(colName)
            Else
                UpdateCommandTip(colName, commandType, commandName, row - RowNames.Parameters)
            End If
        Else
            UpdatePlanColNameTip(colName)
        End If
    End Sub


    ''' <summary>
    ''' Moves the bold marker in column 1 from the previous row to the new one and refreshes the
    ''' tip. Selecting the same row again does nothing.
    ''' </summary>
    Private Sub SingleRowSelChange(row As Integer)
        If _lastSingleRowSelRow = row Then Exit Sub


        '光标加粗
        ' The remembered row may lie past the end after the row count shrank on a command or node
        ' change. It no longer exists, so only the new row is bolded.
        If _lastSingleRowSelRow < _grd.Rows Then _grd.Cell(_lastSingleRowSelRow, 1).FontBold = False
        _grd.Cell(row, 1).FontBold = True

        UpdateSingleRowTip(row)

        _lastSingleRowSelRow = row
    End Sub

    Private Sub Grid_SelChange(sender As Object, e As FlexCell.Grid.SelChangeEventArgs)
        ' MultiSelect is off, so the first row of the selection is the selected row.
        Call SingleRowSelChange(e.FirstRow)
    End Sub

    ''' <summary>
    ''' Fills the whole value column from a newly selected node. LineNumber and LineActionEn come
    ''' from the caller rather than the node; LineActionEn drives the ActionEn cell and the text
    ''' colours. Redraw and layout are suspended so the row count can change and many cells can be
    ''' written before a single refresh.
    ''' </summary>
    Public Sub AfterSelectUpdateGrid(node As RowNode, LineNumber As Integer, LineActionEn As Boolean)
        Dim col As Integer = 2
        _grd.AutoRedraw = False
        With _grd
            .SuspendLayout()

            ' Nodes whose content cannot change get a locked value column, so the user cannot
            ' start an edit in Grid_CellChange.
            .Column(col).Locked = Not node.CanChangeContent

            ' The parameter layout must match the node. With parameters there is one row each from
            ' row 16; with none there is the 17-row layout with a blank placeholder row. The cell
            ' type of row 16 is reset every time so that a previous "Call" node does not leave a
            ' combo behind.
            If node.Parameters.Count > 0 Then
                _grd.Rows = RowNames.Parameters + node.Parameters.Count

                If node.Command = "Call" Then
                    .Cell(RowNames.Parameters, col).CellType = FlexCell.CellTypeEnum.ComboBox
                Else
                    .Cell(RowNames.Parameters, col).CellType = FlexCell.CellTypeEnum.TextBox
                End If

                For i = 0 To node.Parameters.Count - 1
                    _grd.Cell(RowNames.Parameters + i, 1).Text = node.Parameters(i).Desc
                    _grd.Cell(RowNames.Parameters + i, col).Text = node.Parameters(i).Value
                Next
            Else
                _grd.Rows = RowNames.Max
                _grd.Cell(RowNames.Parameters, 1).Text = RowNames.Parameters.ToString()
                _grd.Cell(RowNames.Parameters, col).CellType = FlexCell.CellTypeEnum.TextBox
                _grd.Cell(RowNames.Parameters, col).Text = ""
            End If
            _grd.Cell(RowNames.LineNumber, col).Text = LineNumber.ToString()

            _grd.Cell(RowNames.RowType, col).Text = node.RowType.ToString()
            ' ActionEn and SaveToDb are written with Boolean.ToString, while Action is written as
            ' "1" or "0".
            _grd.Cell(RowNames.ActionEn, col).Text = LineActionEn.ToString()
            _grd.Cell(RowNames.Action, col).Text = IIf(node.Action, "1", "0").ToString()
            _grd.Cell(RowNames.ErrorCode, col).Text = node.ErrorCode.ToString()
            _grd.Cell(RowNames.ErrorMessage, col).Text = node.ErrorMessage.ToString()
            _grd.Cell(RowNames.Command, col).Text = node.Command.ToString()
            _grd.Cell(RowNames.CommandType, col).Text = node.CommandType.ToString()
            _grd.Cell(RowNames.Label, col).Text = node.Label.ToString()
            _grd.Cell(RowNames.Description, col).Text = node.Description.ToString()
            _grd.Cell(RowNames.SaveToDb, col).Text = node.SaveToDb.ToString()
            _grd.Cell(RowNames.RecordName, col).Text = node.RecordName.ToString()
            _grd.Cell(RowNames.Retry, col).Text = node.Retry.ToString()
            _grd.Cell(RowNames.RetryInterval, col).Text = node.RetryInterval.ToString()

            ' Colour of the line, from the command type, the line's enable state and the row type.
            ' For example, an enabled Flow row with command type "ComPort" gets DarkCyan, and any
            ' disabled line gets LightGray.
            Dim forColor = setRowTextForeColor(.Cell(RowNames.CommandType, col).Text, LineActionEn, node.RowType)
            .Cell(RowNames.CommandType, col).ForeColor = forColor

            .Cell(RowNames.RecordName, col).ForeColor = forColor


            '行类型颜色设置
            Select Case node.RowType
                Case RowNode.RowTypeEnum.Module
                    .Range(RowNames.RowType, col, RowNames.RowType, 2).BackColor = Color.PeachPuff
                    .Range(RowNames.RowType, col, RowNames.RowType, 2).ForeColor = Color.Blue
                    .Range(RowNames.RowType, col, RowNames.RowType, 2).FontBold = True
                Case Else
                    .Range(RowNames.RowType, col, RowNames.RowType, 2).BackColor = Color.White
                    .Range(RowNames.RowType, col, RowNames.RowType, 2).ForeColor = forColor
                    .Range(RowNames.RowType, col, RowNames.RowType, 2).FontBold = False
            End Select


            ' A blank code gives white cells. Otherwise the error-code manager's colour for the
            ' code fills both the code and message cells.
            If Not String.IsNullOrWhiteSpace(node.ErrorCode) Then
                .Cell(RowNames.ErrorCode, col).BackColor = _errCodeManager(node.ErrorCode).Color
                .Cell(RowNames.ErrorMessage, col).BackColor = .Cell(RowNames.ErrorCode, col).BackColor
            Else
                .Cell(RowNames.ErrorCode, col).BackColor = Color.White
                .Cell(RowNames.ErrorMessage, col).BackColor = Color.White
            End If


            ' Colours the value column from Label down to the last parameter row. That range
            ' includes RecordName, so the RecordName recolouring below must come after this line.
            .Range(RowNames.Label, 2, _grd.Rows - 1, 2).ForeColor = forColor

            ' RecordName counts as active only when the line is enabled and SaveToDb is set, so an
            ' unsaved record name turns LightGray. The SaveToDb cell text was written above,
            ' before BooleanValue is read here.
            Dim isAction As Boolean = LineActionEn And .Cell(RowNames.SaveToDb, col).BooleanValue
            forColor = setRowTextForeColor(.Cell(RowNames.CommandType, col).Text, isAction, node.RowType)
            .Cell(RowNames.RecordName, col).ForeColor = forColor

            .Cell(RowNames.Command, 2).ForeColor = Color.Blue
            .Range(1, 1, _grd.Rows - 1, 1).BackColor = Color.LightGray
            .Range(1, 1, _grd.Rows - 1, 1).Alignment = FlexCell.AlignmentEnum.CenterMiddle
            .ResumeLayout(False)
            .PerformLayout()
        End With
        _grd.AutoRedraw = True
        _grd.Refresh()
    End Sub


    ''' <summary>
    ''' For an active row whose type is not Flow, Control or Module, no Return is reached, and
    ''' the function yields the default Color (Color.Empty).
    ''' </summary>
    Public Function setRowTextForeColor(ByVal rowCmdType As String, ByVal isAction As Boolean,
                                        Optional ByVal rowNodeType As Integer = RowNode.RowTypeEnum.Flow) As Color

        ' Only enabled lines get a type colour; a disabled line is always LightGray. Flow rows
        ' then pick a colour from their command type, and unlisted types fall back to Black.
        If isAction Then
            If rowNodeType = RowNode.RowTypeEnum.Flow Then
                Select Case rowCmdType
                    Case "System"
                        Return Color.DarkSlateGray
                    Case "ComPort"
                        Return Color.DarkCyan
                    Case "UtsComPort"
                        Return Color.SeaGreen
                    Case "Converter"
                        Return Color.DarkOrange
                    Case "Process"
                        Return Color.DarkBlue
                    Case Else
                        Return Color.Black
                End Select

            ElseIf rowNodeType = RowNode.RowTypeEnum.Control Then
                Return Color.DeepPink
            ElseIf rowNodeType = RowNode.RowTypeEnum.Module Then
                Return Color.Blue
            Else

            End If
        Else
            Return Color.LightGray
        End If
    End Function

    ''' <summary>
    ''' Receives plan-node selections from outside. It stores the node and redraws the grid only
    ''' when no other path holds the guard, so a selection that arrives during a cell edit or an
    ''' outside update is ignored. A Nothing node is ignored as well.
    ''' </summary>
    Public Sub Grid_PlanNodeSelectChanged(sender As Object, e As PlanNodeSelectChangedEventArgs)
        If e.Node Is Nothing Then
            Exit Sub
        End If

        If Me._cellChanged = GridCellChangedEnum.None Then
            Me._cellChanged = GridCellChangedEnum.SelectChange
        End If

        If Me._cellChanged = GridCellChangedEnum.SelectChange Then
            Me.ActiveRowNode = e.Node
            Call AfterSelectUpdateGrid(Me.ActiveRowNode, e.LineNumber, e.LineActionEn)
            Me._cellChanged = GridCellChangedEnum.None
        End If
    End Sub


    ''' <summary>
    ''' Applies a node change made elsewhere by rewriting only the cells for e.ChangeType.
    ''' CommandType and Command also rebuild the parameter rows through the same helpers that cell
    ''' edits use. Unlike AfterSelectUpdateGrid, it does not recolour the line or change cell types.
    ''' </summary>
    Public Sub RowNodeTextChangedUpdateGrid(e As RowNodeChangedEventArgs)
        Dim Col As Integer = 2
        Dim rowNode = e.Node
        With _grd
            Select Case e.ChangeType
                Case RowNodeChangedEventArgs.RowNodeChangeType.Action
                    ' Action and SaveToDb are written as "1" or "0" here.
                    .Cell(RowNames.Action, Col).Text = IIf(rowNode.Action, "1", "0").ToString()
                Case RowNodeChangedEventArgs.RowNodeChangeType.SaveToDb
                    .Cell(RowNames.SaveToDb, Col).Text = IIf(rowNode.SaveToDb, "1", "0").ToString()
                Case RowNodeChangedEventArgs.RowNodeChangeType.RowType
                    .Cell(RowNames.RowType, Col).Text = rowNode.RowType.ToString()
                Case RowNodeChangedEventArgs.RowNodeChangeType.Label
                    .Cell(RowNames.Label, Col).Text = rowNode.Label.ToString()
                Case RowNodeChangedEventArgs.RowNodeChangeType.Description
                    .Cell(RowNames.Description, Col).Text = rowNode.Description.ToString()
                Case RowNodeChangedEventArgs.RowNodeChangeType.CommandType
                    .Cell(RowNames.CommandType, Col).Text = rowNode.CommandType.ToString()
                    CommandTypeChanged(rowNode)
                Case RowNodeChangedEventArgs.RowNodeChangeType.Command
                    .Cell(RowNames.Command, Col).Text = rowNode.Command.ToString()
                    CommandChanged(rowNode)
                Case RowNodeChangedEventArgs.RowNodeChangeType.Parameters
                    ' Same row layout as AfterSelectUpdateGrid: one row per parameter from row 16,
                    ' or the 17-row layout with a blank placeholder when there are none.
                    If rowNode.Parameters.Count > 0 Then
                        .Rows = RowNames.Parameters + rowNode.Parameters.Count
                        For i = 0 To rowNode.Parameters.Count - 1
                            .Cell(RowNames.Parameters + i, 1).Text = rowNode.Parameters(i).Desc
                            .Cell(RowNames.Parameters + i, Col).Text = rowNode.Parameters(i).Value
                        Next
                    Else
                        .Rows = RowNames.Max
                        .Cell(RowNames.Parameters, 1).Text = RowNames.Parameters.ToString()
                        .Cell(RowNames.Parameters, Col).Text = ""
                    End If
                Case RowNodeChangedEventArgs.RowNodeChangeType.RecordName
                    .Cell(RowNames.RecordName, Col).Text = rowNode.RecordName.ToString()
                Case RowNodeChangedEventArgs.RowNodeChangeType.Retry
                    .Cell(RowNames.Retry, Col).Text = rowNode.Retry.ToString()
                Case RowNodeChangedEventArgs.RowNodeChangeType.RetryInterval
                    .Cell(RowNames.RetryInterval, Col).Text = rowNode.RetryInterval.ToString()
                Case RowNodeChangedEventArgs.RowNodeChangeType.ErrorCode
                    .Cell(RowNames.ErrorCode, Col).Text = rowNode.ErrorCode

                    If Not String.IsNullOrWhiteSpace(rowNode.ErrorCode) Then
                        .Cell(RowNames.ErrorCode, Col).BackColor = _errCodeManager(rowNode.ErrorCode).Color
                        .Cell(RowNames.ErrorMessage, Col).BackColor = .Cell(RowNames.ErrorCode, Col).BackColor
                    Else
                        .Cell(RowNames.ErrorCode, Col).BackColor = Color.White
                        .Cell(RowNames.ErrorMessage, Col).BackColor = Color.White
                    End If
                Case RowNodeChangedEventArgs.RowNodeChangeType.ErrorMessage
                    .Cell(RowNames.ErrorMessage, Col).Text = rowNode.ErrorMessage.ToString()
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Public entry point for changes announced elsewhere. If this grid's own edit is still raising
    ''' RowNodeTextChanged, the guard holds RowNodeInfo and the call returns, so the grid does not
    ''' rewrite the cell it just reported.
    ''' </summary>
    Public Sub Grid_RowNodeTextChanged(sender As Object, e As RowNodeChangedEventArgs)


        If Me._cellChanged = GridCellChangedEnum.None Then
            Me._cellChanged = GridCellChangedEnum.TextChange
        End If

        If Me._cellChanged <> GridCellChangedEnum.TextChange Then
            Exit Sub
        End If

        Call RowNodeTextChangedUpdateGrid(e)

        Me._cellChanged = GridCellChangedEnum.None

    End Sub

End Class
End Namespace
