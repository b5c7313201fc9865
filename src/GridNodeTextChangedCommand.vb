' Stores a batch of grid text edits as before and after RowNode snapshots for each key, so the
' whole batch is undone or redone as one command. Redo writes every AfterRowNode through
' UpdateGrid2, and Undo writes every BeforeRowNode. The keys only drive the loop.
Imports FlexCell
Imports UTS_Core.UTSModule.Station

Public Class GridNodeTextChangedCommand
    Implements ICommand

    Private ReadOnly grd As StationPlanGrid

    ''' <summary>
    ''' Only the reference is stored, so later changes to this dictionary by the caller appear in
    ''' Undo and Redo.
    ''' </summary>
    Private ReadOnly dic As Dictionary(Of Integer, TextChangedRowNode)

    ''' <summary>
    ''' テキスト変更を戻す
    ''' </summary>
    ''' <param name="grd"></param>
    ''' <param name="dic"></param>
    Public Sub New(ByVal grd As StationPlanGrid, ByVal dic As Dictionary(Of Integer, TextChangedRowNode))
        Me.grd = grd
        Me.dic = dic
    End Sub

    ''' <summary>
    ''' 実行
    ''' </summary>
    Public Sub Redo() Implements ICommand.Redo
        For Each key As Integer In dic.Keys
            grd.UpdateGrid2(dic(key).AfterRowNode)
        Next
    End Sub

    ''' <summary>
    ''' 巻き戻し
    ''' </summary>
    Public Sub Undo() Implements ICommand.Undo
        For Each key As Integer In dic.Keys
            grd.UpdateGrid2(dic(key).BeforeRowNode)
        Next
    End Sub

End Class

''' <summary>
''' Holds one row's state before and after an edit.
''' </summary>
Public Class TextChangedRowNode
    Public Property BeforeRowNode As RowNode
    Public Property AfterRowNode As RowNode
End Class
