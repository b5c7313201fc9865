''' <summary>
''' Declares paired Redo and Undo operations that implementers apply and revert.
''' </summary>
Public Interface ICommand
    Sub Redo()
    Sub Undo()
End Interface
