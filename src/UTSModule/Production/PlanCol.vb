' Describes one plan column by name, type and description, with a case-insensitive name
' comparison.
Namespace UTSModule.Production
Public Class PlanCol
    Public Property ColName As String
    Public Property ColType As String
    Public Property ColDesc As String

    Public Sub New(name As String, type As String, desc As String)
        ColName = name
        ColType = type
        ColDesc = desc
    End Sub

    ''' <summary>
    ''' Uses String.Compare with ignoreCase True, so "Sn" matches "SN".
    ''' </summary>
    Public Function NameEqual(name As String) As Boolean
        If String.Compare(ColName, name, True) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class

End Namespace
