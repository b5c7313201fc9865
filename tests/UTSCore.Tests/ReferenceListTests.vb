Imports System.Reflection
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.DbTableModel.Manage
Imports UTS_Core.UTSModule.Production
Imports UTS_Core.UTSModule.Test.Command

''' <summary>
''' The reference lists the editor and the runner load from the local database.
''' </summary>
Public Class ReferenceListTests
    Inherits TestDbs

    ''' <summary>
    ''' Checks that each reference list manager, obtained through CreateManager and filled by its
    ''' Initialize or Load call, reads its rows from the local database. The lists covered are error
    ''' codes with colours, product types, production lines, the command catalogue with parameter
    ''' descriptions, plan column tips and one internal order. Further tests check that every
    ''' catalogue command gets an executor and that a command table created by UtsCmdListTable can
    ''' be read through the remote connection. The last test checks that error codes which failed to
    ''' load once are loaded on the next CreateManager call.
    ''' </summary>
    <Fact>
    Public Sub ListsLoadFromTheLocalDatabase()
        Dim errCodes = ErrCodeManager.CreateManager()
        errCodes.InitializeErrCode()
        Assert.Equal(Color.FromArgb(255, 128, 0), errCodes("e002").Color)
        Assert.Contains("E001:测试失败", errCodes.GetAllCodeAndMsg())

        Dim types = ProductTypeManager.CreateManager()
        types.InitializeProductType()
        Assert.Equal(1, types.GetProductIndex("通用"))

        Dim lines = ProductionLinesManager.CreateManager()
        lines.LoadProductionLines()
        Assert.Equal("默认产线", lines("Line1").Description)

        Dim commands = TestCmdManager.CreateManager()
        commands.InitCommandHelper(UtsDb.LocalDbType, UtsDb.LocalConnString)
        Assert.Equal({"System", "Process", "ComPort", "UtsComPort", "Converter"}, commands.GetCommandTypes())
        Dim getCom = commands.GetCommand("ComPort", "Get_CommPort")
        Assert.Equal(9, getCom.ParamCount)
        Assert.Equal({"串口别名", "串口参数"}, getCom.Params.Take(2).Select(Function(p) p.Desc))

        Dim tips = PlanColManager.CreateManager()
        tips.InitializePlanCol()
        Assert.Equal("命令", tips("Command").ColDesc)

        ' Internal order 601 is inserted first, because Initialize reads it by that ID.
        Local("Insert into TBL_OrderInternal (ID, OrderID, CompanyID, ProductTypeID, ProductID, OrderStatus, InternalNo, ObjectiveYield) Values (601, 7, 1, 1, 1, 2, 'MO-601', 500)")
        Dim order = InternalOrderManager.CreateManager()
        order.Initialize(601)
        Assert.Equal(("MO-601", 7, 2, 500), (order.InternalNo, order.OrderID, order.OrderStatus, order.ObjectiveYield))
    End Sub

    <Fact>
    Public Sub EveryCatalogueCommandIsOneTheManagersDispatch()
        Dim commands = TestCmdManager.CreateManager()
        commands.InitCommandHelper(UtsDb.LocalDbType, UtsDb.LocalConnString)
        Dim count = 0
        For Each type In commands.GetCommandTypes()
            For Each name In commands.GetCommandNames(type)
                Dim info = commands.GetCommand(type, name)
                Assert.Equal(info.ParamCount, info.Params.Count)
                ' Every parameter is set to "0", because the executor only has to be created, not
                ' run.
                Dim command As New TestCommand With {.Type = type, .Name = name, .Parameter = info.Params.Select(Function(p) "0").ToList()}
                Assert.NotNull(TestCommandManger.CreateExecutor(command))
                count += 1
            Next
        Next
        ' The catalogue holds 33 commands in all, each with as many parameter entries as its
        ' ParamCount says.
        Assert.Equal(33, count)
    End Sub

    <Fact>
    Public Sub ACommandTableCreatedByTheProgramIsReadWithItsParameters()
        ' Created in the connection's database, uts_customer, beside the one the schema file made.
        Remote(UtsCmdListTable.CreateTableString())
        Remote("Insert into uts_customer.TBL_UTS_Manage_UtsCmdList (CmdType, CmdName, ParamCount, ParamDesc1) Values ('System', 'Delay_mS', 1, '延时时间(ms)')")
        Dim commands = TestCmdManager.CreateManager()
        Try
            commands.InitCommandHelper(Database.DbExecutor.DbTypeEnum.Mysql, RemoteUp)
            Dim delay = commands.GetCommand("System", "Delay_mS")
            Assert.Equal((1, "延时时间(ms)"), (delay.ParamCount, delay.Params.Single().Desc))
        Finally
            ' Finally points the command helper back at the local database, so later tests read
            ' the local catalogue even if an assertion fails.
            commands.InitCommandHelper(UtsDb.LocalDbType, UtsDb.LocalConnString)
        End Try
    End Sub

    <Fact>
    Public Sub ErrorCodesThatFailedToLoadAreLoadedAtTheNextCall()
        ' A first call, as at the program's start.
        GetType(ErrCodeManager).GetField("_manager", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Dim localDb = UtsDb.LocalConnString
        UtsDb.LocalConnString = "Data Source=/nonexistent/uts.db3"
        ' The path does not exist, so the first CreateManager call throws.
        Assert.ThrowsAny(Of Exception)(Function() ErrCodeManager.CreateManager())
        UtsDb.LocalConnString = localDb
        ' With the path restored, the next call loads the codes, so the failed call left no empty
        ' manager behind.
        Assert.Equal(Color.FromArgb(255, 128, 0), ErrCodeManager.CreateManager()("e002").Color)
    End Sub
End Class
