Imports System.Windows.Forms
Imports UTS_Core.UTSModule.Test

Namespace UTSModule
''' <summary>
''' ShowForm receives a parent control to display in; RemoveForm takes no argument.
''' </summary>
Public Interface IUtsForm
    Sub ShowForm(parentControl As Control)
    Sub RemoveForm()
End Interface
End Namespace
