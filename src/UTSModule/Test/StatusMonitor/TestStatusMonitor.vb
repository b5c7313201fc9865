' Holds the shared result state of a test, starting at WaitForTest, and raises TestStatusChanged
' when a different state is assigned. Assigning the current state does nothing, so setting
' TestFail twice notifies once; handlers receive a Nothing sender and read the new state from the
' args, which take it through their constructor.
Namespace UTSModule.Test.StatusMonitor
    Public Class TestStatusMonitor

        Public Enum TestStatusEnum
            WaitForTest
            Testing
            TestPass
            TestFail
            DeviceError
        End Enum


        Public Shared Event TestStatusChanged(ByVal sender As Object, ByVal e As TestStatusChangedEventArgs)

        Private Shared _testStatus As TestStatusEnum = TestStatusEnum.WaitForTest
        Public Shared Property TestStatus As TestStatusEnum
            Get
                Return _testStatus
            End Get
            Set(ByVal Value As TestStatusEnum)
                If _testStatus = Value Then Exit Property
                _testStatus = Value
                RaiseEvent TestStatusChanged(Nothing, New TestStatusChangedEventArgs(_testStatus))
            End Set
        End Property

    End Class

    Public Class TestStatusChangedEventArgs
        Inherits System.EventArgs
        Public Property Status As TestStatusMonitor.TestStatusEnum
        Public Sub New(ByVal testStatus As TestStatusMonitor.TestStatusEnum)
            Me.Status = testStatus
        End Sub

    End Class
End Namespace
