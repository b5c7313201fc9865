' Base class for command executors. The constructor stores the TestCommand and creates a fresh
' TestCommandReturn, a subclass's Execute fills that return, and the ITestExecutor getters read it
' back. Before Execute runs, the getters report whatever the subclass constructor set, which by
' default is a passing result and empty strings.
Namespace UTSModule.Test.Command
Public MustInherit Class TestCommandExecutor
    Implements ITestExecutor

    ReadOnly Property TestCommand As TestCommand
    Protected Property CommandReturn As TestCommandReturn
    Public MustOverride Function Execute() As TestCommandReturn Implements ITestExecutor.Execute

    Property IsRetry As Boolean

    Public Sub New(command As TestCommand)
        TestCommand = command
        CommandReturn = New TestCommandReturn
    End Sub

    Public Function GetResult() As Boolean Implements ITestExecutor.GetResult
        Return CommandReturn.ExecuteResult
    End Function

    Public Function GetRecordValue() As String Implements ITestExecutor.GetRecordValue
        Return CommandReturn.RecordValue
    End Function

    Public Function GetLowerLimit() As String Implements ITestExecutor.GetLowerLimit
        Return CommandReturn.LowerLimit
    End Function

    Public Function GetUpperLimit() As String Implements ITestExecutor.GetUpperLimit
        Return CommandReturn.UpperLimit
    End Function
End Class
End Namespace
