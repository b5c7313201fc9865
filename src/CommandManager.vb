''' <summary>
''' Keeps app-wide undo and redo histories as two stacks of ICommand. RunCommand or AddUndoCommand
''' records a command. Undo and Redo pop the top command from one stack, call its Undo or Redo, and
''' push it onto the other stack.
''' </summary>
Public Module CommandManager
    Private Property UndoCommands As New Stack(Of ICommand)
    Private Property RedoCommands As New Stack(Of ICommand)
    Private _isRunning As Boolean = False
    Public Sub RunCommand(ByVal command As ICommand)
        command.Redo()
        ' The command is recorded only after its Redo returns, so a command that throws is never
        ' put on the undo stack.
        AddUndoCommand(command)
    End Sub

    ''' <summary>
    ''' True only while Undo or Redo is running a command; RunCommand leaves it False.
    ''' </summary>
    Public ReadOnly Property IsRuning As Boolean
        Get
            Return _isRunning
        End Get
    End Property

    Public Function CanUndo() As Boolean
        Return UndoCommands.Count > 0
    End Function

    Public Function CanRedo() As Boolean
        Return RedoCommands.Count > 0
    End Function

    Public Sub AddUndoCommand(ByVal command As ICommand)
        UndoCommands.Push(command)
        ' Recording any new command discards the whole redo history.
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
        If Not UndoCommands.Count > 0 Then Return

        _isRunning = True
        ' The command is popped before its Undo runs, so if Undo throws it ends up on neither
        ' stack; the Finally still resets the flag.
        Dim cmd As ICommand = UndoCommands.Pop()
        Try
            cmd.Undo()
            RedoCommands.Push(cmd)
        Finally
            _isRunning = False
        End Try
    End Sub

    Public Sub Redo()
        If Not RedoCommands.Count > 0 Then Return

        _isRunning = True
        Dim cmd As ICommand = RedoCommands.Pop()
        Try
            cmd.Redo()
            UndoCommands.Push(cmd)
        Finally
            _isRunning = False
        End Try
    End Sub
End Module
