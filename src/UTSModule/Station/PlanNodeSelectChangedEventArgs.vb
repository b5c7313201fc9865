' Event data naming a selected plan row node, its line number and an action flag.
Namespace UTSModule.Station
    Public Class PlanNodeSelectChangedEventArgs
        Inherits EventArgs

        Public LineNumber As Integer

        Public LineActionEn As Boolean

        Public property Node As RowNode


    End Class
End Namespace
