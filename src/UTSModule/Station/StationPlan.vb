' Base class for station plans: the constructor binds the plan to its packet and fixes the station
' type, while subclasses define defaults, saving and loading.
Imports System.Xml.XPath

Namespace UTSModule.Station
    Public MustInherit Class StationPlan
        Implements IStationPlan

        Public Property ParentPacket As StationPacket

        Public ReadOnly StationType As ProcessStation.StationTypeEnum

        Public MustOverride Sub CreateStationPlan() Implements IStationPlan.CreateStationPlan

        Public MustOverride Sub SaveFile(ByVal path As String) Implements IStationPlan.SaveFile

        Public MustOverride Sub LoadFile(ByVal path As String) Implements IStationPlan.LoadFile

        ''' <summary>
        ''' The test rows of the plan. A plan without them, such as a packing station's, has none.
        ''' </summary>
        Public Overridable ReadOnly Property RowNodes As RowNodeCollection
            Get
                ' Each call returns the collection of a fresh RowNode, so the plan keeps no
                ' reference to it.
                Return New RowNode().RowNodes
            End Get
        End Property

        Public Sub New(ByVal packet As StationPacket)
            ' The packet and its ParentProcessStation must be set, or the station type lookup
            ' throws.
            ParentPacket = packet
            StationType = packet.ParentProcessStation.StationType
        End Sub

    End Class

End Namespace
