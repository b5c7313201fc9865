Imports UTS_Core.UTSModule.Station

''' <summary>
''' Redo calls NodeAddCommand with the stored range and Nothing for the nodes; Undo deletes that
''' same range.
''' </summary>
Public Class GridNodeAddCommand
	Implements ICommand
	Private ReadOnly grd As StationPlanGrid
	Private ReadOnly startMoveRow As Integer
	Private ReadOnly moveRows As Integer
	
	Public Sub New(grd As StationPlanGrid, startMoveRow As Integer, moveRows As Integer)
		Me.grd = grd
		Me.startMoveRow = startMoveRow
		Me.moveRows = moveRows
	End Sub

	Public Sub Redo() Implements ICommand.Redo
		grd.NodeAddCommand(startMoveRow, moveRows, Nothing)
	End Sub

	Public Sub Undo() Implements ICommand.Undo
		grd.NodeDeleteCommand(startMoveRow, moveRows)
	End Sub
End Class
