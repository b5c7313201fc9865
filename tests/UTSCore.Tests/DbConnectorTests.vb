Imports UTS_Core.Database
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.DbConnect
Imports UTS_Core.UTSModule.DbTableModel.Customer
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
        Dim project As New ProjectInfo(1, "admin", $"P{projectIndex}") With {.Index = projectIndex}
        Dim station As New ProcessStation(project) With {.StationID = 1, .Name = "S1", .SnType = ProcessStation.SnTypeEnum.Test, .SnListOrder = 2, .ArtworkOrder = 1}
        station.StationType = type
        Dim tbName = TestLogTable.TableName(projectIndex, 1)
        Remote(TestLogTable.CreateTableString("uts_customer", tbName))
        DbConnector.UtsCreateTestLogTableToLocal(projectIndex, 1)
        Return station
    End Function

    Private Shared Function NewResult(sn As String) As TestResult
        Dim result As New TestResult With {.DUT_SN = sn, .StartTime = New Date(2024, 5, 6, 7, 8, 9), .TestResult = TestResult.TestResultEnum.Pass, .UserID = 1}
        Return result
    End Function

    <Fact>
    Public Sub RowsLandRemoteAndLocal()
        Dim tb = ProductionLineTable.TableName
        DbConnector.UtsInsert("uts_customer", tb, New Dictionary(Of String, String) From {{"Name", "Dual1"}, {"Description", "first"}})
        DbConnector.UtsUpdate("uts_customer", tb, New Dictionary(Of String, String) From {{"Description", "second"}}, "`Name` = 'Dual1'")
        DbConnector.UtsInsertOrUpdate("uts_customer", tb, New Dictionary(Of String, String) From {{"Name", "Dual2"}, {"Description", "new"}}, "`Name` = 'Dual2'")
        DbConnector.UtsInsertOrUpdate("uts_customer", tb, New Dictionary(Of String, String) From {{"Description", "kept"}}, "`Name` = 'Dual2'")

        Assert.Equal("second", Remote("Select Description From uts_customer.TBL_ProductionLine Where Name = 'Dual1'"))
        Assert.Equal("second", Local("Select Description From TBL_ProductionLine Where Name = 'Dual1'"))
        Assert.Equal("kept", Remote("Select Description From uts_customer.TBL_ProductionLine Where Name = 'Dual2'"))
        Assert.Equal("kept", Local("Select Description From TBL_ProductionLine Where Name = 'Dual2'"))
        Assert.Equal(1L, Remote("Select count(*) From uts_customer.TBL_ProductionLine Where Name = 'Dual2'"))
        Assert.Empty(Cached("Dual"))
    End Sub

    <Fact>
    Public Sub TestResultIsSavedToLogSnListAndOrder()
        Dim station = NewStation(901)
        Dim tbName = TestLogTable.TableName(901, 1)
        Remote("Insert into uts_customer.TBL_OrderInternal (ID, OrderID, CompanyID, ProductTypeID, ProductID, OrderStatus, InternalNo) Values (501, 1, 1, 1, 901, 3, 'MO-501')")
        Local("Insert into TBL_OrderInternal (ID, OrderID, CompanyID, ProductTypeID, ProductID, OrderStatus, InternalNo) Values (501, 1, 1, 1, 901, 3, 'MO-501')")

        DbConnector.AddTestLogCols(tbName, New Dictionary(Of String, String) From {{"Voltage", "varchar(16)"}})
        Dim result = NewResult("sn-j3-1")
        result.OrderID = 501
        result.AddCustomRecord("Voltage", "3.30")
        DbConnector.SaveTestLog(tbName, station, result)

        Assert.Equal("3.30", Remote($"Select Voltage From uts_customer.{tbName} Where DUT_SN = 'SN-J3-1'"))
        Assert.Equal("3.30", Local($"Select Voltage From {tbName} Where DUT_SN = 'SN-J3-1'"))
        Assert.Equal(1, CInt(Remote("Select Result2 From uts_customer.TBL_SnList Where BarCode = 'SN-J3-1' And ProductID = 901")))
        Assert.Equal(1, CInt(Local("Select Result2 From TBL_SnList Where BarCode = 'SN-J3-1' And ProductID = 901")))
        Assert.Equal(New Date(2024, 5, 6, 7, 8, 9), CDate(Remote("Select S2 From uts_customer.TBL_SnList Where BarCode = 'SN-J3-1'")))
        Assert.Equal(4, CInt(Remote("Select OrderStatus From uts_customer.TBL_OrderInternal Where ID = 501")))

        ' A unique log keeps one row per barcode.
        DbConnector.SaveUniqueTestLog(tbName, station, NewResult("SN-J3-1"))
        Assert.Equal(1L, Remote($"Select count(*) From uts_customer.{tbName} Where DUT_SN = 'SN-J3-1'"))
        Assert.Equal(1L, Local($"Select count(*) From {tbName} Where DUT_SN = 'SN-J3-1'"))

        ' At an assembly station (its log has AssemblySn, as the release adds) the other barcodes
        ' of one unit get a log row and an SN-list entry each.
        Dim assem = NewStation(902, ProcessStation.StationTypeEnum.Assem)
        DbConnector.AddTestLogCols(TestLogTable.TableName(902, 1), New Dictionary(Of String, String) From {{"AssemblySn", "varchar(128)"}})
        DbConnector.SaveOtherSn(New List(Of String) From {"SN-J3-1", "SN-J3-2", "SN-J3-3"}, assem, NewResult("SN-J3-1"))
        Assert.Equal(2L, Remote("Select count(*) From uts_customer.TBL_SnList Where BarCode In ('SN-J3-2', 'SN-J3-3') And Result2 = 1"))
        Assert.Equal(2L, Local("Select count(*) From TBL_SnList Where BarCode In ('SN-J3-2', 'SN-J3-3') And Result2 = 1"))

        DbConnector.SaveTestRecord(tbName, New Dictionary(Of String, String) From {{"DUT_SN", "SN-J3-REC"}, {"Voltage", "1.25"}})
        Assert.Equal("1.25", Remote($"Select Voltage From uts_customer.{tbName} Where DUT_SN = 'SN-J3-REC'"))
        Assert.Equal("1.25", Local($"Select Voltage From {tbName} Where DUT_SN = 'SN-J3-REC'"))
        Assert.Empty(Cached("SN-J3"))
    End Sub
End Class
