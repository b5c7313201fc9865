' Holds two shared connection states, one for a general serial port and one for a controller port,
' and announces each change through that class's own shared event. Callers assign ComportStatus;
' the setter ignores a write of the current value, otherwise stores the new value and raises the
' event with a Nothing sender and the new status in the args. Both classes start at UnConnected
' and share one enum and one args type.
Namespace UTSModule.Test.StatusMonitor
    Public Class ComportStatusMonitor

        Public Enum ComPortConnectStatusEnum
            Connected
            Connecting
            UnConnected
        End Enum


        Public Shared Event ComportStatusChanged(ByVal sender As Object, ByVal e As ComportStatusChangedEventArgs)

        Private Shared _comportStatus As ComPortConnectStatusEnum = ComPortConnectStatusEnum.UnConnected
        Public Shared Property ComportStatus As ComPortConnectStatusEnum
            Get
                Return _comportStatus
            End Get
            Set(ByVal Value As ComPortConnectStatusEnum)
                ' Repeated writes of the same value raise nothing, so handlers see only real
                ' transitions: setting Connected twice fires once.
                If _comportStatus = Value Then Exit Property
                _comportStatus = Value
                RaiseEvent ComportStatusChanged(Nothing, New ComportStatusChangedEventArgs With {.Status = _comportStatus})
            End Set
        End Property

    End Class

    Public Class ControllerComPortStatusMonitor
        Public Shared Event ComportStatusChanged(ByVal sender As Object, ByVal e As ComportStatusChangedEventArgs)

        ''' <summary>
        ''' Separate from ComportStatusMonitor's field, so the two ports change and notify
        ''' independently.
        ''' </summary>
        Private Shared _comportStatus As ComportStatusMonitor.ComPortConnectStatusEnum = ComportStatusMonitor.ComPortConnectStatusEnum.UnConnected
        Public Shared Property ComportStatus As ComportStatusMonitor.ComPortConnectStatusEnum
            Get
                Return _comportStatus
            End Get
            Set(ByVal Value As ComportStatusMonitor.ComPortConnectStatusEnum)
                If _comportStatus = Value Then Exit Property
                _comportStatus = Value
                RaiseEvent ComportStatusChanged(Nothing, New ComportStatusChangedEventArgs With {.Status = _comportStatus})
            End Set
        End Property
    End Class

    Public Class ComportStatusChangedEventArgs
        Inherits System.EventArgs
        Public Property Status As ComportStatusMonitor.ComPortConnectStatusEnum

    End Class
End Namespace
