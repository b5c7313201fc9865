' Holds one test step's command type, name and ordered parameter values, copied from a RowNode. A
' null node yields an empty type and name and no parameters.
Imports UTS_Core.UTSModule.Station


Namespace UTSModule.Test.Command



Public Class TestCommand

    Property Type As String = String.Empty
    Property Name As String = String.Empty
    Property Parameter As List(Of String) = New List(Of String)

    Public Sub New()

    End Sub

    Public Sub New(node As RowNode)

        If IsNothing(node) Then

            Type = String.Empty
            Name = String.Empty

        Else
            Type = node.CommandType
            Name = node.Command
            For i = 0 To node.Parameters.Count - 1
                Parameter.Add(node.Parameters(i).Value)
            Next
        End If

    End Sub
End Class
End Namespace
