' Declares the send-and-receive stages of a command, held in two independent shared
' auto-properties for test and controller commands; neither raises an event when it changes.
Namespace UTSModule.Test.StatusMonitor
    Public Class TestCommandStatusMonitor

        Public Enum TestCommandStatusEnum
            None

            WaitingToSend
            SendingFailure

            WaitingToReceive
            ReceiveTimeout
            ReceiveCompleted
        End Enum

        Public Shared Property TestCommandStatus As TestCommandStatusEnum


        Public Shared Property ControllerCommandStatus As TestCommandStatusEnum

    End Class


End Namespace
