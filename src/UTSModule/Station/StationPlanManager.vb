' Builds the plan object that matches a station type, passing it the station packet, and returns
' Nothing for types without a plan.
Imports UTS_Core.UTSModule.Station

Namespace UTSModule.Station
Public Class StationPlanManager

    Public Shared Function CreateStationPlan(type As ProcessStation.StationTypeEnum, packet As StationPacket) As StationPlan
        Select Case type
            Case ProcessStation.StationTypeEnum.Test
                Return New StationTestPlan(packet)
            Case ProcessStation.StationTypeEnum.Package
                Return New StationPackagePlan(packet)
            ' Station types other than Test and Package get no plan, so callers receive Nothing
            ' and must check for it.
            Case Else
                Return Nothing
        End Select
    End Function
End Class
End Namespace
