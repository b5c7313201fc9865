''' <summary>
''' Declares creating a station plan and saving it to or loading it from a file path.
''' </summary>
Public Interface IStationPlan
    Sub CreateStationPlan()
    Sub SaveFile(path As String)
    Sub LoadFile(path As String)
End Interface
