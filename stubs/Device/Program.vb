Imports System.IO
Imports System.Text

''' <summary>
''' Stand-in for a device on the tester's serial port (none can be had here). It opens its end of
''' a virtual cable (the first argument, e.g. $PTY_B) as a file and answers each line it reads,
''' ended by CRLF:
''' - a UTS com-port message "from:to:command:params" addressed to this device (the second
'''   argument, "01" by default) is answered "to:from:command:params": back to its sender, with
'''   the same command and the request's parameters as its values. A message for another address
'''   gets no answer, as on a bus;
''' - any other line (fewer than three ':' fields) is answered by its echo.
''' Every line read is printed to the console.
''' </summary>
Module Program
    Sub Main(args As String())
        Dim address As String = If(args.Length > 1, args(1), "01")
        Using reader As New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1),
              writer As New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 1)
            Console.WriteLine($"Device stand-in on {args(0)}, address {address}")
            Dim line As New List(Of Byte)
            Dim buffer(255) As Byte
            Do
                Dim count = reader.Read(buffer, 0, buffer.Length)
                If count = 0 Then Exit Do
                For i = 0 To count - 1
                    If buffer(i) <> &HA Then
                        line.Add(buffer(i))
                        Continue For
                    End If
                    Dim text = Encoding.UTF8.GetString(line.ToArray()).TrimEnd(ControlChars.Cr)
                    line.Clear()
                    Console.WriteLine(text)
                    Dim reply = Answer(text, address)
                    If reply Is Nothing Then Continue For
                    Dim bytes = Encoding.UTF8.GetBytes(reply & vbCrLf)
                    writer.Write(bytes, 0, bytes.Length)
                    writer.Flush()
                Next
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' The reply to one line, or Nothing when the line is a message for another address.
    ''' </summary>
    Private Function Answer(text As String, address As String) As String
        Dim parts = text.Split(":"c)
        If parts.Length < 3 Then Return text
        If parts(1) <> address Then Return Nothing
        parts(1) = parts(0)
        parts(0) = address
        Return String.Join(":", parts)
    End Function
End Module
