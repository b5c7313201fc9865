' Turns a space-separated list of hex bytes into a byte array and decodes a slice of it as UTF-8
' text with NUL characters removed. The start index and length of the slice come from parameters 1
' and 2.
Imports System.Text

Namespace UTSModule.Test.Command.ConverterCommand
Public Class GetUTF8StringExecutor
    Inherits TestCommandExecutor

    Private ReadOnly _hexString As String
    Private ReadOnly _startIndex As Integer
    Private ReadOnly _length As Integer


    Public Sub New(command As TestCommand)
        MyBase.New(command)
        _hexString = command.Parameter(0)
        ' CInt throws on non-numeric text, so a bad start or length fails while the executor is
        ' being constructed rather than in Execute.
        _startIndex = CInt(command.Parameter(1))
        _length = CInt(command.Parameter(2))
    End Sub

    Public Overrides Function Execute() As TestCommandReturn
        ' Repeated spaces yield no empty tokens, so the token count equals the byte count.
        Dim byteStringAy = _hexString.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If byteStringAy.Length = 0 Then
            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = "转换结果长度为0"
            CommandReturn.ExecuteResult = True
            Return CommandReturn
        End If

        Dim byteAy(byteStringAy.Length - 1) As Byte
        Try
            For index = 0 To byteStringAy.Length - 1
                ' Each token is read as a hex literal, and a token such as "1G", or one above FF,
                ' makes CByte throw and fails the whole conversion.
                byteAy(index) = CByte($"&H{byteStringAy(index)}")
            Next
        Catch ex As Exception
            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = "转换失败,数组数据转换为Hex数据失败。"
            CommandReturn.ExecuteResult = False
            Return CommandReturn
        End Try

        ' Example: four bytes with start 2 and length 3 need 5 bytes and fail, while start 1 and
        ' length 3 fit.
        If _startIndex + _length > byteAy.Length Then
            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = "转换失败,目标长度超过原数据长度"
            CommandReturn.ExecuteResult = False
        Else
            ' Removing Chr(0) drops zero padding bytes from the decoded text.
            CommandReturn.RecordValue = Encoding.UTF8.GetString(byteAy, _startIndex, _length).Replace(Chr(0), "")
            CommandReturn.ExecuteResultTipString = "获取的字符串结果为：" & CommandReturn.RecordValue
            CommandReturn.ExecuteResult = True
        End If
        Return CommandReturn
    End Function

End Class
End Namespace
