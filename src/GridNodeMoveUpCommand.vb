Imports UTS_Core.UTSModule.Station

''' <summary>
''' Redo moves moveRows rows up starting at startMoveRow; Undo moves the same count down starting at
''' moveEndRow.
''' </summary>
Public Class GridNodeMoveUpCommand
	Implements ICommand
	Private ReadOnly grd As StationPlanGrid
	Private ReadOnly startMoveRow As Integer
	Private ReadOnly moveRows As Integer
	Private ReadOnly moveEndRow As Integer
	
	Public Sub New(grd As StationPlanGrid, startMoveRow As Integer, moveRows As Integer, moveEndRow As Integer)
		Me.grd = grd
		Me.startMoveRow = startMoveRow
		Me.moveRows = moveRows
		Me.moveEndRow = moveEndRow
	End Sub

	Public Sub Redo() Implements ICommand.Redo
		grd.NodeMoveUpCommand(startMoveRow, moveRows)
	End Sub

	Public Sub Undo() Implements ICommand.Undo
		' Undo starts from moveEndRow, not startMoveRow, because after the upward move the block
		' no longer sits where it began.
		grd.NodeMoveDownCommand(moveEndRow, moveRows)
	End Sub
End Class
