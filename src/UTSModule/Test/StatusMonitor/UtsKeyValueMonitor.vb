' Turns key values written to UtsKeyValue into UtsKeyDown events. Unlike the other monitors, the
' setter fires on every non-None write, even when the value repeats, so writing Yes twice raises
' two events.
Namespace UTSModule.Test.StatusMonitor
    Public Class UtsKeyValueMonitor

        Public Enum UtsKeyValueEnum
            None = 1

            [Start] = 2
            Yes = 3
            No = 4

            StartLongPress = 5
            YesLongPress = 6
            NoLongPress = 7

            StartReleased = 8
            YesReleased = 9
            NoReleased = 10

        End Enum


        Public Shared Event UtsKeyDown(ByVal sender As Object, ByVal e As UtsKeyDownEventArgs)

        Private Shared _utsKeyValue As UtsKeyValueEnum = UtsKeyValueEnum.None
        Public Shared Property UtsKeyValue As UtsKeyValueEnum
            Get
                Return _utsKeyValue
            End Get
            Set(ByVal Value As UtsKeyValueEnum)
                ' The value is stored before the None check, so writing None clears the last key
                ' without raising an event.
                _utsKeyValue = Value
                If Value = UtsKeyValueEnum.None Then Exit Property
                RaiseEvent UtsKeyDown(Nothing, New UtsKeyDownEventArgs With {
                                          .KeyValue = _utsKeyValue
                                          })
            End Set
        End Property


    End Class

    Public Class UtsKeyDownEventArgs
        Inherits System.EventArgs
        Public Property KeyValue As UtsKeyValueMonitor.UtsKeyValueEnum
    End Class
End Namespace
