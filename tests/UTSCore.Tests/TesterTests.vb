Imports System.Threading
Imports UTS_Core.UTSModule.DbConnect
Imports UTS_Core.UTSModule.DbTableModel.Customer
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.Test

''' <summary>
''' The runner: full and debug runs of a plan loaded from its XML, retries and fail modes, control
''' rows, variables and calls, through UtsTester as the program drives it.
''' </summary>
<Collection("Ui")>
Public Class TesterTests
    Inherits TestDbs

    ''' <summary>
    ''' Writes down what the tester raises, one line an event, from whichever thread runs the test.
    ''' </summary>
    Private Class TesterLog
        Implements IDisposable
        Private ReadOnly _tester As UtsTester
        Private ReadOnly _lines As New List(Of String)
        ''' <summary>
        ''' The test thread waits on this for each pause raised on the run thread; each Set releases
        ''' exactly one WaitOne.
        ''' </summary>
        Public ReadOnly Paused As New AutoResetEvent(False)
        ''' <summary>
        ''' Both counts are overwritten from each TestCountChanged, so they hold the tester's
        ''' running totals, not counts kept by this log.
        ''' </summary>
        Public PassCount, FailCount As Integer

        Public Sub New(tester As UtsTester)
            _tester = tester
            AddHandler tester.TestStart, AddressOf OnStart
            AddHandler tester.TestNodeCompleted, AddressOf OnCompleted
            AddHandler tester.TestNodeResultChanged, AddressOf OnTry
            AddHandler tester.TestProgressChanged, AddressOf OnProgress
            AddHandler tester.TestPass, AddressOf OnPass
            AddHandler tester.TestFail, AddressOf OnFail
            AddHandler tester.TestEnd, AddressOf OnEnd
            AddHandler tester.TestCountChanged, AddressOf OnCount
            AddHandler tester.TestPause, AddressOf OnPause
        End Sub

        ''' <summary>
        ''' The lock is needed because a debug run raises events on its own thread while the test
        ''' thread reads the lines.
        ''' </summary>
        Private Sub Add(line As String)
            SyncLock _lines
                _lines.Add(line)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Taking a copy and clearing means each call returns only the events since the previous
        ''' call.
        ''' </summary>
        Public Function Lines() As List(Of String)
            SyncLock _lines
                Dim copy = _lines.ToList()
                _lines.Clear()
                Return copy
            End SyncLock
        End Function

        Private Shared Function Name(node As RowNode) As String
            ' A row is logged by its Description, or by its Label when the description is empty.
            Return If(String.IsNullOrEmpty(node.Description), node.Label, node.Description)
        End Function

        Private Sub OnStart(sender As Object, e As EventArgs)
            Add("Start")
        End Sub
        Private Sub OnCompleted(sender As Object, e As TestNodeCompletedEventArgs)
            Add($"Done {Name(e.Node)} {e.TestReturn.ExecuteResult}")
        End Sub
        Private Sub OnTry(sender As Object, e As TestNodeResultChangedEventArgs)
            Add($"Try {Name(e.Node)}")
        End Sub
        Private Sub OnProgress(sender As Object, e As TestProgressChangedEventArgs)
            Add($"Progress {Math.Round(e.Percent)}")
        End Sub
        Private Sub OnPass(sender As Object, e As EventArgs)
            Add("Pass")
        End Sub
        Private Sub OnFail(sender As Object, e As TestFailEventArgs)
            Add($"Fail {Name(e.Node)}")
        End Sub
        Private Sub OnEnd(sender As Object, e As TestEndEventArgs)
            Add($"End {e.TestResult.TestResult}")
        End Sub
        Private Sub OnCount(sender As Object, e As TestCountChangedEventArgs)
            PassCount = e.PassCount
            FailCount = e.FailCount
        End Sub
        Private Sub OnPause(sender As Object, e As TestPauseEventArgs)
            Add($"Pause {Name(e.Node)}")
            Paused.Set()
        End Sub

        ''' <summary>
        ''' The same handlers are removed so that later runs of the tester write nothing to this
        ''' log.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler _tester.TestStart, AddressOf OnStart
            RemoveHandler _tester.TestNodeCompleted, AddressOf OnCompleted
            RemoveHandler _tester.TestNodeResultChanged, AddressOf OnTry
            RemoveHandler _tester.TestProgressChanged, AddressOf OnProgress
            RemoveHandler _tester.TestPass, AddressOf OnPass
            RemoveHandler _tester.TestFail, AddressOf OnFail
            RemoveHandler _tester.TestEnd, AddressOf OnEnd
            RemoveHandler _tester.TestCountChanged, AddressOf OnCount
            RemoveHandler _tester.TestPause, AddressOf OnPause
        End Sub
    End Class

    <Fact>
    Public Sub FullTestRunsSetupOnceThenMainAndPassOrFail()
        Dim station = LoadStation("FullTest.xml")
        Dim tester = UtsTester.CreateTester()
        Using log As New TesterLog(tester)
            tester.StartTest()
            Dim lines = log.Lines()
            ' Try lines are left out so that only completions, progress and the verdict are
            ' compared; progress is rounded, so 1/3 and 2/3 show as 33 and 67.
            Assert.Equal({"Start", "Progress 0", "Done setup step True", "Done Setup Module True",
                          "Progress 33", "Done read SN True", "Progress 67", "Done platform True", "Done value True",
                          "Done Main Module True", "Done pass step True", "Done Pass Module True", "Pass", "Progress 100", "End Pass"},
                         lines.Where(Function(l) Not l.StartsWith("Try")))
            Assert.Equal("SN6001", tester.TestResult.DUT_SN)
            Assert.Equal("6", tester.TestResult.CustomRecord("Value"))
            Dim passes = log.PassCount, fails = log.FailCount

            ' Editing the loaded plan row changes the next run directly; setup is not repeated,
            ' because it ran in the first run.
            PlanRow(station, "platform").Parameters(0).Value = "False"
            tester.StartTest()
            lines = log.Lines()
            Assert.DoesNotContain("Done setup step True", lines)
            Assert.Contains("Done fail step True", lines)
            Assert.DoesNotContain("Done pass step True", lines)
            ' The Fail event names the failing row and comes just before the final "Progress 100"
            ' and "End Fail".
            Assert.Equal("Fail platform", lines(lines.Count - 3))
            Assert.Equal({"Progress 100", "End Fail"}, lines.Skip(lines.Count - 2))
            Assert.Equal(TestResult.TestResultEnum.Fail, tester.TestResult.TestResult)
            Assert.Same(PlanRow(station, "platform"), tester.TestResult.FailSteps.Single())
            Assert.Equal("E101", tester.TestResult.ErrCode)
            ' The failed run added exactly one fail and no pass to the tester's totals.
            Assert.Equal((passes, fails + 1), (log.PassCount, log.FailCount))

            ' RerunSetupModule only marks setup for the next StartTest, which then runs the setup
            ' step again.
            tester.RerunSetupModule()
            tester.StartTest()
            Assert.Contains("Done setup step True", log.Lines())
            Assert.Equal(7, tester.TestResult.UserID)
        End Using
    End Sub

    <Fact>
    Public Sub FinishedRunIsSavedToTheStationsTestLog()
        Dim station = LoadStation("FullTest.xml")
        station.ParentProject.Index = 905
        station.StationID = 1
        station.SnListOrder = 2
        ' The test log table must exist on both sides before saving, because one SaveTestLog call
        ' writes the row to the remote uts_customer table and to the local SQLite file.
        Dim tbName = TestLogTable.TableName(905, 1)
        Remote(TestLogTable.CreateTableString("uts_customer", tbName))
        DbConnector.UtsCreateTestLogTableToLocal(905, 1)
        station.Packet.FileName = "TP_905_1.uts"
        Dim tester = UtsTester.CreateTester()
        tester.ProcessStation = station
        tester.StartTest()
        DbConnector.SaveTestLog(tbName, station, tester.TestResult)
        Assert.Equal("6", Remote($"Select Value From uts_customer.{tbName} Where DUT_SN = 'SN6001'"))
        Assert.Equal("6", Local($"Select Value From {tbName} Where DUT_SN = 'SN6001'"))
    End Sub

    <Fact>
    Public Sub DebugRunPausesStepsContinuesAndExits()
        Dim station = LoadStation("FullTest.xml")
        PlanRow(station, "read SN").Pause = True
        Dim tester = UtsTester.CreateTester()
        Using log As New TesterLog(tester), boxes As New ModalBoxes
            ' A debug run blocks at each pause until the test thread calls StepTest, ContinueTest
            ' or ExitTest, so it needs its own thread.
            Dim run As New Thread(AddressOf tester.StartDebugTest)
            run.Start()
            ' Every wait and join is bounded at 5000 ms, so a tester that never pauses or never
            ' ends fails the test instead of hanging it.
            Assert.True(log.Paused.WaitOne(5000))
            Assert.Equal("Pause read SN", log.Lines().Last())
            ' StepTest runs the paused row and then pauses at the next one, platform, although
            ' only read SN has Pause set.
            tester.StepTest()
            Assert.True(log.Paused.WaitOne(5000))
            Assert.Equal({"Done read SN True", "Pause platform"}, log.Lines().Where(Function(l) Not l.StartsWith("Try") AndAlso Not l.StartsWith("Progress")))
            ' ContinueTest runs the rest without pausing, so the thread ends with End Pass.
            tester.ContinueTest()
            Assert.True(run.Join(5000))
            Assert.Equal("End Pass", log.Lines().Last())

            ' A second debug run on the same tester pauses at read SN again, because the row's
            ' Pause flag is still set.
            run = New Thread(AddressOf tester.StartDebugTest)
            run.Start()
            Assert.True(log.Paused.WaitOne(5000))
            ' ExitTest ends the run at the pause: neither value nor the fail step runs, yet the
            ' result is Fail, and the run shows one message box.
            tester.ExitTest()
            Assert.True(run.Join(5000))
            Dim lines = log.Lines()
            Assert.DoesNotContain("Done value True", lines)
            Assert.DoesNotContain("Done fail step True", lines)
            Assert.Equal("End Fail", lines.Last())
            Assert.Single(boxes.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub FailingRowIsRetriedAndFailModeDecidesWhetherTheModuleGoesOn()
        Dim station = LoadStation("Retry.xml")
        Dim tester = UtsTester.CreateTester()
        Dim main = PlanRow(station, "Main")
        Using log As New TesterLog(tester)
            ' In StepFail mode the failing row is tried three times, then the module stops, so
            ' "after" never runs.
            tester.TestFailMode = UtsTester.TestFailModeEnum.StepFail
            Assert.False(tester.TestNode(main).ExecuteResult)
            Dim lines = log.Lines()
            Assert.Equal(3, lines.Where(Function(l) l = "Try failing").Count())
            Assert.DoesNotContain("Done after True", lines)

            ' In AllFail mode the module goes on past the failure, so "after" runs, but Main still
            ' returns False; StepFail is set again because other tests use this tester.
            tester.TestFailMode = UtsTester.TestFailModeEnum.AllFail
            Assert.False(tester.TestNode(main).ExecuteResult)
            Assert.Contains("Done after True", log.Lines())
            tester.TestFailMode = UtsTester.TestFailModeEnum.StepFail
        End Using
    End Sub

    <Fact>
    Public Sub AllFailRunOfSelectedRowsFailsWhenAnEarlierRowFails()
        Dim station = LoadStation("Retry.xml")
        Dim tester = UtsTester.CreateTester()
        tester.TestFailMode = UtsTester.TestFailModeEnum.AllFail
        ' A list of rows, the children of Main, and a run from a given row: each ends Fail in
        ' AllFail mode, because "failing" fails even though "after" passes.
        tester.TestNodes({PlanRow(station, "failing"), PlanRow(station, "after")})
        Assert.Equal(TestResult.TestResultEnum.Fail, tester.TestResult.TestResult)
        tester.TestChildNodes(PlanRow(station, "Main").RowNodes)
        Assert.Equal(TestResult.TestResultEnum.Fail, tester.TestResult.TestResult)
        tester.TestBeginWithNode(PlanRow(station, "failing"))
        Assert.Equal(TestResult.TestResultEnum.Fail, tester.TestResult.TestResult)
        tester.TestFailMode = UtsTester.TestFailModeEnum.StepFail
    End Sub

    <Fact>
    Public Sub ControlRowsVariablesAndCallOfACustomModule()
        Dim station = LoadStation("Control.xml")
        Dim tester = UtsTester.CreateTester()
        Assert.True(tester.TestNode(PlanRow(station, "Main")).ExecuteResult)
        Dim records = tester.TestResult.CustomRecord
        Assert.Equal("elseif", records("branch"))
        Assert.Equal("3", records("i"))
        Assert.Equal("7", records("sum"))
    End Sub

    <Fact>
    Public Sub IfAndWhileRowsOfACalledModuleReadItsVariables()
        Dim station = LoadStation("Control.xml")
        Dim tester = UtsTester.CreateTester()
        ' Channels calls a module whose If and While rows read the variables the call passes in,
        ' giving pick1 "then", pick3 "else" and k "3".
        Assert.True(tester.TestNode(PlanRow(station, "Channels")).ExecuteResult)
        Dim records = tester.TestResult.CustomRecord
        Assert.Equal({"then", "else", "3"}, {records("pick1"), records("pick3"), records("k")})
    End Sub

    <Fact>
    Public Sub BracesNameVariablesDoubledOpenBraceIsLiteralAndUnknownNamesAreEmpty()
        Dim tester = UtsTester.CreateTester()
        ' The reset empties CustomRecord before ExecutePlan writes into it.
        tester.TestResult.ResetTestResult()
        Dim node As New RowNode With {.CommandType = "Converter", .Command = "GetString", .RecordName = "r{X}",
                                      .SaveToDb = True, .Description = "D{X}{{"}
        ' With X = 5, "{X}" becomes 5, "{{" becomes "{" (so "{{b}" gives "{b}"), a lone "}" stays,
        ' "{unknown}" becomes empty, and the unclosed "{abc" is dropped, giving "V=5 {b} } |".
        node.Parameters.Add(New UTSModule.Production.TestCmdParam With {.Value = "V={X} {{b} } {unknown}|{abc"})
        ' The dictionary supplies the variables for this one call only.
        Dim ret = tester.ExecutePlan(node, New Dictionary(Of String, String) From {{"X", "5"}})
        Assert.Equal("V=5 {b} } |", ret.RecordValue)
        ' The record name is expanded too, so "r{X}" stores the value under "r5".
        Assert.Equal("V=5 {b} } |", tester.TestResult.CustomRecord("r5"))
        ' The description follows the same rules: "D{X}{{" becomes "D5{".
        Assert.Equal("D5{", node.Desc4Record)
    End Sub

    <Fact>
    Public Sub ARunFromAStepReportsProgressThroughItsModule()
        Dim station = LoadStation("FullTest.xml")
        Dim tester = UtsTester.CreateTester()
        Using log As New TesterLog(tester)
            tester.TestBeginWithNode(PlanRow(station, "read SN"))
            ' Progress counts through the module that holds the starting row, not through the
            ' whole plan: starting at read SN gives 50 and then 100.
            Assert.Equal({"Progress 50", "Progress 100"}, log.Lines().Where(Function(l) l.StartsWith("Progress")))
        End Using
    End Sub
End Class
