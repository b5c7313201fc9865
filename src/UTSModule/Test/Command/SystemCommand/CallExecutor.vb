' Runs another module of the station's plan as a sub-call and passes it local variables. Parameter
' 0 names the module, and parameters 1 and 2 are colon-separated lists of variable names and
' values paired by position. For example, "a:b" with "1:2" gives a=1 and b=2.
Namespace UTSModule.Test.Command.SystemCommand
Public Class CallExecutor
    Inherits TestCommandExecutor

    Private ReadOnly _moduleName As String
    ReadOnly _localVariable As New Dictionary(Of String, String)

    Public Sub New(command As TestCommand)
        MyBase.New(command)
        _moduleName = command.Parameter(0)

        ' Fewer values than names throws on the index, extra values are ignored, and a repeated
        ' name makes Dictionary.Add throw, all during construction.
        Dim variables = command.Parameter(1).Split(":"c)
        Dim values = command.Parameter(2).Split(":"c)
        For index = 0 To variables.Count - 1
            _localVariable.Add(variables(index), values(index))
        Next
    End Sub

    Public Overrides Function Execute() As TestCommandReturn
        Dim tStation As UtsTester = UtsTester.CreateTester()
        Dim rowNode As Station.RowNode = tStation.GetModule(_moduleName)
        ' An unknown module name fails the command without running anything.
        If rowNode Is Nothing Then
            CommandReturn.ExecuteResult = False
            CommandReturn.RecordValue = String.Empty
            CommandReturn.ExecuteResultTipString = $"未查询到[{_moduleName}]模块存在"
            Return CommandReturn
        End If

        ' The retry flag is passed to the module's row before it runs.
        rowNode.IsRetry = IsRetry
        Dim result = tStation.ExecutePlan(rowNode, _localVariable)
        CommandReturn.ExecuteResult = result.ExecuteResult
        ' Only the called module's pass or fail and its tip are kept; the record stays empty.
        CommandReturn.RecordValue = String.Empty
        CommandReturn.ExecuteResultTipString = result.ExecuteResultTipString
        Return CommandReturn
    End Function

End Class
End Namespace
