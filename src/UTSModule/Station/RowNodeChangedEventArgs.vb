' Event data for an edit to a row node, carrying the node, a second node named BeforeNode, and
' which field changed.
Namespace UTSModule.Station
    Public Class RowNodeChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' None is first, so it is the zero default of ChangeType.
        ''' </summary>
        Public Enum RowNodeChangeType

            None
            RowType
            Action
            SaveToDb
            RecordName
            Retry
            RetryInterval
            Label
            ControlType
            Description
            ErrorCode
            ErrorMessage
            CommandType
            Command
            Parameters
        End Enum

        Public Property Node As RowNode
        Public Property BeforeNode As RowNode
        Public Property ChangeType As RowNodeChangeType
    End Class
End Namespace
