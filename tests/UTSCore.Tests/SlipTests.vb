Imports System.Reflection
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Project
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.Test
Imports Col = UTS_Core.UTSModule.Station.StationPlanGrid.ColNames

''' <summary>
''' Plain slips that gave wrong results in the jobs, each shown through the job that reaches it.
''' </summary>
<Collection("Ui")>
Public Class SlipTests
    Inherits TestDbs

#Region "Plan grid"
    ''' <summary>
    ''' Main's children: an empty row (5), a (6), b (7) and module m (8) with m1-m3 (9-11).
    ''' </summary>
    Private Shared Function PlanWithModuleAfterTwoRows() As StationTestPlan
        ' The six rows added here (a, b, m and its three children) push the rows that followed
        ' Main's empty child down by six.
        Dim plan = PlanEditor.NewPlan()
        Dim main = plan.RowNodes(2)
        main.AddNode(New RowNode With {.Description = "a"})
        main.AddNode(New RowNode With {.Description = "b"})
        Dim m As New RowNode With {.RowType = RowNode.RowTypeEnum.Module, .Label = "M", .Description = "m"}
        main.AddNode(m)
        For i As Integer = 1 To 3
            m.AddNode(New RowNode With {.Description = $"m{i}"})
        Next
        Return plan
    End Function

    <Fact>
    Public Sub SeveralRowsMovedUpPastALargerModuleKeepTheirOrder()
        Using editor As New PlanEditor(PlanWithModuleAfterTwoRows())
            Dim start = editor.PlanRows()
            ' Moving a and b (rows 6-7) down once passes them over the whole module m, its three
            ' children included. So they land after m3, at rows 10-11.
            editor.Editor.NodeMoveDown(6, 2)
            Assert.Equal({"1:m", "2:m1", "2:m2", "2:m3", "1:a", "1:b"}, editor.PlanRows().Skip(5).Take(6))
            ' Moving the pair back up from 10-11 must jump the whole module again in a single
            ' step, restoring the start order in plan and grid.
            editor.Editor.NodeMoveUp(10, 2)
            Assert.Equal(start, editor.PlanRows())
            Assert.Equal(start, editor.GridRows())

            ' Two undos reverse both moves, and the grid must again match the plan.
            editor.Editor.UndoCommand()
            editor.Editor.UndoCommand()
            Assert.Equal(start, editor.PlanRows())
            Assert.Equal(start, editor.GridRows())
        End Using
    End Sub

    <Fact>
    Public Sub UndoOfADeleteBringsTheLastChildrenAndTheLastRowsBack()
        Using editor As New PlanEditor(PlanWithModuleAfterTwoRows())
            Dim start = editor.PlanRows()
            ' First m's three children (rows 9-11) are deleted, then the last grid row. The two
            ' undos must put the children back at the end of m and the row back at the end of the
            ' plan.
            editor.Editor.NodeDel(9, 3)
            editor.Editor.NodeDel(editor.PlanGrid.Rows - 1, 1)
            editor.Editor.UndoCommand()
            editor.Editor.UndoCommand()
            Assert.Equal(start, editor.PlanRows())
            Assert.Equal(start, editor.GridRows())
            ' Redo replays only the first delete. PlanRows begins at grid row 1, so leaving out
            ' list items 8-10 drops rows 9-11, the children of m.
            editor.Editor.RedoCommand()
            Assert.Equal(start.Take(8).Concat(start.Skip(11)), editor.PlanRows())
        End Using
    End Sub

    <Fact>
    Public Sub ClickOnAModulesIconCollapsesAndExpandsItsRows()
        Using editor As New PlanEditor(PlanWithModuleAfterTwoRows())
            Dim grid = editor.PlanGrid
            ' These are the bounds of m's description cell, where its icon is drawn.
            Dim bounds = grid.Cell(8, Col.Description).Bounds
            ' A click as a user does: the pointer on m's icon (level 1), then the grid's Click.
            Cursor.Position = grid.PointToScreen(New Point(bounds.Left + 2 + 10 + 4, bounds.Top + bounds.Height \ 2))
            ' OnClick is protected on Control, so it is raised through reflection. The grid
            ' handles it as a real click at the pointer position set above.
            Dim onClick = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            onClick.Invoke(grid, {EventArgs.Empty})
            ' The first click hides rows 9-11, m's children, and leaves m and the row after them
            ' visible. The second click shows all five again.
            Assert.Equal({True, False, False, False, True}, Enumerable.Range(8, 5).Select(Function(r) grid.Row(r).Visible))
            onClick.Invoke(grid, {EventArgs.Empty})
            Assert.True(Enumerable.Range(8, 5).All(Function(r) grid.Row(r).Visible))
        End Using
    End Sub

    <Fact>
    Public Sub SavedRowStylesComeBackWithTheirShowFlags()
        Dim file = IO.Path.GetTempFileName()
        Try
            ' The styles are shared static state, so they are initialized here and again in
            ' Finally. That keeps this change from reaching other tests.
            RowNode.InitNodeStyles()
            Dim flow = RowNode.NodeStyles(RowNode.RowTypeEnum.Flow)
            flow.ShowRowType = True
            flow.ShowRecord = False
            RowNode.SaveNodeStyles(file)
            ' The Flow entry is read again after loading, so the assert checks the loaded style
            ' and not the object changed above.
            RowNode.LoadNodeStyles(file)
            flow = RowNode.NodeStyles(RowNode.RowTypeEnum.Flow)
            Assert.Equal((True, False), (flow.ShowRowType, flow.ShowRecord))
        Finally
            IO.File.Delete(file)
            RowNode.InitNodeStyles()
        End Try
    End Sub
#End Region

#Region "Project and station packet"
    ''' <summary>
    ''' Runs a job with the program's folders under a fresh vendor folder, removed afterwards.
    ''' </summary>
    Private Shared Sub InOwnFolders(job As Action)
        ' UtsPath.VendorName is static and every folder path below is built from it. It is swapped
        ' for a unique name and put back in Finally, and then the folder tree made under it is
        ' deleted.
        Dim vendor = UtsPath.VendorName
        UtsPath.VendorName = $"UTS_slip_{Guid.NewGuid:N}"
        Dim dir = $"{UtsPath.SystemDirPath()}\{UtsPath.VendorName}"
        Try
            job()
        Finally
            UtsPath.VendorName = vendor
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub AStationOfUnknownTypeLoadsAsNone()
        InOwnFolders(
            Sub()
                ' The project file is written by hand with one known station type and one unknown
                ' type, Gauge.
                Dim file = UtsPath.ProjectFilePath("P1")
                Directory.CreateDirectory(file.Substring(0, file.LastIndexOf("\"c)))
                IO.File.WriteAllText(file, "<Project><Name>P1</Name><Stations>" &
                    "<Station><StationID>1</StationID><Name>S1</Name><Type>Test</Type></Station>" &
                    "<Station><StationID>2</StationID><Name>S2</Name><Type>Gauge</Type></Station></Stations></Project>")
                ' LocalXmlLoad reads that file. The unknown type must come back as None instead of
                ' stopping the load.
                Dim project As New ProjectInfo(1, "tester", "P1", ProjectInfo.InitializeModeEnum.LocalXmlLoad)
                Assert.Equal({"Test", "None"}, project.Station.Select(Function(s) s.StationType.ToString()))
            End Sub)
    End Sub

    <Fact>
    Public Sub AnImprintTypedWithCrlfIsReleasedLineByLine()
        InOwnFolders(
            Sub()
                Directory.CreateDirectory(UtsPath.StationDesignDirPath())
                Dim project As New ProjectInfo(7, "tester", "P7") With {.Index = 7}
                Dim station As New ProcessStation(project) With {.StationID = 3, .StationType = ProcessStation.StationTypeEnum.Test, .UserId = 7}
                station.Packet.CreatePacket()
                ' What the design page's release copies into the packet: the typed imprint and
                ' the next version.
                station.Packet.CurrentImprint = New StationPacketImprint("first line" & vbCrLf & "second line")
                station.Packet.StationVersion += 1
                UtsFtp.InitConnectParams(2121, "uts", "uts")
                station.Packet.ReleasePacket()
                ' A fresh station loads the released file by name, so the imprint comes from the
                ' file and not from memory. The CRLF in it must split into two lines.
                Dim reloaded As New ProcessStation(project) With {.StationID = 3, .StationType = ProcessStation.StationTypeEnum.Test}
                reloaded.Packet.FileName = station.Packet.FileName
                reloaded.Packet.LoadPacket()
                Assert.Equal({"first line", "second line"}, reloaded.Packet.HistoryImprints(0).Imprints)
            End Sub)
    End Sub

    <Fact>
    Public Sub AnImprintEndingInALineBreakComesBackAsItWasTyped()
        ' A trailing CRLF must survive the round trip through StationPacketImprint and ToString
        ' unchanged.
        Dim typed = "first line" & vbCrLf & "second line" & vbCrLf
        Assert.Equal(typed, New StationPacketImprint(typed).ToString())
    End Sub
#End Region

#Region "Test commands"
    Private Shared ReadOnly PortA As String = Environment.GetEnvironmentVariable("PTY_A")

    <Fact>
    Public Sub GetCommPortTakesAReplyBetweenItsLowerAndUpperLimit()
        ' The reply B equals neither limit but lies between A and C, and the command must still
        ' accept PTY_A and return its path.
        Dim found = Run("ComPort", "Get_CommPort", "SLIP", "115200,N,8,1", "B", "StringAndCrlf", "300", "StringAndCrlf", "", "A", "C")
        Assert.Equal((True, PortA), (found.ExecuteResult, found.RecordValue))
    End Sub

    <Fact>
    Public Sub CommReadJudgesAHexReplyByItsBytes()
        ' A device that answers hex text with no line end: the test writes it into the cable's far
        ' end, where the device stand-in sits.
        Assert.True(Run("ComPort", "Config_Comm_Alias", PortA, "HEX").ExecuteResult)
        Assert.True(Run("ComPort", "Open_CommPort", "HEX", "115200,N,8,1", "1000").ExecuteResult)
        Try
            ' The test opens PTY_B for writing and plays the device itself. It writes the five
            ' ASCII bytes of "0A FF" with no line end.
            Using far As New FileStream(Environment.GetEnvironmentVariable("PTY_B"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                far.Write(Text.Encoding.UTF8.GetBytes("0A FF"), 0, 5)
            End Using
            ' ByteString reads the text as the hex bytes 0x0A and 0xFF, so B0+B1 gives 10 + 255 =
            ' 265. That equals both limits.
            Dim read = Run("ComPort", "Comm_Read", "HEX", "1000", "ByteString", "B0+B1", "265", "265")
            Assert.Equal((True, "265"), (read.ExecuteResult, read.RecordValue))
        Finally
            ' The port is closed in Finally, so the HEX alias frees it even when an assert fails.
            Run("ComPort", "Close_CommPort", "HEX")
        End Try
    End Sub

    <Fact>
    Public Sub AReplyWithNoValueFailsBothRangesOfUtsWrTextDouble()
        Assert.True(UtsComportTask.Conn.OpenSerialPort(PortA, 115200))
        Try
            ' An empty value is sent and two ranges are given, 0 to 5 and -5 to -1. A reply
            ' carrying no value must fail both and leave RecordValue empty.
            Dim reply = Run("UtsComPort", "UTS_WR_Text_Double", "01", "VOL", "", "1000", "0", "5", "-5", "-1")
            Assert.Equal(("", False), (reply.RecordValue, reply.ExecuteResult))
        Finally
            UtsComportTask.Conn.CloseSerialPort()
        End Try
    End Sub
#End Region
End Class
