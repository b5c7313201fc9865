''' <summary>
''' Declares Backward and Forward moves, with no parameters or result.
''' </summary>
Public Interface INavigation
    Sub Backward()
    Sub Forward()
End Interface
