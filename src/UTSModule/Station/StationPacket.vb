' Packs a process station's design into a versioned ".uts" archive, and unpacks such an archive,
' together with its metadata: version, timestamps, encrypted passwords, image, imprint history and
' station plan. CreatePacket sets up a fresh packet and its working folders. LoadPacket gets the
' archive locally or over FTP, checks it, extracts it and then reads the info XML and plan file.
' ReleasePacket renames the working folder to a revision name, saves the info and plan files, tars
' and uploads the folder, records its name and MD5 in the remote and local databases, and then
' moves the current imprint into history. These steps share the static UtsPath packet paths, which
' each public method resets after Name changes, and they need ParentProcessStation and its
' ParentProject to be set.
Imports System.Drawing
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports UTS_Core.Compress.Compress
Imports UTS_Core.Database
Imports UTS_Core.Security.Aes128
Imports UTS_Core.Security.Md5
Imports UTS_Core.UTSModule.DbConnect
Imports UTS_Core.UTSModule.DbTableModel.Customer
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.Test.StatusMonitor

Namespace UTSModule.Station

Public Class StationPacket
    '默认图片控制
    Private _image As Image
    Private _imageFileName As String ''图片文件名


    '文件名
    Private _fileName As String

    ''' <summary>
    ''' Set only through the FileName setter, which keeps it equal to the file name without its
    ''' extension.
    ''' </summary>
    Public ReadOnly Property Name As String

    ''' <summary>
    ''' The setter also derives Name, for example "TP_3_7_REV_02_x.uts" gives "TP_3_7_REV_02_x"; a
    ''' blank value gives an empty Name.
    ''' </summary>
    Public Property FileName As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
            If String.IsNullOrWhiteSpace(_fileName) Then
                _Name = String.Empty
            Else
                _Name = System.IO.Path.GetFileNameWithoutExtension(_fileName)
            End If
        End Set
    End Property

    Private _stationType As ProcessStation.StationTypeEnum

    ''' <summary>
    ''' Setting the type replaces StationPlan with a new plan from StationPlanManager, so any plan
    ''' content already loaded is dropped.
    ''' </summary>
    Public Property StationType As ProcessStation.StationTypeEnum
        Get
            Return _stationType
        End Get
        Set(ByVal value As ProcessStation.StationTypeEnum)
            _stationType = value
            StationPlan = StationPlanManager.CreateStationPlan(_stationType, Me)
        End Set
    End Property


    ''' <summary>
    ''' Compared against the archive in LoadCheckMd5, where an empty value skips the check;
    ''' ReleaseUpdateDatabase sets it to the MD5 of the released file.
    ''' </summary>
    Public Property PacketMD5 As String

    Public Property StationVersion As Integer

    '表单编制密码
    Public Property EditPwd As String

    '系统版本发布密码
    Public Property ReleasePwd As String

    '密码有效期
    Public Property ValidDate As DateTime

    Public Property CreateTime As DateTime

    Public Property ModifiedTime As DateTime

    'APP版本
    Public Property AppVersion As Version

    Public ReadOnly Property StationImage As Image
        Get
            Return _image
        End Get
    End Property

    ''' <summary>
    ''' Newest first: ReleaseUpdatePacketInfo inserts at index 0, and the info file writes the
    ''' current imprint ahead of the older ones, so a reload keeps the same order.
    ''' </summary>
    Public Property HistoryImprints As New List(Of StationPacketImprint)

    ''' <summary>
    ''' Each imprint becomes a block of its file name line, its creator line, a blank line, its own
    ''' ToString text and a 40-dash separator line; an empty list gives an empty string.
    ''' </summary>
    Public Shared Function PacketImprintsToString(imprints As List(Of StationPacketImprint)) As String
        Dim sb As New StringBuilder
        For Each Packet In imprints
            sb.Append($"{Packet.FileName}{vbCrLf}")
            sb.Append($"{Packet.Creator}{vbCrLf}")
            sb.Append(vbCrLf)
            sb.Append(Packet.ToString)
            sb.Append(vbCrLf)
            sb.Append(String.Empty.PadRight(40, "-"c))
            sb.Append(vbCrLf)

        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The setter loads the image from the resource folder of the current Name, so FileName must
    ''' already be set or the file is not found; a missing file clears the image, and an exception
    ''' is only logged, leaving the previous image in place.
    ''' </summary>
    Public Property ImageFileName As String
        Get
            Return _imageFileName
        End Get
        Set(ByVal value As String)
            _imageFileName = value
            Try
                Dim newPath As String = $"{UtsPath.GetStationPacketResourceDirPath(Name)}\{_imageFileName}"
                If File.Exists(newPath) Then
                    _image = ImageProcessor.ImageProcessor.GetBitmapImage(newPath)
                Else
                    _image = Nothing
                End If
            Catch ex As Exception
                Console.WriteLine($"ImageName Convert To Image Error:{ex.Message}")
            End Try
        End Set
    End Property

    Public Property StationPlan As StationPlan
    Public Property ParentProcessStation As ProcessStation

    ''' <summary>
    ''' The plan is built before ParentProcessStation is assigned, and both passwords start empty
    ''' until CreatePacket or a load fills them.
    ''' </summary>
    Public Sub New(processStation As ProcessStation)
        _stationType = processStation.StationType
        StationPlan = StationPlanManager.CreateStationPlan(_stationType, Me)
        EditPwd = String.Empty
        ReleasePwd = String.Empty
        StationVersion = 0
        ParentProcessStation = processStation
    End Sub

    ''' <summary>
    ''' Both parents are checked first because the packet name embeds the project index and station
    ''' ID.
    ''' </summary>
    Public Sub CreatePacket()
        If ParentProcessStation Is Nothing Then
            Throw New Exception("项目站包未关联项目站!")
        ElseIf ParentProcessStation.ParentProject Is Nothing Then
            Throw New Exception("项目站包未关联项目!")
        End If

        ' StationVersion and ModifiedTime are set before FileName because NewPacketFileName builds
        ' the name from them.
        StationVersion = 0
        EditPwd = "123456"
        ReleasePwd = "00803"
        ' A new packet's passwords stay valid for six months from creation.
        ValidDate = Now.AddMonths(6)
        CreateTime = Now
        ModifiedTime = Now
        FileName = NewPacketFileName()
        AppVersion = New Version(Application.ProductVersion)
        HistoryImprints = New List(Of StationPacketImprint)
        CurrentImprint = New StationPacketImprint()
        StationPlan = StationPlanManager.CreateStationPlan(_stationType, Me)
        ' Points the shared UtsPath packet paths at the new Name and creates the folders, so a
        ' later release finds them and can rename the folder from UtsPath.StationPacketDirPath.
        UtsPath.StationPacketDirPath = UtsPath.GetStationPacketDirPath(Name)
        UtsPath.StationPacketInfoPath = UtsPath.GetStationPacketInfoPath(Name)
        UtsPath.StationPacketResourceDirPath = UtsPath.GetStationPacketResourceDirPath(Name)
        UtsPath.StationPacketTestPlanDirPath = UtsPath.GetStationPacketTestPlanDirPath(Name)
        Directory.CreateDirectory(UtsPath.StationPacketDirPath)
        Directory.CreateDirectory(UtsPath.StationPacketResourceDirPath)
        Directory.CreateDirectory(UtsPath.StationPacketTestPlanDirPath)
    End Sub

    ''' <summary>
    ''' Collects the text of each Imprint child and ignores other element names; with no Imprint
    ''' children the list is empty.
    ''' </summary>
    Private Function LoadImprintNode(nodelist As XmlNodeList) As List(Of String)
        Dim imprintlist As List(Of String) = New List(Of String)
        For Each node As XmlNode In nodelist
            Dim element = CType(node, System.Xml.XmlElement)
            Select Case element.LocalName
                Case "Imprint"
                    imprintlist.Add(element.InnerText)
                Case Else
            End Select
        Next
        Return imprintlist
    End Function

    ''' <summary>
    ''' If more than one Imprints element appears, the last one replaces the earlier lists; with
    ''' none the result is empty.
    ''' </summary>
    Private Function LoadImprintsNode(nodelist As XmlNodeList) As List(Of String)
        Dim imprintlist As List(Of String) = New List(Of String)
        For Each node As XmlNode In nodelist
            Dim element = CType(node, System.Xml.XmlElement)
            Select Case element.LocalName
                Case "Imprints"
                    imprintlist = LoadImprintNode(node.ChildNodes)
                Case Else
            End Select
        Next
        Return imprintlist
    End Function

    ''' <summary>
    ''' A missing PacketName or Creator attribute gives an empty string, because
    ''' XmlElement.GetAttribute returns one; elements with other names are logged and skipped.
    ''' </summary>
    Private Function LoadHistoryImprintsNode(nodelist As XmlNodeList) As List(Of StationPacketImprint)
        Dim imprintlist As List(Of StationPacketImprint) = New List(Of StationPacketImprint)
        For Each node As XmlNode In nodelist
            Dim element = CType(node, System.Xml.XmlElement)
            Select Case element.LocalName
                Case "HistoryImprint"
                    Dim imprints = New StationPacketImprint()
                    imprints.FileName = element.GetAttribute("PacketName")
                    imprints.Creator = element.GetAttribute("Creator")
                    imprints.Imprints = LoadImprintsNode(node.ChildNodes)
                    imprintlist.Add(imprints)
                Case Else
                    Console.WriteLine($"LoadHistoryImprintsNode Unknown NodeName:{element.LocalName}")
            End Select
        Next
        Return imprintlist
    End Function

    ''' <summary>
    ''' Reads the layout written by SavePacketInfoFile. Every child of Configs/StationInfo is cast
    ''' to XmlElement, so non-element nodes there would make the cast fail. A missing StationInfo
    ''' node makes the ChildNodes access throw.
    ''' </summary>
    Private Sub LoadStationPacketInfoFile(packetInfoFilePath As String)
        Dim tmpXmlDoc As New XmlDocument
        tmpXmlDoc.Load(packetInfoFilePath)
        Dim nl As XmlNodeList = tmpXmlDoc.SelectSingleNode("Configs/StationInfo").ChildNodes
        For Each node As XmlNode In nl
            Dim element = CType(node, System.Xml.XmlElement)
            Select Case element.LocalName
                Case "AppVersion"
                    ' VB passes the property ByRef through a temporary and copies the parsed value
                    ' back into AppVersion; the date cases work the same way.
                    If (Not Version.TryParse(element.InnerText, AppVersion)) Then Throw New Exception("AppVersionError!")
                Case "CreateTime"
                    If (Not DateTime.TryParse(element.InnerText, CreateTime)) Then Throw New Exception("CreateTimeError!")
                Case "ModifiedTime"
                    If (Not DateTime.TryParse(element.InnerText, ModifiedTime)) Then Throw New Exception("ModifiedTimeError!")
                Case "PassWord"
                    ' Both passwords and ValidDate are stored AES-encrypted with ServerAesKey,
                    ' mirroring SavePacketInfoNode.
                    EditPwd = DecryptStr(element.InnerText, ServerAesKey)
                Case "ReleasePwd"
                    ReleasePwd = DecryptStr(element.InnerText, ServerAesKey)
                Case "ValidDate"
                    If (Not DateTime.TryParse(DecryptStr(element.InnerText, ServerAesKey), ValidDate)) Then Throw New Exception("ValidDateError!")
                Case "StationVersion"
                    ' A non-numeric version is read as 0 rather than failing the load.
                    If Not IsNumeric(element.InnerText) Then
                        StationVersion = 0
                    Else
                        StationVersion = CInt(element.InnerText)
                    End If
                Case "ImageName"
                    ' Runs the ImageFileName setter, which looks in the resource folder of
                    ' whatever Name is current at this point.
                    ImageFileName = element.InnerText
                Case "HistoryImprints"
                    HistoryImprints = LoadHistoryImprintsNode(node.ChildNodes)
                Case Else
                    Console.WriteLine($"LoadStationPacketFile Unknown NodeName:{element.LocalName}")
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Runs after the download attempt, so a packet missing both locally and on FTP ends here with
    ''' an error.
    ''' </summary>
    Private Sub LoadCheckPath(packetPath As String)
        If String.IsNullOrEmpty(FileName) Then
            Throw New Exception($"未搜索到项目站 {ParentProcessStation.Name} 的项目站包包名,请自行设计发布！")
        End If

        If Not File.Exists(packetPath) Then
            Throw New Exception($"未搜索到项目包 {packetPath},请自行设计发布！")
        End If
    End Sub


    ''' <summary>
    ''' Compares MD5 strings without case. On a mismatch the local file is deleted, so the next
    ''' LoadPacket finds it missing and downloads it again from FTP.
    ''' </summary>
    Private Sub LoadCheckMd5(packetPath As String)
        If String.IsNullOrEmpty(PacketMD5) Then Exit Sub
        If Not File.Exists(packetPath) Then
            Throw New Exception($"MD5校验失败,未查找到站包文件：{packetPath}")
        Else
            Dim tmpString As String = GetFileMd5(packetPath)
            If String.Compare(PacketMD5, tmpString, True) <> 0 Then
                File.Delete(packetPath)
                Throw New Exception($"MD5校验失败，请重新选择当前站位下载更新包")
            End If
        End If
    End Sub

    ''' <summary>
    ''' ReleaseTarFile builds the archive with StationDesignDirPath as its root, so extracting here
    ''' puts the files back under the design folder.
    ''' </summary>
    Private Sub LoadExtractFile(packetPath As String)
        Dim unPackPath As String = UtsPath.StationDesignDirPath()
        If (Not Directory.Exists(unPackPath)) Then
            Directory.CreateDirectory(unPackPath)
        End If

        TarExtractToDirectory(packetPath, unPackPath)
    End Sub

    ''' <summary>
    ''' Reads the info file first and then the plan's Main.xml from the packet's test plan folder.
    ''' </summary>
    Private Sub LoadFileUpdatePacketInfo(packetName As String)
        Dim packetInfoFilePath As String = $"{UtsPath.GetStationPacketInfoPath(packetName)}"
        LoadStationPacketInfoFile(packetInfoFilePath)
        Dim stationRtuFilePath As String = $"{UtsPath.GetStationPacketTestPlanDirPath(packetName)}\Main.xml"
        ' A station type with no plan has no plan file.
        If StationPlan IsNot Nothing Then StationPlan.LoadFile(stationRtuFilePath)
    End Sub

    Public Sub LoadPacket()
        ' The local cache path is keyed by project index, station ID and packet file name.
        Dim packetPath As String = UtsPath.StationPacketPath(ParentProcessStation.ParentProject.Index, ParentProcessStation.StationId, FileName)

        '检查本地是否存在该包，若不存在则下载
        If (Not File.Exists(packetPath)) Then
            ' A download happens only when the remote file exists; otherwise LoadCheckPath reports
            ' the missing packet.
            Dim ftpPacketPath As String = UtsPath.RemoteStationPacketPath(ParentProcessStation.ParentProject.Index, ParentProcessStation.StationID, FileName)
            Dim ftp As UtsFtp = UtsFtp.CreateObject()
            If ftp.FtpFileExists(ftpPacketPath) Then
                ftp.FtpDownload(ftpPacketPath, packetPath)
            End If
        End If

        ' Order matters: the path and MD5 checks run before extraction so a bad or missing archive
        ' is never unpacked.
        LoadCheckPath(packetPath)
        LoadCheckMd5(packetPath)
        LoadExtractFile(packetPath)
        ' The shared paths are updated only after extraction so that they point at the folder just
        ' unpacked.
        UtsPath.StationPacketDirPath = UtsPath.GetStationPacketDirPath(Name)
        UtsPath.StationPacketInfoPath = UtsPath.GetStationPacketInfoPath(Name)
        UtsPath.StationPacketResourceDirPath = UtsPath.GetStationPacketResourceDirPath(Name)
        UtsPath.StationPacketTestPlanDirPath = UtsPath.GetStationPacketTestPlanDirPath(Name)
        LoadFileUpdatePacketInfo(Name)
    End Sub


    Public Property CurrentImprint As New StationPacketImprint

    ''' <summary>
    ''' Writes the current imprint as the first HistoryImprint and then every older one, so the
    ''' saved file already holds the history that ReleaseUpdatePacketInfo builds in memory
    ''' afterwards.
    ''' </summary>
    Private Sub SavePacketHistoryImprints(xw As XmlWriter)
        xw.WriteStartElement("HistoryImprint")
        xw.WriteAttributeString("PacketName", CurrentImprint.FileName)
        xw.WriteAttributeString("Creator", CurrentImprint.Creator)
        xw.WriteStartElement("Imprints")
        '写入当前版本的印迹信息
        For Each item As String In CurrentImprint.Imprints
            xw.WriteElementString("Imprint", item)
        Next
        xw.WriteEndElement()
        xw.WriteEndElement()

        '写入历史版本信息
        For Each state As StationPacketImprint In HistoryImprints
            xw.WriteStartElement("HistoryImprint")
            xw.WriteAttributeString("PacketName", state.FileName)
            xw.WriteAttributeString("Creator", state.Creator)
            xw.WriteStartElement("Imprints")
            For Each item As String In state.Imprints
                xw.WriteElementString("Imprint", item)
            Next
            xw.WriteEndElement()
            xw.WriteEndElement()
        Next
    End Sub

    ''' <summary>
    ''' Element names must match the cases in LoadStationPacketInfoFile. ValidDate is saved as a
    ''' date only, so its time of day is lost on reload.
    ''' </summary>
    Private Sub SavePacketInfoNode(xw As XmlWriter)
        xw.WriteElementString("AppVersion", AppVersion.ToString)
        xw.WriteElementString("CreateTime", $"{CreateTime:yyyy-MM-dd HH:mm:ss}")
        xw.WriteElementString("ModifiedTime", $"{ModifiedTime:yyyy-MM-dd HH:mm:ss}")
        xw.WriteElementString("PassWord", EncryptStr(EditPwd, ServerAesKey))
        xw.WriteElementString("ReleasePwd", EncryptStr(ReleasePwd, ServerAesKey))
        xw.WriteElementString("ValidDate", EncryptStr(ValidDate.ToString("yyyy-MM-dd"), ServerAesKey))
        xw.WriteElementString("StationVersion", StationVersion.ToString)
        xw.WriteElementString("ImageName", ImageFileName)
        xw.WriteStartElement("HistoryImprints")
        SavePacketHistoryImprints(xw)
        xw.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes indented UTF-8 without a byte order mark; the Using block flushes and closes the file
    ''' before the plan file and the archive are made.
    ''' </summary>
    Private Sub SavePacketInfoFile(configPath As String)
        Dim settings As New XmlWriterSettings()
        With settings
            .Indent = True
            .NewLineOnAttributes = False
            .Encoding = New System.Text.UTF8Encoding(False)
        End With

        Using w As XmlWriter = XmlWriter.Create(configPath, settings)
            w.WriteStartDocument()
            w.WriteStartElement("Configs")
            w.WriteStartElement("StationInfo")
            SavePacketInfoNode(w)
            w.WriteEndElement()
            w.WriteEndElement()
            w.WriteEndDocument()
        End Using
    End Sub

    ''' <summary>
    ''' Creates the release folders for this project and station and fails if the design folder is
    ''' missing. It also makes sure the resource and test plan folders exist under the current Name.
    ''' </summary>
    Private Sub ReleaseCheckPath()
        Directory.CreateDirectory(UtsPath.StationReleaseDirPath)
        Directory.CreateDirectory(UtsPath.StationProjectReleaseDirPath(ParentProcessStation.ParentProject.Index))
        Directory.CreateDirectory(UtsPath.StationPacketReleaseDirPath(ParentProcessStation.ParentProject.Index, ParentProcessStation.StationID))

        Dim unPackPath As String = UtsPath.StationDesignDirPath()
        If (Not Directory.Exists(unPackPath)) Then
            Throw New Exception($"未搜索到项目站包文件夹 {unPackPath}")
        End If

        Directory.CreateDirectory(UtsPath.GetStationPacketResourceDirPath(Name))
        Directory.CreateDirectory(UtsPath.GetStationPacketTestPlanDirPath(Name))
    End Sub

    ''' <summary>
    ''' With no current Name there is no folder to move, so fresh folders are made under the
    ''' revision name. Otherwise the folder at UtsPath.StationPacketDirPath is moved, so that path
    ''' must point at the current packet, and Directory.Move throws if the target already exists.
    ''' </summary>
    Private Sub ReleaseRenamePacketDir(revPacketName As String)
        Dim newPacketDirPath As String = UtsPath.GetStationPacketDirPath(revPacketName)
        If (String.IsNullOrWhiteSpace(Name)) Then
            If (Not Directory.Exists(newPacketDirPath)) Then
                Directory.CreateDirectory(newPacketDirPath)
                Directory.CreateDirectory(UtsPath.GetStationPacketResourceDirPath(revPacketName))
                Directory.CreateDirectory(UtsPath.GetStationPacketTestPlanDirPath(revPacketName))
            End If
        Else
            Dim orgPacketDirPath As String = UtsPath.StationPacketDirPath
            Directory.Move(orgPacketDirPath, newPacketDirPath)
        End If
    End Sub

    ''' <summary>
    ''' Marks the edit status as Saved once the info file and, where the station has a plan, the
    ''' plan file are written.
    ''' </summary>
    Private Sub ReleaseSaveFile(revPacketName As String)
        ' The revision name is used here because FileName and Name have already switched to it.
        Dim packetInfoFilePath As String = $"{UtsPath.GetStationPacketInfoPath(revPacketName)}"
        SavePacketInfoFile(packetInfoFilePath)
        Dim stationRtuFilePath As String = $"{UtsPath.GetStationPacketTestPlanDirPath(revPacketName)}\Main.xml"
        If StationPlan IsNot Nothing Then StationPlan.SaveFile(stationRtuFilePath)
        StationEditStatusMonitor.StationEditStatus = StationEditStatusMonitor.StationEditStatusEnum.Saved
    End Sub

    ''' <summary>
    ''' Tars the renamed packet folder into the design folder and moves the archive into the local
    ''' packet store, replacing an older file of the same name. It then uploads that file over FTP.
    ''' </summary>
    Private Sub ReleaseTarFile(revPacketName As String, revFileName As String)
        '压缩时候可以自定义压缩根目录，这样文件开头就不带目录了
        '压缩包打到resource目录下后传到远程
        Dim filePaths As New List(Of String)
        Dim sourceDirPath As String = UtsPath.StationPacketDirPath
        FillFileList(filePaths, sourceDirPath, revPacketName)
        ' File.Move cannot overwrite, so the existing packet file is deleted first.
        Dim desZipPath As String = $"{UtsPath.StationDesignDirPath}\{revFileName}"
        TarFiles(filePaths, desZipPath, UtsPath.StationDesignDirPath)
        Dim packetFilePath As String = $"{UtsPath.StationPacketPath(ParentProcessStation.ParentProject.Index, ParentProcessStation.StationID, revFileName)}"
        If File.Exists(packetFilePath) Then
            File.Delete(packetFilePath)
        End If
        File.Move(desZipPath, packetFilePath)
        Dim ftpPacketPath As String = $"{UtsPath.RemoteStationPacketPath(ParentProcessStation.ParentProject.Index, ParentProcessStation.StationID, revFileName)}"
        UtsFtp.CreateObject().FtpUpload(ftpPacketPath, packetFilePath)
    End Sub


    ''' <summary>
    ''' The MD5 is taken from the file in the local packet store, so this must run after
    ''' ReleaseTarFile.
    ''' </summary>
    Private Sub ReleaseUpdateDatabase(revFileName As String)
        Dim packetFilePath As String = $"{UtsPath.StationPacketPath(ParentProcessStation.ParentProject.Index, ParentProcessStation.StationID, revFileName)}"
        Dim packetFileMd5 As String = GetFileMd5(packetFilePath)
        ReleaseUpdatePacketLogTable(revFileName, packetFileMd5)
        ReleaseUpdateStationTable(revFileName, packetFileMd5)
        ' Keeps the in-memory MD5 equal to the value now in the station table, so a later
        ' LoadPacket check passes on the same file.
        PacketMD5 = packetFileMd5
    End Sub

    ''' <summary>
    ''' Updates the station's row, matched by StationID, with the new packet name, MD5 and both
    ''' passwords. The remote update runs first and its failure is only logged. The local update
    ''' always runs, and the remote command is saved to the local cache table when the remote update
    ''' failed.
    ''' </summary>
    Private Sub ReleaseUpdateStationTable(revFileName As String, md5 As String)
        Dim bOK As Boolean = False
        Dim tableName As String = StationListTable.TableName
        Dim ValueDictionary = New Dictionary(Of String, String)
        ValueDictionary.Add(StationListTable.ColNames.PacketName.ToString(), revFileName)
        ValueDictionary.Add(StationListTable.ColNames.PacketMd5.ToString(), md5)
        ValueDictionary.Add(StationListTable.ColNames.EditPwd.ToString(), EditPwd)
        ValueDictionary.Add(StationListTable.ColNames.ReleasePwd.ToString(), ReleasePwd)
        Dim where = $"{StationListTable.ColNames.ID} = {ParentProcessStation.StationID}"

        Dim cmdstr As String
        Using dbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
            cmdstr = dbExecutor.CmdHelper.DbUpdate(UtsDb.RemotePrivateDb, tableName, ValueDictionary, where)
            Try
                dbExecutor.Open()
                dbExecutor.ExecuteNonQuery(cmdstr)
                dbExecutor.Close()
                bOK = True
            Catch ex As Exception
                Console.WriteLine($"Release Packet To Update Station Table Fail,{ex.Message}")
                bOK = False
            End Try
        End Using

        ' Exceptions from the local database are not caught, so they end the release after the
        ' archive is already uploaded.
        Using dbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
            dbExecutor.Open()
            Dim localcmdstr = dbExecutor.CmdHelper.Update(tableName, ValueDictionary, where)
            dbExecutor.ExecuteNonQuery(localcmdstr)
            If Not bOK Then
                DbConnector.SaveCmdStringToCacheTable(dbExecutor, cmdstr)
            End If
            dbExecutor.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Adds one release log row, with the same remote-then-local pattern and the same cache
    ''' fallback as ReleaseUpdateStationTable. The Description column takes CurrentImprint's text,
    ''' so this must run before ReleaseUpdatePacketInfo replaces CurrentImprint.
    ''' </summary>
    Private Sub ReleaseUpdatePacketLogTable(revFileName As String, md5 As String)
        Dim bOK As Boolean = False
        Dim tableName As String = UTS_Core.UTSModule.DbTableModel.Customer.StationPacketReleaseLogTable.TableName
        Dim ValueDictionary = New Dictionary(Of String, String)
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.ProjectID.ToString(), ParentProcessStation.ParentProject.Index.ToString())
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.StationID.ToString(), ParentProcessStation.StationID.ToString())
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.CreateTime.ToString(), DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"))
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.UpdateTime.ToString(), DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"))
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.PacketName.ToString(), revFileName)
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.PacketMd5.ToString(), md5)
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.Description.ToString(), CurrentImprint.ToString())
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.Remark.ToString(), "")
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.IsValid.ToString(), "1")
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.UserID.ToString(), ParentProcessStation.ParentProject.UserId.ToString())
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.UserName.ToString(), ParentProcessStation.ParentProject.UserName.ToString())
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.PublicIP.ToString(), "")
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.ComputerName.ToString(), "")
        ValueDictionary.Add(StationPacketReleaseLogTable.ColNames.SID.ToString(), "")

        Dim cmdstr As String
        Using dbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
            cmdstr = dbExecutor.CmdHelper.DbInsert(UtsDb.RemotePrivateDb, tableName, ValueDictionary)

            Try
                dbExecutor.Open()
                dbExecutor.ExecuteNonQuery(cmdstr)
                dbExecutor.Close()
                bOK = True
            Catch ex As Exception
                Console.WriteLine($"Release Packet To Update Packet Log Table Fail,{ex.Message}")
                bOK = False
            End Try
        End Using

        Using dbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
            dbExecutor.Open()
            Dim localcmdstr = dbExecutor.CmdHelper.Insert(tableName, ValueDictionary)
            dbExecutor.ExecuteNonQuery(localcmdstr)
            If Not bOK Then
                DbConnector.SaveCmdStringToCacheTable(dbExecutor, cmdstr)
            End If
            dbExecutor.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Moves the released imprint to the front of the history and starts an empty one for the next
    ''' round of edits.
    ''' </summary>
    Private Sub ReleaseUpdatePacketInfo()
        HistoryImprints.Insert(0, CurrentImprint)
        CurrentImprint = New StationPacketImprint()
    End Sub

    ''' <summary>
    ''' Project index 3, station 7 and version 2 give "TP_3_7_REV_02_" plus the 14-digit
    ''' ModifiedTime. A version of 123 stays "123" because PadLeft only widens. The name differs
    ''' from the current one only when StationVersion or ModifiedTime has changed since the last
    ''' naming.
    ''' </summary>
    Private Function NewPacketName() As String
        Return $"TP_{ParentProcessStation.ParentProject.Index}_{ParentProcessStation.StationID}_REV_{StationVersion.ToString.PadLeft(2, "0"c)}_{ModifiedTime:yyyyMMddHHmmss}"
    End Function

    Private Function NewPacketFileName() As String
        Return $"{NewPacketName()}.uts"
    End Function

    ''' <summary>
    ''' The order is fixed: check folders, rename the folder, switch FileName and the shared paths,
    ''' save files, tar and upload, write the database rows, and finally rotate imprints.
    ''' </summary>
    Public Sub ReleasePacket()
        'Step 0:路径检查
        ReleaseCheckPath()
        Dim revPacketName As String = NewPacketName()
        Dim revFileName As String = $"{revPacketName}.uts"
        '命名方法:TP_ProjectID_StationID_REV_VERSION_yyyyMMddHHmmss.uts
        CurrentImprint.Creator = ParentProcessStation.UserId.ToString()
        CurrentImprint.FileName = revFileName
        'Step 1:修改站包目录
        ReleaseRenamePacketDir(revPacketName)
        ' Setting FileName here changes Name, so the shared paths below point at the renamed
        ' folder before anything is saved.
        FileName = revFileName

        '2.更新信息（印迹、MD5加密、日期、修改印迹）
        UtsPath.StationPacketDirPath = UtsPath.GetStationPacketDirPath(Name)
        UtsPath.StationPacketInfoPath = UtsPath.GetStationPacketInfoPath(Name)
        UtsPath.StationPacketResourceDirPath = UtsPath.GetStationPacketResourceDirPath(Name)
        UtsPath.StationPacketTestPlanDirPath = UtsPath.GetStationPacketTestPlanDirPath(Name)


        '3.保存缓存到配置文件
        ReleaseSaveFile(revPacketName)

        '5.缓存压缩到应用层然后打包传输到站包库（日志，更新时间先外面，但里面也要有一份拷贝，包括印迹节点信息）
        '6.数据库保存站位表的MD5精简信息（更新密码）
        '7.数据库保存版本历史表信息
        '打包直接放到资源目录下，不在收集信息拷贝到程序根路径下
        ReleaseTarFile(revPacketName, revFileName)

        ' Runs after the upload, so the database records only a packet that is already in the
        ' local store and has been sent to FTP.
        ReleaseUpdateDatabase(revFileName)

        '步骤8.更新印迹
        ReleaseUpdatePacketInfo()

        GC.Collect()
    End Sub
End Class
End Namespace
