' Event data carrying an elapsed TimeSpan, set through the constructor.
Namespace UTSModule.Test
Public Class TestTimeEventArgs
    Inherits EventArgs

    Public Sub New(ByVal span As TimeSpan)
        Me.TimeElapsed = span
    End Sub

    Public Property TimeElapsed As TimeSpan


End Class
End Namespace
