' Stands in for the commercial FlexCell grid control: the tree shown in one column, whose nodes
' own grid rows.

''' <summary>
''' The tree of a grid. Its root owns the header row 0; every other node owns one row, and a
''' node's descendants take the rows right after it.
''' </summary>
Public Class Tree
    Private ReadOnly _grid As Grid
    Friend ReadOnly Root As Node

    Friend Sub New(grid As Grid)
        _grid = grid
        Root = New Node(grid, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The first row the tree was set to start at; kept as set.
    ''' </summary>
    Public Property Row As Integer

    ''' <summary>
    ''' The column that shows each node's indent and lines.
    ''' </summary>
    Public Property Col As Integer

    Public Property ShowLines As Boolean
    Public Property CheckBoxes As Boolean

    Public ReadOnly Property Nodes As NodeCollection
        Get
            Return Root.Nodes
        End Get
    End Property

    ''' <summary>
    ''' The node of the active cell's row.
    ''' </summary>
    Public ReadOnly Property SelectedNode As Node
        Get
            Return FindNode(_grid.ActiveCell.Row)
        End Get
    End Property

    ''' <summary>
    ''' The node that owns the row: the root for row 0, Nothing for a row without one.
    ''' </summary>
    Public Function FindNode(row As Integer) As Node
        If row = 0 Then Return Root
        If row < 0 OrElse row >= _grid.RowList.Count Then Return Nothing
        Return _grid.RowList(row).Node
    End Function
End Class

Public Class Node
    Private ReadOnly _grid As Grid
    Friend ReadOnly Children As New List(Of Node)
    Friend RowData As RowData

    Friend Sub New(grid As Grid, parent As Node, rowData As RowData)
        _grid = grid
        Me.Parent = parent
        Me.RowData = rowData
        Nodes = New NodeCollection(grid, Me)
        If rowData IsNot Nothing Then rowData.Node = Me
    End Sub

    Public ReadOnly Property Parent As Node
    Public ReadOnly Property Nodes As NodeCollection

    Public ReadOnly Property Index As Integer
        Get
            Return If(Parent Is Nothing, 0, Parent.Children.IndexOf(Me))
        End Get
    End Property

    Public ReadOnly Property PrevNode As Node
        Get
            Dim i As Integer = Index
            Return If(Parent Is Nothing OrElse i = 0, Nothing, Parent.Children(i - 1))
        End Get
    End Property

    ''' <summary>
    ''' -1 for the root, 0 for its children.
    ''' </summary>
    Friend ReadOnly Property Level As Integer
        Get
            Return If(Parent Is Nothing, -1, Parent.Level + 1)
        End Get
    End Property

    Friend ReadOnly Property RowIndex As Integer
        Get
            Return If(Parent Is Nothing, 0, _grid.RowList.IndexOf(RowData))
        End Get
    End Property

    ''' <summary>
    ''' The last row of this node's subtree.
    ''' </summary>
    Friend ReadOnly Property LastRowIndex As Integer
        Get
            Return If(Children.Count = 0, RowIndex, Children(Children.Count - 1).LastRowIndex)
        End Get
    End Property

    Friend Sub CollectRows(rows As List(Of RowData))
        For Each child As Node In Children
            rows.Add(child.RowData)
            child.CollectRows(rows)
        Next
    End Sub

    ''' <summary>
    ''' Deletes the node's row and the rows of all its descendants.
    ''' </summary>
    Public Sub Remove()
        Dim rows As New List(Of RowData) From {RowData}
        CollectRows(rows)
        Parent.Children.Remove(Me)
        _grid.RemoveRowData(rows)
    End Sub
End Class

Public Class NodeCollection
    Private ReadOnly _grid As Grid
    Private ReadOnly _owner As Node

    Friend Sub New(grid As Grid, owner As Node)
        _grid = grid
        _owner = owner
    End Sub

    ''' <summary>
    ''' Inserts a child at index and its row right after the previous sibling's subtree, or right
    ''' under the owner for index 0. The text goes in the tree column.
    ''' </summary>
    Public Function Insert(index As Integer, text As String) As Node
        Dim rowIndex As Integer = If(index = 0, _owner.RowIndex, _owner.Children(index - 1).LastRowIndex) + 1
        Dim node As New Node(_grid, _owner, _grid.NewRowData())
        _owner.Children.Insert(index, node)
        _grid.RowList.Insert(rowIndex, node.RowData)
        If _grid.Tree.Col < node.RowData.Cells.Count Then node.RowData.Cells(_grid.Tree.Col).Text = If(text, "")
        _grid.Redraw()
        Return node
    End Function

    ''' <summary>
    ''' Deletes every descendant with its row.
    ''' </summary>
    Public Sub Clear()
        Dim rows As New List(Of RowData)
        _owner.CollectRows(rows)
        _owner.Children.Clear()
        _grid.RemoveRowData(rows)
    End Sub
End Class
