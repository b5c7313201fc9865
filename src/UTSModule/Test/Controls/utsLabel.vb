Imports System.Windows.Forms

Namespace UTSModule.Test.Controls
    ''' <summary>
    ''' A plain Label subclass that adds no members of its own.
    ''' </summary>
    Public Class utsLabel
        Inherits Label
    End Class
End Namespace
