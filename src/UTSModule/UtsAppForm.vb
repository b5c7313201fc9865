Imports UTS_Core.DebugLog
Imports UTS_Core.UTSModule.Login
Imports UTS_Core.UTSModule.Project
Imports UTS_Core.UTSModule.Service
Imports UTS_Core.UTSModule.Station

Namespace UTSModule
''' <summary>
''' The program's main window, one per process. Pages that follow the current station register
''' with it, and it sends the app's messages to the data service.
''' </summary>
Public Class UtsAppForm
    Inherits Form

    Private Shared _utsApp As UtsAppForm
    Private Shared ReadOnly InitLock As New Object

    Private ReadOnly _stationObservers As New List(Of IProcessStation)
    Private _processStation As ProcessStation
    Private _appRegister As AppRegister

    ''' <summary>
    ''' How often, in milliseconds, the app's alive time is refreshed and its queued log written.
    ''' </summary>
    Private Const AliveInterval As Integer = 5000
    Private WithEvents _aliveTimer As New Timer With {.Interval = AliveInterval}

    Public Shared Function CreateSingleton() As UtsAppForm
        If _utsApp Is Nothing Then
            SyncLock InitLock
                If _utsApp Is Nothing Then _utsApp = New UtsAppForm
            End SyncLock
        End If
        Return _utsApp
    End Function

    Private Sub New()
        Text = My.Application.Info.ProductName
        Size = New Size(1280, 800)
    End Sub

    Public ReadOnly Property IsInitialized As Boolean
    Public ReadOnly Property StationType As ProcessStation.StationTypeEnum

    ''' <summary>
    ''' Setting the station tells every registered page.
    ''' </summary>
    Public Property ProcessStation As ProcessStation
        Get
            Return _processStation
        End Get
        Set(value As ProcessStation)
            _processStation = value
            For Each observer As IProcessStation In _stationObservers
                observer.StationChanged()
            Next
        End Set
    End Property

    ''' <summary>
    ''' Shows the pages, one to a tab, for the user the login gave.
    ''' </summary>
    Public Sub ShowPages(userInfo As UserInfo)
        Dim pages As New TabControl With {.Dock = DockStyle.Fill}
        pages.TabPages.Add("Project")
        pages.TabPages.Add("StationDesign")
        ' The station page registers with this window when it loads, and it loads when its tab is
        ' first shown: the window opens on that tab and turns to the project page once it has.
        pages.SelectedIndex = 1
        Controls.Add(pages)
        Dim projectPage As New FrmProject
        projectPage.ShowForm(pages.TabPages(0), userInfo)
        Dim stationPage As New FrmStationDesign
        AddHandler stationPage.Load, Sub() pages.SelectedIndex = 0
        AddHandler stationPage.StationRelease, AddressOf projectPage.UpdateStationPacketName
        stationPage.ShowForm(pages.TabPages(1))
    End Sub

    Public Sub AddStationObserver(observer As IProcessStation)
        If Not _stationObservers.Contains(observer) Then _stationObservers.Add(observer)
    End Sub

    ''' <summary>
    ''' Creates the app's local tables and registers the app, local and remote. From then on the
    ''' app's alive time is kept current and its queued log written.
    ''' </summary>
    Public Sub Initialize(stationType As ProcessStation.StationTypeEnum)
        _StationType = stationType
        AppRegister.CreateAppListTable()
        AppRegister.CreateAppLogTable()
        _appRegister = New AppRegister(CInt(UtsRegistry.DataServiceIndex), My.Application.Info.ProductName, Application.ProductVersion)
        _IsInitialized = True
        _aliveTimer.Start()
    End Sub

    Private Sub _aliveTimer_Tick(sender As Object, e As EventArgs) Handles _aliveTimer.Tick
        _appRegister.UpdateAliveTime()
        _appRegister.SaveLogQueueToDb()
    End Sub

    ''' <summary>
    ''' Sends one message to the data service and waits for its reply. A failure is only logged.
    ''' </summary>
    Public Sub SendAppMsg(msgType As TaskJsonParam.AppMsgTypes, msg As Dictionary(Of String, String))
        Try
            Dim jsonParam As New TaskJsonParam(TaskJsonParam.CmdNamesEnum.AppMsg, String.Empty, My.Application.Info.ProductName)
            jsonParam.AppInfo.Add("AppMsgType", $"{msgType}")
            For Each pair As KeyValuePair(Of String, String) In msg
                jsonParam.AppInfo(pair.Key) = pair.Value
            Next
            Using client As New AutsTcpClient(My.Settings.DataServiceHost, My.Settings.DataServicePort)
                client.Open()
                client.WriteJsonString(TaskJsonParam.SerializeToJson(jsonParam) & vbCrLf)
                Dim reply As TaskJsonParam = TaskJsonParam.DeserializeFormJson(client.ReadJsonString())
                If reply Is Nothing OrElse reply.CmdStatus <> $"{TaskJsonParam.CmdStatusEnum.Pass}" Then
                    Throw New Exception(If(reply Is Nothing, "No Reply", reply.CmdMsg))
                End If
            End Using
        Catch ex As Exception
            ApplicationLog.WriteErrorLog($"SendAppMsg {msgType} Error:{ex.Message}")
        End Try
    End Sub
End Class
End Namespace
