' Holds one station's settings within a project, and keeps its station type mirrored into a
' StationPacket created alongside it. The constructor fills placeholder values (-1 for ids and
' orders, empty strings, type None, serial source Auto) before linking the parent project.
Imports System.Drawing
Imports UTS_Core.UTSModule.Project

Namespace UTSModule.Station
Public Class ProcessStation
    Public Sub New(project As ProjectInfo)
        StationID = -1
        Name = String.Empty
        Description = String.Empty
        ' Writes the field rather than the property, so no type is pushed into the packet during
        ' construction.
        _stationType = StationTypeEnum.None
        PreViewImage = Nothing
        UserId = -1
        DevType = String.Empty
        DevApp = String.Empty
        SnListOrder = -1
        IsValid = True
        ' The StationType setter dereferences Packet, so assigning StationType before this line
        ' would throw.
        Packet = New StationPacket(Me)
        ParentProject = project
        SnType = SnTypeEnum.Auto
    End Sub

    Public Enum SnTypeEnum
        None = 0
        Auto = 1
        Test = 2
        Excel = 3
    End Enum

    Public Enum StationTypeEnum
        None = 0
        AOI = 1
        Test = 2
        Assem = 3
        PE = 4
        QA = 5
        Package = 6

        Test2 = 7
        PackageTest = 8
    End Enum

    Private _stationType As StationTypeEnum

    Public Property StationID As Integer
    Public Property Name As String
    ''' <summary>
    ''' Each assignment updates the field and then Packet.StationType, keeping both equal; reads
    ''' come from the field.
    ''' </summary>
    Public Property StationType As StationTypeEnum
        Set(value As StationTypeEnum)
            _stationType = value
            Packet.StationType = _stationType
        End Set
        Get
            Return _stationType
        End Get
    End Property

    Public Property ArtworkOrder As Integer
    Public Property Description As String

    Public Property PreViewImage As Image

    Public Property DevType As String
    Public Property DevApp As String
    Public Property UserId As Integer
    Public Property SnListOrder As Integer
    Public Property IsValid As Boolean

    Public Property SnType As SnTypeEnum

    Public Property Packet As StationPacket
    Public Property ParentProject As ProjectInfo


    Public Property InfoChanged As Boolean
    Public Property TypeChange As Boolean

    Public Property PreviewImageChanged As Boolean

End Class
End Namespace
