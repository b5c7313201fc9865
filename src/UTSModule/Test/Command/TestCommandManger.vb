' Routes a TestCommand to the executor factory for its command type and resolves resource paths
' relative to the station packet directory. A command whose type matches none of the listed names
' throws an exception that carries the type.
Imports UTS_Core.UTSModule.Test.Command.ProcessCommand
Imports UTS_Core.UTSModule.Test.Command.SystemCommand
Imports UTS_Core.UTSModule.Test.Command.UtsComPortCommand
Imports UTS_Core.UTSModule.Test.Command.ComPortCommand
Imports UTS_Core.UTSModule.Test.Command.ConverterCommand

Namespace UTSModule.Test.Command
Public Class TestCommandManger
    Public Enum DealTypes
        [String]
        StringAndCrlf

        StringContain
        ByteString
        IntegerString
        DoubleString

        [Byte]
    End Enum


    Public Shared Function CreateExecutor(command As TestCommand) As TestCommandExecutor

        Select Case command.Type
            Case "System" : Return SystemCommandManger.CreateExecutor(command)
            Case "Process" : Return ProcessCommandManager.CreateExecutor(command)
            Case "ComPort" : Return ComPortCommandManager.CreateExecutor(command)
            Case "UtsComPort" : Return UtsComPortCommandManager.CreateExecutor(command)
            Case "Converter" : Return ConverterCommandManager.CreateExecutor(command)
            Case Else : Throw New Exception(String.Format("Unknown CommandType :{0}", command.Type))
        End Select

    End Function

    ''' <summary>
    ''' Blank paths and paths without a leading '/' or '\' are returned unchanged. A rooted path
    ''' gets UtsPath.StationPacketResourceDirPath prefixed by plain concatenation, so "/bin/a.hex"
    ''' becomes that directory followed by "/bin/a.hex".
    ''' </summary>
    Friend Shared Function ReplacePath(srcPath As String) As String

        If String.IsNullOrWhiteSpace(srcPath) Then
            Return srcPath
        End If
        If Not srcPath.StartsWith("/") AndAlso Not srcPath.StartsWith("\") Then
            Return srcPath
        End If
        Return String.Format("{0}{1}", UtsPath.StationPacketResourceDirPath, srcPath)
    End Function


End Class

End Namespace
