' Holds the display settings for one row of the station plan tree: font, colours, an image key and
' flags choosing which row fields are shown. The parameterless constructor gives a plain style
' with its flags off. The typed constructor fills in a preset per row type, and each later type in
' the Select shows more fields, from label and description for modules up to every field for a
' flow row.
Imports System.Drawing

Namespace UTSModule.Station
Public Class RowNodeStyle

    Public Sub New()
        ' Default style is 8.5-point regular Consolas with transparent colours; ShowRowType is not
        ' set here, so it stays False like the other flags.
        NodeFont = New Font("Consolas", 8.5!, FontStyle.Regular)
        Me.NodeForeColor = Color.Transparent
        Me.NodeBackColor = Color.Transparent
        Me.NodeImageKey = String.Empty
        ShowLabel = False
        ShowDescription = False
        ShowCommand = False
        ShowParameter = False
        ShowRetry = False
        ShowRetryInterval = False
        ShowErrorCode = False
        ShowErrorMessage = False
        ShowAction = False
        ShowRecord = False
    End Sub

    ''' <summary>
    ''' Row types not listed in the Select keep the type defaults: NodeFont and NodeImageKey are
    ''' Nothing, both colours are Color.Empty and every flag is False.
    ''' </summary>
    Public Sub New(ByVal type As UTSModule.Station.RowNode.RowTypeEnum)
        Select Case type
            Case RowNode.RowTypeEnum.FixedModule
                NodeBackColor = Color.Transparent
                NodeFont = New Font("Consolas", 11.5!, FontStyle.Bold Or FontStyle.Italic)
                NodeForeColor = Color.SkyBlue
                NodeImage = Nothing
                ' The key is the enum member name, so a FixedModule row gets the key
                ' "FixedModule".
                NodeImageKey = type.ToString
                ShowLabel = True
                ShowDescription = True
            Case RowNode.RowTypeEnum.Module
                NodeBackColor = Color.Transparent
                NodeFont = New Font("Consolas", 10.5!, FontStyle.Bold)
                NodeForeColor = Color.LightSkyBlue
                NodeImage = Nothing
                NodeImageKey = type.ToString
                ShowLabel = True
                ShowDescription = True
            Case RowNode.RowTypeEnum.Control
                NodeBackColor = Color.Transparent
                NodeFont = New Font("Consolas", 9.5!, FontStyle.Italic)
                NodeForeColor = Color.DarkOrchid
                NodeImage = Nothing
                NodeImageKey = type.ToString
                ShowLabel = True
                ShowDescription = True
                ShowCommand = True
                ShowParameter = True
            ' Flow rows use the default constructor's font but black text, and are the only preset
            ' that turns on the retry, error, action and record fields.
            Case RowNode.RowTypeEnum.Flow
                NodeBackColor = Color.Transparent
                NodeFont = New Font("Consolas", 8.5!, FontStyle.Regular)
                NodeForeColor = Color.Black
                NodeImage = Nothing
                NodeImageKey = type.ToString
                ShowLabel = True
                ShowDescription = True
                ShowCommand = True
                ShowParameter = True
                ShowRetry = True
                ShowRetryInterval = True
                ShowErrorCode = True
                ShowErrorMessage = True
                ShowAction = True
                ShowRecord = True
        End Select
    End Sub

    Public Property NodeFont As Font
    Public Property NodeForeColor As Color
    Public Property NodeImage As Image
    Public Property NodeImageKey As String
    Public Property NodeBackColor As Color
    Public Property ShowRowType As Boolean
    Public Property ShowLabel As Boolean
    Public Property ShowDescription As Boolean
    Public Property ShowAction As Boolean
    Public Property ShowRecord As Boolean
    Public Property ShowRetry As Boolean
    Public Property ShowRetryInterval As Boolean
    Public Property ShowErrorCode As Boolean
    Public Property ShowErrorMessage As Boolean
    Public Property ShowCommand As Boolean
    Public Property ShowParameter As Boolean

End Class
End Namespace
