Namespace UTSModule
''' <summary>
''' Values the installer keeps in the registry under HKEY_CURRENT_USER\Software\UTS.
''' </summary>
Public Class UtsRegistry
    Private Const KeyPath As String = "HKEY_CURRENT_USER\Software\UTS"

    Public Shared ReadOnly Property LicenseFilePath As String
        Get
            Return If(My.Computer.Registry.GetValue(KeyPath, "LicenseFilePath", Nothing), $"{UtsPath.SystemDirPath()}\UTS.lic").ToString()
        End Get
    End Property

    ''' <summary>
    ''' The index of this app on the data service, -1 when it is not set.
    ''' </summary>
    Public Shared ReadOnly Property DataServiceIndex As String
        Get
            Return If(My.Computer.Registry.GetValue(KeyPath, "DataServiceIndex", Nothing), "-1").ToString()
        End Get
    End Property
End Class
End Namespace
