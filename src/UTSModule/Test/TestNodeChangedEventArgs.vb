' Event data carrying one RowNode, given to the constructor and publicly settable afterwards.
Imports UTS_Core.UTSModule.Station

Namespace UTSModule.Test
Public Class TestNodeChangedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal node As RowNode)
        Me.Node = node

    End Sub

    Public Property Node As RowNode


End Class
End Namespace
