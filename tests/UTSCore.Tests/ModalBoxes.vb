Imports System.Reflection

''' <summary>
''' Closes each message box that opens while a test runs on this thread, and keeps its text, so
''' an unattended run never waits on one. A callback may act on the open windows first.
''' </summary>
Public Class ModalBoxes
    Implements IDisposable

    Private ReadOnly _timer As New Timer With {.Interval = 100}
    Public ReadOnly Messages As New List(Of String)
    Public Property OnBox As Action(Of String)

    Public Sub New()
        AddHandler _timer.Tick, AddressOf CloseBoxes
        _timer.Start()
    End Sub

    Private Sub CloseBoxes(sender As Object, e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name <> "MessageBoxForm" Then Continue For
            Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box).ToString()
            Messages.Add(text)
            OnBox?.Invoke(text)
            box.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
