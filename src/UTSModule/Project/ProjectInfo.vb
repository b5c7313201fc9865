' Holds one project's header fields and its ordered list of process stations, and moves that data
' between a remote database, a local database and a local XML file. The constructors that take a
' mode call InitializeProject, which sends control to a loader. Each loader reads the project row
' first and its station rows second, because the name-based loaders need the Index found by the
' first query. Release writes the XML file, then works on the remote database: it upserts the
' project row, marks the stations queued in DeleteStation as invalid, and upserts every station in
' Station along with its test log table. The InfoChanged and PreviewImageChanged flags decide
' which columns an update writes and are cleared after upload. Product images are loaded lazily
' from a local cache and fetched over FTP when the cached file is absent.
Imports System.Data.Common
Imports System.Xml
Imports UTS_Core.Database
Imports System.IO
Imports System.Drawing
Imports UTS_Core.ImageProcessor
Imports UTS_Core.UTSModule.DbTableModel
Imports UTS_Core.UTSModule.DbConnect
Imports UTS_Core.UTSModule.Station
Imports System.ComponentModel

Namespace UTSModule.Project
    ''' <summary>
    ''' An instance is either built empty for a new project or filled from one data source at
    ''' construction. After that it is edited in memory and pushed back with Release or Delete.
    ''' Stations created here get this instance as their ParentProject, and the upload queries read
    ''' the project ID through that link.
    ''' </summary>
    Public Class ProjectInfo


        ''' <summary>
        ''' Selects the data source for InitializeProject and LoadProjectList; Create means nothing
        ''' is loaded. Each member carries a Description attribute text.
        ''' </summary>
        Enum InitializeModeEnum
            <Description("云数据库加载")>
            RemoteDatabaseLoad
            <Description("本地文件加载")>
            LocalXmlLoad
            <Description("本地数据库加载")>
            LocalDatabaseLoad
            <Description("新建项目")>
            Create
        End Enum

        ''' <summary>
        ''' Records the mode given to the constructor; the first constructor always stores Create.
        ''' </summary>
        Public Property InitializeMode As InitializeModeEnum
        ''' <summary>
        ''' Database ID of the project row. The name-based constructors start it at -1, the loaders
        ''' overwrite it, and UploadProjectTable replaces it with the ID read back after an insert.
        ''' </summary>
        Public Property Index As Integer
        Public Property ProductTypeId As Integer
        Public Property Name As String
        Public Property ImageName As String
        Public Property Description As String
        Public Property EolDate As Date
        ''' <summary>
        ''' Defaults to True. When loaded from a database, only the texts True or False (in any
        ''' case) parse; any other cell text, such as 1 or an empty cell, leaves it False.
        ''' </summary>
        Public Property IsValid As Boolean
        ''' <summary>
        ''' Defaults to 1; UpdateProjectFromDataTable sets -1 when the column text is not an
        ''' integer.
        ''' </summary>
        Public Property SnType As Integer
        Public Property Remark As String
        Public Property Price As Decimal

        ''' <summary>
        ''' Stations in load order: ArtworkOrder order for database loads, document order for XML.
        ''' Every loader clears it before refilling it.
        ''' </summary>
        Public Property Station As List(Of ProcessStation)
        ''' <summary>
        ''' Stations queued for removal. DeleteStationInfo marks their rows invalid at release and
        ''' then empties this list.
        ''' </summary>
        Public Property DeleteStation As List(Of ProcessStation)


        ''' <summary>
        ''' When True, UpdateProjectTable writes all header columns; PreviewImageChanged adds the
        ''' ImageName column and re-saves the images. Nothing in this class sets either flag to
        ''' True, and UploadProjectTable clears both after upload.
        ''' </summary>
        Public Property InfoChanged As Boolean
        Public Property PreviewImageChanged As Boolean


        ''' <summary>
        ''' Written to the UserID column only when the project row is first inserted.
        ''' </summary>
        Public Property UserId As Integer
        Public Property UserName As String


        ''' <summary>
        ''' Builds a new project with default values and loads nothing. EolDate starts six months
        ''' from the current time, and Index -1 marks the project as not yet stored.
        ''' </summary>
        Public Sub New(userId As Integer, userName As String, projectName As String)
            Me.UserId = userId
            Me.UserName = userName
            Me.Index = -1
            Me.ProductTypeId = 0
            Me.Name = projectName
            Me.Description = String.Empty
            Me.EolDate = Now.AddMonths(6)
            Me.InitializeMode = InitializeModeEnum.Create
            Me.Station = New List(Of ProcessStation)
            Me.DeleteStation = New List(Of ProcessStation)
            Me.IsValid = True
            Me.SnType = 1
        End Sub

        ''' <summary>
        ''' Sets the same defaults, then loads by name from the chosen source, so loaded values
        ''' overwrite the defaults. A loader exception, such as a missing project row, propagates
        ''' out of the constructor.
        ''' </summary>
        Public Sub New(userId As Integer, userName As String, projectName As String, mode As InitializeModeEnum)
            Me.UserId = userId
            Me.UserName = userName
            Me.Index = -1
            Me.ProductTypeId = 0
            Me.Name = projectName
            Me.Description = String.Empty
            Me.EolDate = Now.AddMonths(6)
            Me.InitializeMode = mode
            Me.Station = New List(Of ProcessStation)
            Me.DeleteStation = New List(Of ProcessStation)
            Me.IsValid = True
            Me.SnType = 1
            InitializeProject(projectName, Me.InitializeMode)
        End Sub

        ''' <summary>
        ''' Loads by ID. Name stays empty unless the loader finds a value for it; in XML mode the
        ''' ID's text is used as the file name.
        ''' </summary>
        Public Sub New(userId As Integer, userName As String, projectId As Integer, mode As InitializeModeEnum)
            Me.UserId = userId
            Me.UserName = userName
            Me.Index = projectId
            Me.ProductTypeId = 0
            Me.Name = String.Empty
            Me.Description = String.Empty
            Me.EolDate = Now.AddMonths(6)
            Me.InitializeMode = mode
            Me.Station = New List(Of ProcessStation)
            Me.DeleteStation = New List(Of ProcessStation)
            Me.IsValid = True
            Me.SnType = 1
            InitializeProject(projectId, Me.InitializeMode)
        End Sub


        ''' <summary>
        ''' The image is read lazily. An empty ImageName returns Nothing without caching anything,
        ''' so setting ImageName later takes effect. A failed download logs and returns Nothing, and
        ''' a failed decode stores Nothing; in both cases the cache stays empty and the next read
        ''' tries again. The setter only replaces the cached image; SaveProjectImage writes it to
        ''' disk and FTP.
        ''' </summary>
        Public Property MasterImage As Image
            Get
                ' Unlocked check, so a cached image is returned without taking the lock.
                If Me._masterImg Is Nothing Then
                    If String.IsNullOrWhiteSpace(Me.ImageName) Then Return Nothing
                    SyncLock _initLock
                        ' Checked again inside the lock because another thread may have finished
                        ' loading while this one waited.
                        If Me._masterImg Is Nothing Then
                            Dim localMasterImagePath As String = UtsPath.ProductMasterImagePath(Me.ImageName)
                            ' A file already in the local cache is reused; only a missing file is
                            ' downloaded.
                            If Not File.Exists(localMasterImagePath) Then
                                Try
                                    UtsFtp.CreateObject.FtpDownload(UtsPath.RemoteProductMasterImagePath(Me.ImageName), localMasterImagePath)
                                Catch ex As Exception
                                    Console.WriteLine($"下载产品原图失败,{ex.Message}")
                                    Return Nothing
                                End Try
                            End If
                            Try
                                Me._masterImg = ImageProcessor.ImageProcessor.GetBitmapImage(localMasterImagePath)
                            Catch ex As Exception
                                Me._masterImg = Nothing
                            End Try
                        End If
                    End SyncLock

                End If
                Return Me._masterImg
            End Get
            Set(value As Image)
                Me._masterImg = value
            End Set
        End Property


        ''' <summary>
        ''' Same lazy pattern as MasterImage, sharing the same lock. Unlike MasterImage, an
        ''' exception from decoding the preview file propagates to the caller instead of being
        ''' caught.
        ''' </summary>
        Public Property PreviewImage As Image
            Get
                If Me._previewImg Is Nothing Then

                    If String.IsNullOrWhiteSpace(Me.ImageName) Then Return Nothing

                    SyncLock _initLock
                        If Me._previewImg Is Nothing Then
                            Dim localPreviewImagePath As String = UtsPath.ProductPreviewImagePath(Me.ImageName)
                            If Not File.Exists(localPreviewImagePath) Then
                                Try
                                    UtsFtp.CreateObject.FtpDownload(UtsPath.RemoteProductPreviewImagePath(Me.ImageName), localPreviewImagePath)
                                Catch ex As Exception
                                    Console.WriteLine($"下载产品预览图失败,{ex.Message}")
                                    Return Nothing
                                End Try
                            End If
                            Me._previewImg = ImageProcessor.ImageProcessor.GetBitmapImage(localPreviewImagePath)
                        End If
                    End SyncLock
                End If
                Return Me._previewImg
            End Get
            Set(value As Image)
                Me._previewImg = value
            End Set
        End Property


        ''' <summary>
        ''' One lock per instance, guarding both image caches, so a master load and a preview load
        ''' on the same project run one after the other.
        ''' </summary>
        Private _initLock As New Object
        Private _masterImg As Image
        Private _previewImg As Image


        ''' <summary>
        ''' Dispatches a name-based load by mode; Create returns without loading and unknown values
        ''' are only logged. It can be called again on an existing instance: the station loaders
        ''' clear Station first, but header fields missing from the source keep their previous
        ''' values.
        ''' </summary>
        Public Sub InitializeProject(projectName As String, mode As InitializeModeEnum)
            If mode = InitializeModeEnum.RemoteDatabaseLoad Then
                LoadRemoteDbProject(projectName)
            ElseIf mode = InitializeModeEnum.LocalDatabaseLoad Then
                LoadLocalDbProject(projectName)
            ElseIf mode = InitializeModeEnum.LocalXmlLoad Then
                LoadLocalXmlProject(projectName)
            ElseIf mode = InitializeModeEnum.Create Then
                Return
            Else
                Console.WriteLine($"InitializeProject Untreated Mode:{mode}")
            End If

        End Sub

        ''' <summary>
        ''' ID-based counterpart. XML mode turns the ID into text and uses it as the project name,
        ''' so ID 42 loads the file UtsPath.ProjectFilePath gives for "42".
        ''' </summary>
        Public Sub InitializeProject(projectId As Integer, mode As InitializeModeEnum)
            If mode = InitializeModeEnum.RemoteDatabaseLoad Then
                LoadRemoteDbProject(projectId)
            ElseIf mode = InitializeModeEnum.LocalDatabaseLoad Then
                LoadLocalDbProject(projectId)
            ElseIf mode = InitializeModeEnum.LocalXmlLoad Then
                LoadLocalXmlProject(projectId.ToString)
            ElseIf mode = InitializeModeEnum.Create Then
                Return
            Else
                Console.WriteLine($"InitializeProject Untreated Mode:{mode}")
            End If
        End Sub


        ''' <summary>
        ''' Reads the children of the Project root element. Recognized elements are assigned with
        ''' implicit conversion from text, so a non-numeric Index or Price throws
        ''' InvalidCastException. Unknown element names are logged and skipped. A missing file
        ''' throws from Load, and a missing root makes SelectSingleNode return Nothing, which ends
        ''' in a NullReferenceException.
        ''' </summary>
        Private Sub LoadLocalXmlProject(projectName As String)
            Dim xmlPath As String = UtsPath.ProjectFilePath(projectName)
            Dim xmlDoc As New XmlDocument
            xmlDoc.Load(xmlPath)
            Dim projectNodes As XmlNodeList = xmlDoc.SelectSingleNode("Project").ChildNodes

            For Each xmlNode As XmlNode In projectNodes
                ' The cast requires every child of Project to be an element; a comment or text
                ' node there would throw InvalidCastException.
                Dim xe As XmlElement = CType(xmlNode, XmlElement)
                Select Case xe.LocalName
                    Case "Index"
                        Me.Index = xe.InnerText
                    Case "ProductTypeId"
                        Me.ProductTypeId = xe.InnerText
                    Case "Name"
                        Me.Name = xe.InnerText
                    Case "ImageName"
                        Me.ImageName = xe.InnerText
                    Case "Description"
                        Me.Description = xe.InnerText
                    ' The text is converted with the current culture, and SaveProjectToLocalFile
                    ' writes it with the current culture too. A file therefore reads back
                    ' correctly only under the same culture settings it was written with.
                    Case "EolDate"
                        Me.EolDate = xe.InnerText
                    Case "Remark"
                        Me.Remark = xe.InnerText
                    Case "Price"
                        Me.Price = xe.InnerText
                    Case "SnType"
                        Me.SnType = xe.InnerText
                    ' When there is no Stations element, Station keeps whatever it held before,
                    ' which is an empty list right after construction.
                    Case "Stations"
                        LoadAllStation(xmlNode.ChildNodes)
                    Case Else
                        Console.WriteLine($"LoadLocalProject Unknow XmlNodeName:{xe.LocalName}")
                End Select
            Next

        End Sub


        ''' <summary>
        ''' Clears Station and adds one station per child named ProcessStation or Station; the
        ''' writer produces Station, and both names are read. Children with other names are skipped
        ''' without a log entry.
        ''' </summary>
        Private Sub LoadAllStation(nodeList As XmlNodeList)

            Me.Station.Clear()

            For Each xmlNode As XmlNode In nodeList
                Dim xe As XmlElement = CType(xmlNode, XmlElement)
                Select Case xe.LocalName
                    Case "ProcessStation", "Station"
                        LoadStation(xe.ChildNodes)
                    Case Else
                End Select
            Next

        End Sub


        ''' <summary>
        ''' Builds one station owned by this project from its child elements, leaving unset fields
        ''' at the station's own defaults. The station is added only after all children are read, so
        ''' Station follows file order.
        ''' </summary>
        Private Sub LoadStation(nodeList As XmlNodeList)

            Dim procStation As New ProcessStation(Me)

            For Each xmlNode As XmlNode In nodeList
                Dim xe As XmlElement = CType(xmlNode, XmlElement)
                Select Case xe.LocalName
                    Case "StationID"
                        procStation.StationID = xe.InnerText
                    Case "ArtworkOrder"
                        procStation.ArtworkOrder = xe.InnerText
                    Case "Name"
                        procStation.Name = xe.InnerText
                    Case "Type"
                        ' An unknown type name falls back to None. Enum.TryParse also accepts
                        ' numeric text, so "3" parses even when no member has that value.
                        If Not [Enum].TryParse(Of ProcessStation.StationTypeEnum)(xe.InnerText, procStation.StationType) Then
                            procStation.StationType = ProcessStation.StationTypeEnum.None
                        End If

                    Case "PreviewImage"
                        ' The stored text is turned back into an image and passed through
                        ' CompressImageWithSize with the same 120 and 90 arguments the writer
                        ' uses.
                        procStation.PreViewImage = ImageProcessor.ImageProcessor.CompressImageWithSize(ImageProcessor.ImageProcessor.StringToImage(xe.InnerText), 120, 90)

                    Case "DevType"
                        procStation.DevType = xe.InnerText
                    Case "DevApp"
                        procStation.DevApp = xe.InnerText
                    Case "SnType"
                        ' Unlike Type, an SnType text that is not a member of SnTypeEnum makes
                        ' Enum.Parse throw ArgumentException, which aborts the whole project load.
                        procStation.SnType = [Enum].Parse(GetType(ProcessStation.SnTypeEnum), xe.InnerText)
                    Case "Description"
                        procStation.Description = xe.InnerText
                    Case "PacketName"
                        procStation.Packet.FileName = xe.InnerText

                    Case Else
                        Console.WriteLine($"LoadStationInfo Unknow XmlNodeName:{xe.LocalName}")

                End Select
            Next

            Me.Station.Add(procStation)
        End Sub


        ''' <summary>
        ''' Creates one station per row, in the row order the query returned (ArtworkOrder). ID,
        ''' order, validity and SnListOrder are assigned by implicit conversion, so a NULL there
        ''' throws. Name, description and packet fields go through ToString, so a NULL becomes an
        ''' empty string.
        ''' </summary>
        Private Sub UpdateStationFromDataTable(dtStation As DataTable)

            Me.Station.Clear()

            For Each dr As DataRow In dtStation.Rows
                Dim procStation As New ProcessStation(Me)
                With procStation
                    .StationID = dr(Customer.StationListTable.ColNames.ID.ToString)
                    .ArtworkOrder = dr(Customer.StationListTable.ColNames.ArtworkOrder.ToString)

                    Dim stationTypeString As String = dr(Customer.StationListTable.ColNames.StationType.ToString)
                    If Not [Enum].TryParse(Of ProcessStation.StationTypeEnum)(stationTypeString, .StationType) Then
                        .StationType = ProcessStation.StationTypeEnum.None
                    End If

                    ' The cell text must be a name in SnTypeEnum, matching what
                    ' InsertRowStationTable stores; anything else throws.
                    .SnType = [Enum].Parse(GetType(ProcessStation.SnTypeEnum), dr(Customer.StationListTable.ColNames.SnType.ToString))
                    .Name = dr(Customer.StationListTable.ColNames.StationName.ToString).ToString
                    .Description = dr(Customer.StationListTable.ColNames.StationDesc.ToString).ToString
                    .Packet.FileName = dr(Customer.StationListTable.ColNames.PacketName.ToString).ToString
                    .Packet.PacketMD5 = dr(Customer.StationListTable.ColNames.PacketMd5.ToString).ToString
                    .IsValid = dr(Customer.StationListTable.ColNames.Isvalid.ToString)
                    .SnListOrder = dr(Customer.StationListTable.ColNames.SnListOrder.ToString)

                    ' The preview is stored as binary PNG bytes by InsertRowStationTable; NULL
                    ' means the station has no preview.
                    Dim previewData As Object = dr(Customer.StationListTable.ColNames.PreviewImage.ToString)
                    If IsDBNull(previewData) Then
                        .PreViewImage = Nothing
                    Else
                        .PreViewImage = ImageProcessor.ImageProcessor.BytesToImage(DirectCast(previewData, Byte()))
                    End If

                End With
                Me.Station.Add(procStation)
            Next


        End Sub

        ''' <summary>
        ''' Reads only the first row; callers throw earlier when there is none. Each typed field is
        ''' parsed from the cell's text with a fallback: Index -1, ProductTypeId -1, EolDate now,
        ''' IsValid False, SnType -1, Price 0. For example, a NULL ProductTypeID gives the text "",
        ''' TryParse fails, and ProductTypeId becomes -1. Text columns turn NULL into an empty
        ''' string.
        ''' </summary>
        Private Sub UpdateProjectFromDataTable(dtProject As DataTable)

            If Not Integer.TryParse(dtProject.Rows(0)(Customer.ProjectTable.ColNames.ID.ToString).ToString, Me.Index) Then Me.Index = -1
            If Not Integer.TryParse(dtProject.Rows(0)(Customer.ProjectTable.ColNames.ProductTypeID.ToString).ToString, Me.ProductTypeId) Then Me.ProductTypeId = -1
            Me.Name = dtProject.Rows(0)(Customer.ProjectTable.ColNames.ProjectName.ToString).ToString
            Me.Description = dtProject.Rows(0)(Customer.ProjectTable.ColNames.Description.ToString).ToString
            Me.ImageName = dtProject.Rows(0)(Customer.ProjectTable.ColNames.ImageName.ToString).ToString
            If Not Date.TryParse(dtProject.Rows(0)(Customer.ProjectTable.ColNames.EolDate.ToString).ToString, Me.EolDate) Then Me.EolDate = Now

            If Not Boolean.TryParse(dtProject.Rows(0)(Customer.ProjectTable.ColNames.IsValid.ToString).ToString, Me.IsValid) Then Me.IsValid = False
            If Not Integer.TryParse(dtProject.Rows(0)(Customer.ProjectTable.ColNames.SnType.ToString).ToString, Me.SnType) Then Me.SnType = -1
            Me.Remark = dtProject.Rows(0)(Customer.ProjectTable.ColNames.Remark.ToString).ToString
            If Not Decimal.TryParse(dtProject.Rows(0)(Customer.ProjectTable.ColNames.Price.ToString).ToString, Me.Price) Then Me.Price = Decimal.Zero
        End Sub


        ''' <summary>
        ''' Remote station query for one project. It returns only rows with Isvalid = 1, sorted by
        ''' ArtworkOrder, so stations marked deleted by DeleteStationInfo no longer appear.
        ''' </summary>
        Private Sub LoadProjectStation(db As DbExecutor, dbName As String, projectId As Integer)
            Dim tableName = Customer.StationListTable.TableName

            Dim condition As String = $"`{Customer.StationListTable.ColNames.ProjectID}` = {projectId}  and `{Customer.StationListTable.ColNames.Isvalid}` = 1 ORDER BY `{Customer.StationListTable.ColNames.ArtworkOrder}`"

            Dim dtAllStation As DataTable = db.ExecuteDataTable(db.CmdHelper.DbSearchAll(dbName, tableName, condition), True)
            UpdateStationFromDataTable(dtAllStation)
        End Sub

        ''' <summary>
        ''' Remote project lookup by ID within the named database; finding no row throws instead of
        ''' leaving defaults in place.
        ''' </summary>
        Private Sub LoadProjectInfo(db As DbExecutor, dbName As String, projectId As Integer)
            Dim tableName = Customer.ProjectTable.TableName

            Dim condition As String = $"`{Customer.ProjectTable.ColNames.ID}` = {projectId}"

            Dim dtProject As DataTable = db.ExecuteDataTable(db.CmdHelper.DbSearchAll(dbName, tableName, condition), True)
            If dtProject.Rows.Count <= 0 Then Throw New Exception($"Not Find ProjectID: {projectId}")
            UpdateProjectFromDataTable(dtProject)
        End Sub

        ''' <summary>
        ''' Opens one remote connection for both queries; the project info is read before the
        ''' stations.
        ''' </summary>
        Private Sub LoadRemoteDbProject(projectId As Integer)

            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                LoadProjectInfo(db, UtsDb.RemotePrivateDb, projectId)
                LoadProjectStation(db, UtsDb.RemotePrivateDb, projectId)
                db.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Local station query. It has no Isvalid filter, so local loads also return stations
        ''' marked invalid, and it uses SearchAll without a database name.
        ''' </summary>
        Private Sub LoadProjectStation(db As DbExecutor, projectId As Integer)
            Dim tableName = Customer.StationListTable.TableName
            Dim condition As String = $"`{Customer.StationListTable.ColNames.ProjectID}` = {projectId} ORDER BY `{Customer.StationListTable.ColNames.ArtworkOrder}`"

            Dim dtAllStation As DataTable = db.ExecuteDataTable(db.CmdHelper.SearchAll(tableName, condition), True)
            UpdateStationFromDataTable(dtAllStation)
        End Sub


        ''' <summary>
        ''' Reads the packet release log for one project and station. Each row is inserted at the
        ''' front of the list, so the result is in reverse of the row order the query returned: rows
        ''' A, B, C give C, B, A. The query has no ORDER BY, so that base order is up to the
        ''' database. CInt throws on a NULL ID.
        ''' </summary>
        Private Function LoadStationPackets(db As DbExecutor, pid As Integer, sid As Integer) As List(Of StationPacketVo)
            Dim tableName = Customer.StationPacketReleaseLogTable.TableName
            Dim col As List(Of String) = New List(Of String)

            col.Add(Customer.StationPacketReleaseLogTable.ColNames.ProjectID.ToString)
            col.Add(Customer.StationPacketReleaseLogTable.ColNames.StationID.ToString)
            col.Add(Customer.StationPacketReleaseLogTable.ColNames.PacketName.ToString)
            col.Add(Customer.StationPacketReleaseLogTable.ColNames.PacketMd5.ToString)
            col.Add(Customer.StationPacketReleaseLogTable.ColNames.Description.ToString)

            Dim con As String = $"`{Customer.StationPacketReleaseLogTable.ColNames.ProjectID}` = {pid} and `{Customer.StationPacketReleaseLogTable.ColNames.StationID}` = {sid}"

            Dim dt As DataTable = db.ExecuteDataTable(db.CmdHelper.Search(col, tableName, con), False)

            Dim ls As New List(Of StationPacketVo)

            For Each dr As DataRow In dt.Rows
                ls.Insert(0, New StationPacketVo With {
                    .ProjectID = CInt(dr(Customer.StationPacketReleaseLogTable.ColNames.ProjectID.ToString)),
                    .StationID = CInt(dr(Customer.StationPacketReleaseLogTable.ColNames.StationID.ToString)),
                    .PacketName = dr(Customer.StationPacketReleaseLogTable.ColNames.PacketName.ToString).ToString,
                    .PacketMd5 = dr(Customer.StationPacketReleaseLogTable.ColNames.PacketMd5.ToString).ToString,
                    .Description = dr(Customer.StationPacketReleaseLogTable.ColNames.Description.ToString).ToString
                            }
                )
            Next

            Return ls
        End Function

        ''' <summary>
        ''' Opens its own local connection for this single query and returns a new list.
        ''' </summary>
        Public Function LoadLocalDbStationPackets(pid As Integer, sid As Integer) As List(Of StationPacketVo)
            Dim list As New List(Of StationPacketVo)

            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                list.AddRange(LoadStationPackets(db, pid, sid))
                db.Close()
            End Using

            Return list
        End Function


        ''' <summary>
        ''' Local project lookup by ID; finding no row throws.
        ''' </summary>
        Private Sub LoadProjectInfo(db As DbExecutor, projectId As Integer)
            Dim tableName = Customer.ProjectTable.TableName

            Dim condition As String = $"`{Customer.ProjectTable.ColNames.ID}` = {projectId}"

            Dim dtProject As DataTable = db.ExecuteDataTable(db.CmdHelper.SearchAll(tableName, condition), True)
            If dtProject.Rows.Count <= 0 Then Throw New Exception($"Not Find ProjectID: {projectId}")
            UpdateProjectFromDataTable(dtProject)
        End Sub

        ''' <summary>
        ''' Local load by ID: project row first, then all of its station rows.
        ''' </summary>
        Private Sub LoadLocalDbProject(projectId As Integer)

            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                LoadProjectInfo(db, projectId)
                LoadProjectStation(db, projectId)
                db.Close()
            End Using

        End Sub

        ''' <summary>
        ''' Looks up the project by name through a bound parameter. The parameter list is cleared
        ''' before and after, so parameters from earlier commands don't reach this query and this
        ''' one doesn't reach later ones.
        ''' </summary>
        Private Sub LoadProjectInfo(db As DbExecutor, dbName As String, projectName As String)
            Dim tableName = Customer.ProjectTable.TableName

            Dim condition As String = $"`{Customer.ProjectTable.ColNames.ProjectName}` = @{Customer.ProjectTable.ColNames.ProjectName}"

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, $"{Customer.ProjectTable.ColNames.ProjectName}", projectName)
            Dim dtProject As DataTable = db.ExecuteDataTable(db.CmdHelper.DbSearchAll(dbName, tableName, condition), True)
            db.ClearDbParameter()
            If dtProject.Rows.Count <= 0 Then Throw New Exception($"Not Find projectName: {projectName}")
            UpdateProjectFromDataTable(dtProject)
        End Sub

        ''' <summary>
        ''' Remote load by name. The station query needs the project ID, which only the preceding
        ''' info load provides.
        ''' </summary>
        Private Sub LoadRemoteDbProject(projectName As String)
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)

                db.Open()

                LoadProjectInfo(db, UtsDb.RemotePrivateDb, projectName)
                ' Me.Index was just set from the found row; if the two calls swapped places, this
                ' would query with -1.
                LoadProjectStation(db, UtsDb.RemotePrivateDb, Me.Index)

                db.Close()
            End Using
        End Sub

        Private Sub LoadProjectInfo(db As DbExecutor, projectName As String)
            Dim tableName = Customer.ProjectTable.TableName

            Dim condition As String = $"`{Customer.ProjectTable.ColNames.ProjectName}` = @{Customer.ProjectTable.ColNames.ProjectName}"

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, $"{Customer.ProjectTable.ColNames.ProjectName}", projectName)
            Dim dtProject As DataTable = db.ExecuteDataTable(db.CmdHelper.SearchAll(tableName, condition), True)
            db.ClearDbParameter()
            If dtProject.Rows.Count <= 0 Then Throw New Exception($"Not Find projectName: {projectName}")
            UpdateProjectFromDataTable(dtProject)
        End Sub

        ''' <summary>
        ''' Local load by name; stations are read with the Index set by the info query, in the same
        ''' order as the remote version.
        ''' </summary>
        Private Sub LoadLocalDbProject(projectName As String)
            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)

                db.Open()

                LoadProjectInfo(db, projectName)
                ' Depends on LoadProjectInfo having set Me.Index from the local row.
                LoadProjectStation(db, Me.Index)

                db.Close()
            End Using

        End Sub


        ''' <summary>
        ''' Treats a subdirectory as a project when one of its files has a base name matching the
        ''' end of the directory path, and takes the first such match. Projects\Alpha holding
        ''' Alpha.xml yields "Alpha". Because EndsWith tests only the suffix, a folder named MyAlpha
        ''' holding Alpha.xml also yields "Alpha". A missing root directory gives an empty array.
        ''' </summary>
        Private Shared Function LoadLocalProjectList(projectDirPath As String) As String()
            If Directory.Exists(projectDirPath) = False Then
                Return {}
            End If
            Dim lis As New List(Of String)
            Dim ls As String() = Directory.GetDirectories(projectDirPath)
            For Each dic As String In ls
                Dim filName As String
                Dim dirName As String
                For Each fil In Directory.GetFiles(dic)
                    filName = System.IO.Path.GetFileNameWithoutExtension(fil)
                    dirName = System.IO.Path.GetDirectoryName(fil)
                    If dirName.EndsWith(filName) Then
                        lis.Add(filName)
                        Exit For
                    End If
                Next
            Next
            Return lis.ToArray
        End Function

        ''' <summary>
        ''' Returns the ProjectName column in row order; a NULL name becomes an empty string.
        ''' </summary>
        Private Shared Function GetProjectsNameFromDataTable(dtProject As DataTable) As String()
            Dim list As New List(Of String)
            For Each dr As DataRow In dtProject.Rows
                list.Add(dr($"{Customer.ProjectTable.ColNames.ProjectName}").ToString)
            Next
            Return list.ToArray
        End Function

        ''' <summary>
        ''' Lists remote projects with IsValid = 1, sorted by name in ascending order. Returning
        ''' inside Using still disposes the connection.
        ''' </summary>
        Private Shared Function LoadRemoteProjectList() As String()

            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                Dim tableName = Customer.ProjectTable.TableName
                Dim column As String = $"`{Customer.ProjectTable.ColNames.ProjectName}`"
                Dim condition As String = $"`{Customer.ProjectTable.ColNames.IsValid}` = 1 order by `{Customer.ProjectTable.ColNames.ProjectName}` asc"
                Dim projectsDt As DataTable = db.ExecuteDataTable(db.CmdHelper.DbSearch(UtsDb.RemotePrivateDb, column, tableName, condition), True)

                db.Close()

                Return GetProjectsNameFromDataTable(projectsDt)

            End Using

        End Function

        ''' <summary>
        ''' Local counterpart using Search without a database name, with the same IsValid filter and
        ''' name order.
        ''' </summary>
        Private Shared Function LoadLocalProjectList() As String()

            Using db As DbExecutor = New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
                db.Open()
                Dim tableName = Customer.ProjectTable.TableName
                Dim column As String = $"`{Customer.ProjectTable.ColNames.ProjectName}`"
                Dim condition As String = $"`{Customer.ProjectTable.ColNames.IsValid}` = 1 order by `{Customer.ProjectTable.ColNames.ProjectName}` asc"
                Dim projectsDt As DataTable = db.ExecuteDataTable(db.CmdHelper.Search(column, tableName, condition), True)

                db.Close()

                Return GetProjectsNameFromDataTable(projectsDt)

            End Using
        End Function


        ''' <summary>
        ''' Lists project names for a source. XML mode scans the project design directory; Create
        ''' and unhandled values log a message and return an empty array.
        ''' </summary>
        Public Shared Function LoadProjectList(mode As InitializeModeEnum) As String()
            Select Case mode

                Case InitializeModeEnum.RemoteDatabaseLoad
                    Return LoadRemoteProjectList()

                Case InitializeModeEnum.LocalDatabaseLoad
                    Return LoadLocalProjectList()

                Case InitializeModeEnum.LocalXmlLoad
                    Dim projectsDirPath As String = UtsPath.ProjectDesignDirPath()
                    Return LoadLocalProjectList(projectsDirPath)

                Case InitializeModeEnum.Create
                    Console.WriteLine($"LoadProjectList Untreated Mode:{mode}")
                    Return {}

                Case Else
                    Console.WriteLine($"LoadProjectList Untreated Mode:{mode}")
                    Return {}

            End Select
        End Function



        ''' <summary>
        ''' Writes a Stations element with one Station child per entry in Station. The element names
        ''' match the cases in LoadStation, so the file reads back through the same path.
        ''' SnListOrder, IsValid and the packet MD5 are not part of the file.
        ''' </summary>
        Private Sub SaveProjectAllStation(xw As XmlWriter)
            xw.WriteStartElement("Stations")
            For Each procStation As ProcessStation In Me.Station
                xw.WriteStartElement("Station")
                xw.WriteElementString("StationID", procStation.StationID.ToString)
                xw.WriteElementString("ArtworkOrder", procStation.ArtworkOrder.ToString)
                xw.WriteElementString("Name", procStation.Name)
                xw.WriteElementString("Type", procStation.StationType.ToString)
                ' The preview is shrunk with the same arguments LoadStation uses and stored as
                ' text.
                xw.WriteElementString("PreviewImage",
                                      ImageProcessor.ImageProcessor.ImageToString(ImageProcessor.ImageProcessor.CompressImageWithSize(procStation.PreViewImage, 120, 90))
                                      )
                xw.WriteElementString("DevType", procStation.DevType)
                xw.WriteElementString("DevApp", procStation.DevApp)
                ' Enum values are written with ToString, which gives the member name; that name is
                ' what Enum.Parse and TryParse expect on load.
                xw.WriteElementString("SnType", procStation.SnType.ToString)
                xw.WriteElementString("Description", procStation.Description)
                xw.WriteElementString("PacketName", procStation.Packet.FileName)
                xw.WriteEndElement()
            Next
            xw.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Writes an indented UTF-8 file without a byte order mark. Header element names match the
        ''' cases in LoadLocalXmlProject, and IsValid is not written.
        ''' </summary>
        Private Sub SaveProjectToLocalFile(filePath As String)
            Dim setting As XmlWriterSettings = New XmlWriterSettings With {
                .Indent = True,
                .NewLineOnAttributes = False,
                .Encoding = New System.Text.UTF8Encoding(False)
            }
            Using xw As XmlWriter = XmlWriter.Create(filePath, setting)
                xw.WriteStartDocument()
                xw.WriteStartElement("Project")
                xw.WriteElementString("Index", Me.Index.ToString)
                xw.WriteElementString("ProductTypeId", Me.ProductTypeId.ToString)
                xw.WriteElementString("Name", Me.Name)
                xw.WriteElementString("ImageName", Me.ImageName)
                xw.WriteElementString("Description", Me.Description)
                ' Formatted with the current culture, which the loader must share.
                xw.WriteElementString("EolDate", Me.EolDate.ToString)
                xw.WriteElementString("Remark", Me.Remark)
                xw.WriteElementString("Price", Me.Price.ToString)
                xw.WriteElementString("SnType", Me.SnType.ToString)


                SaveProjectAllStation(xw)

                xw.WriteEndElement()
                xw.WriteEndDocument()
                xw.Flush()
                xw.Close()
            End Using
        End Sub

        ''' <summary>
        ''' Takes the folder from the text before the last backslash: Projects\A\A.xml gives
        ''' Projects\A. A path with no backslash makes LastIndexOf return -1, and Substring then
        ''' throws. The folder is created if missing, and an existing file is deleted before a fresh
        ''' one is written.
        ''' </summary>
        Public Sub ExportToXml(filePath As String)
            Dim folderPath As String = filePath.Substring(0, filePath.LastIndexOf("\"c))
            If Directory.Exists(folderPath) = False Then
                Directory.CreateDirectory(folderPath)
            End If
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
            SaveProjectToLocalFile(filePath)
        End Sub


        ''' <summary>
        ''' Counts rows with this name whose ID differs from project.Index; any match means another
        ''' project already holds the name. For a new project with Index -1, every row with that
        ''' name counts, unless its ID is -1.
        ''' </summary>
        Private Function ProjectNameExists(db As DbExecutor, dbName As String, project As ProjectInfo) As Boolean
            Dim tableName As String = Customer.ProjectTable.TableName
            Dim column As String = "Count(*)"
            Dim condition As String = $"`{Customer.ProjectTable.ColNames.ProjectName}` = @{Customer.ProjectTable.ColNames.ProjectName} and 
                                        `{Customer.ProjectTable.ColNames.ID}` != '{project.Index}' "

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, $"{Customer.ProjectTable.ColNames.ProjectName}", project.Name)
            Dim count As Integer = db.ExecuteScalar(db.CmdHelper.DbSearch(dbName, column, tableName, condition))
            db.ClearDbParameter()

            Return count > 0

        End Function

        ''' <summary>
        ''' True when a row has this name or this ID. It runs only after ProjectNameExists has
        ''' returned False, so a name match here can only be the project's own row.
        ''' </summary>
        Private Function ProjectExists(db As DbExecutor, dbName As String, project As ProjectInfo) As Boolean

            Dim tableName As String = Customer.ProjectTable.TableName
            Dim column As String = "Count(*)"
            Dim condition As String = $"`{Customer.ProjectTable.ColNames.ProjectName}` = @{Customer.ProjectTable.ColNames.ProjectName} or `{Customer.ProjectTable.ColNames.ID}` = '{project.Index}' "

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, $"{Customer.ProjectTable.ColNames.ProjectName}", project.Name)
            Dim count As Integer = db.ExecuteScalar(db.CmdHelper.DbSearch(dbName, column, tableName, condition))
            db.ClearDbParameter()

            Return count > 0

        End Function

        ''' <summary>
        ''' Builds the SET list from the change flags. Each parameter is named after its column, so
        ''' colList and the parameters stay paired. A preview change also saves both images locally
        ''' and over FTP before the row update. The row is targeted by project.Index, and with no
        ''' flag set the method returns without running a query.
        ''' </summary>
        Private Sub UpdateProjectTable(db As DbExecutor, dbName As String, project As ProjectInfo)
            Dim tableName As String = Customer.ProjectTable.TableName
            Dim condition As String = $"`{Customer.ProjectTable.ColNames.ID}` = '{project.Index}'"
            Dim cString As String
            Dim colList As New List(Of String)

            'Update ImageName
            db.ClearDbParameter()
            If project.PreviewImageChanged = True Then
                cString = $"{Customer.ProjectTable.ColNames.ImageName}"
                colList.Add(cString)
                db.AddDbParameter(DbType.AnsiString, cString, project.ImageName)

                SaveProjectImage(project)
            End If

            If project.InfoChanged = True Then
                'Update ProductTypeID
                cString = $"{Customer.ProjectTable.ColNames.ProductTypeID}"
                colList.Add(cString)
                db.AddDbParameter(DbType.Int32, cString, project.ProductTypeId)

                'Update Name
                cString = $"{Customer.ProjectTable.ColNames.ProjectName}"
                colList.Add(cString)
                db.AddDbParameter(DbType.AnsiString, cString, project.Name)

                'Update Description
                cString = $"{Customer.ProjectTable.ColNames.Description}"
                colList.Add(cString)
                db.AddDbParameter(DbType.AnsiString, cString, project.Description)


                'Update EolDate
                cString = $"{Customer.ProjectTable.ColNames.EolDate}"
                colList.Add(cString)
                ' The date is passed as text in yyyy-MM-dd HH:mm:ss form rather than as a Date
                ' value.
                db.AddDbParameter(DbType.DateTime, cString, $"{project.EolDate:yyyy-MM-dd HH:mm:ss}")

                'Update Remark
                cString = $"{Customer.ProjectTable.ColNames.Remark}"
                colList.Add(cString)
                db.AddDbParameter(DbType.AnsiString, cString, project.Remark)

                'Update Price
                cString = $"{Customer.ProjectTable.ColNames.Price}"
                colList.Add(cString)
                db.AddDbParameter(DbType.AnsiString, cString, project.Price)

                'Update SnType
                cString = $"{Customer.ProjectTable.ColNames.SnType}"
                colList.Add(cString)
                db.AddDbParameter(DbType.Int32, cString, project.SnType)
            End If

            ' Neither flag was set, so there is nothing to write.
            If colList.Count = 0 Then Return

            db.ExecuteNonQuery(db.CmdHelper.DbUpdateParam(dbName, tableName, colList, condition))

        End Sub

        ''' <summary>
        ''' Writes every header column for a new row, plus UserID and a CreateTime of the current
        ''' time in the same text form. Parameters are added in the same order as colList.
        ''' </summary>
        Private Sub InsertProjectTable(db As DbExecutor, dbName As String, project As ProjectInfo)
            Dim tableName As String = Customer.ProjectTable.TableName
            Dim cString As String
            Dim colList As New List(Of String)

            'Update ProductTypeID
            db.ClearDbParameter()
            cString = $"{Customer.ProjectTable.ColNames.ProductTypeID}"
            colList.Add(cString)
            db.AddDbParameter(DbType.Int32, cString, project.ProductTypeId)

            'Update Name
            cString = $"{Customer.ProjectTable.ColNames.ProjectName}"
            colList.Add(cString)
            db.AddDbParameter(DbType.AnsiString, cString, project.Name)

            'Update Description
            cString = $"{Customer.ProjectTable.ColNames.Description}"
            colList.Add(cString)
            db.AddDbParameter(DbType.AnsiString, cString, project.Description)

            'Update UserID
            cString = $"{Customer.ProjectTable.ColNames.UserID}"
            colList.Add(cString)
            db.AddDbParameter(DbType.Int32, cString, project.UserId)

            'Update CreateTime
            cString = $"{Customer.ProjectTable.ColNames.CreateTime}"
            colList.Add(cString)
            db.AddDbParameter(DbType.DateTime, cString, $"{Now:yyyy-MM-dd HH:mm:ss}")

            'Update EolDate
            cString = $"{Customer.ProjectTable.ColNames.EolDate}"
            colList.Add(cString)
            db.AddDbParameter(DbType.DateTime, cString, $"{project.EolDate:yyyy-MM-dd HH:mm:ss}")

            'Update ImageName
            cString = $"{Customer.ProjectTable.ColNames.ImageName}"
            colList.Add(cString)
            db.AddDbParameter(DbType.AnsiString, cString, project.ImageName)

            'Update Price
            cString = $"{Customer.ProjectTable.ColNames.Price}"
            colList.Add(cString)
            db.AddDbParameter(DbType.AnsiString, cString, project.Price)

            'Update SnType
            cString = $"{Customer.ProjectTable.ColNames.SnType}"
            colList.Add(cString)
            db.AddDbParameter(DbType.Int32, cString, project.SnType)

            'Update Remark
            cString = $"{Customer.ProjectTable.ColNames.Remark}"
            colList.Add(cString)
            db.AddDbParameter(DbType.AnsiString, cString, project.Remark)


            db.ExecuteNonQuery(db.CmdHelper.DbInsertParam(dbName, tableName, colList))

        End Sub

        ''' <summary>
        ''' Reads back the ID of the row with this name. It relies on the name being unique, which
        ''' UploadProjectTable checks before inserting.
        ''' </summary>
        Private Function UpdateProjectIndex(db As DbExecutor, dbName As String, projectName As String) As Integer
            Dim tableName As String = Customer.ProjectTable.TableName
            Dim column As String = $"{Customer.ProjectTable.ColNames.ID}"
            Dim condition As String = $"`{Customer.ProjectTable.ColNames.ProjectName}` = @{Customer.ProjectTable.ColNames.ProjectName}"

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, $"{Customer.ProjectTable.ColNames.ProjectName}", projectName)
            Dim result As Integer = db.ExecuteScalar(db.CmdHelper.DbSearch(dbName, column, tableName, condition))
            db.ClearDbParameter()
            Return result
        End Function

        ''' <summary>
        ''' First rejects a name held by another project, then updates or inserts depending on
        ''' ProjectExists. Example: a new project with Index -1 and an unused name fails both
        ''' checks, so it is inserted and Index becomes the new row's ID. Both change flags are
        ''' cleared in either branch.
        ''' </summary>
        Private Sub UploadProjectTable(db As DbExecutor, dbName As String, project As ProjectInfo)
            If ProjectNameExists(db, dbName, project) Then Throw New Exception($"{project.Name} already exists!")

            If ProjectExists(db, dbName, project) Then
                UpdateProjectTable(db, dbName, project)
            Else
                InsertProjectTable(db, dbName, project)
                ' A project with no picture has no image to save.
                If project.MasterImage IsNot Nothing Then SaveProjectImage(project)
                ' Must run before the stations are uploaded, because their ProjectID values and
                ' queries read ParentProject.Index.
                project.Index = UpdateProjectIndex(db, dbName, project.Name)
            End If

            project.PreviewImageChanged = False
            project.InfoChanged = False
        End Sub

        ''' <summary>
        ''' The project row is the only part uploaded here; stations are handled separately by
        ''' ReleaseDataToDatabase.
        ''' </summary>
        Private Sub UploadProjectInfo(db As DbExecutor, dbName As String, project As ProjectInfo)
            UploadProjectTable(db, dbName, project)
        End Sub


        ''' <summary>
        ''' Creates both cache directories, saves the master and preview images there, and uploads
        ''' each file over FTP. Reading PreviewImage here can start its lazy load. Both images must
        ''' be non-null, or Save throws.
        ''' </summary>
        Private Sub SaveProjectImage(project As ProjectInfo)
            Directory.CreateDirectory(UtsPath.ProductMasterImageDirPath())
            Directory.CreateDirectory(UtsPath.ProductPreviewImageDirPath())
            Dim localMasterImagePath As String
            Dim localPreviewImagePath As String
            Dim ftpVar As UtsFtp = UtsFtp.CreateObject

            localMasterImagePath = UtsPath.ProductMasterImagePath(project.ImageName)
            ' The backslashes in the path are turned into the platform's directory separator
            ' before saving.
            project.MasterImage.Save(localMasterImagePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
            ftpVar.FtpUpload(UtsPath.RemoteProductMasterImagePath(project.ImageName), localMasterImagePath)

            localPreviewImagePath = UtsPath.ProductPreviewImagePath(project.ImageName)
            project.PreviewImage.Save(localPreviewImagePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
            ftpVar.FtpUpload(UtsPath.RemoteProductPreviewImagePath(project.ImageName), localPreviewImagePath)

        End Sub

        ''' <summary>
        ''' Scoped to the parent project, a station counts as existing when its name or its
        ''' StationID matches a row. So a new station whose name matches an existing row goes down
        ''' the update path, keyed by its own StationID.
        ''' </summary>
        Private Function StationExists(db As DbExecutor, dbName As String, procStation As ProcessStation) As Boolean

            Dim tableName As String = Customer.StationListTable.TableName
            Dim column As String = "Count(*)"
            Dim condition As String = $"`{Customer.StationListTable.ColNames.ProjectID}` = {procStation.ParentProject.Index} and (`{Customer.StationListTable.ColNames.StationName}` = @{Customer.StationListTable.ColNames.StationName} or  `{Customer.StationListTable.ColNames.ID}` = '{procStation.StationID}')"

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, $"{Customer.StationListTable.ColNames.StationName}", procStation.Name)
            Dim count As Integer = db.ExecuteScalar(db.CmdHelper.DbSearch(dbName, column, tableName, condition))
            db.ClearDbParameter()

            Return count > 0

        End Function


        ''' <summary>
        ''' Inserts every station column. ProjectID comes from ParentProject.Index, so the project
        ''' must be uploaded first. LastUpdateDate is set to the current time, and the preview is
        ''' stored as PNG bytes.
        ''' </summary>
        Private Sub InsertRowStationTable(db As DbExecutor, dbName As String, procStation As ProcessStation)

            Dim tableName As String = Customer.StationListTable.TableName
            Dim cString As String
            Dim colList As New List(Of String)

            db.ClearDbParameter()

            cString = $"{Customer.StationListTable.ColNames.ProjectID}"
            colList.Add(cString)
            db.AddDbParameter(DbType.Int32, cString, procStation.ParentProject.Index)

            cString = $"{Customer.StationListTable.ColNames.StationName}"
            colList.Add(cString)
            db.AddDbParameter(DbType.AnsiString, cString, procStation.Name)

            cString = $"{Customer.StationListTable.ColNames.StationType}"
            colList.Add(cString)
            db.AddDbParameter(DbType.AnsiString, cString, procStation.StationType.ToString)

            cString = $"{Customer.StationListTable.ColNames.ArtworkOrder}"
            colList.Add(cString)
            db.AddDbParameter(DbType.Int32, cString, procStation.ArtworkOrder)

            cString = $"{Customer.StationListTable.ColNames.SnListOrder}"
            colList.Add(cString)
            db.AddDbParameter(DbType.Int32, cString, procStation.SnListOrder)

            cString = $"{Customer.StationListTable.ColNames.SnType}"
            colList.Add(cString)
            db.AddDbParameter(DbType.Int32, cString, procStation.SnType)

            cString = $"{Customer.StationListTable.ColNames.StationDesc}"
            colList.Add(cString)
            db.AddDbParameter(DbType.AnsiString, cString, procStation.Description)

            cString = $"{Customer.StationListTable.ColNames.LastUpdateDate}"
            colList.Add(cString)
            db.AddDbParameter(DbType.DateTime, cString, Now.ToString("yyyy-MM-dd HH:mm:ss"))

            cString = $"{Customer.StationListTable.ColNames.PacketName}"
            colList.Add(cString)
            db.AddDbParameter(DbType.AnsiString, cString, procStation.Packet.FileName)

            cString = $"{Customer.StationListTable.ColNames.PreviewImage}"
            colList.Add(cString)
            db.AddDbParameter(DbType.Binary, cString, ImageProcessor.ImageProcessor.ImageToBytes(procStation.PreViewImage, Imaging.ImageFormat.Png))


            db.ExecuteNonQuery(db.CmdHelper.DbInsertParam(dbName, tableName, colList))
        End Sub


        ''' <summary>
        ''' Updates the row matched by project ID and StationID. InfoChanged adds the descriptive
        ''' columns and PreviewImageChanged adds the PNG preview; with neither set, no query runs.
        ''' SnListOrder is never updated, so the value given at insert is kept.
        ''' </summary>
        Private Sub UpdateRowStationTable(db As DbExecutor, dbName As String, procStation As ProcessStation)
            Dim tableName As String = Customer.StationListTable.TableName
            Dim condition As String = $"`{Customer.StationListTable.ColNames.ProjectID}` = {procStation.ParentProject.Index} and `{Customer.StationListTable.ColNames.ID}` = '{procStation.StationID}'"
            Dim cString As String
            Dim colList As New List(Of String)

            db.ClearDbParameter()

            If procStation.InfoChanged Then


                'Update StationName
                cString = $"{Customer.StationListTable.ColNames.StationName}"
                colList.Add(cString)
                db.AddDbParameter(DbType.AnsiString, cString, procStation.Name)

                'Update StationType
                cString = $"{Customer.StationListTable.ColNames.StationType}"
                colList.Add(cString)
                db.AddDbParameter(DbType.AnsiString, cString, procStation.StationType.ToString)


                'Update ArtworkOrder
                cString = $"{Customer.StationListTable.ColNames.ArtworkOrder}"
                colList.Add(cString)
                db.AddDbParameter(DbType.Int32, cString, procStation.ArtworkOrder)

                'Update SnType
                cString = $"{Customer.StationListTable.ColNames.SnType}"
                colList.Add(cString)
                db.AddDbParameter(DbType.Int32, cString, procStation.SnType)

                'Update StationDesc
                cString = $"{Customer.StationListTable.ColNames.StationDesc}"
                colList.Add(cString)
                db.AddDbParameter(DbType.AnsiString, cString, procStation.Description)

                'Update LastUpdateDate
                cString = $"{Customer.StationListTable.ColNames.LastUpdateDate}"
                colList.Add(cString)
                db.AddDbParameter(DbType.DateTime, cString, Now.ToString("yyyy-MM-dd HH:mm:ss"))

                'Update PacketName
                cString = $"{Customer.StationListTable.ColNames.PacketName}"
                colList.Add(cString)
                db.AddDbParameter(DbType.AnsiString, cString, procStation.Packet.FileName)

            End If


            If procStation.PreviewImageChanged Then

                'Update PreviewImage
                cString = $"{Customer.StationListTable.ColNames.PreviewImage}"
                colList.Add(cString)
                db.AddDbParameter(DbType.Binary, cString, ImageProcessor.ImageProcessor.ImageToBytes(procStation.PreViewImage, Imaging.ImageFormat.Png))

            End If

            If colList.Count = 0 Then Return

            db.ExecuteNonQuery(db.CmdHelper.DbUpdateParam(dbName, tableName, colList, condition))

        End Sub

        ''' <summary>
        ''' Reads the ID of the station row with this name inside the parent project, giving a newly
        ''' inserted station its StationID.
        ''' </summary>
        Private Function UpdateStationIndex(db As DbExecutor, dbName As String, procStation As ProcessStation) As Integer
            Dim tableName As String = Customer.StationListTable.TableName
            Dim column As String = $"{Customer.StationListTable.ColNames.ID}"
            Dim condition As String = $"`{Customer.StationListTable.ColNames.ProjectID}` = {procStation.ParentProject.Index} And `{Customer.StationListTable.ColNames.StationName}` = @{Customer.StationListTable.ColNames.StationName}"

            db.ClearDbParameter()
            db.AddDbParameter(DbType.AnsiString, $"{Customer.StationListTable.ColNames.StationName}", procStation.Name)
            Dim result As Integer = db.ExecuteScalar(db.CmdHelper.DbSearch(dbName, column, tableName, condition))
            db.ClearDbParameter()
            Return result
        End Function


        ''' <summary>
        ''' An existing station is updated. A new one gets SnListOrder equal to the project's row
        ''' count plus one, so three rows give 4. The count covers rows marked invalid too, since it
        ''' filters only on ProjectID. After the insert, StationID is read back by name.
        ''' </summary>
        Private Sub UploadStationTable(db As DbExecutor, dbName As String, procStation As ProcessStation)
            If StationExists(db, dbName, procStation) Then
                UpdateRowStationTable(db, dbName, procStation)
            Else
                Dim condition As String = $"`{Customer.StationListTable.ColNames.ProjectID}` = {procStation.ParentProject.Index}"
                Dim tableName As String = Customer.StationListTable.TableName

                procStation.SnListOrder = db.ExecuteScalar(db.CmdHelper.DbSearchCount(UtsDb.RemotePrivateDb, tableName, condition)) + 1

                InsertRowStationTable(db, dbName, procStation)

                procStation.StationID = UpdateStationIndex(db, dbName, procStation)

            End If
        End Sub


        ''' <summary>
        ''' Each station has its own test log table, named from the project ID and StationID, so
        ''' StationID must already be set. The table-creation statement runs on every upload. Extra
        ''' columns depend on station type: AOI gets two image path columns, Assem one serial column
        ''' and QA two columns; PE, Test, Test2 and any other type get none.
        ''' </summary>
        Private Sub UploadTestLogTable(db As DbExecutor, dbName As String, procStation As ProcessStation)
            Dim tableN As String = Customer.TestLogTable.TableName(procStation.ParentProject.Index, procStation.StationID)

            db.ExecuteNonQuery(Customer.TestLogTable.CreateTableString(dbName, tableN, db.DatabaseType))

            Dim nameTypeMap As New Dictionary(Of String, String)

            Select Case procStation.StationType
                Case ProcessStation.StationTypeEnum.AOI
                    nameTypeMap.Add("ImagePath", $"varchar(128)")
                    nameTypeMap.Add("ImagePath2", $"varchar(128)")

                Case ProcessStation.StationTypeEnum.Assem
                    nameTypeMap.Add("AssemblySn", $"varchar(128)")

                Case ProcessStation.StationTypeEnum.PE

                Case ProcessStation.StationTypeEnum.QA

                    nameTypeMap.Add("QA_FlowLog", $"varchar(1024)")
                    nameTypeMap.Add("QA_CheckResult", $"varchar(128)")

                Case ProcessStation.StationTypeEnum.Test

                Case ProcessStation.StationTypeEnum.Test2

            End Select

            ' Only missing columns are added, so repeated releases don't add them twice. The loop
            ' indexes nameTypeMap by each returned name, so every name returned must be one of the
            ' map's keys.
            Dim unexistsNamels As List(Of String) = DbConnector.GetUnExistsColList(db, dbName, tableN, nameTypeMap.Keys.ToList)

            For Each nam As String In unexistsNamels
                db.ExecuteNonQuery(db.CmdHelper.DbAddCol(dbName, tableN, nam, nameTypeMap(nam), True))
            Next

        End Sub

        ''' <summary>
        ''' For each station, upserts its row and then prepares its test log table, in that order,
        ''' because the table name needs the StationID assigned on insert. Afterwards the station's
        ''' three change flags are cleared.
        ''' </summary>
        Private Sub UploadStationInfo(db As DbExecutor, dbName As String, project As ProjectInfo)
            For Each procStation As ProcessStation In project.Station
                UploadStationTable(db, dbName, procStation)
                UploadTestLogTable(db, dbName, procStation)
                procStation.PreviewImageChanged = False
                procStation.InfoChanged = False
                procStation.TypeChange = False
            Next
        End Sub


        ''' <summary>
        ''' Uses one remote connection in a fixed order. The project goes first so Index is valid.
        ''' Deletions follow, since their condition uses that Index, and station upserts come last.
        ''' </summary>
        Private Sub ReleaseDataToDatabase()

            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                UploadProjectInfo(db, UtsDb.RemotePrivateDb, Me)
                DeleteStationInfo(db, UtsDb.RemotePrivateDb, Me)
                UploadStationInfo(db, UtsDb.RemotePrivateDb, Me)
                db.Close()
            End Using

        End Sub

        ''' <summary>
        ''' Writes the XML file before touching the database. If the export throws, the database is
        ''' left unchanged; if the database step throws, the file has already been written.
        ''' </summary>
        Public Sub Release(filePath As String)
            ExportToXml(filePath)
            ReleaseDataToDatabase()
        End Sub

        ''' <summary>
        ''' Marks the remote project row invalid instead of removing it, leaving its stations as
        ''' they are. LoadRemoteProjectList filters on IsValid = 1, so the project drops out of that
        ''' list, but loading by ID still finds it.
        ''' </summary>
        Public Sub Delete()
            Dim tableName = Customer.ProjectTable.TableName
            Using db As DbExecutor = New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
                db.Open()
                Dim condition As String = $"`{Customer.ProjectTable.ColNames.ID}` = {Me.Index}"
                Dim colList As String = $"`{Customer.ProjectTable.ColNames.IsValid}` = 0"
                db.ExecuteNonQuery(db.CmdHelper.DbUpdate(UtsDb.RemotePrivateDb, tableName, colList, condition))
                db.Close()
            End Using


        End Sub


        ''' <summary>
        ''' Marks each queued station invalid within this project; remote station loads then skip
        ''' it. The queue is cleared only after the loop, so if a query throws, the list keeps its
        ''' entries.
        ''' </summary>
        Private Sub DeleteStationInfo(db As DbExecutor, dbName As String, project As ProjectInfo)
            Dim tableName As String = Customer.StationListTable.TableName
            For Each procStation As ProcessStation In project.DeleteStation
                Dim cString As String
                Dim condition As String = $"`{Customer.StationListTable.ColNames.ProjectID}` = '{project.Index}' And `{Customer.StationListTable.ColNames.ID}` = '{procStation.StationID}'"

                cString = $"`{Customer.StationListTable.ColNames.Isvalid}` = 0"
                db.ExecuteNonQuery(db.CmdHelper.DbUpdate(dbName, tableName, cString, condition))

            Next
            project.DeleteStation.Clear()
        End Sub

    End Class
End Namespace
