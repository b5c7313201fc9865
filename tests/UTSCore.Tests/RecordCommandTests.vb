Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Test.Command

''' <summary>
''' The runner's record commands on the SN list, created through TestCommandManger as the runner
''' does.
''' </summary>
Public Class RecordCommandTests
    Inherits TestDbs

    ''' <summary>
    ''' Builds a System command from a name and a parameter list and runs it through
    ''' TestCommandManger.CreateExecutor, as the runner does. The tests check each command's result
    ''' against the remote and local SN lists. Rows are inserted into both databases first. The last
    ''' steps point the remote connection at RemoteDown to check that Both reads the local list and
    ''' that SetRecord caches its update.
    ''' </summary>
    Private Shared Function Run(name As String, ParamArray parameters As String()) As TestCommandReturn
        Dim command As New TestCommand With {.Type = "System", .Name = name, .Parameter = parameters.ToList()}
        Return TestCommandManger.CreateExecutor(command).Execute()
    End Function

    <Fact>
    Public Sub RecordCommandsReadAndWriteTheSnList()
        For Each sn In {"SN-R-1", "SN-R-2"}
            ' Each serial number gets a row in both the remote and the local list, so a read from
            ' either source finds it.
            Remote($"Insert into uts_customer.TBL_SnList (OrderID, OrderInternalID, ProductID, BarCode) Values (-1, -1, 1, '{sn}')")
            Local($"Insert into TBL_SnList (OrderID, OrderInternalID, ProductID, BarCode) Values (-1, -1, 1, '{sn}')")
        Next

        Assert.True(Run("SetRecord", "SN-R-2", "AssemblySn", "A-1").ExecuteResult)
        ' The last parameter picks the source to read, Local or Remote; the one SetRecord above
        ' reached both lists.
        Assert.Equal("A-1", Run("GetRecord", "SN-R-2", "AssemblySn", "Local").RecordValue)
        Assert.Equal("A-1", Run("GetRecord", "SN-R-2", "AssemblySn", "Remote").RecordValue)

        ' After CombindRecord of SN-R-1 with SN-R-2 over the listed fields, SN-R-1 reads A-1, the
        ' value that was set on SN-R-2.
        Assert.True(Run("CombindRecord", "SN-R-1", "SN-R-2", "AssemblySn:ProductID").ExecuteResult)
        Assert.Equal("A-1", Run("GetRecord", "SN-R-1", "AssemblySn", "Both").RecordValue)
        ' Get_DB_Data takes a database selector and a schema first, then the table, the field and
        ' a Where condition.
        Assert.Equal("A-1", Run("Get_DB_Data", "1", "uts_customer", "TBL_SnList", "AssemblySn", "BarCode = 'SN-R-1'").RecordValue)
        Assert.Equal("A-1", Run("Get_DB_Data", "0", "", "TBL_SnList", "AssemblySn", "BarCode = 'SN-R-2'").RecordValue)

        ' With the remote server unreachable, Both reads the local list and SetRecord caches its update.
        UtsDb.RemoteConnString = RemoteDown
        Assert.Equal("A-1", Run("GetRecord", "SN-R-2", "AssemblySn", "Both").RecordValue)
        Assert.True(Run("SetRecord", "SN-R-2", "AssemblySn", "A-2").ExecuteResult)
        Assert.Equal("A-2", Local("Select AssemblySn From TBL_SnList Where BarCode = 'SN-R-2'"))
        ' Exactly one cached statement carries the new value.
        Assert.Single(Cached("'A-2'"))
    End Sub

    <Fact>
    Public Sub AFailedRemoteReadFailsTheStepWithATipAndBothReadsTheLocalList()
        Local("Insert into TBL_SnList (OrderID, OrderInternalID, ProductID, BarCode) Values (-1, -1, 1, 'SN-R-LOCAL')")
        ' SN-R-LOCAL exists only in the local list, so a Remote read fails and sets a tip text.
        Dim missing = Run("GetRecord", "SN-R-LOCAL", "AssemblySn", "Remote")
        Assert.False(missing.ExecuteResult)
        Assert.NotEmpty(missing.ExecuteResultTipString)
        ' An unknown field name also fails the read.
        Assert.False(Run("GetRecord", "SN-R-LOCAL", "NoSuchField", "").ExecuteResult)
        Assert.True(Run("GetRecord", "SN-R-LOCAL", "AssemblySn", "Both").ExecuteResult)
    End Sub
End Class
