' Event data of the same shape as the completed-node arguments: a RowNode plus its
' TestCommandReturn, both publicly settable.
Imports UTS_Core.UTSModule.Station
Imports UTS_Core.UTSModule.Test.Command

Namespace UTSModule.Test
Public Class TestNodeResultChangedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal node As RowNode, ByVal testReturn As TestCommandReturn)
        Me.Node = node
        Me.TestReturn = testReturn
    End Sub

    Public Property Node As RowNode
    Public Property TestReturn As TestCommandReturn


End Class
End Namespace
