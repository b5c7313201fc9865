' Keeps undo and redo history as two stacks of ICommand objects. RunCommand executes a command and
' records it. Undo and Redo each move the top command to the other stack and call that command's
' Undo or Redo.
Namespace Undo
Public Class CommandManager
    Protected Property UndoCommands As New Stack(Of ICommand)
    Protected Property RedoCommands As New Stack(Of ICommand)

    Public Sub RunCommand(ByVal command As ICommand)
        command.Execute()
        AddUndoCommand(command)
    End Sub
    Public Sub AddUndoCommand(ByVal command As ICommand)
        UndoCommands.Push(command)

        ' Recording a new action drops the redo history, because those commands were undone from a
        ' state that has now changed.
        If RedoCommands.Count > 0 Then
            ClearRedoCommands()
        End If
    End Sub

    Public Sub ClearUndoCommands()
        UndoCommands.Clear()
    End Sub
    Public Sub ClearRedoCommands()
        RedoCommands.Clear()
    End Sub
    Public Sub ClearCommands()
        ClearUndoCommands()
        ClearRedoCommands()
    End Sub

    Public Sub Undo()
        ' An empty stack makes this call a no-op.
        If UndoCommands.Count > 0 Then
            Dim command As ICommand = UndoCommands.Pop
            command.Undo()
            RedoCommands.Push(command)
        End If
    End Sub
    Public Sub Redo()
        If RedoCommands.Count > 0 Then
            Dim command As ICommand = RedoCommands.Pop
            command.Redo()
            UndoCommands.Push(command)
        End If
    End Sub
End Class
End Namespace
