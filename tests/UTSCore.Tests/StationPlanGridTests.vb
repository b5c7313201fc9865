Imports UTS_Core.UTSModule.Station
Imports Col = UTS_Core.UTSModule.Station.StationPlanGrid.ColNames

''' <summary>
''' The station test-plan editor: the plan grid with its row panel and tips box, on stand-in grids.
''' The default plan has rows 1-18: six fixed modules (Setup at 1, Main at 4, Pass 7, Fail 10,
''' Cleanup 13, Custom 16), each with one child row and followed by one top-level row.
''' </summary>
<Collection("Ui")>
Public Class StationPlanGridTests

    ''' <summary>
    ''' A default plan whose flow rows are described by their first row numbers, so moves show.
    ''' With extraMainRows, Main gets that many more child rows (6, 7, ...), and the rows after
    ''' them move down.
    ''' </summary>
    Private Shared Function NumberedPlan(Optional extraMainRows As Integer = 0) As StationTestPlan
        ' Extra rows are appended to Main after its child at row 5, so they take rows 6, 7 and so
        ' on, and each pushes every later row down by one.
        Dim plan = PlanEditor.NewPlan()
        For i As Integer = 1 To extraMainRows
            plan.RowNodes(2).AddNode(New RowNode)
        Next
        ' RowList item 0 is skipped. Every flow row gets r plus its list index, so a row's
        ' description shows where it started; the row at 5 is r5.
        For Each node In plan.RowList.Skip(1).Where(Function(n) n.RowType = RowNode.RowTypeEnum.Flow)
            node.Description = $"r{node.RowListIndex}"
        Next
        Return plan
    End Function

    <Fact>
    Public Sub PlanShowsEveryRowWithItsLevelAndDebugShowsDebugColumns()
        Using editor As New PlanEditor()
            ' The grid has 19 rows: row 0 and the 18 plan rows.
            Assert.Equal(19, editor.PlanGrid.Rows)
            Assert.Equal(editor.PlanRows(), editor.GridRows())
            ' Entries read level:description. Setup is at level 0, its empty child at 1, and the
            ' top-level row after it at 0 again.
            Assert.Equal({"0:Setup Module", "1:", "0:"}, editor.GridRows().Take(3))
            ' Without debug mode the Result column is hidden.
            Assert.False(editor.PlanGrid.Column(Col.Result).Visible)
        End Using

        Dim plan = PlanEditor.NewPlan()
        Dim initModule As New RowNode With {.RowType = RowNode.RowTypeEnum.Module, .Label = "Init", .Description = "Init module"}
        initModule.AddNode(New RowNode With {.Description = "open port", .CommandType = "ComPort", .Command = "Open_CommPort"})
        ' A module with one child is added under Main, saved and loaded into a new plan, so the
        ' grid is built from the file.
        plan.RowNodes(2).AddNode(initModule)
        Dim file = IO.Path.GetTempFileName()
        plan.SaveFile(file)
        Dim loaded = PlanEditor.NewPlan()
        loaded.LoadFile(file)
        IO.File.Delete(file)
        Using editor As New PlanEditor(loaded, debugMode:=True)
            Assert.Equal(editor.PlanRows(), editor.GridRows())
            ' After Main and its empty child, the loaded module and its child show at levels 1 and
            ' 2, in rows 6 and 7.
            Assert.Equal({"0:Main Module", "1:", "1:Init module", "2:open port"}, editor.GridRows().Skip(3).Take(4))
            Assert.Equal("Init", editor.PlanGrid.Cell(6, Col.Label).Text)
            Assert.Equal("Open_CommPort", editor.PlanGrid.Cell(7, Col.Command).Text)
            Assert.True(editor.PlanGrid.Column(Col.Result).Visible)
            Assert.True(editor.PlanGrid.Column(Col.Pause).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CellEditsWriteToTheRowNode()
        Using editor As New PlanEditor(debugMode:=True)
            Dim grid = editor.PlanGrid
            Dim node = editor.Plan.RowList(5)

            ' Typing a label turns the row into a module, and the label lookup must ignore case.
            grid.Cell(5, Col.Label).Text = "Init"
            Assert.Equal(RowNode.RowTypeEnum.Module, node.RowType)
            Assert.True(editor.Editor.IsExistLabelName("init"))

            ' Choose returns the items the combo offers. Picking Open_CommPort fills the node's
            ' three parameters with their defaults, which the cell joins with " # ".
            Assert.Contains("ComPort", PlanEditor.Choose(grid, 5, Col.CommandType, "ComPort"))
            Assert.Equal({"Open_CommPort"}, PlanEditor.Choose(grid, 5, Col.Command, "Open_CommPort"))
            Assert.Equal({"COM1", "9600,N,8,1", "1000"}, node.Parameters.Select(Function(p) p.Value))
            Assert.Equal("COM1 # 9600,N,8,1 # 1000", grid.Cell(5, Col.Parameters).Text)

            ' After one click on each, Pause and SaveToDb must be set and Action cleared.
            PlanEditor.Click(grid, 5, Col.Pause)
            PlanEditor.Click(grid, 5, Col.Action)
            PlanEditor.Click(grid, 5, Col.SaveToDb)
            Assert.Equal((True, False, True), (node.Pause, node.Action, node.SaveToDb))

            ' Setting a control type makes the row a Control row.
            grid.Cell(5, Col.ControlType).Text = "While"
            Assert.Equal(("While", RowNode.RowTypeEnum.Control), (node.ControlType, node.RowType))

            ' "E01:Timeout" is split into the code and the message. The cell shows only the code,
            ' on the colour 255, 128, 0.
            PlanEditor.Choose(grid, 5, Col.ErrorCode, "E01:Timeout")
            Assert.Equal(("E01", "Timeout"), (node.ErrorCode, node.ErrorMessage))
            Assert.Equal("E01", grid.Cell(5, Col.ErrorCode).Text)
            Assert.Equal(Color.FromArgb(&HFF, &H80, 0).ToArgb(), grid.Cell(5, Col.ErrorCode).BackColor.ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub AComboOpensAtTheFirstClickAfterTyping()
        Using editor As New PlanEditor()
            Dim grid = editor.PlanGrid
            ' The text typed into the description must be kept, and the command-type combo must
            ' accept its choice at the first click after typing.
            PlanEditor.Click(grid, 5, Col.Description)
            PlanEditor.Press(grid, "o"c)
            PlanEditor.Choose(grid, 5, Col.CommandType, "ComPort")
            Assert.Equal(("o", "ComPort"), (editor.Plan.RowList(5).Description, editor.Plan.RowList(5).CommandType))
        End Using
    End Sub

    <Fact>
    Public Sub RowCommandsUndoAndRedoKeepGridAndPlanEqual()
        ' Main gets two extra children at rows 6 and 7, described r6 and r7.
        Using editor As New PlanEditor(NumberedPlan(extraMainRows:=2))
            Dim e = editor.Editor
            Dim start = editor.PlanRows()
            Dim steps As New List(Of List(Of String)) From {start}
            ' The six commands are add, indent, outdent, move down, move up and delete. Each must
            ' change the rows and keep grid and plan equal, and the delete removes the added row,
            ' so the plan ends as it began.
            Dim actions As New List(Of Action) From {
                Sub() e.NodeAdd(6, 1),
                Sub() e.NodeMoveRight(7, 1),
                Sub() e.NodeMoveLeft(7, 1),
                Sub() e.NodeMoveDown(7, 1),
                Sub() e.NodeMoveUp(8, 1),
                Sub() e.NodeDel(6, 1)}
            For Each act In actions
                act()
                Assert.Equal(editor.PlanRows(), editor.GridRows())
                Assert.NotEqual(steps.Last(), editor.PlanRows())
                steps.Add(editor.PlanRows())
            Next
            ' After the add, the empty row is at 6 and r6, r7 move to 7-8. The indent puts r6 at
            ' level 2 under the new row, and after the outdent, moving row 7 down swaps r6 and r7.
            Assert.Equal({"1:r5", "1:", "1:r6", "1:r7"}, steps(1).Skip(4).Take(4))
            Assert.Equal({"1:r5", "1:", "2:r6", "1:r7"}, steps(2).Skip(4).Take(4))
            Assert.Equal({"1:r5", "1:", "1:r7", "1:r6"}, steps(4).Skip(4).Take(4))
            Assert.Equal(start, steps.Last())

            ' Undo walks back through every recorded step and redo walks forward again, with plan
            ' and grid checked at each.
            For i As Integer = steps.Count - 2 To 0 Step -1
                e.UndoCommand()
                Assert.Equal(steps(i), editor.PlanRows())
                Assert.Equal(steps(i), editor.GridRows())
            Next
            For i As Integer = 1 To steps.Count - 1
                e.RedoCommand()
                Assert.Equal(steps(i), editor.PlanRows())
                Assert.Equal(steps(i), editor.GridRows())
            Next

            ' NodeClear acts on the focused row. Clearing Main, row 4, removes all of its
            ' children.
            editor.PlanGrid.Cell(4, Col.Description).SetFocus()
            e.NodeClear()
            Assert.Equal(0, editor.Plan.RowList(4).RowNodes.Count)
            Assert.Equal(editor.PlanRows(), editor.GridRows())
        End Using
    End Sub

    <Fact>
    Public Sub ClearingAModuleIsUndoneLikeADelete()
        Using editor As New PlanEditor(NumberedPlan(extraMainRows:=2))
            ' Rows 6 and 7 are indented under row 5, which then has two children to clear.
            editor.Editor.NodeMoveRight(6, 2)
            Dim start = editor.PlanRows()
            editor.PlanGrid.Cell(5, Col.Description).SetFocus()
            editor.Editor.NodeClear()
            Assert.Equal(0, editor.Plan.RowList(5).RowNodes.Count)
            ' One undo must restore both children, as undoing a delete would.
            editor.Editor.UndoCommand()
            Assert.Equal(start, editor.PlanRows())
            Assert.Equal(start, editor.GridRows())
        End Using
    End Sub

    <Fact>
    Public Sub ARowSetInPlaceOfAnotherTakesItsPlaceInThePlan()
        Dim plan = NumberedPlan(extraMainRows:=1)
        Dim main = CType(plan.RowNodes(2), RowNode)
        Dim probe As New RowNode With {.Description = "probe"}
        ' Replacing Main's first child through the indexer must set the new row's parent. The grid
        ' built from the plan shows probe in its place, followed by r6 and the top-level r7.
        main.RowNodes(0) = probe
        Assert.Same(main, probe.ParentNode)
        Using editor As New PlanEditor(plan)
            Assert.Equal({"1:probe", "1:r6", "0:r7"}, editor.PlanRows().Skip(4).Take(3))
            Assert.Equal(editor.PlanRows(), editor.GridRows())
        End Using
    End Sub

    <Fact>
    Public Sub TextEditsWithinAPauseUndoAsOneStep()
        Using editor As New PlanEditor(NumberedPlan())
            Dim cell = editor.PlanGrid.Cell(5, Col.Description)
            ' The three edits come in quick succession. After the wait they count as one undo
            ' step, so one undo returns to r5 and leaves nothing else to undo.
            For Each typed In {"o", "op", "open"}
                cell.Text = typed
            Next
            PlanEditor.Wait(600)
            Assert.True(editor.Editor.CanUndo())
            editor.Editor.UndoCommand()
            Assert.Equal(("r5", "r5"), (cell.Text, editor.Plan.RowList(5).Description))
            Assert.False(editor.Editor.CanUndo())
            editor.Editor.RedoCommand()
            Assert.Equal(("open", "open"), (cell.Text, editor.Plan.RowList(5).Description))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedNamesRecordNoUndoStep()
        Using editor As New PlanEditor(), boxes As New ModalBoxes
            Dim grid = editor.PlanGrid
            Dim node = editor.Plan.RowList(5)
            grid.Cell(5, Col.Label).Text = "Init"
            grid.Cell(5, Col.RecordName).Text = "volt"
            PlanEditor.Wait(400)
            ' Row 6's names repeat row 5's and are refused. So the only undo step is row 5's two
            ' edits, which undo clears together and redo restores together.
            grid.Cell(6, Col.Label).Text = "INIT"
            grid.Cell(6, Col.RecordName).Text = "Volt"
            PlanEditor.Wait(400)
            editor.Editor.UndoCommand()
            Assert.Equal(("", ""), (node.Label, node.RecordName))
            editor.Editor.RedoCommand()
            Assert.Equal(("Init", "volt"), (node.Label, node.RecordName))
        End Using
    End Sub

    <Fact>
    Public Sub BackAndForwardThroughSelectionsAndJumpToTheCalledModule()
        Using editor As New PlanEditor()
            Dim grid = editor.PlanGrid
            ' Clicks on rows 5, 8 and 11 build the history. Two steps back reach 5, where nothing
            ' is left behind, and one step forward reaches 8.
            For Each row In {5, 8, 11}
                PlanEditor.Click(grid, row, Col.Description)
            Next
            editor.Editor.BackwardNavigation()
            editor.Editor.BackwardNavigation()
            Assert.Equal(5, grid.ActiveCell.Row)
            Assert.False(editor.Editor.CanBackward())
            editor.Editor.ForwardNavigation()
            Assert.Equal(8, grid.ActiveCell.Row)

            ' Row 17 is labelled Init and row 5 calls it through System Call. JumpCall must select
            ' that label cell, and a step back returns to the calling row.
            grid.Cell(17, Col.Label).Text = "Init"
            grid.Cell(5, Col.CommandType).Text = "System"
            grid.Cell(5, Col.Command).Text = "Call"
            grid.Cell(5, Col.Parameters).Text = "Init # # "
            grid.Cell(5, Col.Description).SetFocus()
            editor.Editor.JumpCall()
            Assert.Equal((17, CInt(Col.Label)), (grid.ActiveCell.Row, grid.ActiveCell.Col))
            editor.Editor.BackwardNavigation()
            Assert.Equal(5, grid.ActiveCell.Row)
        End Using
    End Sub

    <Fact>
    Public Sub JumpCallLandsWhereTheModuleIsAfterARowCommand()
        Using editor As New PlanEditor()
            Dim grid = editor.PlanGrid
            grid.Cell(17, Col.Label).Text = "Blink"
            grid.Cell(5, Col.CommandType).Text = "System"
            grid.Cell(5, Col.Command).Text = "Call"
            grid.Cell(5, Col.Parameters).Text = "Blink # # "
            ' Deleting row 11 moves every later row up by one, so the Blink label set at row 17 is
            ' now at row 16, where JumpCall must land.
            editor.Editor.NodeDel(11, 1)
            grid.Cell(5, Col.Description).SetFocus()
            editor.Editor.JumpCall()
            Assert.Equal((16, CInt(Col.Label)), (grid.ActiveCell.Row, grid.ActiveCell.Col))
        End Using
    End Sub

    <Fact>
    Public Sub RowPanelShowsTheSelectedRowAndEditsFlowBothWays()
        Using editor As New PlanEditor(NumberedPlan())
            Dim panel = editor.RowGrid
            ' The panel shows the selected row in column 2. Panel edits reach the grid and plan,
            ' and grid edits reach the panel.
            PlanEditor.Click(editor.PlanGrid, 6, Col.Description)
            Assert.Equal(("6", "r6"), (panel.Cell(RowNodeGrid.RowNames.LineNumber, 2).Text, panel.Cell(RowNodeGrid.RowNames.Description, 2).Text))

            panel.Cell(RowNodeGrid.RowNames.Description, 2).Text = "from panel"
            Assert.Equal(("from panel", "from panel"), (editor.PlanGrid.Cell(6, Col.Description).Text, editor.Plan.RowList(6).Description))

            editor.PlanGrid.Cell(6, Col.RecordName).Text = "volt"
            Assert.Equal("volt", panel.Cell(RowNodeGrid.RowNames.RecordName, 2).Text)

            ' A click on the panel's Label row shows that field's tip.
            PlanEditor.Click(panel, RowNodeGrid.RowNames.Label, 2)
            Assert.Contains("Module label, unique in the plan", editor.Tips.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PanelEditsAfterAnUndoReachThePlan()
        Using editor As New PlanEditor(NumberedPlan())
            editor.PlanGrid.Cell(5, Col.Description).Text = "open port"
            PlanEditor.Wait(400)
            ' After an undo, a panel edit must still write through to the grid cell and the plan
            ' row.
            editor.Editor.UndoCommand()
            editor.RowGrid.Cell(RowNodeGrid.RowNames.Description, 2).Text = "clone B"
            Assert.Equal(("clone B", "clone B"), (editor.PlanGrid.Cell(5, Col.Description).Text, editor.Plan.RowList(5).Description))
        End Using
    End Sub

    <Fact>
    Public Sub PanelFollowsTheSelectionAfterTypingIntoAnEmptyParametersRow()
        Using editor As New PlanEditor(NumberedPlan())
            Dim panel = editor.RowGrid
            PlanEditor.Click(editor.PlanGrid, 5, Col.Description)
            ' The text is typed into the Parameters row of a row that has no command. The panel
            ' must still follow the next selection.
            panel.Cell(RowNodeGrid.RowNames.Parameters, 2).Text = "x"
            PlanEditor.Click(editor.PlanGrid, 6, Col.Description)
            Assert.Equal(("6", "r6"), (panel.Cell(RowNodeGrid.RowNames.LineNumber, 2).Text, panel.Cell(RowNodeGrid.RowNames.Description, 2).Text))
        End Using
    End Sub

    <Fact>
    Public Sub PanelFollowsTheSelectionAfterTheCommandIsCleared()
        Using editor As New PlanEditor(NumberedPlan())
            Dim panel = editor.RowGrid
            PlanEditor.Click(editor.PlanGrid, 5, Col.Description)
            panel.Cell(RowNodeGrid.RowNames.CommandType, 2).Text = "ComPort"
            panel.Cell(RowNodeGrid.RowNames.Command, 2).Text = "Open_CommPort"
            ' The command is set and then cleared through the panel, and that clears the grid
            ' cell. The panel must still follow the selection to row 6.
            panel.Cell(RowNodeGrid.RowNames.Command, 2).Text = ""
            Assert.Equal("", editor.PlanGrid.Cell(5, Col.Command).Text)
            PlanEditor.Click(editor.PlanGrid, 6, Col.Description)
            Assert.Equal(("6", "r6"), (panel.Cell(RowNodeGrid.RowNames.LineNumber, 2).Text, panel.Cell(RowNodeGrid.RowNames.Description, 2).Text))
        End Using
    End Sub

    <Fact>
    Public Sub AnErrorCodePickedInThePanelIsStoredAsTheCodeAlone()
        Using editor As New PlanEditor(NumberedPlan())
            PlanEditor.Click(editor.PlanGrid, 5, Col.Description)
            ' An error code chosen in the panel is split into code and message, as in the grid.
            PlanEditor.Choose(editor.RowGrid, RowNodeGrid.RowNames.ErrorCode, 2, "E01:Timeout")
            Assert.Equal(("E01", "Timeout"), (editor.Plan.RowList(5).ErrorCode, editor.Plan.RowList(5).ErrorMessage))
            Assert.Equal("E01", editor.PlanGrid.Cell(5, Col.ErrorCode).Text)
        End Using
    End Sub

    <Fact>
    Public Sub PanelTipsFollowTheSelectionAfterAParameterRowIsGone()
        Using editor As New PlanEditor(NumberedPlan())
            Dim panel = editor.RowGrid
            editor.PlanGrid.Cell(5, Col.CommandType).Text = "ComPort"
            editor.PlanGrid.Cell(5, Col.Command).Text = "Open_CommPort"
            PlanEditor.Click(editor.PlanGrid, 5, Col.Description)
            ' The click goes to a parameter row below Parameters that Open_CommPort adds. Row 6
            ' has no command, so that row is gone once it is selected, and a click on Label must
            ' still bold its name and show its tip.
            PlanEditor.Click(panel, RowNodeGrid.RowNames.Parameters + 2, 2)
            PlanEditor.Click(editor.PlanGrid, 6, Col.Description)
            PlanEditor.Click(panel, RowNodeGrid.RowNames.Label, 2)
            Assert.True(panel.Cell(RowNodeGrid.RowNames.Label, 1).FontBold)
            Assert.Contains("Module label, unique in the plan", editor.Tips.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ParametersRowOfACommandWithNoParametersShowsItsName()
        Using editor As New PlanEditor(NumberedPlan())
            editor.PlanGrid.Cell(5, Col.CommandType).Text = "System"
            ' Stop takes no parameters, so the tip for the Parameters row shows the field name.
            editor.PlanGrid.Cell(5, Col.Command).Text = "Stop"
            PlanEditor.Click(editor.PlanGrid, 5, Col.Description)
            PlanEditor.Click(editor.RowGrid, RowNodeGrid.RowNames.Parameters, 2)
            Assert.Contains("Parameters", editor.Tips.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ModuleLabelsAndRecordNamesAreUniqueIgnoringCase()
        Using editor As New PlanEditor(), boxes As New ModalBoxes
            Dim grid = editor.PlanGrid
            grid.Cell(5, Col.Label).Text = "Init"
            ' INIT and Volt repeat row 5's names when case is ignored. Each is refused with a
            ' message naming row 5, the cells stay empty and row 6 stays a flow row.
            grid.Cell(6, Col.Label).Text = "INIT"
            Assert.Equal("", grid.Cell(6, Col.Label).Text)
            Assert.Equal(RowNode.RowTypeEnum.Flow, editor.Plan.RowList(6).RowType)

            grid.Cell(5, Col.RecordName).Text = "volt"
            grid.Cell(6, Col.RecordName).Text = "Volt"
            Assert.Equal(("", ""), (grid.Cell(6, Col.RecordName).Text, editor.Plan.RowList(6).RecordName))
            Assert.Equal({"标签名称[INIT]已存在于5行，请重新输入！", "记录名称[Volt]已存在于5行，请重新输入！"}, boxes.Messages)

            ' Clearing row 5's label turns it back into a flow row and frees the name for row 6.
            grid.Cell(5, Col.Label).Text = ""
            Assert.Equal(RowNode.RowTypeEnum.Flow, editor.Plan.RowList(5).RowType)
            grid.Cell(6, Col.Label).Text = "Init"
            Assert.Equal(RowNode.RowTypeEnum.Module, editor.Plan.RowList(6).RowType)
        End Using
    End Sub

    <Fact>
    Public Sub FixedModulesCannotBeDeletedMovedOrDisabled()
        Using editor As New PlanEditor(NumberedPlan()), boxes As New ModalBoxes
            Dim start = editor.PlanRows()
            ' Rows 4 and 7 are fixed modules. The delete gives the only message, the three moves
            ' are refused without one, and no undo step is recorded.
            editor.Editor.NodeDel(4, 1)
            editor.Editor.NodeMoveDown(4, 1)
            editor.Editor.NodeMoveUp(7, 1)
            editor.Editor.NodeMoveRight(7, 1)
            Assert.Equal({"当前级别节点不允许删除"}, boxes.Messages)
            Assert.Equal(start, editor.PlanRows())
            Assert.Equal(start, editor.GridRows())
            Assert.False(editor.Editor.CanUndo())

            ' Action can still be toggled on a fixed module, and the cell shows 1 when it is set.
            PlanEditor.Click(editor.PlanGrid, 4, Col.Action)
            Assert.Equal("1", editor.PlanGrid.Cell(4, Col.Action).Text)
            Assert.True(editor.Plan.RowList(4).Action)
        End Using
    End Sub

    <Fact>
    Public Sub AFixedModuleAfterAStepIsNotIndented()
        Dim plan = NumberedPlan()
        ' The appended FixedModule becomes row 6, right after the flow row at 5. Indenting it
        ' under that row is refused with a message.
        CType(plan.RowNodes(2), RowNode).AddNode(New RowNode With {.RowType = RowNode.RowTypeEnum.FixedModule, .Description = "fixed"})
        Using editor As New PlanEditor(plan), boxes As New ModalBoxes
            Dim start = editor.PlanRows()
            editor.Editor.NodeMoveRight(6, 1)
            Assert.Equal({"当前选择节点不允许修改级别"}, boxes.Messages)
            Assert.Equal(start, editor.PlanRows())
        End Using
    End Sub

    <Fact>
    Public Sub MovesPastTheFirstOrLastSiblingDoNothing()
        Using editor As New PlanEditor(NumberedPlan(extraMainRows:=1))
            Dim start = editor.PlanRows()
            ' Row 5 is Main's first child, 6 its last, 19 the plan's last row and 3 already at the
            ' top level. Each move does nothing and records no undo step.
            editor.Editor.NodeMoveUp(5, 1)
            editor.Editor.NodeMoveDown(6, 1)
            editor.Editor.NodeMoveDown(19, 1)
            editor.Editor.NodeMoveLeft(3, 1)
            Assert.Equal(start, editor.PlanRows())
            Assert.Equal(start, editor.GridRows())
            Assert.False(editor.Editor.CanUndo())
        End Using
    End Sub
End Class
