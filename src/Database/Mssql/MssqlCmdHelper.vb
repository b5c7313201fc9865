' Configures the shared DbCmdHelper with square brackets as its FiledSuffix and FiledPrefix
' characters.
Namespace Database.Mssql
    Public Class MssqlCmdHelper
        Inherits DbCmdHelper

        Public Sub New()
            MyBase.FiledSuffix = "["c
            MyBase.FiledPrefix = "]"c
        End Sub
    End Class
End Namespace
