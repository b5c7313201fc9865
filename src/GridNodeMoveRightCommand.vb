' Wraps a rightward node move on a StationPlanGrid as an undoable command, the reverse of the
' left-move command. Redo calls NodeMoveRightCommand from startMoveRow with the stored node index.
' Undo calls NodeMoveLeftCommand from moveEndRow with the same row count.
Imports UTS_Core.UTSModule.Station

Public Class GridNodeMoveRightCommand
    Implements ICommand

    Private ReadOnly grd As StationPlanGrid
    Private ReadOnly startMoveRow As Integer
    Private ReadOnly moveRows As Integer
    Private ReadOnly moveEndRow As Integer
    Private ReadOnly moveRightNodeIndex As Integer

    ''' <summary>
    ''' ノードの右への移動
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
        ' moveRightNodeIndex is passed only here; the undo path takes no node index.
        grd.NodeMoveRightCommand(startMoveRow, moveRows, moveRightNodeIndex)
    End Sub

    ''' <summary>
    ''' アンドゥ
    ''' </summary>
    Public Sub Undo() Implements ICommand.Undo
        ' Undo starts at moveEndRow, where the rows are after Redo, and moves the same number of
        ' rows back left.
        grd.NodeMoveLeftCommand(moveEndRow, moveRows)
    End Sub

End Class
