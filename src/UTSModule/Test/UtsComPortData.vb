Namespace UTSModule.Test
    ''' <summary>
    ''' One line of the tester port: sender address, receiver address, command and parameters, all
    ''' joined by the separator, as "00:01:RTN:1:2".
    ''' </summary>
    Public Class UtsComPortData
        Public Property FromAddress As String
        Public Property ToAddress As String
        Public Property Command As String
        Public Property Params As List(Of String)

        Public Sub New()
            ' Every new message starts with the local address as sender, including messages built
            ' by ConvertFromString, which then overwrites it.
            FromAddress = DeviceAddress.LocalAddress()
            ToAddress = String.Empty
            Command = String.Empty
            Params = New List(Of String)
        End Sub

        ''' <summary>
        ''' An empty paramString sends no parameter.
        ''' </summary>
        Public Sub New(toAddress As String, command As String, paramString As String)
            Me.New()
            Me.ToAddress = toAddress
            Me.Command = command
            ' The whole paramString becomes one parameter even if it holds ':', so "1:2" is stored
            ' as one parameter but comes back as two after ToString and ConvertFromString.
            If Not String.IsNullOrEmpty(paramString) Then Params.Add(paramString)
        End Sub

        ''' <summary>
        ''' Fields go in the order from, to, command, then each parameter behind its own separator,
        ''' so an empty list gives exactly three fields and no trailing separator.
        ''' </summary>
        Shared Function ConvertToString(fromAddress As String, toAddress As String, command As String, params As List(Of String), separator As Char) As String
            Dim output As New System.Text.StringBuilder
            output.Append(fromAddress)
            output.Append(separator)
            output.Append(toAddress)
            output.Append(separator)
            output.Append(command)
            For Each param In params
                output.Append(separator)
                output.Append(param)
            Next
            Return output.ToString
        End Function

        ''' <summary>
        ''' Fewer than three fields throws.
        ''' </summary>
        Shared Function ConvertFromString(str As String, separator As Char) As UtsComPortData
            If String.IsNullOrWhiteSpace(str) Then Throw New Exception("UtsComPort ConvertFromString Invalid String!")
            ' Empty fields are kept, so "00:01:RTN:" parses into three fields plus one empty
            ' parameter.
            Dim parts = str.Split(separator)
            If parts.Length < 3 Then Throw New Exception($"UtsComPort ConvertFromString Invalid String:{str}")

            Dim data As New UtsComPortData
            data.FromAddress = parts(0)
            data.ToAddress = parts(1)
            data.Command = parts(2)
            For i = 3 To parts.Length - 1
                data.Params.Add(parts(i))
            Next
            Return data
        End Function

        Public Function ParamListToString() As String
            ' Parameters are always joined with ':', whatever separator was used when parsing.
            Return String.Join(":", Params)
        End Function

        Public Overrides Function ToString() As String
            Return ConvertToString(FromAddress, ToAddress, Command, Params, ":"c)
        End Function
    End Class
End Namespace
