''' <summary>
''' Holds a project ID, station ID, packet name, packet MD5 string and description as plain settable
''' properties.
''' </summary>
Public Class StationPacketVo
    Public Property ProjectID As Integer
    Public Property StationID As Integer
    Public Property PacketName As String
    Public Property PacketMd5 As String
    Public Property Description As String
End Class
