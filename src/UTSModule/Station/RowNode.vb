' Holds one row of a station test plan as a tree node, with its command, parameters, retry and
' record settings, plus the edit permissions its row type allows. A node's children live in its
' RowNodes collection, and the add, insert, move and remove methods all go through that collection
' or the parent's. SaveRowNode and LoadFormXmlNodeList write and read the same element names, and
' they recurse through nested RowNodes elements, so a node and its whole subtree round-trip
' through one XML document. The shared NodeStyles dictionary holds one display style per row type;
' it must be filled by InitNodeStyles or LoadNodeStyles before SaveNodeStyles or any other reader
' uses it.
Imports System.Xml
Imports System.IO
Imports System.Text
Imports UTS_Core.UTSModule.Production
Imports UTS_Core.UTSModule.Test.Command
Imports System.Drawing

Namespace UTSModule.Station

    Public NotInheritable Class RowNode
        ''' <summary>
        ''' The row type decides the edit permissions that AuthByType sets, and it is the key into
        ''' the shared NodeStyles dictionary.
        ''' </summary>
        Public Enum RowTypeEnum
            FixedModule '测试站别固定模块
            [Module]
            Control
            Flow
        End Enum

        Public Property Label As String
        Public Property ControlType As String

        Public Property Description As String
        Public Property Pause As Boolean
        Public Property Action As Boolean
        Public Property IsRunning As Boolean
        Public Property SaveToDb As Boolean

        Public Property RecordName As String
        Public Property Retry As Integer
        Public Property RetryInterval As Integer
        Public Property ErrorCode As String
        Public Property ErrorMessage As String

        Public Property CommandType As String

        Public Property Command As String

        Public Property Parameters As List(Of TestCmdParam)

        ''' <summary>
        ''' Backing field for RowType, so that the setter can re-derive the permission flags on
        ''' every assignment.
        ''' </summary>
        Private _rowType As RowTypeEnum

        ''' <summary>
        ''' Assigning the type, including from Clone, CopyFrom or the XML loader, immediately
        ''' overwrites all five Can* flags, so any hand-set permission is lost on the next
        ''' assignment.
        ''' </summary>
        Public Property RowType As RowTypeEnum
            Get
                Return _rowType
            End Get
            Set(value As RowTypeEnum)
                _rowType = value
                AuthByType(value)
            End Set
        End Property

        Public Property StationPlan As StationTestPlan

        Public Property TestReturn As TestCommandReturn

        '全局流程列表
        Public Property RowList As List(Of RowNode)
        '当前行号
        Public Property RowListIndex As Integer
        '当前行级别
        Public Property RowLever As Integer
        '当前行号
        Public Property RowIndex As Integer

        Public Property Desc4Record As String

        ''' <summary>
        ''' Reports the size of the Friend Children list directly rather than asking RowNodes.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return Children.Count
            End Get
        End Property

        Public Property AllChildCount As Integer
        Public Property RowNodes As RowNodeCollection
        Public Property PrevNode As RowNode
        Public Property NextNode As RowNode
        Public Property ParentNode As RowNode
        Public Property HeadNode As RowNode

        ''' <summary>
        ''' Friend list read by Count; the constructor creates it empty and no method in this class
        ''' adds to it.
        ''' </summary>
        Friend Children As List(Of RowNode)

        Public Property Expanded As Boolean
        Public Property CanDelete As Boolean
        Public Property CanAddChildNode As Boolean
        Public Property CanChangeContent As Boolean
        Public Property CanChangeLever As Boolean

        Public Property CanMove As Boolean
        Public Property IsRetry As Boolean

        ''' <summary>
        ''' A new node is a Flow row with every permission on, no parameters, no children, expanded,
        ''' and a retry interval of 100.
        ''' </summary>
        Public Sub New()
            '初始化节点信息
            RowType = RowTypeEnum.Flow
            AuthByType(RowType)
            Pause = False
            Action = True
            RecordName = String.Empty
            Retry = 0
            RetryInterval = 100
            Label = String.Empty
            Description = String.Empty
            ErrorCode = String.Empty
            ErrorMessage = String.Empty
            CommandType = String.Empty
            Command = String.Empty
            Parameters = New List(Of TestCmdParam)
            SaveToDb = False

            ControlType = String.Empty

            '初始化子节点集合
            Children = New List(Of RowNode)
            '子节点默认都是展开的
            Expanded = True
            AllChildCount = 0

            ' The collection is created with this node as its owner, and every child operation
            ' here goes through it.
            RowNodes = New RowNodeCollection(Me)

            '初始化全局流程列表
            RowListIndex = 0
            ' Each new node starts with a list containing only itself, at index 0, matching
            ' RowListIndex.
            RowList = New List(Of RowNode)
            RowList.Add(Me)
        End Sub
        ''' <summary>
        ''' FixedModule rows may only gain children: they cannot be edited, deleted, re-levelled or
        ''' moved. Module, Control and Flow rows get identical full rights. Every type sets
        ''' CanAddChildNode to True.
        ''' </summary>
        Private Sub AuthByType(type As RowTypeEnum)

            Select Case type
                Case RowTypeEnum.FixedModule
                    CanAddChildNode = True
                    CanChangeContent = False
                    CanDelete = False
                    CanChangeLever = False
                    CanMove = False
                Case RowTypeEnum.Module
                    CanAddChildNode = True
                    CanChangeContent = True
                    CanDelete = True
                    CanChangeLever = True
                    CanMove = True
                Case RowTypeEnum.Control
                    CanAddChildNode = True
                    CanChangeContent = True
                    CanDelete = True
                    CanChangeLever = True
                    CanMove = True
                Case RowTypeEnum.Flow
                    CanAddChildNode = True
                    CanChangeContent = True
                    CanDelete = True
                    CanChangeLever = True
                    CanMove = True
            End Select
        End Sub

#Region "节点属性操作"
        '展开节点
        Public Sub Expand()
            If Expanded Then Return
            Expanded = True
        End Sub

        '收缩节点
        Public Sub Collapse()
            If Not Expanded Then Return
            Expanded = False
        End Sub

        '切换节点展开状态
        Public Sub Toggle()
            Expanded = Not Expanded
        End Sub
#End Region

#Region "节点数据操作"
        '添加节点
        Public Sub AddNode(node As RowNode)
            ' A row that may not hold children passes the new row to its parent as the next
            ' sibling; for example, a row at RowIndex 2 puts the new row at parent position 3.
            ' That path needs ParentNode to be set.
            If CanAddChildNode = True Then
                RowNodes.Add(node)

            Else
                ParentNode.InsertNode(RowIndex + 1, node)

            End If
        End Sub

        '插入节点
        Public Sub InsertNode(index As Integer, childNode As RowNode)
            ' When delegating, the same index is used as a position in the parent's collection,
            ' not in this node's.
            If CanAddChildNode = True Then
                RowNodes.Insert(index, childNode)
            Else
                ParentNode.InsertNode(index, childNode)
            End If
        End Sub

        '删除节点
        Public Sub RemoveChildNode(childNode As RowNode)

            ' Rows whose CanDelete is False are silently left in place, so a FixedModule child
            ' survives this call.
            If Not childNode.CanDelete Then Return
            RowNodes.Remove(childNode)

        End Sub

        Public Sub RemoveChildAt(index As Integer)
            ' Only the upper bound is checked here; an index equal to or past Count does nothing.
            If index >= RowNodes.Count Then Return
            Dim childNode As RowNode = CType(RowNodes.Item(index), RowNode)

            If Not childNode.CanDelete Then Return
            RowNodes.RemoveAt(index)
        End Sub
        ''' <summary>
        ''' Detaches this row from its parent without checking CanDelete and always returns True, so
        ''' the Move methods that test the result always go on to reinsert.
        ''' </summary>
        Public Function Remove() As Boolean
            ParentNode.RowNodes.Remove(Me)
            Return True
        End Function

        '清空子节点
        Public Sub Clear()
            RowNodes.Clear()
        End Sub

        '上移节点
        Public Sub MoveUp()
            ' The first row cannot move up. Any other row is reinserted one slot earlier under the
            ' same parent, e.g. from 3 to 2.
            If RowIndex = 0 Then Return

            If Not Me.Remove Then Return

            ParentNode.RowNodes.Insert(RowIndex - 1, Me)
        End Sub

        '下移节点
        Public Sub MoveDown()
            ' The last row stays put; with five siblings, row 4 is not moved, while row 2 goes to
            ' 3.
            If RowIndex = ParentNode.RowNodes.Count - 1 Then Return

            If Not Me.Remove Then Return

            ParentNode.RowNodes.Insert(RowIndex + 1, Me)
        End Sub

        '向左移动
        Public Sub MoveLeft()
            ' A top-level row (RowLever 0) cannot be outdented. Otherwise the row becomes the
            ' grandparent's child placed right after its former parent; for example, if the parent
            ' sits at RowIndex 1, this row lands at 2.
            If RowLever = 0 Then Return
            If Not Me.Remove Then Return
            ParentNode.ParentNode.RowNodes.Insert(ParentNode.RowIndex + 1, Me)
        End Sub

        '向右移动
        Public Sub MoveRight()
            ' The first row has no earlier sibling to nest under, so it stays. Any other row
            ' becomes the last child of the sibling just above it.
            If RowIndex = 0 Then Return
            If Not Me.Remove Then Return
            ' This local hides the PrevNode property of the same name; the property itself is not
            ' read or changed here.
            Dim PrevNode As RowNode = CType(ParentNode.RowNodes.Item(RowIndex - 1), RowNode)
            PrevNode.RowNodes.Add(Me)
        End Sub

        ''' <summary>
        ''' Copies the row's own settings into a fresh node, with parameters cloned one by one.
        ''' Children, parent and sibling links, RowIndex, Expanded, IsRunning, Desc4Record,
        ''' StationPlan and TestReturn are not copied, and the copy gets its own one-entry RowList.
        ''' </summary>
        Public Function Clone() As RowNode
            Clone = New RowNode
            With Clone
                .RowListIndex = Me.RowListIndex
                .Pause = Me.Pause
                .ControlType = Me.ControlType
                .SaveToDb = Me.SaveToDb
                .RowType = Me.RowType
                .Action = Me.Action
                .RecordName = Me.RecordName
                .Retry = Me.Retry
                .RetryInterval = Me.RetryInterval
                ' String.Copy throws on Nothing, so every string property copied here must be
                ' non-null; the constructor and the XML loader only ever assign strings.
                .Label = String.Copy(Me.Label)
                .Description = String.Copy(Me.Description)
                .ErrorCode = String.Copy(Me.ErrorCode)
                .ErrorMessage = String.Copy(Me.ErrorMessage)
                .CommandType = String.Copy(Me.CommandType)
                .Command = String.Copy(Me.Command)
                .Parameters = New List(Of TestCmdParam)
                For Each Param As TestCmdParam In Me.Parameters

                    .Parameters.Add(Param.Clone)

                Next
            End With
        End Function

        ''' <summary>
        ''' Overwrites this node's settings with the other node's, the same field set as Clone,
        ''' while keeping this node's children, links and place in the tree.
        ''' </summary>
        Public Sub CopyFrom(node As RowNode)
            With node

                Me.RowListIndex = .RowListIndex
                Me.Pause = .Pause
                Me.ControlType = .ControlType
                Me.SaveToDb = .SaveToDb
                Me.RowType = .RowType
                Me.Action = .Action
                Me.RecordName = .RecordName
                Me.Retry = .Retry
                Me.RetryInterval = .RetryInterval
                Me.Label = String.Copy(.Label)
                Me.Description = String.Copy(.Description)
                Me.ErrorCode = String.Copy(.ErrorCode)
                Me.ErrorMessage = String.Copy(.ErrorMessage)
                Me.CommandType = String.Copy(.CommandType)
                Me.Command = String.Copy(.Command)

                ' The old parameter list is emptied and refilled with clones, so the two nodes
                ' never share TestCmdParam instances.
                Me.Parameters.Clear()
                For Each Param As TestCmdParam In .Parameters

                    Me.Parameters.Add(Param.Clone)

                Next

            End With
        End Sub

#End Region

#Region "RowNode外观设置"
        ''' <summary>
        ''' Shared by all nodes, one entry per row type; it stays Nothing until InitNodeStyles or
        ''' LoadNodeStyles runs.
        ''' </summary>
        Public Shared Property NodeStyles As Dictionary(Of RowTypeEnum, RowNodeStyle)

        ''' <summary>
        ''' Builds one default style per row type from the RowNodeStyle constructor that takes a
        ''' type, replacing any loaded styles.
        ''' </summary>
        Public Shared Sub InitNodeStyles()
            NodeStyles = New Dictionary(Of RowTypeEnum, RowNodeStyle) From {
                    {RowTypeEnum.FixedModule, New RowNodeStyle(RowTypeEnum.FixedModule)},
                    {RowTypeEnum.Module, New RowNodeStyle(RowTypeEnum.Module)},
                    {RowTypeEnum.Control, New RowNodeStyle(RowTypeEnum.Control)},
                    {RowTypeEnum.Flow, New RowNodeStyle(RowTypeEnum.Flow)}
                }
        End Sub

        ' 辅助方法：加载各个节点信息
        Private Shared Function LoadNodeStyle(nodeList As XmlNodeList) As RowNodeStyle
            ' Elements missing from the file keep whatever the parameterless RowNodeStyle
            ' constructor set, so a style may have only some fields from XML.
            Dim style As New RowNodeStyle()

            For Each xmlNode As XmlNode In nodeList
                ' Each child must be an element; an XML comment inside a NodeStyle fails this
                ' cast.
                Dim xmlElement As XmlElement = CType(xmlNode, XmlElement)
                Select Case xmlElement.LocalName
                    Case "Font"
                        ' The style name is parsed as FontStyle flags, so a combined value such as
                        ' "Bold, Italic" is accepted. The size uses CSng with the current culture,
                        ' and the element text is the font family name.
                        Dim nodeFontStyle As FontStyle = CType([Enum].Parse(GetType(FontStyle), xmlElement.GetAttribute("FontStyle")), FontStyle)
                        Dim fontSize As Single = CSng(xmlElement.GetAttribute("FontSize"))
                        style.NodeFont = New Font(xmlElement.InnerText, fontSize, nodeFontStyle)

                    Case "ForeColor"
                        ' Colours are stored as signed ARGB integers; for example, -16777216 is
                        ' opaque black.
                        style.NodeForeColor = Color.FromArgb(CInt(xmlElement.InnerText))

                    Case "BackColor"
                        style.NodeBackColor = Color.FromArgb(CInt(xmlElement.InnerText))

                    Case "ImageKey"
                        style.NodeImageKey = xmlElement.InnerText

                    Case "ShowRowType"
                        style.ShowRowType = CBool(xmlElement.InnerText)

                    Case "ShowRecord"
                        style.ShowRecord = CBool(xmlElement.InnerText)

                    Case "ShowLabel"
                        style.ShowLabel = CBool(xmlElement.InnerText)

                    Case "ShowDescription"
                        style.ShowDescription = CBool(xmlElement.InnerText)

                    Case "ShowAction"
                        style.ShowAction = CBool(xmlElement.InnerText)

                    Case "ShowRetry"
                        style.ShowRetry = CBool(xmlElement.InnerText)

                    Case "ShowRetryInterval"
                        style.ShowRetryInterval = CBool(xmlElement.InnerText)

                    Case "ShowErrorCode"
                        style.ShowErrorCode = CBool(xmlElement.InnerText)

                    Case "ShowErrorMessage"
                        style.ShowErrorMessage = CBool(xmlElement.InnerText)

                    Case "ShowCommand"
                        style.ShowCommand = CBool(xmlElement.InnerText)

                    Case "ShowParameter"
                        style.ShowParameter = CBool(xmlElement.InnerText)

                    Case Else
                        ' Any element name not listed above aborts the whole load.
                        Throw New Exception($"LoadRowNodes Unknown LocalName:{xmlElement.LocalName}")
                End Select
            Next

            Return style
        End Function
        ''' <summary>
        ''' Replaces the whole dictionary. A type that does not appear in the file gets no entry,
        ''' and a type that appears twice makes Dictionary.Add throw.
        ''' </summary>
        Public Shared Sub LoadNodeStyles(path As String)
            '允许重新加载外观
            NodeStyles = New Dictionary(Of RowTypeEnum, RowNodeStyle)
            Dim OpenDoc As New XmlDocument
            OpenDoc.Load(path)
            Dim OpenedElement As XmlElement
            ' The document element must be NodeStyles; otherwise SelectSingleNode returns Nothing
            ' and the loop fails.
            For Each Node As XmlNode In OpenDoc.SelectSingleNode("NodeStyles").ChildNodes
                OpenedElement = CType(Node, XmlElement)
                Select Case OpenedElement.LocalName
                    Case "NodeStyle"
                        ' The Type attribute must be an exact RowTypeEnum name such as "Module";
                        ' any other value makes Enum.Parse throw.
                        Dim tmpNodeType As RowTypeEnum = CType([Enum].Parse(GetType(RowTypeEnum), OpenedElement.GetAttribute("Type")), RowTypeEnum)
                        NodeStyles.Add(tmpNodeType, LoadNodeStyle(OpenedElement.ChildNodes))
                    Case Else
                        Throw New Exception($"LoadNodeStyles Unknown LocalName:{OpenedElement.LocalName}")
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes the layout that LoadNodeStyles reads back, and requires NodeStyles to be filled
        ''' first.
        ''' </summary>
        Public Shared Sub SaveNodeStyles(path As String)
            Dim xsets As New Xml.XmlWriterSettings With {
                .Indent = True,                         '换行
                .NewLineOnAttributes = False,           '属性不换行
                .Encoding = New UTF8Encoding(False)     '不带BOM
            }
            Using xw As XmlWriter = XmlWriter.Create(path, xsets)
                xw.WriteStartDocument()
                xw.WriteStartElement("NodeStyles")
                For Each Style In NodeStyles
                    xw.WriteStartElement("NodeStyle")
                    xw.WriteAttributeString("Type", Style.Key.ToString)

                    ' Size and style go in attributes and the family name in the element text,
                    ' mirroring the Font case of LoadNodeStyle. The size is written with the
                    ' current culture's format, so files read back under the same culture.
                    xw.WriteStartElement("Font")
                    xw.WriteAttributeString("FontSize", Style.Value.NodeFont.Size.ToString)
                    xw.WriteAttributeString("FontStyle", Style.Value.NodeFont.Style.ToString)
                    xw.WriteString(Style.Value.NodeFont.Name.ToString)
                    xw.WriteEndElement()

                    xw.WriteElementString("ForeColor", Style.Value.NodeForeColor.ToArgb.ToString)
                    xw.WriteElementString("BackColor", Style.Value.NodeBackColor.ToArgb.ToString)
                    xw.WriteElementString("ImageKey", Style.Value.NodeImageKey)
                    ' Show flags are written only when True. On reload, the missing False flags
                    ' fall back to the RowNodeStyle defaults instead of being read as False.
                    If Style.Value.ShowRowType Then xw.WriteElementString("ShowRowType", Style.Value.ShowRowType.ToString)
                    If Style.Value.ShowLabel Then xw.WriteElementString("ShowLabel", Style.Value.ShowLabel.ToString)
                    If Style.Value.ShowDescription Then xw.WriteElementString("ShowDescription", Style.Value.ShowDescription.ToString)
                    If Style.Value.ShowAction Then xw.WriteElementString("ShowAction", Style.Value.ShowAction.ToString)
                    If Style.Value.ShowRecord Then xw.WriteElementString("ShowRecord", Style.Value.ShowRecord.ToString)
                    If Style.Value.ShowRetry Then xw.WriteElementString("ShowRetry", Style.Value.ShowRetry.ToString)
                    If Style.Value.ShowRetryInterval Then xw.WriteElementString("ShowRetryInterval", Style.Value.ShowRetryInterval.ToString)
                    If Style.Value.ShowErrorCode Then xw.WriteElementString("ShowErrorCode", Style.Value.ShowErrorCode.ToString)
                    If Style.Value.ShowErrorMessage Then xw.WriteElementString("ShowErrorMessage", Style.Value.ShowErrorMessage.ToString)
                    If Style.Value.ShowCommand Then xw.WriteElementString("ShowCommand", Style.Value.ShowCommand.ToString)
                    If Style.Value.ShowParameter Then xw.WriteElementString("ShowParameter", Style.Value.ShowParameter.ToString)

                    xw.WriteEndElement()   '<NodeStyle>
                Next
                xw.WriteEndElement()   '<NodeStyles>
                xw.WriteEndDocument()
            End Using
        End Sub

#End Region

#Region "RowNode保存与导入"

        ''' <summary>
        ''' Writes this row and, recursively, all its children. RowType, Action, Retry,
        ''' RetryInterval and SaveToDb are always written; empty strings are left out, and Pause is
        ''' never saved.
        ''' </summary>
        Public Sub SaveRowNode(xw As XmlWriter)
            xw.WriteStartElement("RowNode")
            xw.WriteElementString("RowType", RowType.ToString)
            If Not (String.IsNullOrEmpty(Label)) Then xw.WriteElementString("Label", Label)
            xw.WriteElementString("Action", Action.ToString)

            If Not (String.IsNullOrEmpty(ControlType)) Then xw.WriteElementString("ControlType", ControlType)

            If Not (String.IsNullOrEmpty(CommandType)) Then xw.WriteElementString("CommandType", CommandType)
            If Not (String.IsNullOrEmpty(Command)) Then xw.WriteElementString("Command", Command)
            If Not (String.IsNullOrEmpty(Description)) Then xw.WriteElementString("Description", Description)
            xw.WriteElementString("Retry", Retry.ToString)
            xw.WriteElementString("RetryInterval", RetryInterval.ToString)
            xw.WriteElementString("SaveToDb", SaveToDb.ToString)

            If Not (String.IsNullOrEmpty(RecordName)) Then xw.WriteElementString("RecordName", RecordName)

            If Not (String.IsNullOrEmpty(ErrorCode)) Then xw.WriteElementString("ErrorCode", ErrorCode)
            If Not (String.IsNullOrEmpty(ErrorMessage)) Then xw.WriteElementString("ErrorMessage", ErrorMessage)
            ' Each parameter becomes one Parameter element, with type, description and limits as
            ' attributes and the value as text, which is the form the Parameter case of the loader
            ' expects.
            For Each Param As TestCmdParam In Parameters
                xw.WriteStartElement("Parameter")
                xw.WriteAttributeString("Type", Param.Type)
                xw.WriteAttributeString("Desc", Param.Desc)
                xw.WriteAttributeString("LowerLimit", Param.LowerLimit)
                xw.WriteAttributeString("UpperLimit", Param.UpperLimit)
                xw.WriteString(Param.Value)
                xw.WriteEndElement()   '<Parameter>
            Next

            ' A row without children writes no RowNodes element at all.
            If RowNodes.Count > 0 Then
                SaveRowNodes(xw, RowNodes)
            End If
            xw.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Wraps each node's output in a single RowNodes element; each node in turn nests its own
        ''' children the same way.
        ''' </summary>
        Public Shared Sub SaveRowNodes(xw As XmlWriter, nodes As RowNodeCollection)

            xw.WriteStartElement("RowNodes")
            For Each Node As RowNode In nodes
                Node.SaveRowNode(xw)
            Next
            xw.WriteEndElement()   '<RowNodes>

        End Sub
        ''' <summary>
        ''' The row becomes the document root, written as indented UTF-8 without a byte-order mark;
        ''' LoadFormXml expects a root named RowNode.
        ''' </summary>
        Public Sub ExportToXml(path As String)
            Dim xsets As New Xml.XmlWriterSettings With {
                .Indent = True,                         '换行
                .NewLineOnAttributes = False,           '属性不换行
                .Encoding = New UTF8Encoding(False)     '不带BOM
            }
            Using xw As XmlWriter = XmlWriter.Create(path, xsets)
                xw.WriteStartDocument()
                SaveRowNode(xw)
                xw.WriteEndDocument()
            End Using

        End Sub

        ''' <summary>
        ''' Each RowNode element becomes a new node that is added to the collection before its
        ''' content and its own children are read, so nested rows are loaded into a node that is
        ''' already attached.
        ''' </summary>
        Public Shared Sub LoadRowNodes(nodeList As XmlNodeList, rowCollection As RowNodeCollection)

            Dim OpenedElement As XmlElement
            For Each Node As XmlNode In nodeList
                OpenedElement = CType(Node, XmlElement)
                Select Case OpenedElement.LocalName
                    Case "RowNode"
                        Dim childNode As New RowNode
                        rowCollection.Add(childNode)
                        childNode.LoadFormXmlNodeList(OpenedElement.ChildNodes)
                    Case Else
                        Throw New Exception($"LoadRowNodes Unknown LocalName:{OpenedElement.LocalName}")
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Elements can come in any order because each is matched by name. String elements left out
        ''' by SaveRowNode keep this node's current values, which are empty on a fresh node.
        ''' </summary>
        Public Sub LoadFormXmlNodeList(nodeList As XmlNodeList)
            Dim OpenedElement As XmlElement
            For Each Node As XmlNode In nodeList
                OpenedElement = CType(Node, XmlElement)
                Select Case OpenedElement.LocalName
                    Case "RowType"
                        ' The name must match a RowTypeEnum member exactly, and the RowType setter
                        ' then resets the permission flags.
                        RowType = CType([Enum].Parse(GetType(RowTypeEnum), OpenedElement.InnerText), RowTypeEnum)
                    Case "Description"
                        Description = OpenedElement.InnerText
                    Case "Label"
                        Label = OpenedElement.InnerText
                    Case "ControlType"
                        ControlType = OpenedElement.InnerText
                    Case "Action"
                        ' Boolean and integer text must parse; CBool accepts the "True"/"False"
                        ' that SaveRowNode writes, and bad text throws.
                        Action = CBool(OpenedElement.InnerText)
                    Case "SaveToDb"
                        SaveToDb = CBool(OpenedElement.InnerText)
                    Case "RecordName"
                        RecordName = OpenedElement.InnerText
                    Case "Retry"
                        Retry = CInt(OpenedElement.InnerText)
                    Case "RetryInterval"
                        RetryInterval = CInt(OpenedElement.InnerText)
                    Case "ErrorCode"
                        ErrorCode = OpenedElement.InnerText
                    Case "ErrorMessage"
                        ErrorMessage = OpenedElement.InnerText
                    Case "CommandType"
                        CommandType = OpenedElement.InnerText
                    Case "Command"
                        Command = OpenedElement.InnerText
                    Case "Parameter"
                        Dim tmp As New TestCmdParam With {
                            .Type = OpenedElement.GetAttribute("Type"),
                            .Desc = OpenedElement.GetAttribute("Desc"),
                            .LowerLimit = OpenedElement.GetAttribute("LowerLimit"),
                            .UpperLimit = OpenedElement.GetAttribute("UpperLimit"),
                            .Value = OpenedElement.InnerText
                        }
                        ' Parameters are appended, not replaced, so loading into a node that
                        ' already has parameters keeps the old ones ahead of the new ones.
                        Parameters.Add(tmp)
                    Case "RowNodes"
                        ' Existing children are dropped before the saved subtree is rebuilt.
                        RowNodes.Clear()
                        LoadRowNodes(OpenedElement.ChildNodes, RowNodes)

                    Case Else
                        ' Any unknown element stops the load with an exception, leaving this node
                        ' partly filled.
                        Throw New Exception($"LoadRowNode Unknown LocalName:{OpenedElement.LocalName}")
                End Select

            Next

        End Sub
        ''' <summary>
        ''' Loads into this existing node rather than creating a new one, so the root element must
        ''' be RowNode and this node's fields are overwritten in place.
        ''' </summary>
        Public Sub LoadFormXml(path As String)
            Dim OpenDoc As New XmlDocument
            OpenDoc.Load(path)
            Dim nodeList As XmlNodeList = OpenDoc.SelectSingleNode("RowNode").ChildNodes
            LoadFormXmlNodeList(nodeList)
        End Sub

#End Region

    End Class


End Namespace
