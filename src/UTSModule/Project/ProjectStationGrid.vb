' Fills a FlexCell grid with a project's test stations, one row per station below a header row.
' The columns follow ColNameEnum, and the Type and SnType combo lists come from the station enums,
' so displayed values match what the combos offer. The grid is cleared and rebuilt on every call.
Imports FlexCell

Namespace UTSModule.Project
    Public Class ProjectStationGrid
        ''' <summary>
        ''' Each member's value is its column index, and Max equals the column count (ten columns, 0
        ''' through 9), so it is used to size the grid.
        ''' </summary>
        Enum ColNameEnum
            Sn
            Name
            Type
            Preview
            Description
            SnType
            DevType
            DevApp
            PacketName
            Max
        End Enum

        ''' <summary>
        ''' Without a project, only the header row remains after the reset.
        ''' </summary>
        Public Shared Sub InitTestStationGrid(ByVal grd As FlexCell.Grid, Optional userProject As ProjectInfo = Nothing)
            With grd
                ' Redraw is suspended during the bulk changes and restored, with a refresh, at the
                ' end.
                .AutoRedraw = False
                .NewFile()
                .Images.Clear()
                ' Only the header row is kept; data rows are appended while filling.
                .Rows = 1
                .Cols = ColNameEnum.Max
                .DisplayRowNumber = True
                .ExtendLastCol = True
                .MultiSelect = False
                .BackColorFixed = Color.FromArgb(255, 227, 228, 225)
                .BackColorFixedSel = Color.FromArgb(255, 201, 226, 244)
                .BackColorBkg = Color.FromArgb(255, 248, 232, 226)
                .BackColor1 = Color.FromArgb(255, 225, 246, 236)
                .BackColor2 = Color.FromArgb(255, 247, 247, 228)

                .BorderStyle = BorderStyleEnum.None
                .GridColor = Color.FromArgb(255, 148, 190, 231)
                .DefaultRowHeight = 40
                .DefaultFont = New Font("微软雅黑", 12)    '设置默认字体
                .Range(0, 0, 0, .Cols - 1).Font = New Font("幼圆", 10)   '标题字体

                .Column(ColNameEnum.Type).CellType = CellTypeEnum.Combo
                ' The items are enum names, the same text that ToString writes into the rows
                ' below.
                .ComboBox(ColNameEnum.Type).Items.AddRange([Enum].GetNames(GetType(Station.ProcessStation.StationTypeEnum)))
                .Column(ColNameEnum.SnType).CellType = CellTypeEnum.Combo
                .ComboBox(ColNameEnum.SnType).Items.AddRange([Enum].GetNames(GetType(Station.ProcessStation.SnTypeEnum)))
                .Column(ColNameEnum.PacketName).CellType = CellTypeEnum.Button
                .Column(ColNameEnum.Description).Width = 240

                ' Header text is the member name, for example column 4 shows "Description".
                For i = 0 To ColNameEnum.Max - 1
                    .Cell(0, i).Text = [Enum].GetName(GetType(ColNameEnum), i)
                Next

                If userProject IsNot Nothing Then
                    Dim r As Integer = 1
                    For Each s In userProject.Station
                        ' The grid starts with only the header row, so each station appends one
                        ' row and station k lands in row k.
                        If r > .Rows - 1 Then .AddItem(String.Empty, True)
                        .Cell(r, ColNameEnum.Name).Text = s.Name
                        .Cell(r, ColNameEnum.Type).Text = s.StationType.ToString
                        .Cell(r, ColNameEnum.SnType).Text = s.SnType.ToString
                        .Cell(r, ColNameEnum.Description).Text = s.Description
                        .Cell(r, ColNameEnum.PacketName).Text = s.Packet.FileName  '文件名
                        .Cell(r, ColNameEnum.DevType).Text = s.DevType
                        .Cell(r, ColNameEnum.DevApp).Text = s.DevApp

                        If s.PreViewImage IsNot Nothing Then
                            ' Keys are the running image count ("0", "1", ...), unique because
                            ' Images was cleared above; stations without an image use no key.
                            Dim imageKey As String = .Images.Count.ToString
                            .Images.Add(s.PreViewImage, imageKey)
                            .Cell(r, ColNameEnum.Preview).SetImage(imageKey)
                        End If

                        r += 1
                    Next
                End If

                .AutoRedraw = True
                .Refresh()
            End With
        End Sub
    End Class
End Namespace
