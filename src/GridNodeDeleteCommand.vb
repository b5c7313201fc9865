Imports UTS_Core.UTSModule.Station

''' <summary>
''' Redo deletes the row range; Undo re-adds it, passing the node list given at construction.
''' </summary>
Public Class GridNodeDeleteCommand
	Implements ICommand

	Private ReadOnly grd As StationPlanGrid
	Private ReadOnly startMoveRow As Integer
	Private ReadOnly moveRows As Integer
	''' <summary>
	''' Holds a reference to the caller's list rather than a copy, so later changes to that list
	''' show up on Undo.
	''' </summary>
	Private ReadOnly nodes As List(Of RowNode)
	
	Public Sub New(grd As StationPlanGrid, startMoveRow As Integer, moveRows As Integer, ByVal nodes As List(Of RowNode))
		Me.grd = grd
		Me.startMoveRow = startMoveRow
		Me.moveRows = moveRows
		Me.nodes = nodes
	End Sub

	Public Sub Redo() Implements ICommand.Redo
		grd.NodeDeleteCommand(startMoveRow, moveRows)
	End Sub

	Public Sub Undo() Implements ICommand.Undo
		grd.NodeAddCommand(startMoveRow, moveRows, nodes)
	End Sub
End Class
