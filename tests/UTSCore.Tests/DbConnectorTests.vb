Imports UTS_Core.Database
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.DbConnect
Imports UTS_Core.UTSModule.DbTableModel.Customer
Imports UTS_Core.UTSModule.DbTableModel.Manage
Imports UTS_Core.UTSModule.Project
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.Test

''' <summary>
''' Writing remote first and local second, with the remote statement cached when the remote server
''' can't take it, and saving a test result the way the runner's caller does.
''' </summary>
Public Class DbConnectorTests
    Inherits TestDbs

    ''' <summary>A released station of a project, with its test-log table on both sides.</summary>
    Private Shared Function NewStation(projectIndex As Integer, Optional type As ProcessStation.StationTypeEnum = ProcessStation.StationTypeEnum.Test) As ProcessStation
        ' StationID 1 matches the 1 passed to TableName below. SnListOrder 2 matches the Result2
        ' and S2 columns that the tests read from the SN list.
        Dim project As New ProjectInfo(1, "admin", $"P{projectIndex}") With {.Index = projectIndex}
        Dim station As New ProcessStation(project) With {.StationID = 1, .Name = "S1", .SnType = ProcessStation.SnTypeEnum.Test, .SnListOrder = 2, .ArtworkOrder = 1}
        station.StationType = type
        Dim tbName = TestLogTable.TableName(projectIndex, 1)
        ' The log table is created on the remote server in uts_customer and then locally, because
        ' each save writes to both sides.
        Remote(TestLogTable.CreateTableString("uts_customer", tbName))
        DbConnector.UtsCreateTestLogTableToLocal(projectIndex, 1)
        Return station
    End Function

    Private Shared Function NewResult(sn As String) As TestResult
        ' A fixed start time lets the S2 column be compared exactly. The barcode is passed in so
        ' each test keeps its rows apart.
        Dim result As New TestResult With {.DUT_SN = sn, .StartTime = New Date(2024, 5, 6, 7, 8, 9), .TestResult = TestResult.TestResultEnum.Pass, .UserID = 1}
        Return result
    End Function

    <Fact>
    Public Sub RowsLandRemoteAndLocal()
        Dim tb = ProductionLineTable.TableName
        ' The same row is inserted and then updated. Then InsertOrUpdate runs twice on Dual2: the
        ' first call finds no row matching the condition and inserts, and the second finds one and
        ' only updates it, so its field list can leave out Name.
        DbConnector.UtsInsert("uts_customer", tb, New Dictionary(Of String, String) From {{"Name", "Dual1"}, {"Description", "first"}})
        DbConnector.UtsUpdate("uts_customer", tb, New Dictionary(Of String, String) From {{"Description", "second"}}, "`Name` = 'Dual1'")
        DbConnector.UtsInsertOrUpdate("uts_customer", tb, New Dictionary(Of String, String) From {{"Name", "Dual2"}, {"Description", "new"}}, "`Name` = 'Dual2'")
        DbConnector.UtsInsertOrUpdate("uts_customer", tb, New Dictionary(Of String, String) From {{"Description", "kept"}}, "`Name` = 'Dual2'")

        Assert.Equal("second", Remote("Select Description From uts_customer.TBL_ProductionLine Where Name = 'Dual1'"))
        Assert.Equal("second", Local("Select Description From TBL_ProductionLine Where Name = 'Dual1'"))
        Assert.Equal("kept", Remote("Select Description From uts_customer.TBL_ProductionLine Where Name = 'Dual2'"))
        Assert.Equal("kept", Local("Select Description From TBL_ProductionLine Where Name = 'Dual2'"))
        ' A count of 1 shows that the second InsertOrUpdate changed the existing row instead of
        ' adding another.
        Assert.Equal(1L, Remote("Select count(*) From uts_customer.TBL_ProductionLine Where Name = 'Dual2'"))
        ' With the remote server reachable, no cached statement names these rows.
        Assert.Empty(Cached("Dual"))
    End Sub

    <Fact>
    Public Sub TestResultIsSavedToLogSnListAndOrder()
        Dim station = NewStation(901)
        Dim tbName = TestLogTable.TableName(901, 1)
        ' The order row starts at status 3 on both sides. Saving a result that carries its ID
        ' moves it to 4, as checked below.
        Remote("Insert into uts_customer.TBL_OrderInternal (ID, OrderID, CompanyID, ProductTypeID, ProductID, OrderStatus, InternalNo) Values (501, 1, 1, 1, 901, 3, 'MO-501')")
        Local("Insert into TBL_OrderInternal (ID, OrderID, CompanyID, ProductTypeID, ProductID, OrderStatus, InternalNo) Values (501, 1, 1, 1, 901, 3, 'MO-501')")

        ' The Voltage column has to exist before a custom record of that name can be saved, so it
        ' is added first.
        DbConnector.AddTestLogCols(tbName, New Dictionary(Of String, String) From {{"Voltage", "varchar(16)"}})
        Dim result = NewResult("sn-j3-1")
        result.OrderID = 501
        result.AddCustomRecord("Voltage", "3.30")
        DbConnector.SaveTestLog(tbName, station, result)

        ' The result was given "sn-j3-1" and is read back by its upper-case form on both sides.
        Assert.Equal("3.30", Remote($"Select Voltage From uts_customer.{tbName} Where DUT_SN = 'SN-J3-1'"))
        Assert.Equal("3.30", Local($"Select Voltage From {tbName} Where DUT_SN = 'SN-J3-1'"))
        ' With SnListOrder 2 the station's outcome goes to Result2, where a Pass reads back as 1,
        ' and the start time lands in S2.
        Assert.Equal(1, CInt(Remote("Select Result2 From uts_customer.TBL_SnList Where BarCode = 'SN-J3-1' And ProductID = 901")))
        Assert.Equal(1, CInt(Local("Select Result2 From TBL_SnList Where BarCode = 'SN-J3-1' And ProductID = 901")))
        Assert.Equal(New Date(2024, 5, 6, 7, 8, 9), CDate(Remote("Select S2 From uts_customer.TBL_SnList Where BarCode = 'SN-J3-1'")))
        Assert.Equal(4, CInt(Remote("Select OrderStatus From uts_customer.TBL_OrderInternal Where ID = 501")))

        ' A unique log keeps one row per barcode.
        DbConnector.SaveUniqueTestLog(tbName, station, NewResult("SN-J3-1"))
        ' Both sides are counted, because the unique save writes to each of them.
        Assert.Equal(1L, Remote($"Select count(*) From uts_customer.{tbName} Where DUT_SN = 'SN-J3-1'"))
        Assert.Equal(1L, Local($"Select count(*) From {tbName} Where DUT_SN = 'SN-J3-1'"))

        ' At an assembly station (its log has AssemblySn, as the release adds) the other barcodes
        ' of one unit get a log row and an SN-list entry each.
        Dim assem = NewStation(902, ProcessStation.StationTypeEnum.Assem)
        DbConnector.AddTestLogCols(TestLogTable.TableName(902, 1), New Dictionary(Of String, String) From {{"AssemblySn", "varchar(128)"}})
        ' The list includes the unit's own barcode SN-J3-1. The count of 2 below covers only the
        ' other two, each marked as passed in Result2.
        DbConnector.SaveOtherSn(New List(Of String) From {"SN-J3-1", "SN-J3-2", "SN-J3-3"}, assem, NewResult("SN-J3-1"))
        Assert.Equal(2L, Remote("Select count(*) From uts_customer.TBL_SnList Where BarCode In ('SN-J3-2', 'SN-J3-3') And Result2 = 1"))
        Assert.Equal(2L, Local("Select count(*) From TBL_SnList Where BarCode In ('SN-J3-2', 'SN-J3-3') And Result2 = 1"))

        ' SaveTestRecord takes the columns as a plain dictionary, with no station or result, and
        ' still writes to both sides.
        DbConnector.SaveTestRecord(tbName, New Dictionary(Of String, String) From {{"DUT_SN", "SN-J3-REC"}, {"Voltage", "1.25"}})
        Assert.Equal("1.25", Remote($"Select Voltage From uts_customer.{tbName} Where DUT_SN = 'SN-J3-REC'"))
        Assert.Equal("1.25", Local($"Select Voltage From {tbName} Where DUT_SN = 'SN-J3-REC'"))
        ' The remote server stayed reachable through this test, so none of its writes were cached.
        Assert.Empty(Cached("SN-J3"))
    End Sub
    ''' <summary>Runs the cached statements on the remote server in their order and marks them sent, as the upload does.</summary>
    Private Shared Sub Upload()
        ' Cached("") matches every cached statement, and they are replayed in the order returned.
        For Each statement In Cached("")
            Remote(statement)
        Next
        ' Every cache row is marked as sent, not only the ones run here.
        Local("Update TBL_Table_CaChe Set IsUpload = 1")
    End Sub

    <Fact>
    Public Sub UnreachableRemoteLeavesRowsLocalAndStatementsCached()
        Dim station = NewStation(903)
        Dim tbName = TestLogTable.TableName(903, 1)
        ' Pointing the remote connection at RemoteDown makes remote writes in this test fail, so
        ' the connector writes locally and caches the remote statement.
        UtsDb.RemoteConnString = RemoteDown
        Dim result = NewResult("SN-CACHE-1")
        ' An apostrophe and a backslash must survive the local insert, storage as cached statement
        ' text, and the later run on MySQL, where a backslash inside a literal is an escape.
        result.AddCustomRecord("Note", "it's \ ok")
        DbConnector.SaveTestLog(tbName, station, result)
        ' Offline, UtsInsert takes this branch: local insert, remote statement cached.
        DbConnector.UtsInsertToLocal("uts_customer", ProductionLineTable.TableName, New Dictionary(Of String, String) From {{"Name", "Offline1"}})

        Assert.Equal("it's \ ok", Local($"Select Note From {tbName} Where DUT_SN = 'SN-CACHE-1'"))
        Assert.Equal(1, CInt(Local("Select Result2 From TBL_SnList Where BarCode = 'SN-CACHE-1'")))
        ' The remote server has no SN-list row for this barcode before the upload.
        Assert.Equal(0L, Remote("Select count(*) From uts_customer.TBL_SnList Where BarCode = 'SN-CACHE-1'"))
        ' The offline insert left exactly one cached statement naming its row.
        Assert.Single(Cached("Offline1"))

        Upload()
        ' After the replay the note reads back unchanged, so the cached text kept the quote and
        ' backslash escaped for MySQL.
        Assert.Equal("it's \ ok", Remote($"Select Note From uts_customer.{tbName} Where DUT_SN = 'SN-CACHE-1'"))
        Assert.Equal(1, CInt(Remote("Select Result2 From uts_customer.TBL_SnList Where BarCode = 'SN-CACHE-1'")))
        Assert.Equal(1L, Remote("Select count(*) From uts_customer.TBL_ProductionLine Where Name = 'Offline1'"))
    End Sub

    <Fact>
    Public Sub OnlyTheLocalDatabaseDropsTheDatabaseName()
        ' Local tables are named without a database prefix, as the Local queries in these tests
        ' show, so the filter empties the name only for SQLite.
        Assert.Equal(String.Empty, DbConnector.UtsFilterDbName(DbExecutor.DbTypeEnum.Sqlite, "uts_customer"))
        Assert.Equal("uts_customer", DbConnector.UtsFilterDbName(DbExecutor.DbTypeEnum.Mysql, "uts_customer"))
    End Sub

    <Fact>
    Public Sub QuotesAndBackslashesSurviveEachDialect()
        ' MySQL reads a backslash in a string literal as an escape and SQLite does not, so each
        ' dialect's helper must quote this value its own way for it to read back unchanged.
        Const value As String = "O'Neil \ 'x'"
        Dim field As New Dictionary(Of String, String) From {{"Name", "Quote1"}, {"Description", value}}
        Using db As New DbExecutor(DbExecutor.DbTypeEnum.Mysql, RemoteUp)
            db.Open()
            ' The MySQL builders with the Db prefix take the database name, while the SQLite ones
            ' below take only the table.
            db.ExecuteNonQuery(db.CmdHelper.DbInsert("uts_customer", ProductionLineTable.TableName, field))
            db.ExecuteNonQuery(db.CmdHelper.DbUpdate("uts_customer", ProductionLineTable.TableName, New Dictionary(Of String, String) From {{"Remark", value}}, "`Name` = 'Quote1'"))
        End Using
        Using db As New DbExecutor(DbExecutor.DbTypeEnum.Sqlite, UtsDb.LocalConnString)
            db.Open()
            db.ExecuteNonQuery(db.CmdHelper.Insert(ProductionLineTable.TableName, field))
            db.ExecuteNonQuery(db.CmdHelper.Update(ProductionLineTable.TableName, New Dictionary(Of String, String) From {{"Remark", value}}, "`Name` = 'Quote1'"))
        End Using
        Assert.Equal(value, Remote("Select Description From uts_customer.TBL_ProductionLine Where Name = 'Quote1'"))
        Assert.Equal(value, Remote("Select Remark From uts_customer.TBL_ProductionLine Where Name = 'Quote1'"))
        Assert.Equal(value, Local("Select Description From TBL_ProductionLine Where Name = 'Quote1'"))
        Assert.Equal(value, Local("Select Remark From TBL_ProductionLine Where Name = 'Quote1'"))
    End Sub

    <Fact>
    Public Sub TestLogColumnsAreAddedAndWidenedOnAnExistingTable()
        NewStation(904)
        Dim tbName = TestLogTable.TableName(904, 1)
        ' A 40-character barcode and an 11-character Extra value mean the checks must widen DUT_SN
        ' and add Extra.
        Dim longSn = New String("A"c, 40)
        Dim field As New Dictionary(Of String, String) From {{"DUT_SN", longSn}, {"Extra", "12345678901"}}
        Using db As New DbExecutor(DbExecutor.DbTypeEnum.Mysql, RemoteUp)
            db.Open()
            ' On the existing remote table this adds Extra and widens DUT_SN, after which no key
            ' of the field list is reported missing.
            DbConnector.CheckTestLogFiledToRemote(db, "uts_customer", tbName, field)
            Assert.Empty(DbConnector.GetUnExistsColList(db, "uts_customer", tbName, field.Keys.ToList()))
        End Using
        Assert.Equal(40L, Remote($"Select CHARACTER_MAXIMUM_LENGTH From information_schema.COLUMNS Where TABLE_SCHEMA = 'uts_customer' And TABLE_NAME = '{tbName}' And COLUMN_NAME = 'DUT_SN'"))
        ' The 11-character value gave Extra a width of 16, while DUT_SN got exactly 40.
        Assert.Equal(16L, Remote($"Select CHARACTER_MAXIMUM_LENGTH From information_schema.COLUMNS Where TABLE_SCHEMA = 'uts_customer' And TABLE_NAME = '{tbName}' And COLUMN_NAME = 'Extra'"))

        ' SQLite can't widen a column: the local side adds the missing one and caches the remote call.
        Using db As New DbExecutor(DbExecutor.DbTypeEnum.Sqlite, UtsDb.LocalConnString)
            db.Open()
            ' The local check passes an empty database name, the same value UtsFilterDbName gives
            ' for SQLite.
            DbConnector.CheckTestLogFiledToLocal(db, "", tbName, field)
            ' Extra was added locally and DUT_SN already existed, so only the name that was never
            ' added is reported.
            Assert.Equal({"Missing"}, DbConnector.GetUnExistsColList(db, "", tbName, New List(Of String) From {"DUT_SN", "Extra", "Missing"}))
        End Using
        ' The remote change is left as one cached AlterTestLogFiled call per column, carrying the
        ' widths 16 and 40 seen on MySQL above.
        Assert.Single(Cached($"AlterTestLogFiled`('uts_customer','{tbName}','Extra','16')"))
        Assert.Single(Cached($"AlterTestLogFiled`('uts_customer','{tbName}','DUT_SN','40')"))
    End Sub

#Region "Slips (issue 7)"
    <Fact>
    Public Sub BothSnListsGetTheOrderAndTheAssemblySnThatWereRecorded()
        Dim station = NewStation(911, ProcessStation.StationTypeEnum.Assem)
        DbConnector.AddTestLogCols(TestLogTable.TableName(911, 1), New Dictionary(Of String, String) From {{"AssemblySn", "varchar(128)"}})
        Dim result = NewResult("SN-J11-1")
        ' AssemblySn and OrderID given as custom records are copied into the SN list's AssemblySn
        ' and OrderInternalID. No order row 511 exists, so the ID is stored as given.
        result.AddCustomRecord("AssemblySn", "ASM-11")
        result.AddCustomRecord("OrderID", "511")
        DbConnector.SaveTestLog(TestLogTable.TableName(911, 1), station, result)
        Assert.Equal(511, CInt(Remote("Select OrderInternalID From uts_customer.TBL_SnList Where BarCode = 'SN-J11-1'")))
        Assert.Equal("ASM-11", Remote("Select AssemblySn From uts_customer.TBL_SnList Where BarCode = 'SN-J11-1'"))
        Assert.Equal("ASM-11", Local("Select AssemblySn From TBL_SnList Where BarCode = 'SN-J11-1'"))
        ' SearchOrderID finds 511 for this project and barcode.
        Assert.Equal(511, DbConnector.SearchOrderID(911, "SN-J11-1"))
    End Sub

    <Fact>
    Public Sub ABarcodeExistsOnceItIsInTheLocalSnList()
        ' The row exists only locally, with -1 for both order IDs, and that alone makes the
        ' barcode count as existing.
        Local("Insert into TBL_SnList (OrderID, OrderInternalID, ProductID, BarCode) Values (-1, -1, 912, 'SN-J12-1')")
        Assert.True(DbConnector.SearchBarcodeExists("SN-J12-1"))
        Assert.False(DbConnector.SearchBarcodeExists("SN-J12-NONE"))
    End Sub
#End Region

#Region "Data part (issue 22)"
    <Fact>
    Public Sub ATableIsFoundInTheNamedDatabase()
        Using db As New DbExecutor(DbExecutor.DbTypeEnum.Mysql, RemoteUp)
            db.Open()
            ' The existence query returns a count, which is 1 when the named database holds the
            ' table.
            Assert.Equal(1L, db.ExecuteScalar(db.CmdHelper.DbSearchTableExists("uts_customer", SnListTable.TableName)))
        End Using
    End Sub

    <Fact>
    Public Sub AFailedQueryThrowsInsteadOfGivingAnEmptyTable()
        Using boxes As New ModalBoxes
            ' No log table was created for project 929, so the query fails and GetTestResult lets
            ' the exception out.
            Assert.ThrowsAny(Of Exception)(Function() DbConnector.GetTestResult(929, 1, "SN-J22-1"))
            ' No message box was shown on the way to the exception.
            Assert.Empty(boxes.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub DataServiceLogTableHasTheMacColumnOfItsEnum()
        ' The same table definition is made for MySQL in uts_manage and for SQLite with no
        ' database name, and the MAC text reads back unchanged on both.
        Remote(DataServiceLogTable.CreateTableString("uts_manage"))
        Local(DataServiceLogTable.CreateTableString("", DbExecutor.DbTypeEnum.Sqlite))
        Remote("Insert into uts_manage.TBL_UTS_Manage_DataServiceLog (ServiceID, Mac) Values (22, '00-16-3E-00-00-22')")
        Local("Insert into TBL_UTS_Manage_DataServiceLog (ServiceID, Mac) Values (22, '00-16-3E-00-00-22')")
        Assert.Equal("00-16-3E-00-00-22", Remote("Select Mac From uts_manage.TBL_UTS_Manage_DataServiceLog Where ServiceID = 22"))
        Assert.Equal("00-16-3E-00-00-22", Local("Select Mac From TBL_UTS_Manage_DataServiceLog Where ServiceID = 22"))
    End Sub

    <Fact>
    Public Sub ColumnDefinitionsKeepTheirDefaultAndAnAutoIncrementKey()
        Dim grade As New UTS_Core.Database.Mysql.DataParam With {.ColumnName = "Grade", .DataType = UTS_Core.Database.Mysql.DataParam.DataTypeEnum.Varchar, .DataTypeLength = 8, .DefaultValue = "A"}
        ' A column built from a DataParam with a default of "A" fills Grade when the insert leaves
        ' it out.
        Remote(DbCmdHelper.CreateCmdHelper(DbExecutor.DbTypeEnum.Mysql).DbCreateTable("uts_customer", "TBL_J22_Grade", $"`Name` varchar(8), {grade.ToAddColString()}"))
        Remote("Insert into uts_customer.TBL_J22_Grade (Name) Values ('n1')")
        Assert.Equal("A", Remote("Select Grade From uts_customer.TBL_J22_Grade Where Name = 'n1'"))

        Dim id As New UTS_Core.Database.Sqlite.DataParam With {.ColumnName = "ID", .DataType = UTS_Core.Database.Sqlite.DataParam.DataTypeEnum.Integer, .IsNull = False, .IsAutoIncrement = True, .IsPrimaryKey = True}
        Dim localGrade As New UTS_Core.Database.Sqlite.DataParam With {.ColumnName = "Grade", .DataType = UTS_Core.Database.Sqlite.DataParam.DataTypeEnum.Varchar, .DataTypeLength = 8, .DefaultValue = "A"}
        ' The SQLite ID column, an auto-increment primary key, gives the first row the ID 1, while
        ' the Grade default still applies.
        Local(DbCmdHelper.CreateCmdHelper(DbExecutor.DbTypeEnum.Sqlite).CreateTable("TBL_J22_Grade", $"{id.ToAddColString()}, `Name` varchar(8), {localGrade.ToAddColString()}"))
        Local("Insert into TBL_J22_Grade (Name) Values ('n1')")
        Assert.Equal(1L, Local("Select ID From TBL_J22_Grade Where Name = 'n1'"))
        Assert.Equal("A", Local("Select Grade From TBL_J22_Grade Where Name = 'n1'"))
    End Sub
#End Region
End Class
