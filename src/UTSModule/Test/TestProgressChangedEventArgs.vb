' Event data holding a progress value, as a Double, in Percent.
Namespace UTSModule.Test
Public Class TestProgressChangedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal process As Double)
        Me.Percent = process

    End Sub

    Public Property Percent As Double


End Class
End Namespace
