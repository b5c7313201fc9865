Imports UTS_Core.UTSModule.Project
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.Test
Imports UTS_Core.UTSModule.Test.Command

''' <summary>
''' Shared helpers of the runner tests: a station whose plan is loaded from a plan file in Plans/,
''' handed to the tester as the program does, and one command built and run through
''' TestCommandManger as the runner builds it from a row.
''' </summary>
Friend Module Runner

    ''' <summary>
    ''' A test station whose plan is loaded from Plans/name, set as the tester's station.
    ''' </summary>
    Function LoadStation(name As String) As ProcessStation
        Dim station As New ProcessStation(New ProjectInfo(7, "tester", "Runner")) With {
            .StationType = ProcessStation.StationTypeEnum.Test, .UserId = 7}
        station.Packet.StationPlan.LoadFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plans", name))
        UtsTester.CreateTester().ProcessStation = station
        Return station
    End Function

    Function Plan(station As ProcessStation) As StationTestPlan
        Return CType(station.Packet.StationPlan, StationTestPlan)
    End Function

    ''' <summary>
    ''' The first row of the plan with this label or description.
    ''' </summary>
    Function PlanRow(station As ProcessStation, text As String) As RowNode
        Return Plan(station).RowList.First(Function(n) n.Label = text OrElse n.Description = text)
    End Function

    Function Run(type As String, name As String, ParamArray params() As String) As TestCommandReturn
        Dim command As New TestCommand With {.Type = type, .Name = name, .Parameter = params.ToList()}
        Return TestCommandManger.CreateExecutor(command).Execute()
    End Function
End Module
