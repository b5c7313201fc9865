' Tracks a shared database synchronization state, starting at Completed, and raises
' DatabaseSyncStatusChanged when a different value is assigned. The setter drops writes equal to
' the current value, so a handler is notified once per transition, with a Nothing sender and the
' new state passed through the args constructor.
Namespace UTSModule.Test.StatusMonitor
    Public Class DatabaseStatusMonitor
        Public Enum DatabaseSyncStatusEnum
            Unknown
            UnCompleted
            Completed
        End Enum

        Public Shared Event DatabaseSyncStatusChanged(ByVal sender As Object, ByVal e As DatabaseStatusChangedEventArgs)

        Private Shared _dbSyncStatus As DatabaseSyncStatusEnum = DatabaseSyncStatusEnum.Completed
        Public Shared Property DatabaseSyncStatus As DatabaseSyncStatusEnum
            Get
                Return _dbSyncStatus
            End Get
            Set(ByVal Value As DatabaseSyncStatusEnum)
                If _dbSyncStatus = Value Then Exit Property
                _dbSyncStatus = Value
                RaiseEvent DatabaseSyncStatusChanged(Nothing, New DatabaseStatusChangedEventArgs(_dbSyncStatus))
            End Set
        End Property


      
    End Class

    Public Class DatabaseStatusChangedEventArgs
        Inherits System.EventArgs
        Public Property Status As DatabaseStatusMonitor.DatabaseSyncStatusEnum
        ''' <summary>
        ''' Status is set here at construction, and the monitor builds its args only through this
        ''' constructor.
        ''' </summary>
        Public Sub New(ByVal dbStatus As DatabaseStatusMonitor.DatabaseSyncStatusEnum)
            Status = dbStatus
        End Sub

    End Class
End Namespace
