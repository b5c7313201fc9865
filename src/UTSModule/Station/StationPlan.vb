Imports System.Xml.XPath
Imports UTS_Core.UTSModule.Packet

Namespace UTSModule.Station
    Public MustInherit Class StationPlan
        Implements IStationPlan

        Public Property ParentPacket As StationPacket

        Public ReadOnly StationType As ProcessStation.StationTypeEnum

        Public MustOverride Sub CreateStationPlan() Implements IStationPlan.CreateStationPlan

        Public MustOverride Sub SaveFile(ByVal path As String) Implements IStationPlan.SaveFile

        Public MustOverride Sub LoadFile(ByVal path As String) Implements IStationPlan.LoadFile

        ''' <summary>
        ''' Packet and its ParentProcessStation must not be Nothing. StationType is read once here
        ''' and does not follow later station changes.
        ''' </summary>
        Public Sub New(ByVal packet As StationPacket)
            ParentPacket = packet
            StationType = packet.ParentProcessStation.StationType
        End Sub

    End Class

End Namespace
