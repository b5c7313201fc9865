' Stands in for the commercial FlexCell grid control, which no registry serves: the members its
' callers use, doing the real work (cells keep text and styles, rows move, tree nodes own rows,
' selection and edit events), painted plainly.
Imports System.Windows.Forms

''' <summary>
''' A grid of cells. Row 0 is the header row and column 0 the row-number column; both are fixed.
''' A cell edits in place by its type: text (double-click, F2, Enter or typing), combo (click),
''' checkbox (click or Space toggles "1"/"0") and button (click raises ButtonClick).
''' </summary>
Public Class Grid
    Inherits UserControl

#Region "Events"
    Public Class CellEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Friend Sub New(row As Integer, col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
    End Class

    Public Class CellChangeEventArgs
        Inherits CellEventArgs
        Friend Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class LeaveCellEventArgs
        Inherits CellEventArgs
        Friend Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class ComboDropDownEventArgs
        Inherits CellEventArgs
        Friend Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class ComboClickEventArgs
        Inherits CellEventArgs
        Friend Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class ButtonClickEventArgs
        Inherits CellEventArgs
        Friend Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class SelChangeEventArgs
        Inherits EventArgs
        Public ReadOnly Property FirstRow As Integer
        Public ReadOnly Property FirstCol As Integer
        Public ReadOnly Property LastRow As Integer
        Public ReadOnly Property LastCol As Integer
        Friend Sub New(firstRow As Integer, firstCol As Integer, lastRow As Integer, lastCol As Integer)
            Me.FirstRow = firstRow
            Me.FirstCol = firstCol
            Me.LastRow = lastRow
            Me.LastCol = lastCol
        End Sub
    End Class

    ''' <summary>
    ''' Raised when a cell's text really changes, from code or from the editor.
    ''' </summary>
    Public Event CellChange(sender As Object, e As CellChangeEventArgs)
    ''' <summary>
    ''' Raised after the selection moved or grew.
    ''' </summary>
    Public Event SelChange(sender As Object, e As SelChangeEventArgs)
    ''' <summary>
    ''' Raised before the active cell moves away.
    ''' </summary>
    Public Event LeaveCell(sender As Object, e As LeaveCellEventArgs)
    ''' <summary>
    ''' Raised before a combo's list opens, so a handler can fill its items.
    ''' </summary>
    Public Event ComboDropDown(sender As Object, e As ComboDropDownEventArgs)
    ''' <summary>
    ''' Raised after the chosen item is in the cell and its CellChange was raised.
    ''' </summary>
    Public Event ComboClick(sender As Object, e As ComboClickEventArgs)
    Public Event ButtonClick(sender As Object, e As ButtonClickEventArgs)
#End Region

#Region "Data"
    Friend ReadOnly RowList As New List(Of RowData)
    Private ReadOnly _columns As New List(Of Column)
    Private ReadOnly _combos As New Dictionary(Of Integer, ComboBox)
    Private _activeRow As Integer = 1
    Private _activeCol As Integer = 1
    Private _selRow As Integer = 1
    Private _selCol As Integer = 1
    Private _autoRedraw As Boolean = True
    Private _defaultFont As Font

    Public Sub New()
        Tree = New Tree(Me)
        Images = New ImageCollection(Me)
        DoubleBuffered = True
        _vScroll.Dock = DockStyle.Right
        _hScroll.Dock = DockStyle.Bottom
        _textEditor.Visible = False
        _textEditor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Controls.Add(_textEditor)
        Controls.Add(_vScroll)
        Controls.Add(_hScroll)
        Cols = 1
        Rows = 1
    End Sub

    Public ReadOnly Property Tree As Tree
    Public ReadOnly Property Images As ImageCollection

    ''' <summary>
    ''' The row count, header row included. Shrinking deletes rows from the end (with the tree
    ''' nodes that own them); at least the header row stays.
    ''' </summary>
    Public Property Rows As Integer
        Get
            Return RowList.Count
        End Get
        Set(value As Integer)
            EndEdit(False)
            value = Math.Max(1, value)
            If value < RowList.Count Then RemoveRowData(RowList.GetRange(value, RowList.Count - value))
            Do While RowList.Count < value
                RowList.Add(NewRowData())
            Loop
            Redraw()
        End Set
    End Property

    ''' <summary>
    ''' The column count, the row-number column 0 included.
    ''' </summary>
    Public Property Cols As Integer
        Get
            Return _columns.Count
        End Get
        Set(value As Integer)
            EndEdit(False)
            value = Math.Max(1, value)
            Do While _columns.Count < value
                _columns.Add(New Column(Me) With {.Width = CShort(If(_columns.Count = 0, 40, 80))})
            Loop
            If _columns.Count > value Then _columns.RemoveRange(value, _columns.Count - value)
            For Each row As RowData In RowList
                Do While row.Cells.Count < value
                    row.Cells.Add(New CellData)
                Loop
                If row.Cells.Count > value Then row.Cells.RemoveRange(value, row.Cells.Count - value)
            Next
            Redraw()
        End Set
    End Property

    Friend Function NewRowData() As RowData
        Return New RowData(_columns.Count)
    End Function

    Private Sub CheckCell(row As Integer, col As Integer)
        If row < 0 OrElse row >= Rows Then Throw New ArgumentOutOfRangeException(NameOf(row), row, "No such row.")
        If col < 0 OrElse col >= Cols Then Throw New ArgumentOutOfRangeException(NameOf(col), col, "No such column.")
    End Sub

    Public Function Cell(row As Integer, col As Integer) As Cell
        CheckCell(row, col)
        Return New Cell(Me, row, col)
    End Function

    Public Function Range(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As Range
        CheckCell(row1, col1)
        CheckCell(row2, col2)
        Return New Range(Me, row1, col1, row2, col2)
    End Function

    Public Function Column(col As Integer) As Column
        CheckCell(0, col)
        Return _columns(col)
    End Function

    Public Function Row(rowIndex As Integer) As Row
        CheckCell(rowIndex, 0)
        Return New Row(Me, rowIndex)
    End Function

    ''' <summary>
    ''' The list of combo column col; ComboBox(0) serves combo cells whose type was set one by one.
    ''' </summary>
    Public Function ComboBox(col As Integer) As ComboBox
        If Not _combos.ContainsKey(col) Then
            Dim combo As New ComboBox
            AddHandler combo.Control.SelectedIndexChanged, AddressOf ComboChosen
            _combos.Add(col, combo)
        End If
        Return _combos(col)
    End Function

    ''' <summary>
    ''' The active cell; it stays within the grid when rows or columns are taken away.
    ''' </summary>
    Public ReadOnly Property ActiveCell As Cell
        Get
            Return New Cell(Me, Math.Min(_activeRow, Rows - 1), Math.Min(_activeCol, Cols - 1))
        End Get
    End Property

    ''' <summary>
    ''' The selected block, from the active cell to the cell the selection was extended to.
    ''' </summary>
    Public ReadOnly Property Selection As Range
        Get
            Return New Range(Me, Math.Min(_activeRow, Rows - 1), Math.Min(_activeCol, Cols - 1),
                             Math.Min(_selRow, Rows - 1), Math.Min(_selCol, Cols - 1))
        End Get
    End Property

    ''' <summary>
    ''' Appends a row; the tab-separated text fills its cells from column 1.
    ''' </summary>
    Public Sub AddItem(text As String, redraw As Boolean)
        Dim row As RowData = NewRowData()
        Dim values() As String = If(text, "").Split(ControlChars.Tab)
        For i As Integer = 0 To Math.Min(values.Length, row.Cells.Count - 1) - 1
            row.Cells(i + 1).Text = values(i)
        Next
        RowList.Add(row)
        If redraw Then Me.Redraw()
    End Sub

    ''' <summary>
    ''' Appends a row with a tree node at level (0 under the root), under the last node above it
    ''' on a lower level. The text goes in the tree column.
    ''' </summary>
    Public Function AddItem(level As Integer, text As String, imageKey As String) As Node
        Dim parent As Node = Tree.Root
        For i As Integer = RowList.Count - 1 To 1 Step -1
            If RowList(i).Node IsNot Nothing Then
                parent = RowList(i).Node
                Do While parent.Level >= level
                    parent = parent.Parent
                Loop
                Exit For
            End If
        Next
        Dim node As New Node(Me, parent, NewRowData())
        parent.Children.Add(node)
        RowList.Add(node.RowData)
        If Tree.Col < Cols Then
            node.RowData.Cells(Tree.Col).Text = If(text, "")
            node.RowData.Cells(Tree.Col).ImageKey = If(imageKey, "")
        End If
        Redraw()
        Return node
    End Function

    Public Sub InsertRow(row As Integer, count As Integer)
        EndEdit(True)
        For i As Integer = 1 To count
            RowList.Insert(row, NewRowData())
        Next
        Redraw()
    End Sub

    ''' <summary>
    ''' Starts over: only the header row, blank cells, default columns, no tree, images or lists.
    ''' </summary>
    Public Sub NewFile()
        EndEdit(False)
        Dim colCount As Integer = Cols
        For Each combo As ComboBox In _combos.Values
            Controls.Remove(combo.Control)
        Next
        _combos.Clear()
        RowList.Clear()
        _columns.Clear()
        Tree.Root.Children.Clear()
        Images.Clear()
        Cols = colCount
        Rows = 1
        _activeRow = 1 : _activeCol = 1 : _selRow = 1 : _selCol = 1
    End Sub

    Friend Sub RemoveRowData(rows As List(Of RowData))
        EndEdit(False)
        For Each row As RowData In rows
            RowList.Remove(row)
            If row.Node IsNot Nothing AndAlso row.Node.Parent IsNot Nothing Then row.Node.Parent.Children.Remove(row.Node)
        Next
        Redraw()
    End Sub

    Friend Sub DeleteRows(row1 As Integer, row2 As Integer)
        row1 = Math.Max(1, row1)
        If row2 < row1 Then Return
        RemoveRowData(RowList.GetRange(row1, row2 - row1 + 1))
    End Sub

    ''' <summary>
    ''' Moves a row to another index; a selection on it moves along.
    ''' </summary>
    Friend Sub MoveRow(fromIndex As Integer, toIndex As Integer)
        EndEdit(True)
        CheckCell(toIndex, 0)
        Dim data As RowData = RowList(fromIndex)
        RowList.RemoveAt(fromIndex)
        RowList.Insert(toIndex, data)
        If _activeRow = fromIndex AndAlso _selRow = fromIndex Then
            _activeRow = toIndex
            _selRow = toIndex
        End If
        Redraw()
    End Sub

    Friend Sub SetCellText(row As Integer, col As Integer, value As String)
        Dim data As CellData = RowList(row).Cells(col)
        value = If(value, "")
        If data.Text = value Then Return
        data.Text = value
        Redraw()
        RaiseEvent CellChange(Me, New CellChangeEventArgs(row, col))
    End Sub

    Friend Shared Function IsChecked(text As String) As Boolean
        Return text = "1" OrElse String.Equals(text, "True", StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Function CellTypeOf(row As Integer, col As Integer) As CellTypeEnum
        Dim own As CellTypeEnum? = RowList(row).Cells(col).CellType
        Return If(own.HasValue, own.Value, _columns(col).CellType)
    End Function

    Private Shared Function IsCombo(type As CellTypeEnum) As Boolean
        Return type = CellTypeEnum.ComboBox OrElse type = CellTypeEnum.Combo OrElse type = CellTypeEnum.ControlTypeComboBox
    End Function

    Private Shared Function IsCheck(type As CellTypeEnum) As Boolean
        Return type = CellTypeEnum.CheckBox OrElse type = CellTypeEnum.ControlTypeCheckBox
    End Function

    Private Function IsLocked(row As Integer, col As Integer) As Boolean
        Return row = 0 OrElse col = 0 OrElse RowList(row).Cells(col).Locked OrElse _columns(col).Locked
    End Function
#End Region

#Region "Look"
    ''' <summary>
    ''' False holds painting back until it is set True again.
    ''' </summary>
    Public Property AutoRedraw As Boolean
        Get
            Return _autoRedraw
        End Get
        Set(value As Boolean)
            _autoRedraw = value
            Redraw()
        End Set
    End Property

    Public Property DisplayRowNumber As Boolean
    Public Property ExtendLastCol As Boolean
    Public Property MultiSelect As Boolean = True
    Public Property FrozenCols As Integer
    Public Property DefaultRowHeight As Integer = 20
    Public Property DrawMode As DrawModeEnum
    Public Property GridColor As Color = Color.LightGray
    Public Property BackColor1 As Color
    Public Property BackColor2 As Color
    Public Property BackColorBkg As Color
    Public Property BackColorFixed As Color
    Public Property BackColorFixedSel As Color
    Public Property ForeColorComment As Color
    Public Property CheckedImage As Image
    Public Property UncheckedImage As Image

    ''' <summary>
    ''' The font of cells that have none of their own; the control's Font until set.
    ''' </summary>
    Public Shadows Property DefaultFont As Font
        Get
            Return If(_defaultFont, Font)
        End Get
        Set(value As Font)
            _defaultFont = value
            Redraw()
        End Set
    End Property

    Public Shadows Property BorderStyle As BorderStyleEnum
        Get
            Return If(MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle, BorderStyleEnum.FixedSingle, BorderStyleEnum.None)
        End Get
        Set(value As BorderStyleEnum)
            MyBase.BorderStyle = If(value = BorderStyleEnum.FixedSingle, System.Windows.Forms.BorderStyle.FixedSingle, System.Windows.Forms.BorderStyle.None)
        End Set
    End Property

    Private ReadOnly _fonts As New Dictionary(Of String, Font)

    ''' <summary>
    ''' The cell's font: its own or the default, with its own size and bold applied.
    ''' </summary>
    Friend Function CellFont(data As CellData) As Font
        Dim baseFont As Font = If(data.Font, DefaultFont)
        Dim size As Single = If(data.FontSize > 0, data.FontSize, baseFont.Size)
        Dim style As FontStyle = baseFont.Style
        If data.FontBold.HasValue Then style = If(data.FontBold.Value, style Or FontStyle.Bold, style And Not FontStyle.Bold)
        If size = baseFont.Size AndAlso style = baseFont.Style Then Return baseFont
        Dim key As String = $"{baseFont.FontFamily.Name}|{size}|{CInt(style)}"
        If Not _fonts.ContainsKey(key) Then _fonts.Add(key, New Font(baseFont.FontFamily, size, style))
        Return _fonts(key)
    End Function

    Friend Sub Redraw()
        If Not _autoRedraw Then Return
        UpdateScrollBars()
        Invalidate()
    End Sub
#End Region

#Region "Layout"
    Private Structure Span
        Public Index As Integer
        Public Start As Integer
        Public Size As Integer
    End Structure

    Private WithEvents _vScroll As New VScrollBar
    Private WithEvents _hScroll As New HScrollBar
    Private _topRow As Integer = 1
    Private _leftCol As Integer = 1

    Private ReadOnly Property FirstScrollCol As Integer
        Get
            Return Math.Max(1, FrozenCols)
        End Get
    End Property

    Private ReadOnly Property DataWidth As Integer
        Get
            Return ClientSize.Width - _vScroll.Width
        End Get
    End Property

    Private ReadOnly Property DataHeight As Integer
        Get
            Return ClientSize.Height - _hScroll.Height
        End Get
    End Property

    Private Function RowHeight(row As Integer) As Integer
        Dim data As RowData = RowList(row)
        If Not data.Visible Then Return 0
        Return If(data.Height < 0, DefaultRowHeight, data.Height)
    End Function

    ''' <summary>
    ''' The shown columns, left to right: the frozen ones, then those from the scroll position.
    ''' </summary>
    Private Function ColSpans() As List(Of Span)
        Dim spans As New List(Of Span)
        Dim x As Integer = 0
        For c As Integer = 0 To _columns.Count - 1
            If c >= FirstScrollCol AndAlso c < _leftCol Then Continue For
            Dim w As Integer = If(_columns(c).Visible, CInt(_columns(c).Width), 0)
            If w <= 0 Then Continue For
            spans.Add(New Span With {.Index = c, .Start = x, .Size = w})
            x += w
        Next
        If ExtendLastCol AndAlso spans.Count > 0 AndAlso x < DataWidth Then
            Dim last As Span = spans(spans.Count - 1)
            last.Size += DataWidth - x
            spans(spans.Count - 1) = last
        End If
        Return spans
    End Function

    ''' <summary>
    ''' The shown rows, top to bottom: the header, then the rows from the scroll position.
    ''' </summary>
    Private Function RowSpans() As List(Of Span)
        Dim spans As New List(Of Span)
        Dim y As Integer = RowHeight(0)
        spans.Add(New Span With {.Index = 0, .Start = 0, .Size = y})
        For r As Integer = _topRow To RowList.Count - 1
            If y >= DataHeight Then Exit For
            Dim h As Integer = RowHeight(r)
            If h <= 0 Then Continue For
            spans.Add(New Span With {.Index = r, .Start = y, .Size = h})
            y += h
        Next
        Return spans
    End Function

    Private Shared Function FindSpan(spans As List(Of Span), index As Integer) As Span?
        For Each s As Span In spans
            If s.Index = index Then Return s
        Next
        Return Nothing
    End Function

    Private Shared Function SpanAt(spans As List(Of Span), position As Integer) As Span?
        For Each s As Span In spans
            If position >= s.Start AndAlso position < s.Start + s.Size Then Return s
        Next
        Return Nothing
    End Function

    Friend Function CellBounds(row As Integer, col As Integer) As Rectangle
        Dim r As Span? = FindSpan(RowSpans(), row)
        Dim c As Span? = FindSpan(ColSpans(), col)
        If Not r.HasValue OrElse Not c.HasValue Then Return Rectangle.Empty
        Return New Rectangle(c.Value.Start, r.Value.Start, c.Value.Size, r.Value.Size)
    End Function

    ''' <summary>
    ''' The cell under a client point, or Nothing.
    ''' </summary>
    Public Function HitTest(x As Integer, y As Integer) As Cell
        If x >= DataWidth OrElse y >= DataHeight Then Return Nothing
        Dim r As Span? = SpanAt(RowSpans(), y)
        Dim c As Span? = SpanAt(ColSpans(), x)
        If Not r.HasValue OrElse Not c.HasValue Then Return Nothing
        Return New Cell(Me, r.Value.Index, c.Value.Index)
    End Function

    Friend Sub EnsureVisible(row As Integer, col As Integer)
        If row >= 1 AndAlso row < Rows Then
            If row < _topRow Then _topRow = row
            Do While _topRow < row
                Dim s As Span? = FindSpan(RowSpans(), row)
                If s.HasValue AndAlso s.Value.Start + s.Value.Size <= DataHeight Then Exit Do
                _topRow += 1
            Loop
        End If
        If col >= FirstScrollCol AndAlso col < Cols Then
            If col < _leftCol Then _leftCol = col
            Do While _leftCol < col
                Dim s As Span? = FindSpan(ColSpans(), col)
                If s.HasValue AndAlso s.Value.Start + s.Value.Size <= DataWidth Then Exit Do
                _leftCol += 1
            Loop
        End If
        Redraw()
    End Sub

    Private Sub UpdateScrollBars()
        _topRow = Math.Max(1, Math.Min(_topRow, Rows - 1))
        _leftCol = Math.Max(FirstScrollCol, Math.Min(_leftCol, Cols - 1))
        SetBar(_vScroll, 1, Math.Max(1, Rows - 1), _topRow)
        SetBar(_hScroll, FirstScrollCol, Math.Max(FirstScrollCol, Cols - 1), _leftCol)
    End Sub

    Private Shared Sub SetBar(bar As ScrollBar, min As Integer, max As Integer, value As Integer)
        bar.Minimum = 0
        bar.Maximum = max
        bar.Minimum = min
        bar.LargeChange = 1
        bar.Value = Math.Max(min, Math.Min(value, max))
    End Sub

    Private Sub _vScroll_ValueChanged(sender As Object, e As EventArgs) Handles _vScroll.ValueChanged
        _topRow = _vScroll.Value
        Invalidate()
    End Sub

    Private Sub _hScroll_ValueChanged(sender As Object, e As EventArgs) Handles _hScroll.ValueChanged
        _leftCol = _hScroll.Value
        Invalidate()
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Redraw()
    End Sub
#End Region

#Region "Painting"
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not _autoRedraw Then Return
        Dim g As Graphics = e.Graphics
        g.Clear(If(BackColorBkg.IsEmpty, SystemColors.Window, BackColorBkg))
        Using pen As New Pen(GridColor)
            For Each r As Span In RowSpans()
                For Each c As Span In ColSpans()
                    Dim rect As New Rectangle(c.Start, r.Start, c.Size, r.Size)
                    PaintCell(g, r.Index, c.Index, rect)
                    g.DrawRectangle(pen, rect.X, rect.Y, rect.Width - 1, rect.Height - 1)
                Next
            Next
        End Using
        Dim active As Rectangle = CellBounds(_activeRow, _activeCol)
        If Not active.IsEmpty AndAlso _activeRow > 0 Then
            Using pen As New Pen(SystemColors.Highlight, 2)
                g.DrawRectangle(pen, active.X + 1, active.Y + 1, active.Width - 2, active.Height - 2)
            End Using
        End If
    End Sub

    Private Sub PaintCell(g As Graphics, row As Integer, col As Integer, rect As Rectangle)
        Dim data As CellData = RowList(row).Cells(col)
        Dim inRows As Boolean = row >= Math.Min(_activeRow, _selRow) AndAlso row <= Math.Max(_activeRow, _selRow)
        Dim inCols As Boolean = col >= Math.Min(_activeCol, _selCol) AndAlso col <= Math.Max(_activeCol, _selCol)
        Dim back As Color = data.BackColor
        If row = 0 OrElse col = 0 Then
            If back.IsEmpty Then back = If(BackColorFixed.IsEmpty, SystemColors.Control, BackColorFixed)
            If ((col = 0 AndAlso inRows) OrElse (row = 0 AndAlso inCols)) AndAlso Not BackColorFixedSel.IsEmpty Then back = BackColorFixedSel
        ElseIf back.IsEmpty Then
            back = If(row Mod 2 = 1, BackColor1, BackColor2)
            If back.IsEmpty Then back = SystemColors.Window
        End If
        Using brush As New SolidBrush(back)
            g.FillRectangle(brush, rect)
        End Using
        If row > 0 AndAlso col > 0 AndAlso inRows AndAlso inCols Then
            Using brush As New SolidBrush(Color.FromArgb(50, SystemColors.Highlight))
                g.FillRectangle(brush, rect)
            End Using
        End If

        Dim text As String = data.Text
        If col = 0 AndAlso row > 0 AndAlso DisplayRowNumber Then text = row.ToString
        Dim area As Rectangle = Rectangle.Inflate(rect, -2, 0)
        Dim node As Node = RowList(row).Node
        If row > 0 AndAlso col = Tree.Col AndAlso node IsNot Nothing Then
            Dim indent As Integer = node.Level * 12
            If Tree.ShowLines Then
                Using pen As New Pen(Color.Gray) With {.DashStyle = Drawing2D.DashStyle.Dot}
                    Dim mid As Integer = rect.Y + rect.Height \ 2
                    g.DrawLine(pen, area.X + indent + 4, rect.Y, area.X + indent + 4, mid)
                    g.DrawLine(pen, area.X + indent + 4, mid, area.X + indent + 10, mid)
                End Using
            End If
            area.X += indent + 12
            area.Width -= indent + 12
        End If
        Dim image As Image = Images.Find(data.ImageKey)
        If image IsNot Nothing AndAlso image.Height > 0 Then
            Dim h As Integer = rect.Height - 2
            Dim w As Integer = image.Width * h \ image.Height
            g.DrawImage(image, area.X, rect.Y + 1, w, h)
            area.X += w + 2
            area.Width -= w + 2
        End If

        Dim type As CellTypeEnum = CellTypeOf(row, col)
        If row > 0 AndAlso col > 0 AndAlso IsCheck(type) Then
            Dim box As New Rectangle(rect.X + (rect.Width - 13) \ 2, rect.Y + (rect.Height - 13) \ 2, 13, 13)
            Dim mark As Image = If(IsChecked(text), CheckedImage, UncheckedImage)
            If mark IsNot Nothing Then
                g.DrawImage(mark, box)
            Else
                ControlPaint.DrawCheckBox(g, box, If(IsChecked(text), ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
            End If
            Return
        End If
        If row > 0 AndAlso col > 0 AndAlso type = CellTypeEnum.Button Then
            ControlPaint.DrawButton(g, Rectangle.Inflate(rect, -1, -1), ButtonState.Normal)
        End If
        If String.IsNullOrEmpty(text) OrElse area.Width <= 0 Then Return
        Dim alignment As AlignmentEnum = If(data.Alignment.HasValue, data.Alignment.Value, _columns(col).Alignment)
        If row = 0 Then alignment = AlignmentEnum.CenterMiddle
        Using brush As New SolidBrush(If(data.ForeColor.IsEmpty, ForeColor, data.ForeColor)), format As New StringFormat(StringFormatFlags.NoWrap)
            format.Trimming = StringTrimming.EllipsisCharacter
            Select Case alignment
                Case AlignmentEnum.AlignLeftTop
                    format.LineAlignment = StringAlignment.Near
                Case AlignmentEnum.AlignRightCenter, AlignmentEnum.RightCenter
                    format.Alignment = StringAlignment.Far
                    format.LineAlignment = StringAlignment.Center
                Case AlignmentEnum.RightBottom
                    format.Alignment = StringAlignment.Far
                    format.LineAlignment = StringAlignment.Far
                Case AlignmentEnum.CenterMiddle
                    format.Alignment = StringAlignment.Center
                    format.LineAlignment = StringAlignment.Center
                Case Else
                    format.LineAlignment = StringAlignment.Center
            End Select
            g.DrawString(text, CellFont(data), brush, area, format)
        End Using
    End Sub
#End Region

#Region "Selection and input"
    Private _mouseRow As Integer = -1
    Private _mouseCol As Integer = -1
    Private _dragging As Boolean

    ''' <summary>
    ''' The row under the mouse, or -1.
    ''' </summary>
    Public ReadOnly Property MouseRow As Integer
        Get
            Return _mouseRow
        End Get
    End Property

    Public ReadOnly Property MouseCol As Integer
        Get
            Return _mouseCol
        End Get
    End Property

    ''' <summary>
    ''' Makes (row1, col1) the active cell and the block to (row2, col2) the selection, raising
    ''' LeaveCell then SelChange.
    ''' </summary>
    Friend Sub SelectRange(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
        EndEdit(True)
        RaiseEvent LeaveCell(Me, New LeaveCellEventArgs(ActiveCell.Row, ActiveCell.Col))
        _activeRow = row1 : _activeCol = col1
        _selRow = row2 : _selCol = col2
        EnsureVisible(row1, col1)
        RaiseEvent SelChange(Me, New SelChangeEventArgs(Math.Min(row1, row2), Math.Min(col1, col2), Math.Max(row1, row2), Math.Max(col1, col2)))
    End Sub

    Private Sub ExtendSelection(row As Integer, col As Integer)
        If row = _selRow AndAlso col = _selCol Then Return
        _selRow = row : _selCol = col
        EnsureVisible(row, col)
        RaiseEvent SelChange(Me, New SelChangeEventArgs(Math.Min(_activeRow, row), Math.Min(_activeCol, col), Math.Max(_activeRow, row), Math.Max(_activeCol, col)))
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Focus()
        Dim hit As Cell = HitTest(e.X, e.Y)
        If hit Is Nothing OrElse hit.Row = 0 Then Return
        If hit.Col = 0 Then
            SelectRange(hit.Row, 1, hit.Row, Cols - 1)
        ElseIf MultiSelect AndAlso (ModifierKeys And Keys.Shift) = Keys.Shift Then
            ExtendSelection(hit.Row, hit.Col)
        Else
            SelectRange(hit.Row, hit.Col, hit.Row, hit.Col)
            _dragging = MultiSelect AndAlso e.Button = MouseButtons.Left
            If e.Button = MouseButtons.Left Then ActOnCell(hit.Row, hit.Col)
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        Dim hit As Cell = HitTest(e.X, e.Y)
        _mouseRow = If(hit Is Nothing, -1, hit.Row)
        _mouseCol = If(hit Is Nothing, -1, hit.Col)
        If _dragging AndAlso hit IsNot Nothing AndAlso hit.Row > 0 AndAlso hit.Col > 0 Then ExtendSelection(hit.Row, hit.Col)
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        _dragging = False
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim hit As Cell = HitTest(e.X, e.Y)
        If hit IsNot Nothing AndAlso hit.Row = _activeRow AndAlso hit.Col = _activeCol Then BeginEdit(Nothing)
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        _topRow -= Math.Sign(e.Delta) * 3
        Redraw()
    End Sub

    ''' <summary>
    ''' What a click or Space does in a cell: toggle a checkbox, press a button, open a combo.
    ''' </summary>
    Private Sub ActOnCell(row As Integer, col As Integer)
        If row >= Rows OrElse col >= Cols Then Return
        Dim type As CellTypeEnum = CellTypeOf(row, col)
        If type = CellTypeEnum.Button Then
            RaiseEvent ButtonClick(Me, New ButtonClickEventArgs(row, col))
        ElseIf IsCheck(type) AndAlso Not IsLocked(row, col) Then
            SetCellText(row, col, If(IsChecked(RowList(row).Cells(col).Text), "0", "1"))
        ElseIf IsCombo(type) Then
            BeginEdit(Nothing)
        End If
    End Sub

    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        Select Case keyData And Keys.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Enter
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        Select Case e.KeyCode
            Case Keys.Up
                MoveActive(-1, 0, e.Shift)
            Case Keys.Down
                MoveActive(1, 0, e.Shift)
            Case Keys.Left
                MoveActive(0, -1, e.Shift)
            Case Keys.Right
                MoveActive(0, 1, e.Shift)
            Case Keys.F2, Keys.Enter
                BeginEdit(Nothing)
            Case Keys.Space
                If IsCheck(CellTypeOf(ActiveCell.Row, ActiveCell.Col)) Then ActOnCell(ActiveCell.Row, ActiveCell.Col)
        End Select
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If Char.IsControl(e.KeyChar) OrElse e.KeyChar = " "c Then Return
        Dim type As CellTypeEnum = CellTypeOf(ActiveCell.Row, ActiveCell.Col)
        If type = CellTypeEnum.Normal OrElse type = CellTypeEnum.TextBox Then BeginEdit(e.KeyChar.ToString)
    End Sub

    ''' <summary>
    ''' Steps to the next shown row or column; Shift extends the selection instead.
    ''' </summary>
    Private Sub MoveActive(rowStep As Integer, colStep As Integer, extend As Boolean)
        Dim row As Integer = If(extend, _selRow, _activeRow)
        Dim col As Integer = If(extend, _selCol, _activeCol)
        Do
            row += rowStep
            col += colStep
        Loop While row >= 1 AndAlso row < Rows AndAlso col >= 1 AndAlso col < Cols AndAlso
            (RowHeight(row) = 0 OrElse Not _columns(col).Visible OrElse _columns(col).Width = 0)
        If row < 1 OrElse row >= Rows OrElse col < 1 OrElse col >= Cols Then Return
        If extend AndAlso MultiSelect Then
            ExtendSelection(row, col)
        Else
            SelectRange(row, col, row, col)
        End If
    End Sub
#End Region

#Region "Editor"
    Private WithEvents _textEditor As New TextBox
    Private _editCombo As ComboBox
    Private _editRow As Integer = -1
    Private _editCol As Integer = -1
    Private _loadingCombo As Boolean

    ''' <summary>
    ''' True while an in-place editor shows.
    ''' </summary>
    Public ReadOnly Property EditorVisible As Boolean
        Get
            Return _editRow >= 0
        End Get
    End Property

    ''' <summary>
    ''' Opens the active cell's editor: its combo list (after ComboDropDown) or a text box holding
    ''' initialText, or the cell's text when that is Nothing.
    ''' </summary>
    Private Sub BeginEdit(initialText As String)
        Dim row As Integer = ActiveCell.Row
        Dim col As Integer = ActiveCell.Col
        If IsLocked(row, col) Then Return
        Dim type As CellTypeEnum = CellTypeOf(row, col)
        If IsCheck(type) OrElse type = CellTypeEnum.Button Then Return
        EnsureVisible(row, col)
        Dim bounds As Rectangle = CellBounds(row, col)
        If bounds.IsEmpty Then Return
        Dim data As CellData = RowList(row).Cells(col)
        If IsCombo(type) Then
            RaiseEvent ComboDropDown(Me, New ComboDropDownEventArgs(row, col))
            _editCombo = ComboBox(If(data.CellType.HasValue, 0, col))
            Dim box As System.Windows.Forms.ComboBox = _editCombo.Control
            If box.Parent IsNot Me Then Controls.Add(box)
            _loadingCombo = True
            box.Bounds = bounds
            box.SelectedIndex = -1
            For i As Integer = 0 To box.Items.Count - 1
                If box.Items(i).ToString() = data.Text Then box.SelectedIndex = i
            Next
            If Not _editCombo.Locked Then box.Text = data.Text
            _loadingCombo = False
            _editRow = row : _editCol = col
            box.Visible = True
            box.BringToFront()
            box.Focus()
            If box.IsHandleCreated AndAlso box.Items.Count > 0 Then box.DroppedDown = True
        Else
            _editRow = row : _editCol = col
            _textEditor.Bounds = bounds
            _textEditor.Font = CellFont(data)
            _textEditor.Text = If(initialText, data.Text)
            _textEditor.Visible = True
            _textEditor.BringToFront()
            _textEditor.Focus()
            _textEditor.SelectionStart = _textEditor.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' Closes the editor; with commit, its text goes into the cell (a locked combo takes only a
    ''' chosen item, which ComboChosen writes). A text box closes when it loses the focus, a combo
    ''' when an item is chosen or the selection moves.
    ''' </summary>
    Private Sub EndEdit(commit As Boolean)
        If _editRow < 0 Then Return
        Dim row As Integer = _editRow
        Dim col As Integer = _editCol
        Dim text As String = Nothing
        If _editCombo Is Nothing Then
            text = _textEditor.Text
        ElseIf Not _editCombo.Locked Then
            text = _editCombo.Control.Text
        End If
        _editRow = -1 : _editCol = -1
        _textEditor.Visible = False
        If _editCombo IsNot Nothing Then _editCombo.Control.Visible = False
        _editCombo = Nothing
        If commit AndAlso text IsNot Nothing AndAlso row < Rows AndAlso col < Cols Then SetCellText(row, col, text)
    End Sub

    Private Sub ComboChosen(sender As Object, e As EventArgs)
        If _loadingCombo OrElse _editCombo Is Nothing OrElse sender IsNot _editCombo.Control Then Return
        Dim box As System.Windows.Forms.ComboBox = _editCombo.Control
        If box.SelectedIndex < 0 Then Return
        Dim row As Integer = _editRow
        Dim col As Integer = _editCol
        Dim text As String = box.SelectedItem.ToString()
        _editCombo = Nothing
        EndEditControls(box)
        SetCellText(row, col, text)
        RaiseEvent ComboClick(Me, New ComboClickEventArgs(row, col))
    End Sub

    Private Sub EndEditControls(box As Control)
        _editRow = -1 : _editCol = -1
        box.Visible = False
        Focus()
    End Sub

    ''' <summary>
    ''' Ends a text edit only: Mono raises the hidden text box's Leave late, after a combo opened.
    ''' </summary>
    Private Sub EditorLeave(sender As Object, e As EventArgs) Handles _textEditor.Leave
        If _editCombo Is Nothing Then EndEdit(True)
    End Sub

    Private Sub _textEditor_KeyDown(sender As Object, e As KeyEventArgs) Handles _textEditor.KeyDown
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
            e.Handled = True
            EndEdit(e.KeyCode = Keys.Enter)
            Focus()
        End If
    End Sub
#End Region

End Class
