' Sets both base FiledSuffix and FiledPrefix to the backtick, MySQL's identifier quote character.
Namespace Database.Mysql
    Public Class MysqlCmdHelper
        Inherits DbCmdHelper

        Public Sub New()
            MyBase.FiledSuffix = "`"c
            MyBase.FiledPrefix = "`"c
        End Sub

    End Class
End Namespace
