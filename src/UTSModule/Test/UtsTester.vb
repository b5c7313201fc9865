' Runs a station's test plan as a tree of RowNode rows and reports what happens through events.
' One shared tester indexes the plan's top-level modules by label. Every entry point (full run,
' single node, run from a node, node lists) resets the per-run state and then calls ExecutePlan,
' which sends each node to the module, control (If/While) or flow handler. A flow node builds a
' TestCommand, replaces {name} placeholders from local, user and built-in variables, and runs it
' with retries; a value saved under a RecordName becomes a user variable for later placeholders.
' Pause, step, continue and exit requests only set flags that the running test polls, and a
' background thread raises elapsed-time events every 100 ms while the test stopwatch runs.
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.DbConnect
Imports UTS_Core.UTSModule.Test.Command
Imports UTS_Core.UTSModule.Test.StatusMonitor
Imports UTS_Core.UTSModule.Test.StatusMonitor.TestStatusMonitor


Namespace UTSModule.Test
    Public Class UtsTester
        ''' <summary>
        ''' Private so that CreateTester is the only way to get an instance. It starts the timer
        ''' thread once, so that thread exists for the lifetime of the single tester.
        ''' </summary>
        Private Sub New()
            _testResult = New TestResult()
            ' Product name and version are joined with no separator between them.
            _testResult.AppName = Application.ProductName & Application.ProductVersion
            _testResult.ServiceID = CInt(UtsRegistry.DataServiceIndex)
            _testModules = New Dictionary(Of String, RowNode)
            _customModules = New Dictionary(Of String, RowNode)
            _testWatch = New Stopwatch
            _stepWatch = New Stopwatch
            _exitTest = False
            ' Goes through the property setter, so it writes the shared TestStatusMonitor state as
            ' well as this instance's view of it.
            TestStatus = TestStatusMonitor.TestStatusEnum.WaitForTest
            TestFailMode = TestFailModeEnum.StepFail
            ' Background thread, so it does not keep the process alive. Its loop only ends if
            ' _testWatch becomes Nothing, and because _testWatch is ReadOnly and set here, the
            ' thread keeps polling for as long as the process runs.
            _timeThread = New Threading.Thread(AddressOf TestTime)
            _timeThread.IsBackground = True
            _timeThread.Start()
        End Sub
        ''' <summary>
        ''' 启用Debug模式
        ''' </summary>
        ''' <returns></returns>
        Public Property DebugMode As Boolean
            Get
                Return _DebugMode
            End Get
            Set(value As Boolean)
                _DebugMode = value
            End Set
        End Property
        Private _DebugMode As Boolean
        ''' <summary>
        ''' No backing field of its own: reads and writes go to the shared
        ''' TestStatusMonitor.TestStatus, so other code that watches the monitor sees every change
        ''' made here. StepTest, ContinueTest and ExitTest ignore requests unless this reads
        ''' Testing.
        ''' </summary>
        Public Property TestStatus As TestStatusMonitor.TestStatusEnum
            Get
                Return TestStatusMonitor.TestStatus
            End Get
            Set(value As TestStatusMonitor.TestStatusEnum)
                TestStatusMonitor.TestStatus = value
            End Set
        End Property
        ''' <summary>
        ''' 获取测试结果
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property TestResult As TestResult
            Get
                Return _testResult
            End Get
        End Property
        ''' <summary>
        ''' 获取当前正在调试的Fixed模块
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property TestFiexdModule As StationTestPlan.FixedModuleEnum
            Get
                Return _testFixedModule
            End Get
        End Property
        ''' <summary>
        ''' 设置或获取测试失败的模式
        ''' </summary>
        ''' <returns></returns>
        Public Property TestFailMode As TestFailModeEnum
            Get
                Return _TestFailMode
            End Get
            Set(value As TestFailModeEnum)
                _TestFailMode = value
            End Set
        End Property
        Private _TestFailMode As TestFailModeEnum
        ''' <summary>
        ''' Set by ExecutePlan, and only while TestStatus is Testing. After a run it holds the last
        ''' node entered, which the run methods report as the failing step.
        ''' </summary>
        Private _testNode As RowNode
        ''' <summary>
        ''' Starts as None and goes back to None after each ExecuteFixedModule call.
        ''' </summary>
        Private _testFixedModule As StationTestPlan.FixedModuleEnum = StationTestPlan.FixedModuleEnum.None
        Private ReadOnly _testWatch As New Stopwatch
        Private ReadOnly _stepWatch As New Stopwatch
        ''' <summary>
        ''' Running totals for the whole lifetime of the tester. They are only ever incremented, and
        ''' each run method sends them with TestCountChanged or adds to them.
        ''' </summary>
        Private _testPassCount, _testFailCount As Integer
        ''' <summary>
        ''' Lets TestFunction skip the Setup module after it has passed once. It is cleared again by
        ''' RerunSetupModule, by assigning ProcessStation, and when the station plan is saved.
        ''' </summary>
        Private _setupModuleExecuted As Boolean
        ''' <summary>
        ''' True while ExecutePlan is waiting in its pause loop. It stops TestPause from being
        ''' raised more than once for the same wait.
        ''' </summary>
        Private _nodePaused As Boolean
        ''' <summary>
        ''' Release signal for the pause loop. StepTest, ContinueTest and ExitTest set it, and
        ''' ExecutePlan clears it once the node goes ahead.
        ''' </summary>
        Private _exitPaused As Boolean
        ''' <summary>
        ''' When true, every node pauses in debug mode, not only nodes marked Pause. StepTest sets
        ''' it so that execution stops again at the next node.
        ''' </summary>
        Private _nextPause As Boolean
        ''' <summary>
        ''' Top-level FixedModule and Module rows keyed by their label. Fixed modules are looked up
        ''' by the enum member's name, so a label has to match that name exactly.
        ''' </summary>
        Private ReadOnly _testModules As Dictionary(Of String, RowNode)
        ''' <summary>
        ''' Modules found under the top-level row labelled Custom, keyed by their label. GetModule
        ''' and GetCustomModuleName read from here.
        ''' </summary>
        Private ReadOnly _customModules As Dictionary(Of String, RowNode)
        Private ReadOnly _testResult As TestResult
        ''' <summary>
        ''' Cooperative stop flag. ExecutePlan, the module, control and flow loops and the list
        ''' walkers check it between steps and return an exit result; a command that is already
        ''' running is left to finish.
        ''' </summary>
        Private _exitTest As Boolean
        Private ReadOnly _timeThread As Threading.Thread
        ''' <summary>
        ''' Makes the next TestFunction run the Setup module again before Main, even if Setup
        ''' already passed.
        ''' </summary>
        Public Sub RerunSetupModule()
            _setupModuleExecuted = False
        End Sub
        ''' <summary>
        ''' 主进程模块
        ''' </summary>
        ''' <returns></returns>
        Public Property ProcessStation As ProcessStation
            Get
                Return _processStation
            End Get
            Set(value As ProcessStation)
                _processStation = value
                _setupModuleExecuted = False
                UpdateTestModule(_processStation.Packet.StationPlan.RowNodes)
                _testResult.TestPlan = _processStation.Packet.FileName
            End Set
        End Property
        ''' <summary>
        ''' Lock object for the double-checked creation in CreateTester.
        ''' </summary>
        Private Shared ReadOnly InitLock As New Object
        ''' <summary>
        ''' Lazy singleton. The first check outside the lock avoids taking the lock once the
        ''' instance exists, and the second check inside the lock stops two threads that raced past
        ''' the first check from each building a tester.
        ''' </summary>
        Public Shared Function CreateTester() As UtsTester
            If _tester Is Nothing Then
                SyncLock InitLock
                    Threading.Thread.MemoryBarrier()
                    If _tester Is Nothing Then _tester = New UtsTester()
                End SyncLock
            End If
            Return _tester
        End Function
        ''' <summary>
        ''' Variables saved during the current run under each node's RecordName. Each run method
        ''' clears them at the start, except ExecuteFixedModule when called directly.
        ''' </summary>
        Private ReadOnly _userVar As New Dictionary(Of String, String)
        Private ReadOnly _globalVar As New Dictionary(Of String, String)
        Private _processStation As ProcessStation
        Private Shared _tester As UtsTester
        ''' <summary>
        ''' The progress window: ExecuteFlowNode reports progress only for nodes whose RowListIndex
        ''' lies strictly between the start and end index, as a share of _testCount.
        ''' </summary>
        Private _startTestIndex As Integer
        Private _endTestIndex As Integer
        Private _testCount As Integer
        ''' <summary>
        ''' 获取模块
        ''' </summary>
        ''' <param name="name">模块名称</param>
        ''' <returns></returns>
        Public Function GetModule(name As String) As RowNode
            ' Returns Nothing rather than throwing when the name is not one of the modules found
            ' under the Custom row.
            If Not _customModules.ContainsKey($"{name}") Then
                Return Nothing
            End If
            Return _customModules($"{name}")
        End Function
        ''' <summary>
        ''' 获取Fixed模块
        ''' </summary>
        ''' <param name="name">模块名称</param>
        ''' <returns></returns>
        Public Function GetFixedModule(name As StationTestPlan.FixedModuleEnum) As RowNode
            ' The enum value is turned into its name and used as a label key, so a fixed module
            ' whose row has another label is not found here.
            If Not _testModules.ContainsKey($"{name}") Then
                Return Nothing
            End If
            Return _testModules($"{name}")
        End Function
        ''' <summary>
        ''' Polls every 100 ms and raises TestTimeChanged only while the test stopwatch is running.
        ''' Handlers are therefore called on this background thread, not on the thread that runs the
        ''' test.
        ''' </summary>
        Private Sub TestTime()
            While _testWatch IsNot Nothing
                If _testWatch.IsRunning Then RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
                Threading.Thread.Sleep(100)
            End While
        End Sub
        ''' <summary>
        ''' 开始测试整个流程
        ''' </summary>
        Public Sub StartTest()
            ' Normal production run: debug mode is switched off, so node Pause flags and step
            ' requests have no effect. TestEnd is raised even when Setup fails and TestFunction
            ' returns early.
            _userVar.Clear()
            _testResult.ResetTestResult()
            ' Must be cleared before TestFunction starts, because ExecutePlan reads DebugMode on
            ' every node to decide whether to pause.
            DebugMode = False
            _exitTest = False
            RaiseEvent TestStart(Me, New EventArgs())
            RaiseEvent TestProgressChanged(Me, New TestProgressChangedEventArgs(0))
            TestFunction()
            RaiseEvent TestProgressChanged(Me, New TestProgressChangedEventArgs(100))
            RaiseEvent TestEnd(Me, New TestEndEventArgs(_testResult))
        End Sub
        ''' <summary>
        ''' 调试模式下开始测试
        ''' </summary>
        Public Sub StartDebugTest()
            ' Same sequence as StartTest, except that DebugMode is on, so nodes marked Pause, and
            ' StepTest requests, stop execution in ExecutePlan.
            DebugMode = True
            _exitTest = False
            _userVar.Clear()
            _testResult.ResetTestResult()
            RaiseEvent TestStart(Me, New EventArgs())
            RaiseEvent TestProgressChanged(Me, New TestProgressChangedEventArgs(0))
            TestFunction()
            RaiseEvent TestProgressChanged(Me, New TestProgressChangedEventArgs(100))
            RaiseEvent TestEnd(Me, New TestEndEventArgs(_testResult))
        End Sub
        ''' <summary>
        ''' 编辑状态发生变化
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Public Sub StationEditStatusChanged(sender As Object, e As StationEditStatusChangedEventArgs)
            ' Only a save reloads the plan. Edits that are not yet saved do not change the modules
            ' the tester runs.
            If e.Status = StationEditStatusMonitor.StationEditStatusEnum.Saved Then
                UpdateTestModule(_processStation.Packet.StationPlan.RowNodes)
                _setupModuleExecuted = False
            End If
        End Sub
        ''' <summary>
        ''' 更新测试模块
        ''' </summary>
        ''' <param name="rowNodes"></param>
        Public Sub UpdateTestModule(rowNodes As RowNodeCollection)
            ' Both indexes are cleared first, so modules that were removed from the plan do not
            ' remain from an earlier load.
            _testModules.Clear()
            _customModules.Clear()
            GetTestModule(_testModules, rowNodes)
        End Sub
        ''' <summary>
        ''' Scans only the given level of nodes, without going into module bodies, except under the
        ''' row labelled Custom, whose children fill _customModules. With a duplicate label the
        ''' first row wins. If there are several Custom rows, the later one replaces the earlier
        ''' set.
        ''' </summary>
        Private Sub GetTestModule(modules As Dictionary(Of String, RowNode), nodes As RowNodeCollection)
            For Each node As RowNode In nodes
                If node.RowType = RowNode.RowTypeEnum.FixedModule OrElse node.RowType = RowNode.RowTypeEnum.Module Then
                    ' Rows with no label cannot be used as keys, so they are left out and cannot
                    ' be found by name.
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
        ''' 获取自定义模块名称
        ''' </summary>
        ''' <returns></returns>
        Public Function GetCustomModuleName() As String()
            Return _customModules.Keys.ToArray
        End Function
        ''' <summary>
        ''' 执行Fixed模块
        ''' </summary>
        ''' <param name="moduleName">Fixed模块名</param>
        ''' <returns></returns>
        Public Function ExecuteFixedModule(moduleName As StationTestPlan.FixedModuleEnum) As TestCommandReturn
            ' Set before running so that TestFiexdModule shows the module while it runs. It is
            ' reset in both branches.
            _testFixedModule = moduleName
            If _testModules.ContainsKey(moduleName.ToString) Then
                Dim fm = _testModules(moduleName.ToString)
                ' Clears the retry mark left by an earlier run. ExecuteModuleNode sets IsRetry to
                ' True on the module when it finishes.
                fm.IsRetry = False
                Dim ret = ExecutePlan(fm)
                _testFixedModule = StationTestPlan.FixedModuleEnum.None
                Return ret
            Else
                ' A missing module gives a failed result with a message instead of an exception.
                ' Callers like TestFunction then treat it like a failed module.
                Dim ret = New TestCommandReturn
                ret.ExecuteResult = False
                ret.ExecuteResultTipString = $"未搜索到[{moduleName}]模块"
                _testFixedModule = StationTestPlan.FixedModuleEnum.None
                Return ret
            End If
        End Function
        Private Function GetExitTestReturn() As TestCommandReturn
            Dim ret As New TestCommandReturn
            ret.ExecuteResult = False
            ret.ExecuteResultTipString = "用户结束测试过程"
            Return ret
        End Function
        Private Function GetNotActionNodeResult() As TestCommandReturn
            Dim ret As New TestCommandReturn
            ret.ExecuteResult = True
            ret.ExecuteResultTipString = "无需执行的测试节点"
            Return ret
        End Function
        Private Function GetUnknownTypeNodeResult(node As RowNode) As TestCommandReturn
            Dim ret As New TestCommandReturn
            ret.ExecuteResult = False
            ret.ExecuteResultTipString = $"未知的节点类型：{node.RowType}"
            Return ret
        End Function
        Private Function GetNullControlTypeResult() As TestCommandReturn
            Dim ret As New TestCommandReturn
            ret.ExecuteResult = True
            ret.ExecuteResultTipString = "无效的控制类型,默认跳过执行"
            Return ret
        End Function
        Private Function GetUnknownControlTypeResult(node As RowNode) As TestCommandReturn
            Dim ret As New TestCommandReturn
            ret.ExecuteResult = False
            ret.ExecuteResultTipString = $"未知的控制类型：{node.ControlType}"
            Return ret
        End Function
        ''' <summary>
        ''' 执行测试计划
        ''' </summary>
        ''' <param name="node">的需要执行的测试节点</param>
        ''' <param name="localVariable">局部变量</param>
        Public Function ExecutePlan(node As RowNode, Optional localVariable As Dictionary(Of String, String) = Nothing) As TestCommandReturn
            ' The checks come in a fixed order. An exit request wins over everything else, and
            ' inactive nodes or Flow rows without a command type or command count as passing
            ' no-ops. In none of these three cases is TestNodeChanged raised or node.TestReturn
            ' written.
            If _exitTest Then Return GetExitTestReturn()
            If Not node.Action Then Return GetNotActionNodeResult()
            If node.RowType = RowNode.RowTypeEnum.Flow AndAlso (String.IsNullOrEmpty(node.CommandType) OrElse
                                                                String.IsNullOrEmpty(node.Command)) Then
                Return GetNotActionNodeResult()
            End If
            If TestStatus = TestStatusMonitor.TestStatusEnum.Testing Then _testNode = node
            RaiseEvent TestNodeChanged(Me, New TestNodeChangedEventArgs(node))
            ' Pause loop: it runs while the node is marked Pause or a step is pending. It raises
            ' TestPause once, then polls every 100 ms until a step, continue or exit request sets
            ' _exitPaused. An exit request returns the exit result without running the node.
            If DebugMode Then
                While node.Pause OrElse _nextPause
                    If Not _nodePaused Then
                        _nodePaused = True
                        RaiseEvent TestPause(Me, New TestPauseEventArgs(node))
                    End If
                    If _exitPaused Then Exit While
                    If _exitTest Then Return GetExitTestReturn()
                    Threading.Thread.Sleep(100)
                End While
                ' Both flags are reset so that the next paused node waits again and raises its own
                ' TestPause.
                _nodePaused = False
                _exitPaused = False
            End If
            Dim ret As TestCommandReturn
            Select Case node.RowType
                Case RowNode.RowTypeEnum.FixedModule, RowNode.RowTypeEnum.Module
                    ret = ExecuteModuleNode(node, localVariable)
                Case RowNode.RowTypeEnum.Control
                    ret = ExecuteControlNode(node, localVariable)
                Case RowNode.RowTypeEnum.Flow
                    ret = ExecuteFlowNode(node, localVariable)
                Case Else
                    ret = GetUnknownTypeNodeResult(node)
            End Select
            ' Stores the result on the node itself, so the plan view can show the outcome of each
            ' row after the run.
            node.TestReturn = ret
            RaiseEvent TestNodeCompleted(Me, New TestNodeCompletedEventArgs(node, ret))
            Return ret
        End Function
        ''' <summary>
        ''' Runs the module's children up to Retry+1 times (i = 0 … Retry) and stops at the first
        ''' attempt in which every child passed. Each attempt starts as passing and becomes failed
        ''' on any child failure. StepFail stops the attempt at the first failing child; AllFail
        ''' runs the remaining children but the attempt still fails. After a failed attempt,
        ''' including the last one, the thread sleeps RetryInterval milliseconds.
        ''' </summary>
        Public Function ExecuteModuleNode(node As RowNode, Optional localVariable As Dictionary(Of String, String) = Nothing) As TestCommandReturn
            Dim ret As New TestCommandReturn
            For i As Integer = 0 To node.Retry
                If _exitTest Then Return GetExitTestReturn()
                ' The retry progress counts down the attempts left. With Retry = 3 it gives 100,
                ' then (3-1)/3*100 ≈ 66.7, 33.3 and 0 for i = 1, 2, 3.
                Dim progress As Double = IIf(i = 0, 100, CDbl(node.Retry - i) / node.Retry * 100)
                RaiseEvent RetryProgressChanged(Me, New TestProgressChangedEventArgs(progress))
                If i > 0 Then
                    node.IsRetry = True
                End If
                If localVariable IsNot Nothing Then
                    ' Diagnostic console trace, written only when the caller passes a local
                    ' variable named CH.
                    If localVariable.ContainsKey("CH") Then
                        Console.WriteLine($"CH:{localVariable("CH")}" &
                                          $" Label:{node.Label}" &
                                          $" Desc:{node.Description}" &
                                          $" RetryCount:{i}" &
                                          $" IsRetry:{node.IsRetry}")
                    End If
                End If

                ret.ExecuteResult = True
                For Each flow As RowNode In node.RowNodes
                    If _exitTest Then Return GetExitTestReturn()
                    ' Children take the module's retry state, so a command inside a retried module
                    ' knows it is being repeated.
                    flow.IsRetry = node.IsRetry
                    Dim flowRet = ExecutePlan(flow, localVariable)
                    If Not flowRet.ExecuteResult Then ret.ExecuteResult = False
                    If ret.ExecuteResult Then
                        Continue For
                    ElseIf TestFailMode = TestFailModeEnum.StepFail Then
                        Exit For
                    End If
                Next
                If ret.ExecuteResult Then Exit For
                Threading.Thread.Sleep(node.RetryInterval)
            Next
            ' Set whatever the outcome, so after any run the module counts as retried until
            ' ExecuteFixedModule clears it again.
            node.IsRetry = True
            Return ret
        End Function
        ''' <summary>
        ''' Blank control types pass without running anything, and any type other than If or While
        ''' fails. Only the pass/fail flag is copied from the branch result; its tip string and
        ''' record value are dropped.
        ''' </summary>
        Private Function ExecuteControlNode(node As RowNode, Optional localVariable As Dictionary(Of String, String) = Nothing) As TestCommandReturn
            If _exitTest Then Return GetExitTestReturn()
            If String.IsNullOrWhiteSpace(node.ControlType) Then Return GetNullControlTypeResult()
            Dim ret As New TestCommandReturn
            Select Case node.ControlType
                Case "If"
                    ret.ExecuteResult = ExecuteIfControlNode(node, localVariable).ExecuteResult
                Case "While"
                    ret.ExecuteResult = ExecuteWhileControlNode(node, localVariable).ExecuteResult
                Case Else
                    ret = GetUnknownControlTypeResult(node)
            End Select
            Return ret
        End Function
        ''' <summary>
        ''' The If row's own command is the first condition. When it is true, the first child whose
        ''' ControlType is Then runs. When it is false, children are scanned in order: each ElseIf
        ''' is tested with its own command, and the first one that is true runs; an Else runs
        ''' unconditionally. Other children are skipped. A chosen branch runs through
        ''' ExecuteModuleNode, so its retry settings apply. If no branch matches, a new return
        ''' object is returned.
        ''' </summary>
        Private Function ExecuteIfControlNode(node As RowNode, Optional localVariable As Dictionary(Of String, String) = Nothing) As TestCommandReturn
            Dim ret As New TestCommandReturn
            Dim cRet = ExecuteControlCondition(node, localVariable)
            For Each branch As RowNode In node.RowNodes
                If cRet.ExecuteResult Then
                    If branch.ControlType = "Then" Then
                        ret = ExecuteModuleNode(branch, localVariable)
                        Exit For
                    End If
                Else
                    Select Case branch.ControlType
                        Case "ElseIf"
                            cRet = ExecuteControlCondition(branch, localVariable)
                            If cRet.ExecuteResult Then
                                ret = ExecuteModuleNode(branch, localVariable)
                                Exit For
                            End If
                        Case "Else"
                            ret = ExecuteModuleNode(branch, localVariable)
                            Exit For
                        Case Else
                            Continue For
                    End Select
                End If
            Next
            Return ret
        End Function

        ''' <summary>
        ''' Checks the condition, runs the While row's children as a module body, and calls itself
        ''' again while the body passes. Each pass goes one call deeper. The loop ends with success
        ''' when the condition turns false, or with the body's failure as soon as a pass fails.
        ''' </summary>
        Private Function ExecuteWhileControlNode(node As RowNode, Optional localVariable As Dictionary(Of String, String) = Nothing) As TestCommandReturn
            Dim ret = ExecuteControlCondition(node, localVariable)
            If ret.ExecuteResult Then
                ret = ExecuteModuleNode(node, localVariable)
                If ret.ExecuteResult Then ret = ExecuteWhileControlNode(node, localVariable)
            Else
                ret.ExecuteResult = True
            End If
            Return ret
        End Function
        ''' <summary>
        ''' Runs the node's command as a condition, with placeholders replaced, and uses the
        ''' command's ExecuteResult as the true/false outcome. A blank command is not executed and
        ''' gives a new return object.
        ''' </summary>
        Private Function ExecuteControlCondition(node As RowNode, Optional localVariable As Dictionary(Of String, String) = Nothing) As TestCommandReturn
            Dim ret As New TestCommandReturn
            If String.IsNullOrWhiteSpace(node.Command) Then Return ret
            Dim cmd = New TestCommand(node)
            ReplaceValue(cmd, localVariable)
            Dim exec = TestCommandManger.CreateExecutor(cmd)
            ret = exec.Execute()
            ' The record name can itself contain placeholders, for example "Val{CH}" with local CH
            ' = 2 gives "Val2". An existing variable with the same name is overwritten, so the
            ' latest value is what later nodes see.
            If Not String.IsNullOrWhiteSpace(node.RecordName) Then
                Dim varName As String = ReplaceString(node.RecordName, localVariable)
                If _userVar.ContainsKey(varName) Then
                    _userVar(varName) = ret.RecordValue
                Else
                    _userVar.Add(varName, ret.RecordValue)
                End If
                If node.SaveToDb Then
                    _testResult.AddCustomRecord(varName, ret.RecordValue)
                End If
            End If
            Return ret
        End Function
        ''' <summary>
        ''' 执行流节点
        ''' </summary>
        ''' <param name="node">流节点</param>
        ''' <param name="localVariable">局部变量</param>
        Public Function ExecuteFlowNode(node As RowNode, Optional localVariable As Dictionary(Of String, String) = Nothing) As TestCommandReturn
            ' The executor is built once and reused for all Retry+1 attempts, with the same
            ' replaced parameters. TestNodeResultChanged is raised after every attempt, and the
            ' loop stops at the first success. StepTimeSpan covers all attempts and retry sleeps.
            Dim ret As New TestCommandReturn
            If String.IsNullOrWhiteSpace(node.Command) Then Return ret
            Dim stepWatch = Stopwatch.StartNew
            Dim cmd = New TestCommand(node)
            ReplaceValue(cmd, localVariable)
            Dim exec = TestCommandManger.CreateExecutor(cmd)
            ' Desc4Record holds the description with its placeholders replaced, using the
            ' variables as they stand before this command runs.
            node.Desc4Record = ReplaceString(node.Description, localVariable)
            For i As Integer = 0 To node.Retry
                ' An exit request stops further attempts but still lets the step time, progress
                ' and recording below run, using the last result.
                If _exitTest Then Exit For
                Dim progress As Double = IIf(i = 0, 100, CDbl(node.Retry - i) / node.Retry * 100)
                RaiseEvent RetryProgressChanged(Me, New TestProgressChangedEventArgs(progress))
                If i > 0 Then node.IsRetry = True
                exec.IsRetry = node.IsRetry
                ret = exec.Execute
                RaiseEvent TestNodeResultChanged(Me, New TestNodeResultChangedEventArgs(node, ret))
                If ret.ExecuteResult Then Exit For
                Threading.Thread.Sleep(node.RetryInterval)
            Next
            stepWatch.Stop()
            ret.StepTimeSpan = stepWatch.Elapsed
            ' Example: start index 10 and 40 child rows give end index 50. A node at index 30
            ' reports (30-10)/40*100 = 50%. Nodes on either boundary report nothing.
            If node.RowListIndex > _startTestIndex AndAlso
               node.RowListIndex < _endTestIndex Then
                RaiseEvent TestProgressChanged(Me, New TestProgressChangedEventArgs((node.RowListIndex - _startTestIndex) / _testCount * 100))
            End If

            ' Done after all retries, so only the final attempt's RecordValue is saved. With
            ' SaveToDb it is also added to the test result's custom records under the resolved
            ' name.
            If Not String.IsNullOrWhiteSpace(node.RecordName) Then
                Dim varName As String = ReplaceString(node.RecordName, localVariable)
                If _userVar.ContainsKey(varName) Then
                    _userVar(varName) = ret.RecordValue
                Else
                    _userVar.Add(varName, ret.RecordValue)
                End If
                If node.SaveToDb Then _testResult.AddCustomRecord(varName, ret.RecordValue)
            End If
            Return ret
        End Function
        ''' <summary>
        ''' 替换串数据(单个变量)
        ''' </summary>
        ''' <param name="varName">源数据</param>
        ''' <param name="localVariable">局部变量</param>
        ''' <returns>替换后的数据</returns>
        Private Function ReplaceVar(varName As String, Optional localVariable As Dictionary(Of String, String) = Nothing) As String
            If localVariable IsNot Nothing AndAlso localVariable.ContainsKey(varName) Then
                Return localVariable(varName)
            End If
            If _userVar.ContainsKey(varName) Then
                Return _userVar(varName)
            End If
            Select Case varName
                Case "ResourceDir"
                    Return UtsPath.StationPacketResourceDirPath
                Case "StartDir"
                    Return UtsPath.SystemDirPath
                Case Else
                    Return String.Empty
            End Select
        End Function
        ''' <summary>
        ''' 替换串数据(含变量)
        ''' </summary>
        ''' <param name="sourceString">源数据</param>
        ''' <param name="localVariable">局部变量</param>
        ''' <returns>替换后的数据</returns>
        Private Function ReplaceString(sourceString As String, Optional localVariable As Dictionary(Of String, String) = Nothing) As String
            Dim newString As New Text.StringBuilder
            Dim varName As New Text.StringBuilder
            Dim needReplace As Boolean
            For Each c As Char In sourceString
                If c = "{"c Then
                    If needReplace = True Then
                        needReplace = False
                        newString.Append("{")
                    Else
                        needReplace = True
                    End If
                ElseIf c = "}"c Then
                    If needReplace Then
                        newString.Append(ReplaceVar(varName.ToString, localVariable))
                        varName.Clear()
                        needReplace = False
                    Else
                        newString.Append("}")
                    End If
                Else
                    If needReplace Then
                        varName.Append(c)
                    Else
                        newString.Append(c)
                    End If

                End If
            Next
            Return newString.ToString()
        End Function
        ''' <summary>
        ''' 替换命令,赋值参数
        ''' </summary>
        ''' <param name="cmd">命令</param>
        ''' <param name="localVariable">局部变量</param>
        ''' <returns>赋值后的命令</returns>
        Private Function ReplaceValue(cmd As TestCommand, Optional localVariable As Dictionary(Of String, String) = Nothing) As TestCommand
            Dim newString As New Text.StringBuilder
            Dim varName As New Text.StringBuilder
            Dim needReplace As Boolean
            For i As Integer = 0 To cmd.Parameter.Count - 1
                needReplace = False
                varName.Clear()
                newString.Clear()
                Dim param = cmd.Parameter(i)
                For j As Integer = 0 To param.Length - 1
                    Dim c = param(j)
                    If c = "{"c Then
                        If needReplace = True Then
                            needReplace = False
                            newString.Append("{")
                        Else
                            needReplace = True
                        End If
                    ElseIf c = "}"c Then
                        If needReplace Then
                            newString.Append(ReplaceVar(varName.ToString, localVariable))
                            varName.Clear()
                            needReplace = False
                        Else
                            newString.Append("}")
                        End If
                    Else
                        If needReplace Then
                            varName.Append(c)
                        Else
                            newString.Append(c)
                        End If

                    End If
                Next
                cmd.Parameter(i) = newString.ToString
            Next
            Return cmd
        End Function
        ''' <summary>
        ''' 单步测试
        ''' </summary>
        Public Sub StepTest()
            ' When not paused, this only sets _nextPause, so execution stops at the next node.
            ' When already paused, it also releases the current node, which then runs and the one
            ' after it stops again.
            If TestStatus <> TestStatusMonitor.TestStatusEnum.Testing Then Exit Sub
            _nextPause = True
            If _nodePaused Then _exitPaused = True
        End Sub
        ''' <summary>
        ''' 继续测试
        ''' </summary>
        Public Sub ContinueTest()
            If TestStatus <> TestStatusMonitor.TestStatusEnum.Testing Then Exit Sub
            ' Clears the pending step so that only nodes marked Pause stop, and releases the node
            ' currently waiting.
            _nextPause = False
            _exitPaused = True
        End Sub
        ''' <summary>
        ''' 退出测试
        ''' </summary>
        Public Sub ExitTest()
            If TestStatus <> TestStatusMonitor.TestStatusEnum.Testing Then Exit Sub
            ' Also releases any pause, so the pause loop sees the exit flag and returns the exit
            ' result at once.
            _exitTest = True
            _nextPause = False
            _exitPaused = True
            MsgBox($"{TestStatus}:{_exitTest}:{_nextPause}:{_exitPaused}")
        End Sub
        ''' <summary>
        ''' 测试全部
        ''' </summary>
        Private Sub TestFunction()
            ' Main must be in the module index, because the indexer throws KeyNotFoundException
            ' otherwise. Its row index and child count set the progress window for the whole run.
            _testResult.ResetTestResult()
            _startTestIndex = _testModules(StationTestPlan.FixedModuleEnum.Main.ToString).RowListIndex
            _endTestIndex = _startTestIndex + _testModules(StationTestPlan.FixedModuleEnum.Main.ToString).AllChildCount
            _testCount = _testModules(StationTestPlan.FixedModuleEnum.Main.ToString).AllChildCount
            TestStatus = TestStatusEnum.Testing
            RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
            ' Setup runs before the stopwatch starts, so its time is not part of UsedTime. A
            ' failed Setup ends the run before Main, without changing the counters or the result
            ' fields.
            If Not _setupModuleExecuted Then
                Dim ret = ExecuteFixedModule(StationTestPlan.FixedModuleEnum.Setup)
                If ret.ExecuteResult Then
                    _setupModuleExecuted = True
                Else
                    ret.ExecuteResultTipString += $"[{StationTestPlan.FixedModuleEnum.Setup}]模块执行失败,{ret.ExecuteResultTipString}"
                    TestStatus = TestStatusEnum.TestFail
                    RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
                    Exit Sub
                End If
            End If
            ' Timing covers Main and the Pass or Fail module that follows. The results of the Pass
            ' and Fail modules do not change the run's verdict.
            _testWatch.Restart()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            Dim mainRet = ExecuteFixedModule(StationTestPlan.FixedModuleEnum.Main)
            If mainRet.ExecuteResult Then
                _testPassCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Pass
                ExecuteFixedModule(StationTestPlan.FixedModuleEnum.Pass)
                RaiseEvent TestPass(Me, New EventArgs())
                TestStatus = TestStatusEnum.TestPass
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
            Else
                _testFailCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Fail
                ' The failed step is the last node ExecutePlan entered during Main, as kept in
                ' _testNode.
                _testResult.FailSteps.Add(_testNode)
                _testResult.ErrCode = _testNode.ErrorCode
                ExecuteFixedModule(StationTestPlan.FixedModuleEnum.Fail)
                RaiseEvent TestFail(Me, New TestFailEventArgs(_testResult.FailSteps.Last))
                TestStatus = TestStatusEnum.TestFail
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
            End If
            RaiseEvent TestCountChanged(Me, New TestCountChangedEventArgs(_testPassCount, _testFailCount))
            _testWatch.Stop()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            ' The order ID is looked up from the project index and the DUT serial number already
            ' on the result, after the run and outside the timed window.
            _testResult.UserID = ProcessStation.UserId
            _testResult.UsedTime = _testWatch.Elapsed
            _testResult.OrderID = DbConnector.SearchOrderID(_processStation.ParentProject.Index, _testResult.DUT_SN)
        End Sub
        ''' <summary>
        ''' 单个节点测试
        ''' </summary>
        ''' <param name="obj">单个节点</param>
        ''' <returns></returns>
        Public Function TestNode(obj As Object) As TestCommandReturn
            Dim Node As RowNode = obj
            DebugMode = True
            _startTestIndex = Node.RowListIndex
            _endTestIndex = _startTestIndex + Node.AllChildCount
            _testCount = Node.AllChildCount
            _exitTest = False
            _testResult.ResetTestResult()
            RaiseEvent TestStart(Me, New EventArgs())
            _userVar.Clear()
            TestStatus = TestStatusEnum.Testing
            RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
            _testWatch.Restart()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            Dim ret = ExecutePlan(Node)
            If ret.ExecuteResult Then
                TestStatus = TestStatusEnum.TestPass
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
                _testPassCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Pass
                RaiseEvent TestPass(Me, New EventArgs())
            Else
                TestStatus = TestStatusEnum.TestFail
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
                _testFailCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Fail
                RaiseEvent TestFail(Me, New TestFailEventArgs(_testNode))
            End If
            _testWatch.Stop()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            RaiseEvent TestProgressChanged(Me, New TestProgressChangedEventArgs(100))
            RaiseEvent TestEnd(Me, New TestEndEventArgs(_testResult))
            Return ret
        End Function

        ''' <summary>
        ''' 节点Debug模式
        ''' </summary>
        ''' <remarks>
        ''' OnlyNode - 仅单节点
        ''' BeginNode - 从单节点往后执行
        ''' </remarks>
        Public Enum NodeDebugMode
            OnlyNode
            BeginNode
        End Enum
        ''' <summary>
        ''' 从单个节点执行到末尾
        ''' </summary>
        ''' <param name="obj">单个节点</param>
        Public Sub TestBeginWithNode(obj As Object)
            Dim node As RowNode = obj
            Dim top = node
            While top.RowLever > 0
                top = top.ParentNode
            End While
            _startTestIndex = node.RowListIndex
            _endTestIndex = top.RowListIndex + top.AllChildCount
            _testCount = _endTestIndex - _startTestIndex
            DebugMode = True
            _exitTest = False
            _testResult.ResetTestResult()
            RaiseEvent TestStart(Me, New EventArgs())
            _userVar.Clear()
            TestStatus = TestStatusEnum.Testing
            RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
            _testWatch.Restart()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            Dim ret = BeginWithNode(node)
            If ret.ExecuteResult Then
                TestStatus = TestStatusEnum.TestPass
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
                _testPassCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Pass
                RaiseEvent TestPass(Me, New EventArgs())
            Else
                TestStatus = TestStatusEnum.TestFail
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
                _testFailCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Fail
                RaiseEvent TestFail(Me, New TestFailEventArgs(_testNode))
            End If
            _testWatch.Stop()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            RaiseEvent TestProgressChanged(Me, New TestProgressChangedEventArgs(100))
            RaiseEvent TestEnd(Me, New TestEndEventArgs(_testResult))
        End Sub
        ''' <summary>
        ''' Runs the node, then its next sibling; when there is none, it moves to the parent's next
        ''' sibling. If the parent has no next sibling either, the walk ends. It also ends after
        ''' running any top-level node, or on a StepFail failure. Each node is run through
        ''' ExecutePlan, so its whole subtree is included.
        ''' </summary>
        Private Function BeginWithNode(node As RowNode) As TestCommandReturn
            Dim ret As New TestCommandReturn
            While node IsNot Nothing
                If _exitTest Then Return GetExitTestReturn()
                ' The first failure stays the result, so under AllFail a later passing node
                ' cannot mask it.
                Dim nodeRet = ExecutePlan(node)
                ' ret starts as a new return object and takes each node's result only while it
                ' still reports success.
                If ret.ExecuteResult Then ret = nodeRet
                If ret.ExecuteResult Then
                ElseIf TestFailMode = TestFailModeEnum.StepFail Then
                    Exit While
                End If
                If node.RowLever = 0 Then
                    Exit While
                End If
                If node.NextNode Is Nothing Then
                    node = node.ParentNode.NextNode
                Else
                    node = node.NextNode
                End If
            End While
            Return ret
        End Function
        ''' <summary>
        ''' 列表节点测试
        ''' </summary>
        ''' <param name="nodes">选择的节点列表</param>
        Public Sub TestNodes(nodes() As RowNode)
            _exitTest = False
            _testResult.ResetTestResult()
            RaiseEvent TestStart(Me, New EventArgs())
            _userVar.Clear()
            TestStatus = TestStatusEnum.Testing
            RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
            _testWatch.Restart()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            Dim ret = TestNodesFunction(nodes)
            If ret.ExecuteResult Then
                TestStatus = TestStatusEnum.TestPass
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
                _testPassCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Pass
                RaiseEvent TestPass(Me, New EventArgs())
            Else
                TestStatus = TestStatusEnum.TestFail
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
                _testFailCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Fail
                RaiseEvent TestFail(Me, New TestFailEventArgs(_testNode))
            End If
            _testWatch.Stop()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            RaiseEvent TestProgressChanged(Me, New TestProgressChangedEventArgs(100))
            RaiseEvent TestEnd(Me, New TestEndEventArgs(_testResult))
        End Sub
        ''' <summary>
        ''' 列表节点测试
        ''' </summary>
        ''' <param name="nodes">选择的节点列表</param>
        Public Function TestNodesFunction(nodes() As RowNode) As TestCommandReturn
            Dim ret As New TestCommandReturn
            For Each n In nodes
                If _exitTest Then Return GetExitTestReturn()
                ' The first failure stays the result, so under AllFail a later passing node
                ' cannot mask it.
                Dim nodeRet = ExecutePlan(n)
                If ret.ExecuteResult Then ret = nodeRet
                If ret.ExecuteResult Then
                ElseIf TestFailMode = TestFailModeEnum.StepFail Then
                    Exit For
                End If
            Next
            Return ret
        End Function
        ''' <summary>
        ''' Same run steps as TestNodes, for a RowNodeCollection.
        ''' </summary>
        Public Sub TestChildNodes(nodes As RowNodeCollection)
            _exitTest = False
            _testResult.ResetTestResult()
            RaiseEvent TestStart(Me, New EventArgs())
            _userVar.Clear()
            TestStatus = TestStatusEnum.Testing
            RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
            _testWatch.Restart()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            Dim ret = TestNodesFunction(nodes)
            If ret.ExecuteResult Then
                TestStatus = TestStatusEnum.TestPass
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
                _testPassCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Pass
                RaiseEvent TestPass(Me, New EventArgs())
            Else
                TestStatus = TestStatusEnum.TestFail
                RaiseEvent TestStatusChanged(Me, New TestStatusChangedEventArgs(TestStatus))
                _testFailCount += 1
                _testResult.TestResult = TestResult.TestResultEnum.Fail
                RaiseEvent TestFail(Me, New TestFailEventArgs(_testNode))
            End If
            _testWatch.Stop()
            RaiseEvent TestTimeChanged(Me, New TestTimeEventArgs(_testWatch.Elapsed))
            RaiseEvent TestProgressChanged(Me, New TestProgressChangedEventArgs(100))
            RaiseEvent TestEnd(Me, New TestEndEventArgs(_testResult))
        End Sub
        ''' <summary>
        ''' 列表节点测试
        ''' </summary>
        ''' <param name="nodes">选择的节点列表</param>
        Public Function TestNodesFunction(nodes As RowNodeCollection) As TestCommandReturn
            Dim ret As New TestCommandReturn
            For Each n As RowNode In nodes
                If _exitTest Then Return GetExitTestReturn()
                ' The first failure stays the result, so under AllFail a later passing node
                ' cannot mask it.
                Dim nodeRet = ExecutePlan(n)
                If ret.ExecuteResult Then ret = nodeRet
                If ret.ExecuteResult Then
                ElseIf TestFailMode = TestFailModeEnum.StepFail Then
                    Exit For
                End If
            Next
            Return ret
        End Function
        ''' <summary>
        ''' 执行指定的FixedModule模块
        ''' </summary>
        ''' <param name="module">Fixed Module</param>
        Public Sub TestFixedModule([module] As StationTestPlan.FixedModuleEnum)
            TestNode(_testModules($"{[module]}"))
        End Sub
        ''' <summary>
        ''' 执行流程计划中的Setup模块
        ''' </summary>
        Public Sub TestSetupModule()
            TestFixedModule(StationTestPlan.FixedModuleEnum.Setup)
        End Sub
        ''' <summary>
        ''' 执行流程计划中的Main模块
        ''' </summary>
        Public Sub TestMainModule()
            TestFixedModule(StationTestPlan.FixedModuleEnum.Main)
        End Sub
        ''' <summary>
        ''' 执行流程计划中的Pass模块
        ''' </summary>
        Public Sub TestPassModule()
            TestFixedModule(StationTestPlan.FixedModuleEnum.Pass)
        End Sub
        ''' <summary>
        ''' 执行流程计划中的Fail模块
        ''' </summary>
        Public Sub TestFailModule()
            TestFixedModule(StationTestPlan.FixedModuleEnum.Fail)
        End Sub
        ''' <summary>
        ''' 执行流程计划中的Cleanup模块
        ''' </summary>
        Public Sub TestCleanupModule()
            TestFixedModule(StationTestPlan.FixedModuleEnum.Cleanup)
        End Sub
        ''' <summary>
        ''' 测试结束事件
        ''' </summary>
        Public Event TestEnd(sender As Object, e As TestEndEventArgs)
        ''' <summary>
        ''' 测试失败事件
        ''' </summary>
        Public Event TestFail(sender As Object, e As TestFailEventArgs)
        ''' <summary>
        ''' 测试通过事件
        ''' </summary>
        Public Event TestPass(sender As Object, e As EventArgs)
        ''' <summary>
        ''' 测试暂停
        ''' </summary>
        Public Event TestPause(sender As Object, e As TestPauseEventArgs)
        ''' <summary>
        ''' 测试开始
        ''' </summary>
        Public Event TestStart(sender As Object, e As EventArgs)
        ''' <summary>
        ''' 测试状态改变
        ''' </summary>
        Public Event TestStatusChanged(sender As Object, e As TestStatusChangedEventArgs)
        ''' <summary>
        ''' 测试记数改变
        ''' </summary>
        Public Event TestCountChanged(sender As Object, e As TestCountChangedEventArgs)
        ''' <summary>
        ''' 测试时间改变
        ''' </summary>
        Public Event TestTimeChanged(sender As Object, e As TestTimeEventArgs)
        ''' <summary>
        ''' 测试项目开始执行
        ''' </summary>
        Public Event TestNodeChanged(sender As Object, e As TestNodeChangedEventArgs)
        ''' <summary>
        ''' 测试项目执行完成
        ''' </summary>
        Public Event TestNodeCompleted(sender As Object, e As TestNodeCompletedEventArgs)
        ''' <summary>
        ''' 执行结果发生变化
        ''' </summary>
        Public Event TestNodeResultChanged(sender As Object, e As TestNodeResultChangedEventArgs)
        ''' <summary>
        ''' 测试进度
        ''' </summary>
        Public Event TestProgressChanged(sender As Object, e As TestProgressChangedEventArgs)
        ''' <summary>
        ''' Raised once per attempt by module and flow nodes with the share of retries still left:
        ''' 100 on the first try, falling to 0 on the last.
        ''' </summary>
        Public Event RetryProgressChanged(sender As Object, e As TestProgressChangedEventArgs)
        ''' <summary>
        ''' 测试失败模式
        ''' </summary>
        ''' <remarks>
        ''' StepFail - 步骤失败时，跳过
        ''' AllFail - 步骤失败时，继续
        ''' </remarks>
        Public Enum TestFailModeEnum
            ''' <summary>
            ''' Selects what happens after a failure inside a module or a node list: StepFail stops
            ''' at the first failing step, AllFail runs the remaining steps. Either way the overall
            ''' result stays failed.
            ''' </summary>
            StepFail
            AllFail
        End Enum
    End Class
End Namespace
