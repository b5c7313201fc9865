' Hosts the station-packet design page inside a parent control: it shows the current packet's
' fields, lets the user edit passwords, expiry date, version and imprint text, adds resource files
' and releases the packet. On load it gets the shared UtsAppForm singleton, registers itself as a
' station observer and initializes the app for test stations if needed. StationChanged later
' passes the newly selected packet to UpdateStationPacket, which points the shared UtsPath packet
' folders at it and fills the controls. The release button copies the control values back into the
' packet, calls ReleasePacket and raises StationRelease, and the resource buttons copy into the
' folder UpdateStationPacket set.
Imports UTS_Core.DebugLog
Imports UTS_Core.ImageProcessor
Imports System.IO
Namespace UTSModule.Station
Public Class FrmStationDesign
    Implements IProcessStation, IProductionLine
#Region "变量"
    Private _utsApp As UtsAppForm
    Public Property StationPacket As StationPacket
    ''' <summary>
    ''' When True, each release adds one to StationVersion and ignores the number box;
    ''' ChkAutoAugment_CheckedChanged keeps this in step with the check box.
    ''' </summary>
    Private _isAutoAugment As Boolean = True
#End Region

#Region "事件"
    Public Delegate Sub StationReleaseEventHandler(station As ProcessStation)
    ''' <summary>
    ''' Raised only after ReleasePacket returns without throwing, with the packet's parent process
    ''' station.
    ''' </summary>
    Public Event StationRelease As StationReleaseEventHandler

#End Region

#Region "窗体呈现"
    ''' <summary>
    ''' This overload keeps whatever StationPacket is already set, so with none set the embedded
    ''' form is shown disabled.
    ''' </summary>
    Public Sub ShowForm(ByVal parentControl As Control)
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        ' TopLevel must be turned off before Parent is assigned, because a top-level form cannot
        ' be added as a child of a control.
        TopLevel = False
        Dock = DockStyle.Fill
        Parent = parentControl
        Enabled = StationPacket IsNot Nothing
        Show()
    End Sub
    Public Sub ShowForm(ByVal parentControl As Control, ByVal packet As StationPacket)
        FormBorderStyle = Windows.Forms.FormBorderStyle.None
        TopLevel = False
        Dock = DockStyle.Fill
        Parent = parentControl
        ' Besides storing the packet, this sets the shared UtsPath folders and fills the controls
        ' before the form is shown.
        UpdateStationPacket(packet)
        Enabled = StationPacket IsNot Nothing
        Show()
    End Sub
#End Region

#Region "页面响应"
    ''' <summary>
    ''' 生产线变更事件响应
    ''' </summary>
    Public Sub ProductionLineChanged() Implements IProductionLine.ProductionLineChanged
        ' Only logs; no packet, path or control state changes on a production line change.
        ApplicationLog.WriteInfoLog("发布页面生产线变更中。")


        ApplicationLog.WriteInfoLog("发布页面生产线变更完成。")
    End Sub

    ''' <summary>
    ''' 站位变更事件响应
    ''' </summary>
    Public Sub StationChanged() Implements IProcessStation.StationChanged
        ' Reads ParentProject, Name and Packet from the current station, so _utsApp must already
        ' be set by InitializeUtsApp and the station must have a packet, or this line throws
        ' before the update.
        ApplicationLog.WriteInfoLog(String.Format("发布页面站位变更中，PN：{0} - SN:{1} - TP:{2}!", _utsApp.ProcessStation.ParentProject.Name, _utsApp.ProcessStation.Name, _utsApp.ProcessStation.Packet.Name))
        UpdateStationPacket(_utsApp.ProcessStation.Packet)
        ApplicationLog.WriteInfoLog("发布页面站位变更完成。")
    End Sub
#End Region

#Region "方法"
    Private Sub ShowFormTitle()
        Me.Text = String.Format("{0} StationDesign", My.Application.Info.ProductName)
    End Sub
    Private Sub ShowFormTitle(ByVal packetName As String)
        Me.Text = String.Format("{0} StationDesign -- {1}", My.Application.Info.ProductName, packetName)
    End Sub

#Region "发布页面关联方法"
    ''' <summary>
    ''' A Nothing packet only disables the form; UtsPath and the controls keep the values of the
    ''' previous packet.
    ''' </summary>
    Private Sub UpdateStationPacket(ByVal packet As StationPacket)
        Me.StationPacket = packet
        Enabled = StationPacket IsNot Nothing
        If StationPacket IsNot Nothing Then
            ' The shown packet is the current one, so resources and releases go to its own folders.
            UtsPath.StationPacketDirPath = UtsPath.GetStationPacketDirPath(StationPacket.Name)
            ' These UtsPath values are shared, and TsBtnAddResource_Click and
            ' TsBtnAddResourceDir_Click read StationPacketResourceDirPath, so they target the last
            ' packet passed here.
            UtsPath.StationPacketInfoPath = UtsPath.GetStationPacketInfoPath(StationPacket.Name)
            UtsPath.StationPacketResourceDirPath = UtsPath.GetStationPacketResourceDirPath(StationPacket.Name)
            UtsPath.StationPacketTestPlanDirPath = UtsPath.GetStationPacketTestPlanDirPath(StationPacket.Name)
            ShowFormTitle(StationPacket.Name)
            LoadProjectInitForm()
        End If
    End Sub
    ''' <summary>
    ''' Needs a non-null StationPacket whose parent station and project are set; called only from
    ''' UpdateStationPacket after that check.
    ''' </summary>
    Private Sub LoadProjectInitForm()
        TxtProjectName.Text = StationPacket.ParentProcessStation.ParentProject.Name
        TxtTestStation.Text = StationPacket.ParentProcessStation.Name
        TxtEditPwd.Text = StationPacket.EditPwd
        TxtReleasePwd.Text = StationPacket.ReleasePwd
        ' NumericUpDown throws if the value lies outside its Minimum and Maximum, so a stored
        ' version outside that range aborts the rest of the fill.
        NudStationVersion.Value = CDec(StationPacket.StationVersion)
        PicStation.Image = StationPacket.StationImage
        RtxHistoryImprint.Text = UTS_Core.UTSModule.Station.StationPacket.PacketImprintsToString(StationPacket.HistoryImprints)
        RtxCurrentImprint.Text = StationPacket.CurrentImprint.ToString
        ' Only a date strictly between the picker's MinDate and MaxDate is shown; a ValidDate at
        ' or beyond either limit is replaced by six months from now.
        If Date.Compare(StationPacket.ValidDate, DtpValidDate.MaxDate) < 0 Then
            If Date.Compare(StationPacket.ValidDate, DtpValidDate.MinDate) > 0 Then
                DtpValidDate.Value = StationPacket.ValidDate
            Else
                DtpValidDate.Value = Now.AddMonths(6)
            End If
        Else
            DtpValidDate.Value = Now.AddMonths(6)
        End If

    End Sub
#End Region

#End Region

#Region "窗体事件"
    Private Sub FrmStationDesign_Load(sender As Object, e As EventArgs) Handles Me.Load
        ApplicationLog.WriteInfoLog("发布页面加载中。")
        If Not InitializeUtsApp() Then
            Exit Sub
        End If
        InitializeForm()

        ApplicationLog.WriteInfoLog("发布页面加载完成。")
    End Sub
    ''' <summary>
    ''' Registers as observer before initializing; on failure the form closes and Load stops, so
    ''' InitializeForm never sets the title.
    ''' </summary>
    Private Function InitializeUtsApp() As Boolean
        _utsApp = UtsAppForm.CreateSingleton()
        _utsApp.AddStationObserver(Me)
        Try
            If _utsApp.IsInitialized = False Then
                _utsApp.Initialize(ProcessStation.StationTypeEnum.Test)
            End If

        Catch ex As Exception

            ApplicationLog.WriteErrorLog(String.Format("初始化窗体失败,原因：{0}!", ex.Message))
            MsgBox(String.Format("初始化窗体失败,原因：{0}", ex.Message))
            Close()
            Return False
        End Try
        Return True
    End Function
    Private Sub InitializeForm()
        ShowFormTitle()

    End Sub

    ''' <summary>
    ''' Loads the chosen picture into the box and saves it into the packet's resource folder; the
    ''' packet itself stores only the file name.
    ''' </summary>
    Private Sub PicStation_DoubleClick(sender As Object, e As EventArgs) Handles PicStation.DoubleClick
        dlgOpenFile.Multiselect = False
        dlgOpenFile.Filter = "设备图像 (*.bmp;*.gif;*.jpg;*.png)|*.bmp;*.gif;*.jpg;*.png"
        If dlgOpenFile.ShowDialog = DialogResult.OK Then
            ApplicationLog.WriteInfoLog("发布页面切换产品图像中。")

            Try

                Dim strFileName As String = dlgOpenFile.FileName
                PicStation.Image = ImageProcessor.ImageProcessor.GetBitmapImage(strFileName)
                ' With no image name yet, the file is saved as the station ID plus .jpg and that
                ' name is recorded; otherwise the existing file name is overwritten.
                If String.IsNullOrEmpty(StationPacket.ImageFileName) Then
                    Dim stationImgFilePath As String = String.Format("{0}\{1}.jpg", UtsPath.GetStationPacketResourceDirPath(StationPacket.Name), StationPacket.ParentProcessStation.StationID)
                    ' Backslashes are swapped for the platform separator, which leaves the path
                    ' unchanged on Windows.
                    PicStation.Image.Save(stationImgFilePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
                    StationPacket.ImageFileName = String.Format("{0}.jpg", StationPacket.ParentProcessStation.StationID)

                Else
                    '修改产品图像
                    Dim stationImgFilePath As String = String.Format("{0}\{1}", UtsPath.GetStationPacketResourceDirPath(StationPacket.Name), StationPacket.ImageFileName)
                    PicStation.Image.Save(stationImgFilePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
                End If
                ApplicationLog.WriteInfoLog("发布页面切换产品图像完成。")
            Catch ex As Exception
                ApplicationLog.WriteErrorLog(String.Format("设置项目图像失败，原因：{0}", ex.Message))
                MsgBox(String.Format("设置项目图像失败，{0}", ex.Message))
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Goes the other way from the overload that takes a packet: copies the control values into
    ''' StationPacket before a release and stamps the app version and modification time.
    ''' </summary>
    Private Sub UpdateStationPacket()
        StationPacket.AppVersion = New Version(Application.ProductVersion)
        StationPacket.ModifiedTime = Now

        StationPacket.EditPwd = TxtEditPwd.Text
        StationPacket.ReleasePwd = TxtReleasePwd.Text
        StationPacket.ValidDate = DtpValidDate.Value
        StationPacket.CurrentImprint = New StationPacketImprint(RtxCurrentImprint.Text)
        ' With auto augment a stored version of 3 becomes 4 whatever the number box shows;
        ' otherwise the box value is taken.
        If _isAutoAugment Then
            StationPacket.StationVersion += 1
        Else
            StationPacket.StationVersion = CInt(NudStationVersion.Value)
        End If

    End Sub

    ''' <summary>
    ''' Reloads the imprint boxes and the version box from the packet so they show what
    ''' ReleasePacket left in it.
    ''' </summary>
    Private Sub AfterReleasePacketSuccess()
        RtxCurrentImprint.Text = StationPacket.CurrentImprint.ToString()
        RtxHistoryImprint.Text = UTS_Core.UTSModule.Station.StationPacket.PacketImprintsToString(StationPacket.HistoryImprints)
        NudStationVersion.Value = CDec(StationPacket.StationVersion)
        ShowFormTitle(StationPacket.Name)
    End Sub
    Private Sub AfterReleasePacketFail()
        RtxCurrentImprint.Text = StationPacket.CurrentImprint.ToString()
        RtxHistoryImprint.Text = UTS_Core.UTSModule.Station.StationPacket.PacketImprintsToString(StationPacket.HistoryImprints)
        ' Resets the version to the number box, undoing an auto increment: the box shows 3,
        ' UpdateStationPacket raised it to 4, and failure puts back 3. Passwords, date and imprint
        ' copied into the packet are not reset.
        StationPacket.StationVersion = CInt(NudStationVersion.Value)
        ShowFormTitle(StationPacket.Name)
    End Sub
    ''' <summary>
    ''' Each empty field stops here with a message before anything in the packet is changed.
    ''' </summary>
    Private Sub TsBtnReleaseStation_Click(sender As Object, e As EventArgs) Handles TsBtnReleaseStation.Click
        Try

            If String.IsNullOrEmpty(TxtEditPwd.Text) Then
                MsgBox("请输入编辑密码...")
                Exit Sub
            End If
            If String.IsNullOrEmpty(TxtReleasePwd.Text) Then
                MsgBox("请输入发布密码...")
                Exit Sub
            End If
            If String.IsNullOrEmpty(RtxCurrentImprint.Text) Then
                MsgBox("请输入版本说明...")
                Exit Sub
            End If
            ApplicationLog.WriteInfoLog("项目站包发布准备中。")
            ' Order matters: values go into the packet first, then release, then the controls are
            ' refreshed and listeners notified. An exception from a StationRelease handler also
            ' reaches the Catch, where the box already holds the new version, so the reset keeps
            ' it.
            UpdateStationPacket()
            StationPacket.ReleasePacket()
            AfterReleasePacketSuccess()
            RaiseEvent StationRelease(StationPacket.ParentProcessStation)
            ApplicationLog.WriteInfoLog(String.Format("项目站包 {0} 发布成功!", StationPacket.FileName))
            MsgBox(String.Format("项目站包 {0} 发布成功!", StationPacket.FileName))

        Catch ex As Exception
            ApplicationLog.WriteErrorLog(String.Format("项目站包发布失败,原因：{0}", ex.Message))
            MsgBox(String.Format("项目站包发布失败,原因：{0}", ex.Message))
            AfterReleasePacketFail()
        End Try


    End Sub

    Private Sub ChkAutoAugment_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAutoAugment.CheckedChanged
        _isAutoAugment = ChkAutoAugment.Checked
        ' The number box is editable only when the version is set by hand.
        NudStationVersion.Enabled = Not _isAutoAugment
    End Sub


    Private Sub TsBtnAddResource_Click(sender As Object, e As EventArgs) Handles TsBtnAddResourceFile.Click
        dlgOpenFile.Multiselect = True
        dlgOpenFile.Filter = "资源文件 (*.*)|*.*"

        If dlgOpenFile.ShowDialog = DialogResult.OK Then
            ApplicationLog.WriteInfoLog("项目站包资源文件添加中。")

            Try
                ' CopyFile without overwrite throws when a file of that name already exists; the
                ' loop then stops and files copied before it stay.
                For Each filePath As String In dlgOpenFile.FileNames
                    ApplicationLog.WriteInfoLog(String.Format("正在添加{0}", filePath))
                    FileIO.FileSystem.CopyFile(filePath, String.Format("{0}\{1}", UtsPath.StationPacketResourceDirPath, System.IO.Path.GetFileName(filePath)))

                Next
                ApplicationLog.WriteInfoLog("项目站包资源文件添加完成。")
                MsgBox("项目站包资源文件添加完成。")
            Catch ex As Exception
                ApplicationLog.WriteErrorLog(String.Format("项目站包资源文件添加失败，原因：{0}", ex.Message))
                MsgBox(String.Format("项目站包资源文件添加失败，原因：{0}", ex.Message))

            End Try
        End If
    End Sub
    Private Sub TsBtnAddResourceDir_Click(sender As Object, e As EventArgs) Handles TsBtnAddResourceDir.Click
        If dlgOpenFolder.ShowDialog = DialogResult.OK Then
            ApplicationLog.WriteInfoLog(String.Format("项目站包资源文件夹添加中，目标文件夹：{0}。", dlgOpenFolder.SelectedPath))
            Try
                ' CopyDirectory places a subfolder named after the chosen folder inside the
                ' resource folder rather than merging its contents at the top level.
                CopyDirectory(New IO.DirectoryInfo(dlgOpenFolder.SelectedPath), New IO.DirectoryInfo(UtsPath.StationPacketResourceDirPath))
                ApplicationLog.WriteInfoLog("项目站包资源文件夹添加完成。")
                MsgBox("项目站包资源文件夹添加完成")

            Catch ex As Exception
                ApplicationLog.WriteErrorLog(String.Format("项目站包资源文件添加失败，原因：{0}", ex.Message))
                MsgBox(String.Format("项目站包资源文件添加失败，原因：{0}", ex.Message))
            End Try


        End If


    End Sub
    ''' <summary>
    ''' Recursive copy: copying folder a holding file x and subfolder b into R gives R\a\x and R\a\b
    ''' with its contents. Existing folders are reused and existing files overwritten.
    ''' </summary>
    Sub CopyDirectory(ByVal directorySrc As DirectoryInfo, ByVal directoryDes As DirectoryInfo)
        Dim strPath As String = String.Format("{0}\{1}", directoryDes.FullName, directorySrc.Name)
        If Not IO.Directory.Exists(strPath) Then
            IO.Directory.CreateDirectory(strPath)
        End If
        Dim files As FileInfo() = directorySrc.GetFiles()

        '拷贝文件
        For Each file As FileInfo In files
            IO.File.Copy(file.FullName, String.Format("{0}\{1}", strPath, file.Name) _
                                            , True)
        Next

        '拷贝子目录
        Dim dirs As DirectoryInfo() = directorySrc.GetDirectories()

        '递归
        For Each dir As DirectoryInfo In dirs
            CopyDirectory(dir, New DirectoryInfo(strPath))
        Next

    End Sub

    Private Sub TsBtnSearchResource_Click(sender As Object, e As EventArgs) Handles TsBtnSearchResource.Click
        ' Opens Explorer on the resource folder worked out from the packet name, not on the shared
        ' UtsPath value.
        Process.Start("Explorer.exe", String.Format("{0}", UtsPath.GetStationPacketResourceDirPath(StationPacket.Name)))
    End Sub
#End Region
End Class
End Namespace
