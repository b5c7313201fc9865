Imports UTS_Core.UTSModule.Test

''' <summary>
''' The test record view on a stand-in grid, fed by the tester's events as a host feeds it.
''' </summary>
<Collection("Ui")>
Public Class TestRecordGridTests

    <Fact>
    Public Sub RecordViewShowsEachExecutedRowAndCanShowOnlyRecordRows()
        ' The grid gets data only from TestNodeCompleted, which hands each finished row and its
        ' return to UpdateTestRecord, as a host wires it.
        Dim station = LoadStation("FullTest.xml")
        Dim tester = UtsTester.CreateTester()
        Dim grid As New FlexCell.Grid
        Dim view As New TestRecordGrid With {.Grid = grid, .StationPlan = Plan(station)}
        Dim update = Sub(sender As Object, e As TestNodeCompletedEventArgs) view.UpdateTestRecord(e.Node, e.TestReturn)
        AddHandler tester.TestNodeCompleted, update
        Try
            tester.TestNode(PlanRow(station, "Main"))
        Finally
            ' The handler is removed in Finally, so the tester stops feeding this grid even if the
            ' run throws.
            RemoveHandler tester.TestNodeCompleted, update
        End Try

        Dim cell = Function(row As Integer, col As TestRecordGrid.ColNames) grid.Cell(row, col).Text
        ' Row 0 sits above three step rows: read SN, platform and value.
        Assert.Equal(4, grid.Rows)
        Assert.Equal({"read SN", "DUT_SN", "SN6001"}, {cell(1, TestRecordGrid.ColNames.Description), cell(1, TestRecordGrid.ColNames.Record), cell(1, TestRecordGrid.ColNames.Result)})
        Assert.Equal({"platform", "True", "True", "True"}, {cell(2, TestRecordGrid.ColNames.Description), cell(2, TestRecordGrid.ColNames.Lower), cell(2, TestRecordGrid.ColNames.Upper), cell(2, TestRecordGrid.ColNames.Result)})
        Assert.Equal({"Value", "6"}, {cell(3, TestRecordGrid.ColNames.Record), cell(3, TestRecordGrid.ColNames.Result)})

        ' After a run, only rows that record a value are shown, so the platform check, which has
        ' only limits, stays hidden until ShowAllRows.
        Assert.Equal({True, False, True}, {grid.Row(1).Visible, grid.Row(2).Visible, grid.Row(3).Visible})
        view.ShowAllRows()
        Assert.True(grid.Row(2).Visible)
        view.ShowRecordRows()
        Assert.False(grid.Row(2).Visible)
    End Sub

    <Fact>
    Public Sub APlanWithoutCustomModulesKeepsNoneOfThePreviousPlans()
        Dim view As New TestRecordGrid With {.Grid = New FlexCell.Grid, .StationPlan = Plan(LoadStation("Control.xml"))}
        Assert.NotNull(view.GetModule("Add"))
        ' A new StationPlan rebuilds the module lookup, so "Add" from Control.xml is gone once
        ' FullTest.xml, which has no custom modules, is set.
        view.StationPlan = Plan(LoadStation("FullTest.xml"))
        Assert.Null(view.GetModule("Add"))
    End Sub
End Class
