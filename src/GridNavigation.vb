Imports FlexCell

''' <summary>
''' One move of a grid's selection, from one range to another. Backward selects the range before
''' the move again, Forward the range after it.
''' </summary>
Public Class GridNavigation
    Implements INavigation

    Private ReadOnly grd As Grid
    Private ReadOnly beforeRange As GridSelectRange
    Private ReadOnly afterRange As GridSelectRange

    Public Sub New(ByVal grd As Grid, ByVal beforeRange As GridSelectRange, ByVal afterRange As GridSelectRange)
        Me.grd = grd
        Me.beforeRange = beforeRange
        Me.afterRange = afterRange
    End Sub

    Public Sub Backward() Implements INavigation.Backward
        SelectRange(beforeRange)
    End Sub

    Public Sub Forward() Implements INavigation.Forward
        SelectRange(afterRange)
    End Sub

    Private Sub SelectRange(ByVal range As GridSelectRange)
        grd.Range(range.StartRow, range.StartCol, range.EndRow, range.EndCol).SelectCells()
    End Sub
End Class

''' <summary>
''' A selected block of grid cells, from its first row and column to its last.
''' </summary>
Public Class GridSelectRange
    Public Property StartRow As Integer
    Public Property StartCol As Integer
    Public Property EndRow As Integer
    Public Property EndCol As Integer
End Class
