' Stands in for the commercial FlexCell grid control: columns, rows, the combo lists and the
' image list of a grid.

''' <summary>
''' A column's width, visibility, default cell type, alignment and lock.
''' </summary>
Public Class Column
    Private ReadOnly _grid As Grid
    Private _width As Short = 80
    Private _visible As Boolean = True
    Private _cellType As CellTypeEnum = CellTypeEnum.TextBox

    Friend Sub New(grid As Grid)
        _grid = grid
    End Sub

    Public Property Width As Short
        Get
            Return _width
        End Get
        Set(value As Short)
            _width = value
            _grid.Redraw()
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return _visible
        End Get
        Set(value As Boolean)
            _visible = value
            _grid.Redraw()
        End Set
    End Property

    Public Property CellType As CellTypeEnum
        Get
            Return _cellType
        End Get
        Set(value As CellTypeEnum)
            _cellType = value
            _grid.Redraw()
        End Set
    End Property

    Public Property Alignment As AlignmentEnum = AlignmentEnum.AlignLeftCenter
    Public Property Locked As Boolean
End Class

''' <summary>
''' A row addressed by its index: its height (0 hides it), visibility and position.
''' </summary>
Public Class Row
    Private ReadOnly _grid As Grid
    Private _index As Integer

    Friend Sub New(grid As Grid, index As Integer)
        _grid = grid
        _index = index
    End Sub

    Private ReadOnly Property Data As RowData
        Get
            Return _grid.RowList(_index)
        End Get
    End Property

    ''' <summary>
    ''' The grid's default row height until a height is set.
    ''' </summary>
    Public Property Height As Integer
        Get
            Return If(Data.Height < 0, _grid.DefaultRowHeight, Data.Height)
        End Get
        Set(value As Integer)
            Data.Height = value
            _grid.Redraw()
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return Data.Visible
        End Get
        Set(value As Boolean)
            Data.Visible = value
            _grid.Redraw()
        End Set
    End Property

    ''' <summary>
    ''' Setting it moves the row, with its cells, to that index; the rows between shift by one.
    ''' </summary>
    Public Property Position As Integer
        Get
            Return _index
        End Get
        Set(value As Integer)
            _grid.MoveRow(_index, value)
            _index = value
        End Set
    End Property
End Class

''' <summary>
''' The drop-down list of a combo column (or, as ComboBox(0), of combo cells set one by one). It
''' owns the list control that the grid shows over the cell being edited.
''' </summary>
Public Class ComboBox
    Friend ReadOnly Control As New System.Windows.Forms.ComboBox With {
        .Visible = False, .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown}

    Public ReadOnly Property Items As System.Windows.Forms.ComboBox.ObjectCollection
        Get
            Return Control.Items
        End Get
    End Property

    ''' <summary>
    ''' True allows only the listed items; False also takes typed text.
    ''' </summary>
    Public Property Locked As Boolean
        Get
            Return Control.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        End Get
        Set(value As Boolean)
            Control.DropDownStyle = If(value, System.Windows.Forms.ComboBoxStyle.DropDownList, System.Windows.Forms.ComboBoxStyle.DropDown)
        End Set
    End Property
End Class

''' <summary>
''' Images that cells show, by key.
''' </summary>
Public Class ImageCollection
    Private ReadOnly _images As New Dictionary(Of String, Image)
    Private ReadOnly _grid As Grid

    Friend Sub New(grid As Grid)
        _grid = grid
    End Sub

    Public Sub Add(image As Image, key As String)
        _images(key) = image
        _grid.Redraw()
    End Sub

    Public Sub Remove(key As String)
        _images.Remove(key)
        _grid.Redraw()
    End Sub

    Public Sub Clear()
        _images.Clear()
        _grid.Redraw()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _images.Count
        End Get
    End Property

    Friend Function Find(key As String) As Image
        Dim image As Image = Nothing
        If Not String.IsNullOrEmpty(key) Then _images.TryGetValue(key, image)
        Return image
    End Function
End Class
