' Carries one executed step's outcome: the recorded value, the limits plus a second range pair,
' the pass flag, a message and the duration. A new result starts as passing with empty text.
Namespace UTSModule.Test.Command
Public Class TestCommandReturn

    Property LowerLimit As String = String.Empty '测试批量给定
    Property UpperLimit As String = String.Empty
    Property LowerLimit_2 As String = String.Empty '测试批量给定
    Property UpperLimit_2 As String = String.Empty

    Property ExecuteResult As Boolean = True
    Property RecordValue As String = String.Empty
    Property ExecuteResultTipString As String = String.Empty
    Property StepTimeSpan As TimeSpan
End Class
 End Namespace
