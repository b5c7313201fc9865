Namespace UTSModule
''' <summary>
''' The local folders of the app and the paths on the FTP server. Local paths are joined with '\'
''' and folder paths carry no trailing separator; remote paths use '/'.
''' A packet's info file, Resource and TestPlan folders lie in its own folder under
''' StationDesignDirPath, since the packet is archived relative to that folder.
''' </summary>
Public Class UtsPath
    ''' <summary>
    ''' Every local vendor folder and every remote path begins with this name. It is read on each
    ''' call, so changing it moves all of them at once.
    ''' </summary>
    Public Shared Property VendorName As String = "UTS"

#Region "当前站包路径"
    ''' <summary>
    ''' These are set from outside for the current packet, and nothing in this class keeps them in
    ''' step with the GetStationPacket functions.
    ''' </summary>
    Public Shared Property StationPacketDirPath As String
    Public Shared Property StationPacketInfoPath As String
    Public Shared Property StationPacketResourceDirPath As String
    Public Shared Property StationPacketTestPlanDirPath As String
#End Region

#Region "本地路径"
    Public Shared Function SystemDirPath() As String
        ' All local paths hang off the executable's folder, so the whole tree moves with the
        ' installation.
        Return Application.StartupPath
    End Function

    Private Shared Function VendorDirPath() As String
        Return $"{SystemDirPath()}\{VendorName}"
    End Function

    Public Shared Function ProjectDesignDirPath() As String
        Return $"{VendorDirPath()}\Project"
    End Function

    Public Shared Function ProjectFilePath(projectName As String) As String
        ' Each project has its own folder holding an XML file of the same name, so project "A"
        ' gives ...\Project\A\A.xml.
        Return $"{ProjectDesignDirPath()}\{projectName}\{projectName}.xml"
    End Function

    Public Shared Function ProductMasterImageDirPath() As String
        Return $"{VendorDirPath()}\Product\MasterImage"
    End Function

    Public Shared Function ProductMasterImagePath(imageName As String) As String
        Return $"{ProductMasterImageDirPath()}\{imageName}"
    End Function

    Public Shared Function ProductPreviewImageDirPath() As String
        Return $"{VendorDirPath()}\Product\PreviewImage"
    End Function

    Public Shared Function ProductPreviewImagePath(imageName As String) As String
        Return $"{ProductPreviewImageDirPath()}\{imageName}"
    End Function

    Public Shared Function StationDesignDirPath() As String
        Return $"{VendorDirPath()}\StationDesign"
    End Function

    Public Shared Function GetStationPacketDirPath(packetName As String) As String
        ' The packet name is used unchanged as a folder name. The info, Resource and TestPlan
        ' paths all build on this path, so they always stay inside the packet's folder.
        Return $"{StationDesignDirPath()}\{packetName}"
    End Function

    Public Shared Function GetStationPacketInfoPath(packetName As String) As String
        Return $"{GetStationPacketDirPath(packetName)}\StationInfo.xml"
    End Function

    Public Shared Function GetStationPacketResourceDirPath(packetName As String) As String
        Return $"{GetStationPacketDirPath(packetName)}\Resource"
    End Function

    Public Shared Function GetStationPacketTestPlanDirPath(packetName As String) As String
        Return $"{GetStationPacketDirPath(packetName)}\TestPlan"
    End Function

    Public Shared Function StationReleaseDirPath() As String
        Return $"{VendorDirPath()}\StationRelease"
    End Function

    Public Shared Function StationProjectReleaseDirPath(projectIndex As Integer) As String
        Return $"{StationReleaseDirPath()}\{projectIndex}"
    End Function

    Public Shared Function StationPacketReleaseDirPath(projectIndex As Integer, stationId As Integer) As String
        ' Releases are grouped by project index, then by station id, so project 3, station 7 gives
        ' ...\StationRelease\3\7.
        Return $"{StationProjectReleaseDirPath(projectIndex)}\{stationId}"
    End Function

    Public Shared Function StationPacketPath(projectIndex As Integer, stationId As Integer, fileName As String) As String
        Return $"{StationPacketReleaseDirPath(projectIndex, stationId)}\{fileName}"
    End Function
#End Region

#Region "FTP路径"
    Public Shared Function RemoteProductMasterImagePath(imageName As String) As String
        ' The remote image folders mirror the local Product layout under /VendorName instead of
        ' the startup folder.
        Return $"/{VendorName}/Product/MasterImage/{imageName}"
    End Function

    Public Shared Function RemoteProductPreviewImagePath(imageName As String) As String
        Return $"/{VendorName}/Product/PreviewImage/{imageName}"
    End Function

    Public Shared Function RemoteStationPacketPath(projectIndex As Integer, stationId As Integer, fileName As String) As String
        ' This uses the same project and station layout as StationPacketPath. For project 3,
        ' station 7 and file p.tar, the two paths differ only in their root and separator.
        Return $"/{VendorName}/StationRelease/{projectIndex}/{stationId}/{fileName}"
    End Function
#End Region
End Class
End Namespace
