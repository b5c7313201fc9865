Imports System.Reflection
Imports System.Xml
Imports UTS_Core.Security
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Station

''' <summary>
''' The station page: a packet created, filled and released, loaded back, following the main
''' window's station; and the rules a release and a load rest on.
''' </summary>
<Collection("Ui")>
Public Class StationDesignTests
    Inherits TestPages

    ''' <summary>The station page on a shown host, as the main window holds it.</summary>
    Private Shared Function ShowPage(host As Form, packet As StationPacket) As FrmStationDesign
        ' The host is shown before ShowForm, and DoEvents handles the pending messages before the
        ' page is handed back for clicks.
        host.Show()
        Dim page As New FrmStationDesign
        page.ShowForm(host, packet)
        Application.DoEvents()
        Return page
    End Function

    Private Shared Sub AddStationRow(station As ProcessStation)
        ' REPLACE INTO writes the row over any row with the same ID, so repeated runs with the
        ' same ids do not collide. The same statement runs locally and, with the uts_customer
        ' schema prefix, on the remote database.
        Dim sql = $"Replace Into TBL_StationList (ID, ProjectID, StationName, StationType, ArtworkOrder, SnListOrder) Values ({station.StationID}, {station.ParentProject.Index}, '{station.Name}', 'Test', 1, 1)"
        Remote(sql.Replace("TBL_", "uts_customer.TBL_"))
        Local(sql)
    End Sub

    <Fact>
    Public Sub CreatedPacketWithResourcesAndPictureIsReleased()
        Dim station = NewStation(9001, 9101)
        AddStationRow(station)
        IO.Directory.CreateDirectory($"{Files}/Res/Deep")
        IO.File.WriteAllText($"{Files}/a.txt", "A")
        IO.File.WriteAllText($"{Files}/Res/Deep/b.txt", "B")
        Using host As New Form, boxes As New ModalBoxes
            Dim page = ShowPage(host, station.Packet)
            ' The dialog answers are listed in the order of the three actions below: file, folder,
            ' picture.
            Using New FileDialogs($"{Files}/a.txt", $"{Files}/Res", Picture("pic.png", 800, 400))
                page.TsBtnAddResourceFile.PerformClick()
                page.TsBtnAddResourceDir.PerformClick()
                ' The picture is chosen by a double-click on the picture box, raised through the
                ' protected OnDoubleClick.
                GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(page.PicStation, {EventArgs.Empty})
            End Using
            page.RtxCurrentImprint.Text = "first release"
            page.TsBtnReleaseStation.PerformClick()
            ' The release produces three message boxes, and the last one names the released file.
            Assert.Equal($"项目站包 {station.Packet.FileName} 发布成功!", boxes.Messages.Last())
            Assert.Equal(3, boxes.Messages.Count)
        End Using

        Dim packet = station.Packet
        Assert.Equal(1, packet.StationVersion)
        ' The first release sets version 1. The file name starts with the project id, the station
        ' id and the two-digit revision.
        Assert.StartsWith("TP_9001_9101_REV_01_", packet.FileName)
        Dim tar = UtsPath.StationPacketPath(9001, 9101, packet.FileName)
        Assert.True(IO.File.Exists(tar))
        Assert.True(UtsFtp.CreateObject().FtpFileExists(UtsPath.RemoteStationPacketPath(9001, 9101, packet.FileName)))
        Dim unpacked = $"{Files}/unpacked"
        ' The unpacked tar must hold the added file, the folder with its nested file, the picture
        ' saved as the station id with .jpg, and the main plan.
        Compress.Compress.TarExtractToDirectory(tar, unpacked)
        For Each name In {"Resource/a.txt", "Resource/Res/Deep/b.txt", "Resource/9101.jpg", "TestPlan/Main.xml"}
            Assert.True(IO.File.Exists($"{unpacked}/{packet.Name}/{name}"), name)
        Next

        ' The release is logged with the packet MD5 in both databases, and the station row in each
        ' now names the released file.
        Dim where = $"Where ProjectID = 9001 And StationID = 9101 And PacketName = '{packet.FileName}'"
        Assert.Equal(packet.PacketMD5, Remote($"Select PacketMd5 From uts_customer.TBL_TP_Release_Log {where}"))
        Assert.Equal(packet.PacketMD5, Local($"Select PacketMd5 From TBL_TP_Release_Log {where}"))
        Assert.Equal(packet.FileName, Remote("Select PacketName From uts_customer.TBL_StationList Where ID = 9101"))
        Assert.Equal(packet.FileName, Local("Select PacketName From TBL_StationList Where ID = 9101"))

        Dim info As New XmlDocument
        info.Load($"{unpacked}/{packet.Name}/StationInfo.xml")
        ' StationInfo.xml inside the packet stores the password, release password and valid date
        ' encrypted. Each must differ from its plain value and decrypt under the server key, the
        ' date as yyyy-MM-dd.
        Dim stored = Function(name As String) info.SelectSingleNode($"Configs/StationInfo/{name}").InnerText
        Assert.NotEqual("123456", stored("PassWord"))
        Assert.Equal("123456", Aes128.DecryptStr(stored("PassWord"), Aes128.ServerAesKey))
        Assert.Equal("00803", Aes128.DecryptStr(stored("ReleasePwd"), Aes128.ServerAesKey))
        Assert.Equal($"{packet.ValidDate:yyyy-MM-dd}", Aes128.DecryptStr(stored("ValidDate"), Aes128.ServerAesKey))
    End Sub

    <Fact>
    Public Sub ReleasedPacketLoadsIntoAnEmptyDesignFolderAndReleasesAgain()
        Dim released = NewStation(9002, 9102)
        ' Passwords, version and a plan row are set before the release, so the load can be checked
        ' field by field.
        released.Packet.EditPwd = "e-pwd"
        released.Packet.ReleasePwd = "r-pwd"
        released.Packet.StationVersion = 4
        CType(released.Packet.StationPlan, StationTestPlan).RowList(2).Description = "probe the supply"
        released.Packet.ReleasePacket()
        ' The design folder and the local tar are both removed. The load must bring the tar back,
        ' as asserted below, and unpack it into an empty folder.
        IO.Directory.Delete(UtsPath.StationDesignDirPath(), True)
        IO.File.Delete(UtsPath.StationPacketPath(9002, 9102, released.Packet.FileName))
        ' A second station of the same project is created after the removal. Its packet folder
        ' must outlive the next release.
        Dim other = NewStation(9002, 9112).Packet

        Dim station As New Project.ProjectInfo(1, "tester", "P9002") With {.Index = 9002}
        Dim loaded As New ProcessStation(station) With {.StationID = 9102, .Name = "S9102", .UserId = 1}
        loaded.StationType = ProcessStation.StationTypeEnum.Test
        loaded.Packet.FileName = released.Packet.FileName
        ' The released MD5 is passed on because LoadPacket checks the tar against it, as the MD5
        ' rule test below shows.
        loaded.Packet.PacketMD5 = released.Packet.PacketMD5
        loaded.Packet.LoadPacket()

        Assert.True(IO.File.Exists(UtsPath.StationPacketPath(9002, 9102, released.Packet.FileName)))
        Assert.Equal(4, loaded.Packet.StationVersion)
        Assert.Equal("e-pwd", loaded.Packet.EditPwd)
        Assert.Equal("r-pwd", loaded.Packet.ReleasePwd)
        Dim plan = CType(loaded.Packet.StationPlan, StationTestPlan)
        Assert.Equal(CType(released.Packet.StationPlan, StationTestPlan).RowCount, plan.RowCount)
        Assert.Equal("probe the supply", plan.RowList(2).Description)

        loaded.Packet.StationVersion = 5
        ' Version 5 and a later modified time give a new release, whose name must start with
        ' REV_05.
        loaded.Packet.ModifiedTime = Now.AddSeconds(1)
        loaded.Packet.ReleasePacket()
        Assert.StartsWith("TP_9002_9102_REV_05_", loaded.Packet.FileName)
        Assert.True(IO.File.Exists(UtsPath.StationPacketPath(9002, 9102, loaded.Packet.FileName)))
        Assert.True(IO.Directory.Exists(UtsPath.GetStationPacketDirPath(other.Name)))
    End Sub

    <Fact>
    Public Sub StationPageFollowsTheMainWindowsStationBeforeItsTabIsOpened()
        ' The main window holds the project page in the first tab and the station page in the
        ' second. The station page stays disabled until a station is set.
        Dim pages = MainPages()
        Assert.IsType(Of Project.FrmProject)(pages.TabPages(0).Controls(0))
        Dim page = Assert.IsType(Of FrmStationDesign)(pages.TabPages(1).Controls(0))
        Assert.False(page.Enabled)
        Assert.True(UtsAppForm.CreateSingleton().IsInitialized)

        Dim station = NewStation(9003, 9103)
        ' Setting the main window's station must enable the page and fill it with that station's
        ' packet, names and title, even though its tab was never opened.
        UtsAppForm.CreateSingleton().ProcessStation = station
        Assert.True(page.Enabled)
        Assert.Same(station.Packet, page.StationPacket)
        Assert.Equal("S9103", page.TxtTestStation.Text)
        Assert.Equal("P9003", page.TxtProjectName.Text)
        Assert.EndsWith(station.Packet.Name, page.Text)
        UtsAppForm.CreateSingleton().Hide()
    End Sub

    <Fact>
    Public Sub ShownPacketTakesTheResourcesAndItsReleaseLeavesTheOthers()
        Dim shown = NewStation(9007, 9107)
        ' This station is created last, yet the page must act on the station set on the main
        ' window.
        Dim createdLast = NewStation(9007, 9117)
        Dim page = CType(MainPages().TabPages(1).Controls(0), FrmStationDesign)
        UtsAppForm.CreateSingleton().ProcessStation = shown
        IO.File.WriteAllText($"{Files}/a.txt", "A")
        Using boxes As New ModalBoxes
            Using New FileDialogs($"{Files}/a.txt")
                page.TsBtnAddResourceFile.PerformClick()
            End Using
            Assert.True(IO.File.Exists($"{UtsPath.GetStationPacketResourceDirPath(shown.Packet.Name)}/a.txt"))
            Assert.False(IO.File.Exists($"{UtsPath.GetStationPacketResourceDirPath(createdLast.Packet.Name)}/a.txt"))

            page.RtxCurrentImprint.Text = "first release"
            page.TsBtnReleaseStation.PerformClick()
            Assert.Equal($"项目站包 {shown.Packet.FileName} 发布成功!", boxes.Messages.Last())
        End Using
        ' Releasing the shown station must leave the other station's packet folder in place.
        Assert.True(IO.Directory.Exists(UtsPath.GetStationPacketDirPath(createdLast.Packet.Name)))
        UtsAppForm.CreateSingleton().Hide()
    End Sub

    <Fact>
    Public Sub PacketOfAStationWithNoPlanIsReleasedAndLoadedBack()
        ' An Assem station has no test plan, and release and load must still round-trip its
        ' version.
        Dim released = NewStation(9008, 9108, ProcessStation.StationTypeEnum.Assem)
        released.Packet.StationVersion = 2
        released.Packet.ReleasePacket()
        Assert.True(IO.File.Exists(UtsPath.StationPacketPath(9008, 9108, released.Packet.FileName)))

        Dim loaded As New ProcessStation(released.ParentProject) With {.StationID = 9108}
        loaded.StationType = ProcessStation.StationTypeEnum.Assem
        loaded.Packet.FileName = released.Packet.FileName
        loaded.Packet.LoadPacket()
        Assert.Equal(2, loaded.Packet.StationVersion)
    End Sub

    <Fact>
    Public Sub ADownloadReplacesAnOlderLocalCopy()
        Dim ftp = UtsFtp.CreateObject()
        Dim copy = $"{Files}/copy.txt"
        IO.File.WriteAllText(copy, "second release")
        ' The newer text is uploaded, the local copy is overwritten with older text, and then the
        ' file is downloaded. The download must replace the existing file.
        ftp.FtpUpload("/uts-test/copy.txt", copy)
        IO.File.WriteAllText(copy, "first")
        ftp.FtpDownload("/uts-test/copy.txt", copy)
        Assert.Equal("second release", IO.File.ReadAllText(copy))
    End Sub

#Region "Rules"
    ''' <summary>
    ''' Each case leaves one field empty. The release must stop with just that message and change
    ''' nothing: version 0, the same file name and no release folder.
    ''' </summary>
    <Theory>
    <InlineData("", "r", "imprint", "请输入编辑密码...")>
    <InlineData("e", "", "imprint", "请输入发布密码...")>
    <InlineData("e", "r", "", "请输入版本说明...")>
    Public Sub ReleaseNeedsBothPasswordsAndAnImprint(editPwd As String, releasePwd As String, imprint As String, message As String)
        Dim station = NewStation(9004, 9104)
        Dim name = station.Packet.FileName
        Using host As New Form, boxes As New ModalBoxes
            Dim page = ShowPage(host, station.Packet)
            page.TxtEditPwd.Text = editPwd
            page.TxtReleasePwd.Text = releasePwd
            page.RtxCurrentImprint.Text = imprint
            page.TsBtnReleaseStation.PerformClick()
            Assert.Equal({message}, boxes.Messages)
        End Using
        Assert.Equal(0, station.Packet.StationVersion)
        Assert.Equal(name, station.Packet.FileName)
        Assert.False(IO.Directory.Exists(UtsPath.StationPacketReleaseDirPath(9004, 9104)))
    End Sub

    <Fact>
    Public Sub LoadRefusesAPacketWhoseMd5DiffersAndDropsIt()
        Dim station = NewStation(9005, 9105)
        station.Packet.StationVersion = 1
        station.Packet.ReleasePacket()
        Dim tar = UtsPath.StationPacketPath(9005, 9105, station.Packet.FileName)
        ' A digest that cannot match the released tar must make LoadPacket throw, and the local
        ' tar must be deleted.
        station.Packet.PacketMD5 = "00000000000000000000000000000000"
        Dim err = Assert.Throws(Of Exception)(Sub() station.Packet.LoadPacket())
        Assert.Equal("MD5校验失败，请重新选择当前站位下载更新包", err.Message)
        Assert.False(IO.File.Exists(tar))
    End Sub

    <Fact>
    Public Sub PageKeepsAPastValidDateAndRenewsOneBeforeItsFirstDay()
        Dim station = NewStation(9006, 9106)
        Using host As New Form, boxes As New ModalBoxes
            ' Yesterday's date is shown as it is. The old date set next is replaced, on the next
            ' ShowForm, by today plus six months.
            station.Packet.ValidDate = Today.AddDays(-1)
            Dim page = ShowPage(host, station.Packet)
            Assert.Equal(Today.AddDays(-1), page.DtpValidDate.Value)

            station.Packet.ValidDate = New Date(2020, 1, 1)
            page.ShowForm(host, station.Packet)
            Assert.Equal(Today.AddMonths(6), page.DtpValidDate.Value.Date)
        End Using
    End Sub
#End Region
End Class
