Imports System.Text

Namespace UTSModule.Station
Public Class StationPacketImprint

    Public Sub New()
        Imprints = New Generic.List(Of String)
    End Sub

    Public Sub New(ByVal imprintString As String)
        ' CR is removed, so a CRLF line such as "abc" & vbCrLf splits into "abc" and an empty
        ' last entry.
        imprintString = imprintString.Replace(Chr(13), String.Empty)
        Imprints = imprintString.Split(Chr(10)).ToList
    End Sub

    Public Property FileName As String
    Public Property Creator As String
    Public Property Imprints As Generic.List(Of String)

    Public Overrides Function ToString() As String
        Dim value As New StringBuilder

        ' Entries are joined by CRLF: the one after the last is dropped, so the text they were
        ' split from comes back as it was.
        For Each Imprint In Imprints
            value.Append(String.Format("{0}{1}", Imprint, vbCrLf))
        Next
        If value.Length > 0 Then value.Length -= vbCrLf.Length

        Return value.ToString()
    End Function
End Class
End Namespace
