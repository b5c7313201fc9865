' Keeps a shared edit state for a station, None at start, and notifies subscribers through
' StationEditStatusChanged when it moves to a different value. Writing the current value is
' ignored, so marking Changed after several edits fires only on the first; the event carries a
' Nothing sender and the new state.
Namespace UTSModule.Test.StatusMonitor
    Public Class StationEditStatusMonitor
        Public Enum StationEditStatusEnum
            None
            Changed
            Saved
        End Enum

        Public Shared Event StationEditStatusChanged(ByVal sender As Object, ByVal e As StationEditStatusChangedEventArgs)

        Private Shared _stationEditStatus As StationEditStatusEnum = StationEditStatusEnum.None
        Public Shared Property StationEditStatus As StationEditStatusEnum
            Get
                Return _stationEditStatus
            End Get
            Set(ByVal Value As StationEditStatusEnum)
                If _stationEditStatus = Value Then Exit Property
                _stationEditStatus = Value
                RaiseEvent StationEditStatusChanged(Nothing, New StationEditStatusChangedEventArgs With {.Status = _stationEditStatus})
            End Set
        End Property


      
    End Class

    Public Class StationEditStatusChangedEventArgs
        Inherits System.EventArgs
        Public Property Status As StationEditStatusMonitor.StationEditStatusEnum
        
    End Class
End Namespace
