''' <summary>
''' Implements ICommand with an empty constructor, and its Redo and Undo return without doing
''' anything.
''' </summary>
Public Class GridNodeCopyPasteCommand
	Implements ICommand

	Public Sub New()

	End Sub

	Public Sub Redo() Implements ICommand.Redo
	End Sub

	Public Sub Undo() Implements ICommand.Undo
	End Sub
End Class
