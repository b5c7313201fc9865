Imports System.Reflection
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Service
Imports UTS_Core.UTSModule.Station

''' <summary>
''' The app's registration on its data service, its heartbeat and its log.
''' </summary>
<Collection("Ui")>
Public Class AppRegisterTests
    Inherits TestDbs

    <Fact>
    Public Sub InitializeRegistersTheAppAndALaterVersionUpdatesIt()
        ' The test runs under ServiceID -1 and the product name, so every query below is narrowed
        ' to the one row that Initialize writes.
        Dim name = Global.UTS_Core.My.Application.Info.ProductName
        Dim where = $"Where ServiceID = -1 And AppName = '{name}'"
        ' The first Initialize has to add the row to both the local and the remote app list, each
        ' holding the running version.
        UtsAppForm.CreateSingleton().Initialize(ProcessStation.StationTypeEnum.Test)
        Assert.Equal(Application.ProductVersion, Local($"Select AppVersion From TBL_UTS_Manage_AppList {where}"))
        Assert.Equal(Application.ProductVersion, Remote($"Select AppVersion From uts_manage.TBL_UTS_Manage_AppList {where}"))

        ' Both copies are set back to an older version, so the second Initialize must overwrite
        ' them in place rather than add a row.
        Local($"Update TBL_UTS_Manage_AppList Set AppVersion = '0.0.1' {where}")
        Remote($"Update uts_manage.TBL_UTS_Manage_AppList Set AppVersion = '0.0.1' {where}")
        UtsAppForm.CreateSingleton().Initialize(ProcessStation.StationTypeEnum.Test)
        ' A count of one shows that the later version updated the existing row and did not insert
        ' a duplicate.
        Assert.Equal(1L, Local($"Select count(*) From TBL_UTS_Manage_AppList {where}"))
        Assert.Equal(Application.ProductVersion, Local($"Select AppVersion From TBL_UTS_Manage_AppList {where}"))
        Assert.Equal(Application.ProductVersion, Remote($"Select AppVersion From uts_manage.TBL_UTS_Manage_AppList {where}"))
    End Sub

    <Fact>
    Public Sub HeartbeatAndLogReachTheirTables()
        AppRegister.CreateAppListTable()
        AppRegister.CreateAppLogTable()
        ' Ending the Using block disposes the register before the asserts below read its tables.
        Using app As New AppRegister(42, "LogApp", "1.2.3") With {.AppMsg = "Run 3", .AppStatus = 1, .StationName = "S1"}
            app.UpdateAliveTime()
            ' The alive update writes the message, a comma, and the status text; here AppStatus 1
            ' comes out as Testing.
            Assert.Equal("Run 3,Status:Testing", Remote("Select LastInfomation From uts_manage.TBL_UTS_Manage_AppList Where ServiceID = 42"))

            app.AppendErrorLog("it's broken")
            app.AppendTraceLog("started")
            app.SaveLogQueueToDb()
        End Using
        ' The quote in the error text is doubled only in this SQL literal, so the stored text
        ' keeps its apostrophe.
        Assert.Equal("Error", Local("Select LogType From TBL_UTS_Manage_AppLog Where ServiceID = 42 And LogText = 'it''s broken' And StationName = 'S1'"))
        ' The remote inserts for the log are not run directly; the test collects the two
        ' statements for the error and the trace and replays them against the remote database.
        Dim logInserts = Cached("TBL_UTS_Manage_AppLog")
        Assert.Equal(2, logInserts.Count)
        For Each statement In logInserts
            Remote(statement)
        Next
        Assert.Equal(2L, Remote("Select count(*) From uts_manage.TBL_UTS_Manage_AppLog Where ServiceID = 42 And AppName = 'LogApp'"))
    End Sub

    <Fact>
    Public Sub MainWindowKeepsTheAliveTimeAndWritesTheQueuedLog()
        Dim app = UtsAppForm.CreateSingleton()
        app.Initialize(ProcessStation.StationTypeEnum.Test)
        Dim where = $"Where ServiceID = -1 And AppName = '{Global.UTS_Core.My.Application.Info.ProductName}'"
        ' The alive time is pushed back so that only a new write from the running window can pass
        ' the year check below.
        Remote($"Update uts_manage.TBL_UTS_Manage_AppList Set LastActiveDateTime = '2000-01-01' {where}")
        ' The form keeps its register in a private field, so reflection is used to queue a warning
        ' through that same instance.
        Dim register = CType(GetType(UtsAppForm).GetField("_appRegister", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app), AppRegister)
        register.AppendWarningLog("still here")

        Dim alive = Function() CDate(Remote($"Select LastActiveDateTime From uts_manage.TBL_UTS_Manage_AppList {where}")).Year > 2000
        Dim logged = Function() CLng(Local($"Select count(*) From TBL_UTS_Manage_AppLog {where} And LogText = 'still here'")) = 1
        Dim giveUp = Now.AddSeconds(11)
        ' The loop polls both conditions and gives up after about eleven seconds, and each final
        ' assert reports which condition failed.
        Do Until (alive() AndAlso logged()) OrElse Now > giveUp
            ' DoEvents pumps the window messages so that work the form does on this thread can run
            ' while the test waits.
            Application.DoEvents()
            Threading.Thread.Sleep(200)
        Loop
        Assert.True(alive())
        Assert.True(logged())
    End Sub

    <Fact>
    Public Sub AReplySplitInsideACharacterIsReadWhole()
        ' Port 0 lets the system pick a free port, which the client then reads back from
        ' LocalEndpoint.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Try
            Using client As New AutsTcpClient("127.0.0.1", CType(listener.LocalEndpoint, Net.IPEndPoint).Port)
                client.Open()
                Using service = listener.AcceptTcpClient()
                    ' Each of the two characters takes three bytes in UTF-8, and the text before
                    ' them takes eleven.
                    Dim reply = Text.Encoding.UTF8.GetBytes("{""CmdMsg"":""测试""}" & vbCrLf)
                    ' The first part ends inside the first character; the rest comes a moment later.
                    service.GetStream().Write(reply, 0, 12)
                    Dim rest = Threading.Tasks.Task.Run(Sub()
                                                            ' The second write is delayed so that the client has
                                                            ' already read the first part before the rest
                                                            ' arrives.
                                                            Threading.Thread.Sleep(300)
                                                            service.GetStream().Write(reply, 12, reply.Length - 12)
                                                        End Sub)
                    ' The read has to wait past the delay and then return the text whole, line
                    ' ending included.
                    Assert.Equal("{""CmdMsg"":""测试""}" & vbCrLf, client.ReadJsonString(3000))
                    ' Waiting on the task surfaces any error from the second write before the
                    ' sockets are closed.
                    rest.Wait()
                End Using
            End Using
        Finally
            listener.Stop()
        End Try
    End Sub
End Class
