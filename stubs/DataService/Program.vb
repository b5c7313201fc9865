Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq

''' <summary>
''' Stand-in for the data service the app reports to (it cannot be had here). It listens on
''' 127.0.0.1 (port from the first argument, 55533 by default), reads one JSON command a line and
''' answers each with a reply of the same CmdName and CmdStatus "Pass", ended by CRLF. Every
''' command is printed to the console.
''' </summary>
Module Program
    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 55533)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"DataService stand-in listening on 127.0.0.1:{port}")
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Call New Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim reader As New StreamReader(client.GetStream(), New UTF8Encoding(False))
            Dim line As String = reader.ReadLine()
            Do While line IsNot Nothing
                If line.Trim().Length > 0 Then
                    Console.WriteLine(line)
                    Dim command As JObject = JObject.Parse(line)
                    Dim reply As New JObject From {
                        {"CmdName", command("CmdName")},
                        {"CmdStatus", "Pass"},
                        {"CmdMsg", String.Empty}
                    }
                    Dim bytes = Encoding.UTF8.GetBytes(reply.ToString(Newtonsoft.Json.Formatting.None) & vbCrLf)
                    client.GetStream().Write(bytes, 0, bytes.Length)
                End If
                line = reader.ReadLine()
            Loop
        End Using
    End Sub
End Module
