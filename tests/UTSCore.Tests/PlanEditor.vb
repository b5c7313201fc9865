Imports System.Data.SQLite
Imports System.Reflection
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Production
Imports UTS_Core.UTSModule.Station

''' <summary>
''' A host window as the README shows it: a plan grid, a row panel and a tips box on stand-in
''' grids, their three event pairs wired to each other, bound to a station test plan. The command
''' catalogue, error codes and plan tips come from a local database file the way the program
''' loads them.
''' </summary>
Public Class PlanEditor
    Implements IDisposable

    Public ReadOnly Form As New Form With {.Width = 1500, .Height = 700}
    Public ReadOnly PlanGrid As New FlexCell.Grid With {.Dock = DockStyle.Fill}
    Public ReadOnly RowGrid As New FlexCell.Grid With {.Dock = DockStyle.Left, .Width = 320}
    Public ReadOnly Tips As New RichTextBox With {.Dock = DockStyle.Bottom}
    Public ReadOnly Plan As StationTestPlan
    Public ReadOnly Editor As StationPlanGrid
    Public ReadOnly Panel As RowNodeGrid

    Public Sub New(Optional plan As StationTestPlan = Nothing, Optional debugMode As Boolean = False)
        LoadCatalogue()
        Me.Plan = If(plan, NewPlan())
        Form.Controls.AddRange({PlanGrid, RowGrid, Tips})
        Editor = New StationPlanGrid With {.Grid = PlanGrid, .DebugMode = debugMode}
        Panel = New RowNodeGrid With {.Grid = RowGrid, .RtxColTip = Tips}
        AddHandler Editor.PlanNodeSelectChanged, AddressOf Panel.Grid_PlanNodeSelectChanged
        AddHandler Editor.RowNodeTextChanged, AddressOf Panel.Grid_RowNodeTextChanged
        AddHandler Panel.RowNodeTextChanged, AddressOf Editor.Grid_RowNodeTextChanged
        Editor.HeadNode = Me.Plan.HeadNode
        Editor.UpdateGrid()
        Editor.ClearCommand()
        Editor.ClearNavigation()
        Form.Show()
        Application.DoEvents()
    End Sub

    Public Shared Function NewPlan() As StationTestPlan
        Dim station As New ProcessStation(Nothing) With {.StationType = ProcessStation.StationTypeEnum.Test}
        Return CType(station.Packet.StationPlan, StationTestPlan)
    End Function

    ''' <summary>
    ''' Each plan row as "level:description", in row order.
    ''' </summary>
    Public Function PlanRows() As List(Of String)
        Return Plan.RowList.Skip(1).Select(Function(n) $"{n.RowLever}:{n.Description}").ToList()
    End Function

    ''' <summary>
    ''' Each grid row the same way, the level read from the row's tree node.
    ''' </summary>
    Public Function GridRows() As List(Of String)
        Dim rows As New List(Of String)
        For r As Integer = 1 To PlanGrid.Rows - 1
            Dim level As Integer = -1
            Dim node = PlanGrid.Tree.FindNode(r)
            Do While node IsNot Nothing AndAlso node.Parent IsNot Nothing
                level += 1
                node = node.Parent
            Loop
            rows.Add($"{level}:{PlanGrid.Cell(r, StationPlanGrid.ColNames.Description).Text}")
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Clicks a cell as a user does (a checkbox toggles, a combo opens its list).
    ''' </summary>
    Public Shared Sub Click(grid As FlexCell.Grid, row As Integer, col As Integer)
        grid.Cell(row, col).EnsureVisible()
        Dim bounds = grid.Cell(row, col).Bounds
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, bounds.X + bounds.Width \ 2, bounds.Y + bounds.Height \ 2, 0)
        For Each name In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {args})
        Next
    End Sub

    ''' <summary>
    ''' Types a character into the active cell as a user does; a text cell opens its editor with it.
    ''' </summary>
    Public Shared Sub Press(grid As FlexCell.Grid, key As Char)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New KeyPressEventArgs(key)})
    End Sub

    ''' <summary>
    ''' Opens a combo cell's list and chooses the item; returns the items that were offered.
    ''' </summary>
    Public Shared Function Choose(grid As FlexCell.Grid, row As Integer, col As Integer, item As String) As List(Of String)
        Click(grid, row, col)
        Dim box = grid.Controls.OfType(Of ComboBox).Single(Function(c) c.Visible)
        Dim offered = box.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToList()
        box.DroppedDown = False
        box.SelectedIndex = offered.IndexOf(item)
        Return offered
    End Function

    ''' <summary>
    ''' Lets the window's timers run for a while.
    ''' </summary>
    Public Shared Sub Wait(milliseconds As Integer)
        Dim until = Now.AddMilliseconds(milliseconds)
        Do While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Lets a pending edit window close first, so its undo step does not reach the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Wait(400)
        Form.Dispose()
    End Sub

    Private Shared _catalogueLoaded As Boolean

    ''' <summary>
    ''' Writes the catalogue tables into a local database file, points UtsDb at it and loads the
    ''' managers from it, as the program does at start.
    ''' </summary>
    Private Shared Sub LoadCatalogue()
        If _catalogueLoaded Then Return
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), $"uts-plan-{Process.GetCurrentProcess().Id}.db3")
        Dim params = String.Join(",", Enumerable.Range(1, 3).Select(Function(i) $"ParamDesc{i},ParamType{i},ParamLower{i},ParamUpper{i},ParamValue{i}"))
        Dim sql As String() = {
            $"CREATE TABLE {DbTableModel.Manage.UtsCmdListTable.TableName} (ID INTEGER PRIMARY KEY, CmdType TEXT, CmdName TEXT, CmdDesc TEXT, UpdateTime TEXT, ParamCount INTEGER, {params})",
            $"CREATE TABLE {DbTableModel.Manage.ErrCodeTable.TableName} (ErrCode TEXT PRIMARY KEY, ErrMsg TEXT, ErrColor TEXT, UpdateTime TEXT)",
            $"CREATE TABLE {DbTableModel.Manage.TestPlanTipsTable.TableName} (ID INTEGER PRIMARY KEY, ColName TEXT, ColType TEXT, ColDesc TEXT, ColValue TEXT, UpdateTime TEXT)"}
        Dim rows As Object()() = {
            New Object() {"cmd", "System", "Call", 3, "ModuleName", "String", "", "", "", "LocalVariable", "String", "", "", "", "Value", "String", "", "", ""},
            New Object() {"cmd", "ComPort", "Open_CommPort", 3, "PortName", "String", "", "", "COM1", "PortParam", "String", "", "", "9600,N,8,1", "ReceiveTimeout", "Integer", "0", "60000", "1000"},
            New Object() {"cmd", "System", "Stop", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""},
            New Object() {"err", "E01", "Timeout", "FF8000"},
            New Object() {"err", "E02", "No reply", "FF0000"},
            New Object() {"tip", "ColName", "String", "Row name"},
            New Object() {"tip", "Label", "String", "Module label, unique in the plan"}}
        IO.File.Delete(file)
        Using conn As New SQLiteConnection($"Data Source={file}")
            conn.Open()
            For Each statement In sql
                Using cmd As New SQLiteCommand(statement, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
            For Each row In rows
                Dim text As String
                Select Case row(0)
                    Case "cmd"
                        text = $"INSERT INTO {DbTableModel.Manage.UtsCmdListTable.TableName} (CmdType, CmdName, ParamCount, {params}) VALUES ({String.Join(",", Enumerable.Range(1, 18).Select(Function(i) $"@p{i}"))})"
                    Case "err"
                        text = $"INSERT INTO {DbTableModel.Manage.ErrCodeTable.TableName} (ErrCode, ErrMsg, ErrColor) VALUES (@p1, @p2, @p3)"
                    Case Else
                        text = $"INSERT INTO {DbTableModel.Manage.TestPlanTipsTable.TableName} (ColName, ColType, ColDesc) VALUES (@p1, @p2, @p3)"
                End Select
                Using cmd As New SQLiteCommand(text, conn)
                    For i As Integer = 1 To row.Length - 1
                        cmd.Parameters.AddWithValue($"@p{i}", row(i))
                    Next
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        UtsDb.LocalDbType = Database.DbExecutor.DbTypeEnum.Sqlite
        UtsDb.LocalConnString = $"Data Source={file}"
        TestCmdManager.CreateManager().InitCommandHelper(UtsDb.LocalDbType, UtsDb.LocalConnString)
        ErrCodeManager.CreateManager().InitializeErrCode()
        PlanColManager.CreateManager().InitializePlanCol()
        _catalogueLoaded = True
    End Sub
End Class
