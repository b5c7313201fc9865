' Stands in for the commercial FlexCell grid control: a cell, a block of cells, and what the grid
' keeps for each of them.

''' <summary>
''' What one cell keeps. Empty colours, a zero size and unset flags fall back to the column and
''' the grid defaults when painting.
''' </summary>
Friend Class CellData
    Friend Text As String = ""
    Friend BackColor As Color = Color.Empty
    Friend ForeColor As Color = Color.Empty
    Friend Font As Font
    Friend FontSize As Single
    Friend FontBold As Boolean?
    Friend Locked As Boolean
    Friend CellType As CellTypeEnum?
    Friend Alignment As AlignmentEnum?
    Friend ImageKey As String = ""
End Class

''' <summary>
''' One grid row: its cells, its height (-1 is the default height), and the tree node that owns
''' it, if any.
''' </summary>
Friend Class RowData
    Friend ReadOnly Cells As New List(Of CellData)
    Friend Height As Integer = -1
    Friend Visible As Boolean = True
    Friend Node As Node

    Friend Sub New(cols As Integer)
        For i As Integer = 1 To cols
            Cells.Add(New CellData)
        Next
    End Sub
End Class

''' <summary>
''' A cell addressed by row and column. It reads and writes the grid's data at that place.
''' </summary>
Public Class Cell
    Private ReadOnly _grid As Grid

    Friend Sub New(grid As Grid, row As Integer, col As Integer)
        _grid = grid
        Me.Row = row
        Me.Col = col
    End Sub

    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Col As Integer

    Private ReadOnly Property Data As CellData
        Get
            Return _grid.RowList(Row).Cells(Col)
        End Get
    End Property

    ''' <summary>
    ''' A change raises the grid's CellChange; writing the same text raises nothing.
    ''' </summary>
    Public Property Text As String
        Get
            Return Data.Text
        End Get
        Set(value As String)
            _grid.SetCellText(Row, Col, value)
        End Set
    End Property

    ''' <summary>
    ''' "1" and "True" (any case) count as checked.
    ''' </summary>
    Public ReadOnly Property BooleanValue As Boolean
        Get
            Return Grid.IsChecked(Data.Text)
        End Get
    End Property

    Public ReadOnly Property IntegerValue As Integer
        Get
            Return CInt(Math.Truncate(Val(Data.Text)))
        End Get
    End Property

    Public Property BackColor As Color
        Get
            Return Data.BackColor
        End Get
        Set(value As Color)
            Data.BackColor = value
            _grid.Redraw()
        End Set
    End Property

    Public Property ForeColor As Color
        Get
            Return Data.ForeColor
        End Get
        Set(value As Color)
            Data.ForeColor = value
            _grid.Redraw()
        End Set
    End Property

    Public Property FontSize As Single
        Get
            Return _grid.CellFont(Data).Size
        End Get
        Set(value As Single)
            Data.FontSize = value
            _grid.Redraw()
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Return _grid.CellFont(Data).Bold
        End Get
        Set(value As Boolean)
            Data.FontBold = value
            _grid.Redraw()
        End Set
    End Property

    Public Property Locked As Boolean
        Get
            Return Data.Locked
        End Get
        Set(value As Boolean)
            Data.Locked = value
        End Set
    End Property

    ''' <summary>
    ''' The cell's own type when set, else its column's.
    ''' </summary>
    Public Property CellType As CellTypeEnum
        Get
            Return _grid.CellTypeOf(Row, Col)
        End Get
        Set(value As CellTypeEnum)
            Data.CellType = value
            _grid.Redraw()
        End Set
    End Property

    Public ReadOnly Property ImageKey As String
        Get
            Return Data.ImageKey
        End Get
    End Property

    ''' <summary>
    ''' Shows the image kept in the grid's Images under this key.
    ''' </summary>
    Public Sub SetImage(key As String)
        Data.ImageKey = If(key, "")
        _grid.Redraw()
    End Sub

    ''' <summary>
    ''' Makes this the active cell and the selection, raising LeaveCell then SelChange.
    ''' </summary>
    Public Sub SetFocus()
        _grid.SelectRange(Row, Col, Row, Col)
    End Sub

    Public Sub EnsureVisible()
        _grid.EnsureVisible(Row, Col)
    End Sub

    ''' <summary>
    ''' Where the cell shows in the grid's client area; empty when it is scrolled away or hidden.
    ''' </summary>
    Public ReadOnly Property Bounds As Rectangle
        Get
            Return _grid.CellBounds(Row, Col)
        End Get
    End Property
End Class

''' <summary>
''' A block of cells from (FirstRow, FirstCol) to (LastRow, LastCol). Setting a style sets it on
''' every cell of the block.
''' </summary>
Public Class Range
    Private ReadOnly _grid As Grid
    Private ReadOnly _row1, _col1, _row2, _col2 As Integer

    Friend Sub New(grid As Grid, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
        _grid = grid
        _row1 = Math.Min(row1, row2)
        _row2 = Math.Max(row1, row2)
        _col1 = Math.Min(col1, col2)
        _col2 = Math.Max(col1, col2)
    End Sub

    Public ReadOnly Property FirstRow As Integer
        Get
            Return _row1
        End Get
    End Property

    Private Sub ForEachCell(action As Action(Of CellData))
        For r As Integer = _row1 To _row2
            For c As Integer = _col1 To _col2
                action(_grid.RowList(r).Cells(c))
            Next
        Next
        _grid.Redraw()
    End Sub

    Public WriteOnly Property BackColor As Color
        Set(value As Color)
            ForEachCell(Sub(d) d.BackColor = value)
        End Set
    End Property

    Public WriteOnly Property ForeColor As Color
        Set(value As Color)
            ForEachCell(Sub(d) d.ForeColor = value)
        End Set
    End Property

    Public WriteOnly Property Font As Font
        Set(value As Font)
            ForEachCell(Sub(d)
                            d.Font = value
                            d.FontSize = 0
                            d.FontBold = Nothing
                        End Sub)
        End Set
    End Property

    Public WriteOnly Property FontSize As Single
        Set(value As Single)
            ForEachCell(Sub(d) d.FontSize = value)
        End Set
    End Property

    Public WriteOnly Property FontBold As Boolean
        Set(value As Boolean)
            ForEachCell(Sub(d) d.FontBold = value)
        End Set
    End Property

    Public WriteOnly Property Locked As Boolean
        Set(value As Boolean)
            ForEachCell(Sub(d) d.Locked = value)
        End Set
    End Property

    Public WriteOnly Property Alignment As AlignmentEnum
        Set(value As AlignmentEnum)
            ForEachCell(Sub(d) d.Alignment = value)
        End Set
    End Property

    ''' <summary>
    ''' Makes the block the selection, with its first cell active; raises LeaveCell then SelChange.
    ''' </summary>
    Public Sub SelectCells()
        _grid.SelectRange(_row1, _col1, _row2, _col2)
    End Sub

    ''' <summary>
    ''' Deletes every row the block spans.
    ''' </summary>
    Public Sub DeleteByRow()
        _grid.DeleteRows(_row1, _row2)
    End Sub
End Class
