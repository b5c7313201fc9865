' Dialog that asks for a test project name and, on OK, hands the name back through ProjectName.
Namespace UTSModule.Project
Public Class DlgCreateProject
    Property ProjectName As String
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Blank or whitespace-only input shows a warning and keeps the dialog open.
        If String.IsNullOrWhiteSpace(CboProjectName.Text) Then
            MsgBox("请输入合法测试项目名称!")
        Else
            ProjectName = CboProjectName.Text
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
End Namespace
