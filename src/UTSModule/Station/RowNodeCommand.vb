' Wraps edits to a RowNode tree as commands for the undo manager. RowNodeCommand2 stores the
' parent node, the child node, an index and a change kind, and its Redo and Undo branch on that
' kind. For adds and removals, Redo records the child's RowIndex so that Undo can reinsert it at
' the same position or take it out again. Each move is reversed by the opposite move. Execute just
' calls Redo, so the first run and a replay take the same path.
Imports UTS_Core.Undo
Imports UTS_Core.UTSModule.Station

Namespace UTSModule.Station
Public Class RowNodeCommand
    Implements Undo.ICommand
    Private ReadOnly _row As Integer
    Private ReadOnly _rowNode As RowNode
    Public Sub New(rowNode As RowNode, row As Integer, redoString As String)
        _row = row
        _rowNode = rowNode
    End Sub


    Public Sub Redo() Implements Undo.ICommand.Redo

    End Sub

    Public Sub Undo() Implements Undo.ICommand.Undo

    End Sub

    Public Sub Execute() Implements Undo.ICommand.Execute
        Redo()
    End Sub
End Class

Public Class RowNodeCommand2
    Implements Undo.ICommand

    Private _parentNode As RowNode
    Private _rowNode As RowNode
    Private _index As Integer
    ''' <summary>
    ''' Redo overwrites _index for Add and every removal kind, so the index passed to the
    ''' constructor only matters for Insert.
    ''' </summary>
    Private _type As ChangeType

    Public Enum ChangeType
        Add
        Remove
        Insert

        RemoveChildAt
        RemoveChildNode

        MoveUp
        MoveDown
        MoveLeft
        MoveRight
        TextChanged
    End Enum
    Public Sub New(parentNode As RowNode, rowNode As RowNode, type As ChangeType, Optional index As Integer = 0)
        _parentNode = parentNode
        _rowNode = rowNode
        _index = index
        _type = type
    End Sub

    ''' <summary>
    ''' Redo and Undo must be exact inverses, because the manager alternates them on the same
    ''' instance.
    ''' </summary>
    Public Sub Execute() Implements Undo.ICommand.Execute
        Redo()
    End Sub

    Public Sub Redo() Implements Undo.ICommand.Redo
        Select Case _type
            Case ChangeType.Add
                _parentNode.AddNode(_rowNode)
                ' The index is read after adding, so it holds the position where the node actually
                ' landed.
                _index = _rowNode.RowIndex
            Case ChangeType.Insert
                _parentNode.InsertNode(_index, _rowNode)
            Case ChangeType.Remove
                ' The index is read before the node is detached, while RowIndex still gives its
                ' old position. For example, removing the child at RowIndex 2 stores 2, and Undo
                ' then calls InsertNode(2, node).
                _index = _rowNode.RowIndex
                _parentNode.RemoveChildNode(_rowNode)
            Case ChangeType.RemoveChildAt
                _index = _rowNode.RowIndex
                _parentNode.RemoveChildAt(_index)
            Case ChangeType.RemoveChildNode
                _index = _rowNode.RowIndex
                _parentNode.RemoveChildNode(_rowNode)

            Case ChangeType.MoveUp
                _rowNode.MoveUp()
            Case ChangeType.MoveDown
                _rowNode.MoveDown()
            Case ChangeType.MoveLeft
                _rowNode.MoveLeft()
            Case ChangeType.MoveRight
                _rowNode.MoveRight()
            Case ChangeType.TextChanged

        End Select
    End Sub

    Public Sub Undo() Implements Undo.ICommand.Undo
        Select Case _type
            Case ChangeType.Add
                _parentNode.RemoveChildNode(_rowNode)
            Case ChangeType.Insert
                ' This assumes the inserted node still sits at _index, which holds when commands
                ' are undone in stack order.
                _parentNode.RemoveChildAt(_index)
            Case ChangeType.Remove
                _parentNode.InsertNode(_index, _rowNode)
            Case ChangeType.RemoveChildAt
                _parentNode.InsertNode(_index, _rowNode)
            Case ChangeType.RemoveChildNode
                _parentNode.InsertNode(_index, _rowNode)

            Case ChangeType.MoveUp
                _rowNode.MoveDown()
            Case ChangeType.MoveDown
                _rowNode.MoveUp()
            Case ChangeType.MoveLeft
                _rowNode.MoveRight()
            Case ChangeType.MoveRight
                _rowNode.MoveLeft()
            Case ChangeType.TextChanged

        End Select
    End Sub
End Class

End Namespace
