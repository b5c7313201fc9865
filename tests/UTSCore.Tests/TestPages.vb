Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Login
Imports UTS_Core.UTSModule.Project
Imports UTS_Core.UTSModule.Station

''' <summary>
''' Sets what the licence would give the project and station pages: a folder of the test's own
''' under the program folder (UtsPath.VendorName), the FTP server .ci/test starts (127.0.0.1:2121,
''' uts/uts) and the databases of TestDbs. The folder goes when the test ends.
''' </summary>
Public MustInherit Class TestPages
    Inherits TestDbs
    Implements IDisposable

    ''' <summary>The seeded account, as the login gives it.</summary>
    Protected ReadOnly User As New UserInfo(DbConnect.DbConnector.UtsGetUserInfo("admin", "admin"))
    Protected ReadOnly Files As String = IO.Path.Combine(IO.Path.GetTempPath(), $"uts-files-{Guid.NewGuid:N}")

    Public Sub New()
        UtsPath.VendorName = $"UTS_test_{Guid.NewGuid:N}"
        UtsFtp.InitConnectParams(2121, "uts", "uts")
        IO.Directory.CreateDirectory(Files)
    End Sub

    ''' <summary>A picture file of the given size, as a user would pick it.</summary>
    Protected Function Picture(name As String, width As Integer, height As Integer) As String
        Dim path = IO.Path.Combine(Files, name)
        Using img As New Bitmap(width, height)
            img.Save(path, Imaging.ImageFormat.Png)
        End Using
        Return path
    End Function

    ''' <summary>A project with one station (a test station by default) whose packet is created, as the station page gets it.</summary>
    Protected Shared Function NewStation(projectIndex As Integer, stationId As Integer, Optional type As ProcessStation.StationTypeEnum = ProcessStation.StationTypeEnum.Test) As ProcessStation
        Dim project As New ProjectInfo(1, "tester", $"P{projectIndex}") With {.Index = projectIndex}
        Dim station As New ProcessStation(project) With {.StationID = stationId, .Name = $"S{stationId}", .UserId = 1}
        station.StationType = type
        project.Station.Add(station)
        station.Packet.CreatePacket()
        Return station
    End Function

    ''' <summary>The main window's pages, as the program opens them after the login.</summary>
    Protected Function MainPages() As TabControl
        Dim app = UtsAppForm.CreateSingleton()
        app.ShowPages(User)
        app.Show()
        Application.DoEvents()
        Return app.Controls.OfType(Of TabControl)().Last()
    End Function

    ''' <summary>Runs the action once a form of type T is open, on the test's own thread.</summary>
    Protected Shared Function WhenOpen(Of T As Form)(act As Action(Of T)) As Timer
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim form = Application.OpenForms.OfType(Of T).FirstOrDefault()
                                   If form Is Nothing OrElse Not form.Visible Then Return
                                   timer.Stop()
                                   act(form)
                               End Sub
        timer.Start()
        Return timer
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim folder = $"{UtsPath.SystemDirPath()}/{UtsPath.VendorName}"
        If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        IO.Directory.Delete(Files, True)
    End Sub
End Class
