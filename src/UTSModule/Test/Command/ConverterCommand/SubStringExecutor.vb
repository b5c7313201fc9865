' Cuts a substring out of parameter 0, using parameter 1 as the zero-based start and optional
' parameter 2 as the length. A start or length that is not a whole number fails before any cut,
' and range errors from Substring become a failed result carrying the exception message.
Namespace UTSModule.Test.Command.ConverterCommand
''' <summary>
'''     输入值将会通过表达式计算为一个字符串
''' </summary>
Public Class SubStringExecutor
    Inherits TestCommandExecutor
    Private ReadOnly _exp As String

    Private ReadOnly _startString As String
    Private ReadOnly _stringLenght As String


    Public Sub New(command As TestCommand)
        MyBase.New(command)

        _exp = command.Parameter(0)
        _startString = command.Parameter(1)
        _stringLenght = command.Parameter(2)
    End Sub

    Public Overrides Function Execute() As TestCommandReturn

        ' Only empty text fails here; a whitespace-only source is cut like any other.
        If String.IsNullOrEmpty(_exp) Then
            CommandReturn.RecordValue = ""
            CommandReturn.ExecuteResultTipString = "源字符串不能为空"
            CommandReturn.ExecuteResult = False
            Return CommandReturn
        End If

        Dim startIndex As Integer
        ' Integer.TryParse is strict, so "" or "1.5" are rejected here rather than read as 0.
        If Not Integer.TryParse(_startString, startIndex) Then
            CommandReturn.RecordValue = ""
            CommandReturn.ExecuteResultTipString = "无效的起始位置"
            CommandReturn.ExecuteResult = False
            Return CommandReturn
        End If

        ' Example: source "ABCDEF" with start 2 and no length gives "CDEF"; with length 3 it gives
        ' "CDE".
        If String.IsNullOrWhiteSpace(_stringLenght) Then
            ' 未设定子字符长度时，截取指定开始位置之后的字符串.
            Try
                CommandReturn.RecordValue = _exp.Substring(startIndex)
                CommandReturn.ExecuteResultTipString = "获取的字符串结果为：" & CommandReturn.RecordValue
                CommandReturn.ExecuteResult = True
            Catch ex As Exception
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResultTipString = $"{ex.Message}"
                CommandReturn.ExecuteResult = False
            End Try
        Else

            Dim strLenght As Integer
            If Not Integer.TryParse(_stringLenght, strLenght) Then
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResultTipString = "无效的字符长度"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If

            Try
                ' A negative start, a start past the end, or a start plus length beyond the source
                ' makes Substring throw, and the Catch below handles it.
                CommandReturn.RecordValue = _exp.Substring(startIndex, strLenght)
                CommandReturn.ExecuteResultTipString = "获取的字符串结果为：" & CommandReturn.RecordValue
                CommandReturn.ExecuteResult = True
            Catch ex As Exception
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResultTipString = $"{ex.Message}"
                CommandReturn.ExecuteResult = False
            End Try
        End If
        Return CommandReturn
    End Function

End Class
End Namespace
