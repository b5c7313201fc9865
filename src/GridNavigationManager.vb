''' <summary>
''' The back and forward history of grid selections. Each entry is a move already made; Backward
''' replays one back and makes it available to Forward, and the other way round.
''' </summary>
Public Module GridNavigationManager
    Private Property BackwardNavigations As New Stack(Of INavigation)
    Private Property ForwardNavigations As New Stack(Of INavigation)
    Private _isRunning As Boolean = False

    ''' <summary>
    ''' Records a move that was already made. The forward history stays until RemoveForward.
    ''' </summary>
    Public Sub Append(ByVal navigation As INavigation)
        BackwardNavigations.Push(navigation)
    End Sub

    ''' <summary>
    ''' True only while Backward or Forward replays a move, so the selection it causes is not
    ''' recorded again.
    ''' </summary>
    Public ReadOnly Property IsRunning As Boolean
        Get
            Return _isRunning
        End Get
    End Property

    Public Function CanBackward() As Boolean
        Return BackwardNavigations.Count > 0
    End Function

    Public Function CanForward() As Boolean
        Return ForwardNavigations.Count > 0
    End Function

    Public Sub RemoveForward()
        ForwardNavigations.Clear()
    End Sub

    Public Sub Clear()
        BackwardNavigations.Clear()
        ForwardNavigations.Clear()
    End Sub

    Public Sub Backward()
        If Not BackwardNavigations.Count > 0 Then Return

        _isRunning = True
        Dim navigation As INavigation = BackwardNavigations.Pop()
        navigation.Backward()
        ForwardNavigations.Push(navigation)
        _isRunning = False
    End Sub

    Public Sub Forward()
        If Not ForwardNavigations.Count > 0 Then Return

        _isRunning = True
        Dim navigation As INavigation = ForwardNavigations.Pop()
        navigation.Forward()
        BackwardNavigations.Push(navigation)
        _isRunning = False
    End Sub
End Module
