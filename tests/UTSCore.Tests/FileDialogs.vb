Imports System.Reflection

''' <summary>
''' Answers each file or folder dialog that opens while a test runs on this thread with the next
''' of the given paths, as a user picking it would, so an unattended run never waits on one.
''' </summary>
Public Class FileDialogs
    Implements IDisposable

    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly _timer As New Timer With {.Interval = 100}
    Private ReadOnly _paths As Queue(Of String)
    Private _ticksSeen As Integer

    Public Sub New(ParamArray paths As String())
        _paths = New Queue(Of String)(paths)
        AddHandler _timer.Tick, AddressOf Answer
        _timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            If form.GetType().Name <> "DialogForm" OrElse Not form.Visible OrElse _paths.Count = 0 Then Continue For
            ' The dialog fills its file view on other threads: answering it before they are done
            ' makes them fail, so it waits a few ticks.
            _ticksSeen += 1
            If _ticksSeen < 5 Then Continue For
            _ticksSeen = 0
            Dim dialog = form.GetType().GetField("owner", Hidden).GetValue(form)
            If TypeOf dialog Is FileDialog Then
                GetType(FileDialog).GetField("fileNames", Hidden).SetValue(dialog, {_paths.Dequeue()})
                GetType(FileDialog).GetField("disable_form_closed_event", Hidden).SetValue(dialog, True)
            Else
                CType(dialog, FolderBrowserDialog).SelectedPath = _paths.Dequeue()
            End If
            form.DialogResult = DialogResult.OK
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
