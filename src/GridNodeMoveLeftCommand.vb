' Wraps a leftward node move on a StationPlanGrid as an undoable command that holds fixed move
' parameters. Redo calls the grid's NodeMoveLeftCommand from startMoveRow. Undo calls
' NodeMoveRightCommand from moveEndRow with the same row count and the stored node index.
Imports UTS_Core.UTSModule.Station

Public Class GridNodeMoveLeftCommand
    Implements ICommand

    Private ReadOnly grd As StationPlanGrid
    Private ReadOnly startMoveRow As Integer
    Private ReadOnly moveRows As Integer
    Private ReadOnly moveEndRow As Integer
    ''' <summary>
    ''' Only Undo uses this index, because NodeMoveLeftCommand takes no node index.
    ''' </summary>
    Private ReadOnly moveRightNodeIndex As Integer

    ''' <summary>
    ''' ノード左移動
    ''' </summary>
    ''' <param name="grd"></param>
    ''' <param name="startMoveRow"></param>
    ''' <param name="moveRows"></param>
    ''' <param name="moveEndRow"></param>
    ''' <param name="moveRightNodeIndex"></param>
    Public Sub New(ByVal grd As StationPlanGrid, ByVal startMoveRow As Integer, ByVal moveRows As Integer, ByVal moveEndRow As Integer, ByVal moveRightNodeIndex As Integer)
        Me.grd = grd
        Me.startMoveRow = startMoveRow
        Me.moveRows = moveRows
        Me.moveEndRow = moveEndRow
        Me.moveRightNodeIndex = moveRightNodeIndex
    End Sub

    ''' <summary>
    ''' 実行
    ''' </summary>
    Public Sub Redo() Implements ICommand.Redo
        grd.NodeMoveLeftCommand(startMoveRow, moveRows)
    End Sub

    ''' <summary>
    ''' アンドゥ
    ''' </summary>
    Public Sub Undo() Implements ICommand.Undo
        ' Undo starts from moveEndRow rather than startMoveRow, because that is where the moved
        ' rows are after Redo.
        grd.NodeMoveRightCommand(moveEndRow, moveRows, moveRightNodeIndex)
    End Sub

End Class
