' Event data holding pass and fail counts for a test run.
Namespace UTSModule.Test
Public Class TestCountChangedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal pass As Integer, ByVal fail As Integer)
        Me.PassCount = pass
        Me.FailCount = fail
    End Sub

    Public Property PassCount As Integer
    Public Property FailCount As Integer

    ''' <summary>
    ''' Sum of both counts, for example 3 passes and 1 fail give 4.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return PassCount + FailCount
        End Get

    End Property


End Class
End Namespace
