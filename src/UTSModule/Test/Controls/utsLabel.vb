Imports System.Windows.Forms

Namespace UTSModule.Test.Controls
    ''' <summary>
    ''' A plain Label subclass that also keeps the display mode and its parameter set by Show_Tips.
    ''' </summary>
    Public Class utsLabel
        Inherits Label
        Public Property modePara As String
        Public Property dispMode As Integer
    End Class
End Namespace
