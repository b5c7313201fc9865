' Holds the RowNode for a pause; unlike its sibling classes it does not inherit EventArgs.
Imports UTS_Core.UTSModule.Station

Namespace UTSModule.Test
Public Class TestPauseEventArgs


    Public Sub New(ByVal node As RowNode)
        Me.Node = node

    End Sub

    Public Property Node As RowNode


End Class
End Namespace
