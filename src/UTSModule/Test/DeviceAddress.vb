Namespace UTSModule.Test
    ''' <summary>
    ''' Holds two fixed two-character address strings as shared read-only fields, with a helper that
    ''' returns the local one.
    ''' </summary>
    Public Class DeviceAddress

        Public Shared ReadOnly WindowAddress As String = "00"
        ''' <summary>
        ''' Nothing in this class returns this value; callers must read it directly.
        ''' </summary>
        Public Shared ReadOnly UtsHw03Address As String = "01"

        ''' <summary>
        ''' Always returns WindowAddress, never UtsHw03Address.
        ''' </summary>
        Public Shared Function LocalAddress() As String
            Return WindowAddress
        End Function

    End Class


End Namespace
