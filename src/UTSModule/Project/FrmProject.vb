' Hosts a project editor that is embedded in a parent control. It fills the project fields and the
' station grid from a ProjectInfo, lets the user edit them, then writes them back and either saves
' the project as XML or releases it. _userProject is the shared state, and each grid row r from 1
' upward stands for _userProject.Station(r - 1). The add, remove and move handlers therefore
' change the grid and the list together. Save and release both run CheckUserAlter before
' UpdateProjectInfo, so the enum parsing of grid text only sees non-empty cells. Opening a
' station's packet hands that station to the main application form, and _openedStations keeps an
' already opened packet from being reloaded over its edits.
Imports System.Xml
Imports System.IO
Imports System.Data.OleDb
Imports UTS_Core.UTSModule.Project
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.Login
Imports UTS_Core.UTSModule.Production

Namespace UTSModule.Project
''' <summary>
''' The controls stay disabled from Load until a project is created, loaded or cloned, because every
''' editing handler works on _userProject.
''' </summary>
Public Class FrmProject
    ''' <summary>
    ''' Nothing before the first project and again after a delete; EnabledSaveProject is keyed on
    ''' whether it is set.
    ''' </summary>
    Private _userProject As ProjectInfo
    Private _userInfo As UserInfo
    ''' <summary>
    ''' Created on Load; it maps between the combo box items or text and the integer product type id
    ''' stored on the project.
    ''' </summary>
    Private _productTypeManager As ProductTypeManager
    ''' <summary>
    ''' Stations whose packet was created or loaded since the project was loaded.
    ''' </summary>
    Private ReadOnly _openedStations As New HashSet(Of ProcessStation)
    ''' <summary>
    ''' TopLevel has to be False before Parent is set, since Windows Forms refuses to parent a
    ''' top-level form. The user info must be supplied here because the new, load and save paths all
    ''' read _userInfo.
    ''' </summary>
    Public Sub ShowForm(ByVal parentControl As Control, ByVal userInfo As UserInfo)

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.TopLevel = False
        Me.Dock = Windows.Forms.DockStyle.Fill
        Me.Parent = parentControl
        _userInfo = userInfo

        Me.Show()

    End Sub

    ''' <summary>
    ''' Toggles every control that edits, saves, releases or deletes the project. New, load and
    ''' clone are not touched, so a project can always be opened.
    ''' </summary>
    Private Sub EnabledSaveProject(ByVal isEnabled As Boolean)
        TsBtnSaveProject.Enabled = isEnabled
        TsBtnReleaseProject.Enabled = isEnabled
        TsBtnDeleteProject.Enabled = isEnabled
        TxtProjectName.Enabled = isEnabled
        TxtDescription.Enabled = isEnabled
        GrdStations.Enabled = isEnabled
        PicProject.Enabled = isEnabled
        TxtRemark.Enabled = isEnabled
        NudPrice.Enabled = isEnabled
        CboProjectType.Enabled = isEnabled
        DtpValidDate.Enabled = isEnabled
        RadOrderCreate.Enabled = isEnabled
        RadTestCreate.Enabled = isEnabled

    End Sub

    Private Sub InitializeForm()
        _productTypeManager = ProductTypeManager.CreateManager()

        ' The items are the product type objects themselves, so LoadProjectInitForm finds its
        ' selection by IndexOf on the object that GetProductType returns.
        CboProjectType.Items.AddRange(_productTypeManager.GetAllProductType())


        ' Load runs before any project exists, so this disables the editing controls.
        EnabledSaveProject(Not (_userProject Is Nothing))

    End Sub
    Private Sub FrmProject_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitializeForm()
    End Sub

    ''' <summary>
    ''' Fills every control from the project and rebuilds the station grid. Callers assign
    ''' _userProject first, so the enable call below turns the editing controls on.
    ''' </summary>
    Private Sub LoadProjectInitForm(ByVal project As ProjectInfo)

        TxtProjectName.Text = project.Name
        TxtDescription.Text = project.Description
        TxtRemark.Text = project.Remark
        PicProject.Image = project.MasterImage
        NudPrice.Value = project.Price
        ' SnType 0 selects the test radio button and 1 selects the order radio button; any other
        ' value leaves both buttons as they were.
        Select Case project.SnType
            Case 0
                RadTestCreate.Checked = True
            Case 1
                RadOrderCreate.Checked = True
        End Select
        ' When the type is not among the items, IndexOf gives -1 and the combo box is left with no
        ' selection.
        CboProjectType.SelectedIndex = CboProjectType.Items.IndexOf(_productTypeManager.GetProductType(project.ProductTypeId))
        DtpValidDate.Value = project.EolDate

        EnabledSaveProject(Not (_userProject Is Nothing))

        ' Cleared before the grid is rebuilt, so the first packet click for each station of this
        ' project creates or loads its packet instead of showing stale content.
        _openedStations.Clear()
        ProjectStationGrid.InitTestStationGrid(GrdStations, project)

    End Sub

    Private Sub TsBtnNewProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsBtnNewProject.Click
        Using newDlg As New DlgCreateProject
            If newDlg.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            ' A new project starts from the dialog's name and the current user only; every other
            ' field shows the ProjectInfo defaults.
            _userProject = New ProjectInfo(_userInfo.UserId, _userInfo.UserName, newDlg.ProjectName)
            LoadProjectInitForm(_userProject)
        End Using

    End Sub

    Private Sub TsBtnLoadProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsBtnLoadProject.Click

        Using loadDlg As New DlgLoadProject
            If loadDlg.ShowDialog <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            Try

                ' If the constructor throws, the assignment never happens and the previously shown
                ' project stays current.
                _userProject = New ProjectInfo(_userInfo.UserId, _userInfo.UserName, loadDlg.ProjectName, loadDlg.LoadMode)

                LoadProjectInitForm(_userProject)
            Catch ex As Exception
                MsgBox(String.Format("Load Project Error:{0}", ex.Message))
            End Try
        End Using

    End Sub

    Private Sub TsBtnCloneProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsBtnCloneProject.Click
        Using loadDlg As New DlgLoadProject
            If loadDlg.ShowDialog <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            Try
                _userProject = New ProjectInfo(_userInfo.UserId, _userInfo.UserName, loadDlg.ProjectName, loadDlg.LoadMode)

                LoadProjectInitForm(_userProject)

                ' Set only after the form has been filled, so the copy keeps all the loaded fields
                ' and stations and differs from the loaded project only in Index.
                _userProject.Index = -1

            Catch ex As Exception
                MsgBox(String.Format("Clone Project Error:{0}", ex.Message))
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Throws on the first empty required cell and moves focus to it; the caller's catch shows the
    ''' message. Type and SnType must be filled because UpdateProjectInfo runs Enum.Parse on them,
    ''' and Enum.Parse throws on empty text.
    ''' </summary>
    Private Sub CheckUserAlter()
        If String.IsNullOrEmpty(TxtProjectName.Text) Then
            Throw New Exception("项目名称不能空，请重新输入！")
        End If

        For index As Integer = 1 To GrdStations.Rows - 1
            If String.IsNullOrEmpty(GrdStations.Cell(index, ProjectStationGrid.ColNameEnum.Name).Text) Then
                GrdStations.Cell(index, ProjectStationGrid.ColNameEnum.Name).SetFocus()
                Throw New Exception("项目站名不能为空，如若未使用，请右键删除该站！")
            End If
            If String.IsNullOrEmpty(GrdStations.Cell(index, ProjectStationGrid.ColNameEnum.Type).Text) Then
                GrdStations.Cell(index, ProjectStationGrid.ColNameEnum.Type).SetFocus()
                Throw New Exception("项目类型不能为空，如若未使用，请右键删除该站！")
            End If

            If String.IsNullOrEmpty(GrdStations.Cell(index, ProjectStationGrid.ColNameEnum.SnType).Text) Then
                GrdStations.Cell(index, ProjectStationGrid.ColNameEnum.SnType).SetFocus()
                Throw New Exception("项目条码规则不能为空，如若未使用，请右键删除该站！")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the form into the project and sets a change flag only when a value differs. It never
    ''' resets a flag to False, so earlier changes stay marked.
    ''' </summary>
    Private Sub UpdateProjectInfo(ByVal project As ProjectInfo)

        project.UserId = _userInfo.UserId
        project.UserName = _userInfo.UserName

        If String.Compare(project.Name, TxtProjectName.Text) <> 0 Then
            project.Name = TxtProjectName.Text
            project.InfoChanged = True
        End If

        Dim productTypeId As Integer = _productTypeManager.GetProductIndex(CboProjectType.Text)
        If project.ProductTypeId <> productTypeId Then
            project.ProductTypeId = productTypeId
            project.InfoChanged = True
        End If

        If String.Compare(project.Description, TxtDescription.Text) <> 0 Then
            project.Description = TxtDescription.Text
            project.InfoChanged = True
        End If

        If String.Compare(project.Remark, TxtRemark.Text) <> 0 Then
            project.Remark = TxtRemark.Text
            project.InfoChanged = True
        End If

        MsgBox(DtpValidDate.Value)
        ' Compares the default string forms of the two dates, so only differences that appear in
        ' that text count as a change.
        If String.Compare(project.EolDate.ToString, DtpValidDate.Value.ToString) <> 0 Then
            project.EolDate = DtpValidDate.Value
            project.InfoChanged = True
        End If

        If project.Price <> NudPrice.Value Then
            project.Price = NudPrice.Value
            project.InfoChanged = True
        End If

        ' If neither radio button is checked, SnType keeps its value.
        If RadOrderCreate.Checked Then
            If project.SnType <> 1 Then
                project.SnType = 1
                project.InfoChanged = True
            End If
        ElseIf RadTestCreate.Checked Then
            If project.SnType <> 0 Then
                project.SnType = 0
                project.InfoChanged = True
            End If
        End If

        ' Needs exactly one grid row per station in matching order; the add, remove and move
        ' handlers keep this true.
        For RowIndex As Integer = 1 To GrdStations.Rows - 1
            With project.Station(RowIndex - 1)
                .UserId = _userInfo.UserId

                ' Enum.Parse accepts either a member name or numeric text from the cell. A type
                ' change sets TypeChange instead of InfoChanged.
                Dim stationType As ProcessStation.StationTypeEnum = CInt([Enum].Parse(GetType(ProcessStation.StationTypeEnum), GrdStations.Cell(RowIndex, ProjectStationGrid.ColNameEnum.Type).Text))
                If .StationType <> stationType Then
                    .StationType = stationType
                    .TypeChange = True
                End If

                ' The display order is the grid row itself. For example, a station moved up from
                ' row 3 to row 2 gets ArtworkOrder 2 and is marked changed.
                Dim artworkOrder As Integer = RowIndex
                If .ArtworkOrder <> artworkOrder Then
                    .ArtworkOrder = artworkOrder
                    .InfoChanged = True
                End If

                Dim stattionName As String = GrdStations.Cell(RowIndex, ProjectStationGrid.ColNameEnum.Name).Text
                If String.Compare(.Name, stattionName) <> 0 Then
                    .Name = stattionName
                    .InfoChanged = True
                End If

                Dim stationDescription As String = GrdStations.Cell(RowIndex, ProjectStationGrid.ColNameEnum.Description).Text
                If String.Compare(.Description, stationDescription) <> 0 Then
                    .Description = stationDescription
                    .InfoChanged = True
                End If

                Dim snType As ProcessStation.SnTypeEnum = CInt([Enum].Parse(GetType(ProcessStation.SnTypeEnum), GrdStations.Cell(RowIndex, ProjectStationGrid.ColNameEnum.SnType).Text))
                If .SnType <> snType Then
                    .SnType = snType
                    .InfoChanged = True
                End If

                Dim devType As String = GrdStations.Cell(RowIndex, ProjectStationGrid.ColNameEnum.DevType).Text
                If String.Compare(.DevType, devType) <> 0 Then
                    .DevType = devType
                    .InfoChanged = True
                End If

                Dim devApp As String = GrdStations.Cell(RowIndex, ProjectStationGrid.ColNameEnum.DevApp).Text
                If String.Compare(.DevApp, devApp) <> 0 Then
                    .DevApp = devApp
                    .InfoChanged = True
                End If
                ' The cell is kept in step with the packet by UpdateStationPacketName, so this
                ' normally copies the packet's own file name back.
                Dim packetName As String = GrdStations.Cell(RowIndex, ProjectStationGrid.ColNameEnum.PacketName).Text
                If String.Compare(.Packet.FileName, packetName) <> 0 Then
                    .Packet.FileName = packetName
                    .InfoChanged = True
                End If

            End With

        Next

    End Sub

    ''' <summary>
    ''' The file path comes from the name just copied from the form, so a renamed project is
    ''' exported under its new name.
    ''' </summary>
    Private Sub TsBtnSaveProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsBtnSaveProject.Click
        Try

            CheckUserAlter()

            UpdateProjectInfo(_userProject)
            Dim projectFile As String = UtsPath.ProjectFilePath(_userProject.Name)
            _userProject.ExportToXml(projectFile)

            MsgBox(String.Format("Save {0} Project Succes!", _userProject.Name))
        Catch ex As Exception
            MsgBox(String.Format("Save {0} Project Fail,{1}", _userProject.Name, ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Validates and updates the project the same way as save, but hands the file path to Release
    ''' instead of exporting.
    ''' </summary>
    Private Sub TsBtnReleaseProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsBtnReleaseProject.Click
        Try
            CheckUserAlter()

            UpdateProjectInfo(_userProject)

            Dim projectFile As String = UtsPath.ProjectFilePath(_userProject.Name)

            _userProject.Release(projectFile)
            MsgBox(String.Format("Release {0} Project Succes!", _userProject.Name))
        Catch ex As Exception
            MsgBox(String.Format("Release {0} Project Fail,{1}", _userProject.Name, ex.Message))
            ' A failed release skips the follow-up step below.
            Return
        End Try

        Try
        Catch ex As Exception
            MsgBox(String.Format("更新缓存数据失败,{0}", ex.Message))
        End Try

    End Sub

#Region "Post/Get data"
    ''' <summary>
    ''' Appends "?cmd=UP&amp;dbName=" plus UtsDb.RemotePrivateDb to the url, so the url must not
    ''' already carry a query string. It returns the whole response body as text, and errors from
    ''' GetResponse reach the caller.
    ''' </summary>
    Public Shared Function GetData(ByVal url As String) As String

        Dim request As Net.HttpWebRequest = Net.WebRequest.Create(url & "?" & String.Format("cmd=UP&dbName={0}", UtsDb.RemotePrivateDb))
        request.Accept = "text/html,application/xhtml+xml,*/*"
        request.ContentType = "application/json"
        request.Method = "GET"

        Dim reader As StreamReader = New StreamReader(request.GetResponse.GetResponseStream)
        Return reader.ReadToEnd

    End Function
#End Region

    ''' <summary>
    ''' Only the PacketName column's button does anything; clicks in other columns are ignored.
    ''' </summary>
    Private Sub GrdStations_ButtonClick(ByVal sender As Object, ByVal e As FlexCell.Grid.ButtonClickEventArgs) Handles GrdStations.ButtonClick
        Select Case e.Col
            Case ProjectStationGrid.ColNameEnum.PacketName 'packet file
                ' The row's station becomes the main window's current station, with a new packet
                ' when it has none yet and its released one loaded otherwise.
                Try
                    ' The selected row r maps to Station(r - 1), as it does everywhere else in the
                    ' grid.
                    Dim station As ProcessStation = _userProject.Station(GrdStations.Selection.FirstRow - 1)
                    If _openedStations.Contains(station) Then
                        ' Opened before since the project was loaded: its packet is shown as it
                        ' stands, edits not yet released included, and nothing is loaded.
                    ElseIf String.IsNullOrEmpty(station.Packet.FileName) Then
                        station.Packet.CreatePacket()
                    Else
                        station.Packet.LoadPacket()
                    End If
                    _openedStations.Add(station)
                    UpdateStationPacketName(station)
                    ' The cell is updated before the hand-off, so the grid already shows the
                    ' packet name that the main form is working on.
                    UtsAppForm.CreateSingleton().ProcessStation = station
                Catch ex As Exception
                    MsgBox(String.Format("Load Packet Error:{0}", ex.Message))
                End Try
        End Select

    End Sub

    ''' <summary>
    ''' The station's PacketName cell shows its packet's file name, after the packet button and
    ''' after the station page releases the packet. A station that is not the loaded project's has no row.
    ''' </summary>
    Public Sub UpdateStationPacketName(ByVal station As ProcessStation)
        ' Does nothing for a station that is not in the current project, such as one removed from
        ' the list or one from a project that has since been replaced.
        If _userProject Is Nothing OrElse Not _userProject.Station.Contains(station) Then Exit Sub
        ' Station index i is shown in grid row i + 1.
        GrdStations.Cell(_userProject.Station.IndexOf(station) + 1, ProjectStationGrid.ColNameEnum.PacketName).Text = station.Packet.FileName
    End Sub

    ''' <summary>
    ''' The row and the station are both appended at the end, which keeps row r matched to Station(r
    ''' - 1). The new station has no packet file name, so its first packet click creates a packet.
    ''' </summary>
    Private Sub TsmAddStation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmAddStation.Click
        GrdStations.AddItem(String.Empty, True)
        _userProject.Station.Add(New ProcessStation(_userProject))

    End Sub

    Private Sub TsmRemoveStation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmRemoveStation.Click
        If GrdStations.Selection Is Nothing Then
            Return
        End If
        ' A row with no name is dropped from the list and the grid without a prompt. A named one
        ' needs confirmation and is also queued in DeleteStation for the project to process.
        If GrdStations.Cell(GrdStations.Selection.FirstRow, ProjectStationGrid.ColNameEnum.Name).Text.Length = 0 Then
            _userProject.Station.RemoveAt(GrdStations.Selection.FirstRow - 1)
            GrdStations.Selection.DeleteByRow()
        Else
            If MsgBox("数据库会删除对应测试站，该操作不可逆，是否继续此操作？", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                _userProject.DeleteStation.Add(_userProject.Station(GrdStations.Selection.FirstRow - 1))
                _userProject.Station.RemoveAt(GrdStations.Selection.FirstRow - 1)
                GrdStations.Selection.DeleteByRow()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Row 1 holds the first station, so it cannot move up. The grid row and the list entries are
    ''' swapped together; for example, FirstRow 3 swaps Station(2) with Station(1).
    ''' </summary>
    Private Sub TsmMoveUpStation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmMoveUpStation.Click
        Dim curRowIndex As Integer = GrdStations.Selection.FirstRow
        If curRowIndex = 1 Then
            Exit Sub
        End If
        GrdStations.Row(curRowIndex).Position -= 1

        Dim arrayIndex As Integer = curRowIndex - 1
        Dim tmpStation As ProcessStation = _userProject.Station(arrayIndex)

        _userProject.Station(arrayIndex) = _userProject.Station(arrayIndex - 1)
        _userProject.Station(arrayIndex - 1) = tmpStation
    End Sub

    ''' <summary>
    ''' The last station sits in row Rows - 1, so it cannot move down. Otherwise Station(arrayIndex)
    ''' swaps with the next one, mirroring the grid move.
    ''' </summary>
    Private Sub TsmMoveDownStation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsmMoveDownStation.Click
        Dim curRowIndex As Integer = GrdStations.Selection.FirstRow
        If curRowIndex = GrdStations.Rows - 1 Then
            Exit Sub
        End If
        GrdStations.Row(curRowIndex).Position += 1

        Dim arrayIndex As Integer = curRowIndex - 1
        Dim tmpStation As ProcessStation = _userProject.Station(arrayIndex)

        _userProject.Station(arrayIndex) = _userProject.Station(arrayIndex + 1)
        _userProject.Station(arrayIndex + 1) = tmpStation
    End Sub

    Private Sub TsBtnDeleteProject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TsBtnDeleteProject.Click
        ' The confirmation is asked before the Nothing check, so it appears even when no project
        ' is open.
        If MsgBox("是否确定删除该项目", MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then
            Exit Sub
        End If
        If _userProject Is Nothing Then
            Return
        End If
        Try
            ' The form is cleared only if Delete succeeds; on failure the project stays loaded and
            ' editable.
            _userProject.Delete()
            _userProject = Nothing
            EnabledSaveProject(Not (_userProject Is Nothing))
            ProjectStationGrid.InitTestStationGrid(GrdStations, Nothing)
            MsgBox("删除完成!")
        Catch ex As Exception
            MsgBox("删除失败：" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the project image with a master scaled to width 600 and a preview scaled to width
    ''' 120. The preview is made from a new Bitmap copy of the master. The image name has the form
    ''' P_&lt;project name&gt;_&lt;yyyyMMdd_HHmmss&gt;.png, built from the current time, so each
    ''' replacement gets a new name.
    ''' </summary>
    Private Sub PicProject_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicProject.DoubleClick

        Using FileSelectDlg As New OpenFileDialog
            FileSelectDlg.Filter = "设备图像 (*.bmp;*.gif;*.jpg;*.png)|*.bmp;*.gif;*.jpg;*.png"
            If FileSelectDlg.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            Dim imageFile As String = FileSelectDlg.FileName
            _userProject.MasterImage = ImageProcessor.ImageProcessor.CompressImageWithWidth(ImageProcessor.ImageProcessor.GetBitmapImage(imageFile), 600)
            _userProject.PreviewImage = ImageProcessor.ImageProcessor.CompressImageWithWidth(New Drawing.Bitmap(_userProject.MasterImage), 120)
            _userProject.ImageName = String.Format("P_{0}_{1:yyyyMMdd_HHmmss}.png", _userProject.Name, Now())
            PicProject.Image = _userProject.MasterImage
            If _userProject.PreviewImageChanged = False Then
                _userProject.PreviewImageChanged = True
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Sets the selected station's preview to the chosen image scaled to width 600 and shows it in
    ''' the Preview cell. The check rejects row 0 and any row past the last station.
    ''' </summary>
    Private Sub MsiStationPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MsiStationPreview.Click
        Dim rowIndex As Integer = GrdStations.Selection.FirstRow
        If rowIndex >= GrdStations.Rows OrElse rowIndex < 1 Then
            Exit Sub
        End If
        Using FileSelectDlg As New OpenFileDialog
            FileSelectDlg.Filter = "设备图像 (*.bmp;*.gif;*.jpg;*.png)|*.bmp;*.gif;*.jpg;*.png"
            If FileSelectDlg.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            Dim imageFile As String = FileSelectDlg.FileName
            _userProject.Station(rowIndex - 1).PreViewImage = ImageProcessor.ImageProcessor.CompressImageWithWidth(ImageProcessor.ImageProcessor.GetBitmapImage(imageFile), 600)
            If _userProject.Station(rowIndex - 1).PreviewImageChanged = False Then
                _userProject.Station(rowIndex - 1).PreviewImageChanged = True
            End If

            Dim key As String
            ' A cell with no image gets the current image count as its key; for example, with 3
            ' images it gets "3". A cell that already has one removes that image and reuses its
            ' key, so the cell's key stays the same.
            If String.IsNullOrEmpty(GrdStations.Cell(rowIndex, ProjectStationGrid.ColNameEnum.Preview).ImageKey) Then
                key = GrdStations.Images.Count.ToString
            Else
                key = GrdStations.Cell(rowIndex, ProjectStationGrid.ColNameEnum.Preview).ImageKey
                GrdStations.Images.Remove(key)
            End If

            GrdStations.Images.Add(_userProject.Station(rowIndex - 1).PreViewImage, key)
            GrdStations.Cell(rowIndex, ProjectStationGrid.ColNameEnum.Preview).SetImage(key)
        End Using

    End Sub

    Private Sub GrdStations_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GrdStations.Load

    End Sub

End Class
End Namespace
