' Two small event-argument classes carry test data: a RowNode when a test fails, and a TestResult
' when it ends.
Imports UTS_Core.UTSModule.Station

Namespace UTSModule.Test
Public Class TestFailEventArgs
    Public Sub New(ByVal node As RowNode)
        Me.Node = node
    End Sub
    Public Property Node As RowNode
End Class

Public Class TestEndEventArgs
    Inherits EventArgs
    Public Sub New(ByVal result As TestResult)
        Me.TestResult = result
    End Sub
    Public Property TestResult As TestResult
End Class
End Namespace
