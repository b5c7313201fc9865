' Contract for actions that the command manager runs, reverses and reapplies.
Namespace Undo
Public Interface ICommand
    Sub Execute()
    Sub Redo()
    Sub Undo()
End Interface
End Namespace
