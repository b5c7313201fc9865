Imports System.Reflection
Imports System.Xml
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.DbTableModel.Customer
Imports UTS_Core.UTSModule.Project

''' <summary>
''' The project page: a project created, saved, loaded, cloned, released and deleted, its pictures
''' and its stations, through the page's buttons and dialogs.
''' </summary>
<Collection("Ui")>
Public Class ProjectPageTests
    Inherits TestPages

    ''' <summary>
    ''' Drives the project page through its toolbar buttons, dialogs and station grid, then checks
    ''' the page's fields, the saved XML project file and the rows in the remote database. The
    ''' helpers open the page on a shown host form and answer the create and load dialogs through
    ''' WhenOpen before the button that opens them is clicked. They also fill station rows by grid
    ''' column and seed project and station rows with Replace Into, so a test can run again on the
    ''' same IDs. The packet tests take the pages from MainPages, where tab 0 holds the project page
    ''' and tab 1 the station design page. ModalBoxes collects the message box texts that each test
    ''' asserts on.
    ''' </summary>
    Private Function ShowPage(host As Form) As FrmProject
        host.Show()
        Dim page As New FrmProject
        page.ShowForm(host, User)
        ' Processes pending window messages, so the work queued by showing the page is done before
        ' a test reads or clicks its controls.
        Application.DoEvents()
        Return page
    End Function

    Private Shared Sub NewProject(page As FrmProject, name As String)
        ' The handler is set up before the button is clicked, because the dialog it fills is
        ' opened by that click.
        Using WhenOpen(Of DlgCreateProject)(Sub(dlg)
                                                dlg.CboProjectName.Text = name
                                                dlg.OK_Button.PerformClick()
                                            End Sub)
            page.TsBtnNewProject.PerformClick()
        End Using
    End Sub

    ''' <summary>Picks the project in the load dialog that the button opens.</summary>
    Private Shared Sub Pick(button As ToolStripButton, mode As ProjectInfo.InitializeModeEnum, name As String)
        Using WhenOpen(Of DlgLoadProject)(Sub(dlg)
                                              ' The mode's enum value is used directly as the
                                              ' combo box index, so the combo's items must be in
                                              ' the enum's order.
                                              dlg.CboLoadProjectMode.SelectedIndex = mode
                                              dlg.CboProjectName.Text = name
                                              dlg.OK_Button.PerformClick()
                                          End Sub)
            button.PerformClick()
        End Using
    End Sub

    ''' <summary>Adds a station row and fills its cells: name, type, description, SN type, device type and app.</summary>
    Private Shared Sub AddStation(page As FrmProject, ParamArray cells As String())
        page.TsmAddStation.PerformClick()
        ' Rows counts the header row too, so the last data row is Rows - 1. With only the header
        ' present, the new station lands at row 1.
        Dim row = page.GrdStations.Rows - 1
        ' Zip pairs the fixed column numbers with the texts in order and stops at the shorter
        ' list, so passing fewer than six texts leaves the later columns as they are. Column 3 is
        ' skipped because it holds the station picture's image key, and column 8 holds the packet
        ' name.
        For Each pair In {1, 2, 4, 5, 6, 7}.Zip(cells, Function(col, text) (col, text))
            page.GrdStations.Cell(row, pair.col).Text = pair.text
        Next
    End Sub

    ''' <summary>A project row and its stations (ID, name, order), remote or local.</summary>
    Private Shared Sub Seed(db As Func(Of String, Object), prefix As String, id As Integer, name As String, ParamArray stations As (Id As Integer, Name As String)())
        ' Replace Into overwrites a row with the same ID, so seeding a test's fixed IDs again
        ' still leaves one row. The prefix is "uts_customer." for the remote schema and empty for
        ' the local database. The description, remark and price written here are the values the
        ' load tests assert.
        db($"Replace Into {prefix}TBL_Project (ID, ProductTypeID, ProjectName, Description, UserID, EolDate, Remark, Price, SnType, IsValid) Values ({id}, 1, '{name}', 'desc {name}', 1, '2027-06-30 00:00:00', 'remark', 12.5, 0, 1)")
        ' Each station gets ArtworkOrder and SnListOrder from its position, starting at 1, so the
        ' order in which the stations are passed is the order the grid shows them in.
        For i = 0 To stations.Length - 1
            db($"Replace Into {prefix}TBL_StationList (ID, ProjectID, StationName, StationType, ArtworkOrder, SnListOrder, StationDesc, SnType, Isvalid, PacketName) Values ({stations(i).Id}, {id}, '{stations(i).Name}', 'Test', {i + 1}, {i + 1}, 'about {stations(i).Name}', 2, 1, '')")
        Next
    End Sub

    Private Shared Function Names(page As FrmProject) As String()
        ' Reads column 1 of rows 1 to Rows - 1, skipping the header. With two stations, Rows is 3
        ' and Range(1, 2) yields rows 1 and 2.
        Return Enumerable.Range(1, page.GrdStations.Rows - 1).Select(Function(r) page.GrdStations.Cell(r, 1).Text).ToArray()
    End Function

    Private Shared Sub DoubleClick(control As Control)
        ' OnDoubleClick is protected, so it is called through reflection to raise DoubleClick as a
        ' user's double-click would.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub NewProjectRefusesABlankNameThenFillsThePage()
        Using host As New Form, boxes As New ModalBoxes
            Dim page = ShowPage(host)
            ' Before any project exists the name box is disabled; the assertions at the end show
            ' that a new project enables it.
            Assert.False(page.TxtProjectName.Enabled)
            Dim openAfterBlank As Boolean
            Using WhenOpen(Of DlgCreateProject)(Sub(dlg)
                                                    dlg.CboProjectName.Text = "  "
                                                    dlg.OK_Button.PerformClick()
                                                    ' Read right after OK is pressed with the blank
                                                    ' name: the dialog still being visible shows that
                                                    ' the blank name was refused rather than accepted.
                                                    openAfterBlank = dlg.Visible
                                                    dlg.CboProjectName.Text = "Alpha"
                                                    dlg.OK_Button.PerformClick()
                                                End Sub)
                page.TsBtnNewProject.PerformClick()
            End Using
            Assert.True(openAfterBlank)
            ' Exactly one box is shown, for the blank name; OK with the valid second name closes
            ' the dialog without a message.
            Assert.Equal({"请输入合法测试项目名称!"}, boxes.Messages)
            Assert.Equal("Alpha", page.TxtProjectName.Text)
            Assert.True(page.TxtProjectName.Enabled)
            Assert.True(page.GrdStations.Enabled)
            Assert.True(page.RadOrderCreate.Checked)
            ' One row means only the header, so a new project starts with no stations.
            Assert.Equal(1, page.GrdStations.Rows)
        End Using
    End Sub

    <Fact>
    Public Sub ProjectSavedToXmlLoadsBackWithEveryField()
        Using host As New Form, boxes As New ModalBoxes
            Dim page = ShowPage(host)
            NewProject(page, "Beta")
            page.TxtDescription.Text = "a board"
            page.TxtRemark.Text = "rev B"
            page.NudPrice.Value = 25.5D
            page.CboProjectType.SelectedIndex = 0
            page.DtpValidDate.Value = New Date(2028, 3, 4)
            page.RadTestCreate.Checked = True
            AddStation(page, "ICT", "Test", "in-circuit", "Excel", "DUT-1", "app.exe")
            ' Focuses the new station's row before the preview item is clicked; after loading,
            ' that row's column 3 carries an image key.
            page.GrdStations.Cell(1, 1).SetFocus()
            ' FileDialogs answers the file dialog with the path of a 300 by 200 picture made by
            ' Picture.
            Using New FileDialogs(Picture("station.png", 300, 200))
                page.MsiStationPreview.PerformClick()
            End Using
            page.TsBtnSaveProject.PerformClick()
            Assert.Equal("Save Beta Project Succes!", boxes.Messages.Last())
        End Using

        ' A second, fresh page shows that the values come from the saved XML file and not from
        ' controls that still hold them.
        Using host As New Form, boxes As New ModalBoxes
            Dim page = ShowPage(host)
            Pick(page.TsBtnLoadProject, ProjectInfo.InitializeModeEnum.LocalXmlLoad, "Beta")
            Assert.Empty(boxes.Messages)
            Assert.Equal({"Beta", "a board", "rev B", "通用"}, {page.TxtProjectName.Text, page.TxtDescription.Text, page.TxtRemark.Text, page.CboProjectType.Text})
            Assert.Equal(25.5D, page.NudPrice.Value)
            Assert.Equal(New Date(2028, 3, 4), page.DtpValidDate.Value.Date)
            Assert.True(page.RadTestCreate.Checked)
            Assert.Equal(2, page.GrdStations.Rows)
            Assert.Equal({"ICT", "Test", "in-circuit", "Excel", "DUT-1", "app.exe"}, {1, 2, 4, 5, 6, 7}.Select(Function(c) page.GrdStations.Cell(1, c).Text))
            Assert.NotEmpty(page.GrdStations.Cell(1, 3).ImageKey)
            ' The grid holds one image, for the one station that was given a picture.
            Assert.Equal(1, page.GrdStations.Images.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ProjectLoadsFromEitherDatabaseAndACloneIsSavedAsANewOne()
        ' Remote statements reach the uts_customer schema through the prefix, while the local
        ' database takes the table names bare.
        Seed(AddressOf Remote, "uts_customer.", 9301, "Remote9301", (9311, "FT"))
        Seed(AddressOf Local, "", 9302, "Local9302", (9312, "AOI"), (9313, "QA"))
        Using host As New Form, boxes As New ModalBoxes
            Dim page = ShowPage(host)
            Pick(page.TsBtnLoadProject, ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad, "Remote9301")
            Assert.Equal({"Remote9301", "desc Remote9301", "remark"}, {page.TxtProjectName.Text, page.TxtDescription.Text, page.TxtRemark.Text})
            Assert.Equal(12.5D, page.NudPrice.Value)
            Assert.True(page.RadTestCreate.Checked)
            Assert.Equal({"FT"}, Names(page))
            Assert.Equal("Test", page.GrdStations.Cell(1, 5).Text)

            ' Loading a second project into the same page replaces the station rows: the remote
            ' project's one station gives way to the local project's two.
            Pick(page.TsBtnLoadProject, ProjectInfo.InitializeModeEnum.LocalDatabaseLoad, "Local9302")
            Assert.Equal("Local9302", page.TxtProjectName.Text)
            Assert.Equal({"AOI", "QA"}, Names(page))

            ' The clone button uses the same load dialog; the cloned stations stay, and the
            ' project is then saved under a new name.
            Pick(page.TsBtnCloneProject, ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad, "Remote9301")
            page.TxtProjectName.Text = "Gamma"
            page.TsBtnSaveProject.PerformClick()
            Assert.Equal("Save Gamma Project Succes!", boxes.Messages.Last())
        End Using
        Dim clone As New XmlDocument
        clone.Load(UtsPath.ProjectFilePath("Gamma"))
        ' The clone's file has Index -1 rather than the source's ID 9301, and the source row keeps
        ' its name, so saving the clone did not overwrite the remote project.
        Assert.Equal("-1", clone.SelectSingleNode("Project/Index").InnerText)
        Assert.Equal("FT", clone.SelectSingleNode("Project/Stations/Station/Name").InnerText)
        Assert.Equal("Remote9301", Remote("Select ProjectName From uts_customer.TBL_Project Where ID = 9301"))
    End Sub

    <Fact>
    Public Sub PacketButtonOpensTheStationOnTheStationPage()
        Seed(AddressOf Remote, "uts_customer.", 9401, "Packets9401", (9411, "New"), (9412, "Released"))
        ' Before the page loads, the second station gets a released packet at version 3, while the
        ' first station has none.
        Dim released = NewStation(9401, 9412)
        released.Packet.StationVersion = 3
        released.Packet.ReleasePacket()
        Dim pages = MainPages()
        ' Tab 0 hosts the project page and tab 1 the station design page that the packet cell
        ' opens.
        Dim page = CType(pages.TabPages(0).Controls(0), FrmProject)
        Dim stationPage = CType(pages.TabPages(1).Controls(0), Station.FrmStationDesign)
        Using boxes As New ModalBoxes
            Pick(page.TsBtnLoadProject, ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad, "Packets9401")
            ' Clicking row 1's packet-name cell makes that station the application's current
            ' station and loads it into the station page.
            PlanEditor.Click(page.GrdStations, 1, ProjectStationGrid.ColNameEnum.PacketName)
            Assert.Equal("New", UtsAppForm.CreateSingleton().ProcessStation.Name)
            Assert.True(stationPage.Enabled)
            ' A station with no released packet gets a packet name built from the project ID 9401,
            ' the station ID 9411 and revision 00.
            Assert.StartsWith("TP_9401_9411_REV_00_", stationPage.StationPacket.FileName)

            PlanEditor.Click(page.GrdStations, 2, ProjectStationGrid.ColNameEnum.PacketName)
            Assert.Equal({"Packets9401", "Released"}, {stationPage.TxtProjectName.Text, stationPage.TxtTestStation.Text})
            ' The released station opens at the version it was released with, 3.
            Assert.Equal("3", stationPage.NudStationVersion.Text)
            stationPage.RtxCurrentImprint.Text = "second release"
            stationPage.TsBtnReleaseStation.PerformClick()
            Assert.Equal($"项目站包 {stationPage.StationPacket.FileName} 发布成功!", boxes.Messages.Last())
        End Using
        ' With auto-increment left as it was, releasing version 3 gives version 4, seen as REV_04
        ' in the name.
        Assert.StartsWith("TP_9401_9412_REV_04_", stationPage.StationPacket.FileName)
        ' The application form is hidden again at the end, so it does not stay shown for later UI
        ' tests.
        UtsAppForm.CreateSingleton().Hide()
    End Sub

    <Fact>
    Public Sub PacketNameCellShowsTheStationsPacketSoAProjectReleaseKeepsIt()
        Seed(AddressOf Remote, "uts_customer.", 9801, "Cells9801", (9811, "ST-S"))
        Dim pages = MainPages()
        Dim page = CType(pages.TabPages(0).Controls(0), FrmProject)
        Dim stationPage = CType(pages.TabPages(1).Controls(0), Station.FrmStationDesign)
        Using boxes As New ModalBoxes
            Pick(page.TsBtnLoadProject, ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad, "Cells9801")
            PlanEditor.Click(page.GrdStations, 1, ProjectStationGrid.ColNameEnum.PacketName)
            ' Column 8 is the packet-name cell. After the click it holds the file name of the
            ' packet that the station page opened.
            Assert.Equal(stationPage.StationPacket.FileName, page.GrdStations.Cell(1, 8).Text)
            stationPage.RtxCurrentImprint.Text = "first release"
            stationPage.TsBtnReleaseStation.PerformClick()
            ' Releasing the station updates the project grid's cell to the released packet's name,
            ' with revision 01 for a first release.
            Assert.StartsWith("TP_9801_9811_REV_01_", page.GrdStations.Cell(1, 8).Text)
            page.TsBtnReleaseProject.PerformClick()
            Assert.Equal("Release Cells9801 Project Succes!", boxes.Messages.Last())
        End Using
        ' The project release writes the cell's packet name into the station row, so the database
        ' ends up with the name of the released packet.
        Assert.Equal(stationPage.StationPacket.FileName, Remote("Select PacketName From uts_customer.TBL_StationList Where ID = 9811"))
        UtsAppForm.CreateSingleton().Hide()
    End Sub

    <Fact>
    Public Sub StationOpenedAgainIsShownAsItStands()
        Seed(AddressOf Remote, "uts_customer.", 9802, "Again9802", (9821, "ST-T"), (9822, "ST-S"))
        Dim pages = MainPages()
        Dim page = CType(pages.TabPages(0).Controls(0), FrmProject)
        Dim stationPage = CType(pages.TabPages(1).Controls(0), Station.FrmStationDesign)
        Using boxes As New ModalBoxes
            Pick(page.TsBtnLoadProject, ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad, "Again9802")
            PlanEditor.Click(page.GrdStations, 1, ProjectStationGrid.ColNameEnum.PacketName)
            ' The packet object is kept so that the test can later check that reopening the
            ' station returns this same instance.
            Dim packet = stationPage.StationPacket
            packet.CurrentImprint.Imprints.Add("not released")
            ' Switching to row 2 and back to row 1 reopens a station that is already open; no
            ' message box appears.
            PlanEditor.Click(page.GrdStations, 2, ProjectStationGrid.ColNameEnum.PacketName)
            PlanEditor.Click(page.GrdStations, 1, ProjectStationGrid.ColNameEnum.PacketName)
            Assert.Empty(boxes.Messages)
            Assert.Equal("ST-T", UtsAppForm.CreateSingleton().ProcessStation.Name)
            ' The station page shows the same instance rather than a copy reloaded from storage,
            ' so the imprint added only in memory is still shown.
            Assert.Same(packet, stationPage.StationPacket)
            Assert.Contains("not released", stationPage.RtxCurrentImprint.Text)
        End Using
        UtsAppForm.CreateSingleton().Hide()
    End Sub

    <Fact>
    Public Sub ReleaseWithoutAutoIncrementTakesTheShownVersion()
        Seed(AddressOf Remote, "uts_customer.", 9803, "Version9803", (9831, "ST-S"))
        Dim released = NewStation(9803, 9831)
        released.Packet.StationVersion = 1
        released.Packet.ReleasePacket()
        ' The name holds the release time to the second, so the second release comes a second later.
        Threading.Thread.Sleep(1000)
        Dim pages = MainPages()
        Dim page = CType(pages.TabPages(0).Controls(0), FrmProject)
        Dim stationPage = CType(pages.TabPages(1).Controls(0), Station.FrmStationDesign)
        Using boxes As New ModalBoxes
            Pick(page.TsBtnLoadProject, ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad, "Version9803")
            PlanEditor.Click(page.GrdStations, 1, ProjectStationGrid.ColNameEnum.PacketName)
            ' The station opens at version 1, the version of the earlier release.
            Assert.Equal("1", stationPage.NudStationVersion.Text)
            ' With auto-increment off, the release keeps the shown version 1, so REV_01 appears
            ' again; the earlier one-second pause keeps this name apart from the first release's
            ' name.
            stationPage.ChkAutoAugment.Checked = False
            stationPage.RtxCurrentImprint.Text = "same version"
            stationPage.TsBtnReleaseStation.PerformClick()
            Assert.Equal($"项目站包 {stationPage.StationPacket.FileName} 发布成功!", boxes.Messages.Last())
        End Using
        Assert.Equal(1, stationPage.StationPacket.StationVersion)
        Assert.StartsWith("TP_9803_9831_REV_01_", stationPage.StationPacket.FileName)
        UtsAppForm.CreateSingleton().Hide()
    End Sub

    <Fact>
    Public Sub ReleasedProjectReachesTheServerWithItsPictures()
        ' A GUID-based name, cut to 20 characters, keeps each run's project distinct on the shared
        ' server.
        Dim name = $"Rel{Guid.NewGuid:N}".Substring(0, 20)
        Using host As New Form, boxes As New ModalBoxes
            Dim page = ShowPage(host)
            NewProject(page, name)
            page.CboProjectType.SelectedIndex = 0
            AddStation(page, "FT", "Assem", "final", "Auto", "", "")
            Using New FileDialogs(Picture("board.png", 1200, 600))
                ' The project picture is set by double-clicking the picture box, which opens the
                ' file dialog that FileDialogs answers.
                DoubleClick(page.PicProject)
            End Using
            page.TsBtnReleaseProject.PerformClick()
            Assert.Equal($"Release {name} Project Succes!", boxes.Messages.Last())
        End Using

        ' A release also writes the local project file.
        Assert.True(IO.File.Exists(UtsPath.ProjectFilePath(name)))
        Dim id = CInt(Remote($"Select ID From uts_customer.TBL_Project Where ProjectName = '{name}'"))
        Dim stationId = CInt(Remote($"Select ID From uts_customer.TBL_StationList Where ProjectID = {id} And StationName = 'FT'"))
        Assert.Equal("Assem", Remote($"Select StationType From uts_customer.TBL_StationList Where ID = {stationId}"))
        ' The count query succeeding shows that the release created the station's test log table,
        ' named from the project and station IDs, and that the table starts empty.
        Assert.Equal(0L, Convert.ToInt64(Remote($"Select count(AssemblySn) From uts_customer.{TestLogTable.TableName(id, stationId)}")))
        Dim imageName = Remote($"Select ImageName From uts_customer.TBL_Project Where ID = {id}").ToString()
        Assert.StartsWith($"P_{name}_", imageName)
        ' Backslashes become slashes so that the path opens on a host whose separator is a slash.
        Using master = Image.FromFile(UtsPath.ProductMasterImagePath(imageName).Replace("\"c, "/"c)), preview = Image.FromFile(UtsPath.ProductPreviewImagePath(imageName).Replace("\"c, "/"c))
            ' The 1200 by 600 picture is stored at 600 by 300 as the master image and at 120 by 60
            ' as the preview, both keeping the 2 to 1 ratio.
            Assert.Equal(New Size(600, 300), master.Size)
            Assert.Equal(New Size(120, 60), preview.Size)
        End Using
        ' Both images must also exist on the FTP server at their remote paths.
        Dim ftp = UtsFtp.CreateObject()
        Assert.True(ftp.FtpFileExists(UtsPath.RemoteProductMasterImagePath(imageName)))
        Assert.True(ftp.FtpFileExists(UtsPath.RemoteProductPreviewImagePath(imageName)))
    End Sub

    <Fact>
    Public Sub ReleasedProjectWithNoPictureReachesTheServerWithItsStations()
        Dim name = $"Bare{Guid.NewGuid:N}".Substring(0, 20)
        Using host As New Form, boxes As New ModalBoxes
            Dim page = ShowPage(host)
            NewProject(page, name)
            page.CboProjectType.SelectedIndex = 0
            AddStation(page, "FT", "Assem", "final", "Auto", "", "")
            page.TsBtnReleaseProject.PerformClick()
            Assert.Equal($"Release {name} Project Succes!", boxes.Messages.Last())
        End Using
        Dim id = CInt(Remote($"Select ID From uts_customer.TBL_Project Where ProjectName = '{name}'"))
        ' Without a picture the release still succeeds and writes the station row.
        Assert.Equal("FT", Remote($"Select StationName From uts_customer.TBL_StationList Where ProjectID = {id}"))
    End Sub

    <Fact>
    Public Sub DeletedProjectIsKeptOnTheServerMarkedInvalid()
        Seed(AddressOf Remote, "uts_customer.", 9501, "Del9501", (9511, "FT"))
        Using host As New Form, boxes As New ModalBoxes
            ' OnBox gets each box's text. The box is found among the open forms by its type name,
            ' and only the delete confirmation is accepted, through its accept button.
            boxes.OnBox = Sub(text)
                              Dim box = Application.OpenForms.Cast(Of Form).First(Function(f) f.GetType().Name = "MessageBoxForm")
                              If text = "是否确定删除该项目" Then box.AcceptButton.PerformClick()
                          End Sub
            Dim page = ShowPage(host)
            Pick(page.TsBtnLoadProject, ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad, "Del9501")
            page.TsBtnDeleteProject.PerformClick()
            Assert.Equal({"是否确定删除该项目", "删除完成!"}, boxes.Messages)
            ' After the deletion the page is back to its empty state, with the name box disabled
            ' and only the header row left.
            Assert.False(page.TxtProjectName.Enabled)
            Assert.Equal(1, page.GrdStations.Rows)
        End Using
        ' Deleting sets IsValid to 0 instead of removing the row, and the remote project list then
        ' leaves the project out.
        Assert.Equal("0", Remote("Select IsValid From uts_customer.TBL_Project Where ID = 9501").ToString())
        Assert.DoesNotContain("Del9501", ProjectInfo.LoadProjectList(ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad))
    End Sub

    <Fact>
    Public Sub PicturesAreScaledShownAndSaved()
        Using host As New Form, boxes As New ModalBoxes
            Dim page = ShowPage(host)
            NewProject(page, "Delta")
            AddStation(page, "ICT", "Test", "", "Auto", "", "")
            page.GrdStations.Cell(1, 1).SetFocus()
            ' The two pictures are handed out in order: the first to the project picture's
            ' double-click and the second to the station preview item.
            Using New FileDialogs(Picture("board.png", 1200, 600), Picture("station.png", 900, 300))
                DoubleClick(page.PicProject)
                page.MsiStationPreview.PerformClick()
            End Using
            ' The 1200 by 600 picture is shown at 600 by 300, half its size on each side.
            Assert.Equal(New Size(600, 300), page.PicProject.Image.Size)
            Assert.NotEmpty(page.GrdStations.Cell(1, 3).ImageKey)
            page.TsBtnSaveProject.PerformClick()
        End Using
        Dim saved As New XmlDocument
        saved.Load(UtsPath.ProjectFilePath("Delta"))
        Dim preview = ImageProcessor.ImageProcessor.StringToImage(saved.SelectSingleNode("Project/Stations/Station/PreviewImage").InnerText)
        ' The 900 by 300 station picture is saved in the XML file as a 120 by 90 preview.
        Assert.Equal(New Size(120, 90), preview.Size)
    End Sub

    <Fact>
    Public Sub StationsAreAddedRemovedAndMovedAndARemovedOneIsMarkedInvalidOnRelease()
        Seed(AddressOf Remote, "uts_customer.", 9701, "Grid9701", (9711, "A"), (9712, "B"), (9713, "C"))
        Using host As New Form, boxes As New ModalBoxes
            ' Only the confirmation that starts with this text is accepted. Removing the new empty
            ' fourth row shows no box at all.
            boxes.OnBox = Sub(text)
                              Dim box = Application.OpenForms.Cast(Of Form).First(Function(f) f.GetType().Name = "MessageBoxForm")
                              If text.StartsWith("数据库会删除对应测试站") Then box.AcceptButton.PerformClick()
                          End Sub
            Dim page = ShowPage(host)
            Pick(page.TsBtnLoadProject, ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad, "Grid9701")
            ' Adds an empty fourth row. Removing it again asks nothing, as the assertion on the
            ' empty message list shows.
            page.TsmAddStation.PerformClick()
            Assert.Equal({"A", "B", "C", ""}, Names(page))
            page.GrdStations.Cell(4, 1).SetFocus()
            page.TsmRemoveStation.PerformClick()
            Assert.Equal({"A", "B", "C"}, Names(page))
            Assert.Empty(boxes.Messages)

            page.GrdStations.Cell(1, 1).SetFocus()
            ' Moving A down from row 1 gives B, A, C; moving C up from row 3 then gives B, C, A.
            page.TsmMoveDownStation.PerformClick()
            page.GrdStations.Cell(3, 1).SetFocus()
            page.TsmMoveUpStation.PerformClick()
            Assert.Equal({"B", "C", "A"}, Names(page))
            ' Removing B, a seeded station, goes through the accepted confirmation before the row
            ' is dropped.
            page.GrdStations.Cell(1, 1).SetFocus()
            page.TsmRemoveStation.PerformClick()
            Assert.Equal({"C", "A"}, Names(page))
            page.TsBtnReleaseProject.PerformClick()
            Assert.Equal("Release Grid9701 Project Succes!", boxes.Messages.Last())
        End Using
        ' Reads one column of a station row from the remote table as text.
        Dim station = Function(id As Integer, col As String) Remote($"Select {col} From uts_customer.TBL_StationList Where ID = {id}").ToString()
        ' The removed station B stays in the table with Isvalid 0, and the kept stations are
        ' renumbered in grid order: C becomes 1 and A becomes 2.
        Assert.Equal("0", station(9712, "Isvalid"))
        Assert.Equal({"1", "1", "2"}, {station(9713, "Isvalid"), station(9713, "ArtworkOrder"), station(9711, "ArtworkOrder")})
    End Sub
End Class
