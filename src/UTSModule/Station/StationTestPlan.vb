' Builds the default row tree of a station test plan and moves it to and from XML. A root RowNode
' in HeadNode owns all rows, and RowNodes, RowList and RowCount read through it. CreateStationPlan
' and LoadFile rebuild its children, and SaveFile writes them. The file layout is a UtsStationPlan
' root holding a Properties element and then the rows, which RowNode.SaveRowNodes writes and
' RowNode.LoadRowNodes reads back.
Imports System.Text
Imports System.Xml

Namespace UTSModule.Station
Public Class StationTestPlan

    Inherits StationPlan

    Public Sub New(ByVal packet As StationPacket)

        MyBase.New(packet)
        TestPlanLocked = False
        ParentPacket = packet

        '从TestPlan的根节点开始
        HeadNode = New RowNode
        HeadNode.HeadNode = HeadNode
        HeadNode.RowType = RowNode.RowTypeEnum.FixedModule
        HeadNode.RowLever = -1
        HeadNode.RowIndex = 0
        HeadNode.StationPlan = Me
        HeadNode.Label = "StationPlan"
        HeadNode.Description = "StationPlan"

        ' This call comes last because CreateStationPlan calls HeadNode.Clear and AddNode, which
        ' need the root set up above.
        CreateStationPlan()
    End Sub

    Public Enum FixedModuleEnum
        None = 0
        Main = 1
        Pass = 2
        Fail = 3
        Cleanup = 4
        Setup = 5
        Custom = 6
    End Enum

    '测试开始，锁定测试计划，不再允许编辑
    Public Property TestPlanLocked As Boolean

    '记录所有行的HeadNode
    Friend Property HeadNode As RowNode

    '记录所有行的列表结构,用于Grid对象的绘制
    Public Overrides ReadOnly Property RowNodes As RowNodeCollection
        Get
            Return HeadNode.RowNodes
        End Get
    End Property

    Public ReadOnly Property RowList As Generic.List(Of RowNode)
        Get
            Return HeadNode.RowList
        End Get
    End Property

    Public ReadOnly Property RowCount As Integer
        Get
            Return HeadNode.AllChildCount
        End Get
    End Property

    Private Function CreateFixedRowNode(ByVal text As String, ByVal desc As String) As RowNode
        ' Each fixed module has Action set and gets one empty child row under it.
        Dim node As New RowNode With {.RowType = RowNode.RowTypeEnum.FixedModule, .Action = True, .Label = text, .Description = desc}
        node.AddNode(New RowNode)
        Return node
    End Function

    ''' <summary>
    ''' Adds Setup, Main, Pass, Fail, Cleanup and Custom in that order, each followed by an empty
    ''' top-level row, so there are 12 top-level rows. The order is not the enum order, e.g. Setup
    ''' (5) comes first. Interpolating an enum gives its name, so that node has label "Setup" and
    ''' description "Setup Module".
    ''' </summary>
    Public Overrides Sub CreateStationPlan()
        HeadNode.Clear()

        HeadNode.AddNode(CreateFixedRowNode($"{FixedModuleEnum.Setup}", $"{FixedModuleEnum.Setup} Module"))
        HeadNode.AddNode(New RowNode)

        HeadNode.AddNode(CreateFixedRowNode($"{FixedModuleEnum.Main}", $"{FixedModuleEnum.Main} Module"))
        HeadNode.AddNode(New RowNode)

        HeadNode.AddNode(CreateFixedRowNode($"{FixedModuleEnum.Pass}", $"{FixedModuleEnum.Pass} Module"))
        HeadNode.AddNode(New RowNode)

        HeadNode.AddNode(CreateFixedRowNode($"{FixedModuleEnum.Fail}", $"{FixedModuleEnum.Fail} Module"))
        HeadNode.AddNode(New RowNode)

        HeadNode.AddNode(CreateFixedRowNode($"{FixedModuleEnum.Cleanup}", $"{FixedModuleEnum.Cleanup} Module"))
        HeadNode.AddNode(New RowNode)

        HeadNode.AddNode(CreateFixedRowNode($"{FixedModuleEnum.Custom}", $"{FixedModuleEnum.Custom} Module"))
        HeadNode.AddNode(New RowNode)
    End Sub

    Public Overrides Sub SaveFile(ByVal path As String)
        Dim Setting As XmlWriterSettings = New XmlWriterSettings
        With Setting
            .Indent = True
            .NewLineOnAttributes = False
            .Encoding = New UTF8Encoding(False)
        End With

        Using W As XmlWriter = XmlWriter.Create(path, Setting)
            W.WriteStartDocument()
            W.WriteStartElement("UtsStationPlan")

            'Properties
            W.WriteStartElement("Properties")
            W.WriteEndElement()

            'RowNodes
            RowNode.SaveRowNodes(W, HeadNode.RowNodes)

            W.WriteEndElement()
            W.WriteEndDocument()
        End Using
    End Sub

    Private Sub LoadProperties(ByVal nodeList As System.Xml.XmlNodeList)
    End Sub

    Public Overrides Sub LoadFile(ByVal path As String)
        Dim XDoc As XmlDocument = New XmlDocument
        XDoc.Load(path)

        'Station Plan attributes
        Dim planNode = XDoc.SelectSingleNode("UtsStationPlan")

        ' Every child of the root must be an element named Properties or RowNodes. Any other name
        ' throws, and a child that is not an element, such as an XML comment, fails the CType
        ' cast.
        For Each X1 As XmlNode In planNode.ChildNodes
            Dim E1 As XmlElement = CType(X1, XmlElement)
            Select Case E1.LocalName
                Case "Properties"
                    LoadProperties(E1.ChildNodes)
                Case "RowNodes"
                    ' Old rows are cleared only when a RowNodes element is present, so a file
                    ' without one leaves the current rows in place.
                    HeadNode.Clear()
                    RowNode.LoadRowNodes(E1.ChildNodes, HeadNode.RowNodes)
                Case Else
                    Throw New System.Exception($"LoadXml Unknown LocalName:{E1.LocalName}")
            End Select
        Next X1
    End Sub

    Public Property TemplateFile As String
    Public Property CompanyLogo As String

End Class
End Namespace
