Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Login

''' <summary>
''' The login comes first; only an OK result opens the main window.
''' </summary>
Public Module Program
    Public Sub Main()
        Application.EnableVisualStyles()
        Using login As New LoginForm
            If login.ShowDialog() <> DialogResult.OK Then Return
            UtsAppForm.CreateSingleton().ShowPages(login.UserLoginInfo)
        End Using
        Application.Run(UtsAppForm.CreateSingleton())
    End Sub
End Module
