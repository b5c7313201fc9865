' Wraps a TcpClient for exchanging UTF-8 text with one host and port. Open connects only when the
' IsOpen flag is clear, and Close or Dispose releases the client and clears the flag.
' WriteJsonString sends a string's bytes, and ReadJsonString polls the socket until the text ends
' with CRLF or the timeout passes. Open must be called before reading or writing, because
' _tcpClient is Nothing until then.
Imports System.Net.Sockets
Imports System.Text

Namespace UTSModule.Service
    Public Class AutsTcpClient
        Implements IDisposable
        Private _tcpClient As TcpClient
        Private _tcpOpen As Boolean

        Private ReadOnly _hostName As String
        Private ReadOnly _hostPort As Integer

        Public Sub New(hostName As String, port As Integer)
            _hostName = hostName
            _hostPort = port
            _tcpOpen = False
        End Sub
        Public ReadOnly Property IsOpen As Boolean
            Get
                Return _tcpOpen
            End Get
        End Property
        Public Sub Open()
            If _tcpOpen Then Return
            ' The TcpClient constructor connects at once, so a failed connection throws here and
            ' the flag stays False.
            _tcpClient = New TcpClient(_hostName, _hostPort)
            _tcpOpen = True
        End Sub
        Public Sub Close()
            If Not _tcpOpen Then Return
            Call _tcpClient.Close()
            Call _tcpClient.Dispose()
            _tcpOpen = False
        End Sub

        Public Sub WriteJsonString(jsonString As String)
            Dim msg = Encoding.UTF8.GetBytes(jsonString)
            _tcpClient.GetStream().Write(msg, 0, msg.Length)
        End Sub
        ''' <summary>
        ''' Busy-polls Available rather than blocking on the stream. The timeout is in milliseconds.
        ''' On timeout, it returns whatever arrived so far, or an empty string if nothing did.
        ''' </summary>
        Public Function ReadJsonString(Optional timeout As Integer = 1000) As String
            Dim jsonString As New StringBuilder
            ' The decoder keeps a character split across two reads until its last bytes arrive.
            Dim decoder As Decoder = Encoding.UTF8.GetDecoder()
            Dim timeStart As Date = Now
            Do While (Now - timeStart).TotalMilliseconds < timeout
                If _tcpClient.Available > 0 Then
                    Dim total = _tcpClient.Available
                    Dim msg(total - 1) As Byte
                    Dim count = _tcpClient.GetStream().Read(msg, 0, total)
                    Dim chars(decoder.GetCharCount(msg, 0, count) - 1) As Char
                    decoder.GetChars(msg, 0, count, chars, 0)
                    jsonString.Append(chars)
                    ' The check runs on the whole buffer after each chunk, so CRLF is detected
                    ' even when it arrives split across reads.
                    If jsonString.ToString.EndsWith(vbCrLf) Then Exit Do
                End If
            Loop
            Return jsonString.ToString
        End Function

        ''' <summary>
        ''' Reports the socket's last known state, which can differ from IsOpen once the peer has
        ''' disconnected.
        ''' </summary>
        Public Function Connected() As Boolean
            If _tcpClient Is Nothing Then Return False
            If _tcpClient.Client Is Nothing Then Return False
            Return _tcpClient.Connected
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If IsOpen Then Call Close()
        End Sub
    End Class
End Namespace
