' Modal dialog where the user picks a load mode and a project. The mode box's index stands for the
' InitializeModeEnum value in LoadMode; changing it refills the project list, and OK hands the
' chosen name back through ProjectName.
Imports UTS_Core.EnumExtend

Namespace UTSModule.Project
Public Class DlgLoadProject

    ''' <summary>
    ''' 加载模式
    ''' </summary>
    Public Property LoadMode As ProjectInfo.InitializeModeEnum = ProjectInfo.InitializeModeEnum.RemoteDatabaseLoad

    Public Property ProjectName As String

#Region "Form Control Functions"

    ''' <summary>
    ''' 更新项目列表
    ''' </summary>
    Private Sub UpdateProjectCombobox()
        CboProjectName.Items.Clear()
        CboProjectName.Items.AddRange(ProjectInfo.LoadProjectList(LoadMode))
        If CboProjectName.Items.Count > 0 Then
            ' An empty list leaves nothing selected.
            CboProjectName.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' 项目列表
    ''' </summary>
    Private Sub DlgLoadProject_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = "加载项目"

        CboLoadProjectMode.Items.Clear()

        CboLoadProjectMode.Items.AddRange(EnumExtender.GetEnumAllDesc(GetType(ProjectInfo.InitializeModeEnum)))

        ' The index doubles as the enum value, so this relies on the descriptions lining up with
        ' the enum's numbers.
        CboLoadProjectMode.SelectedIndex = LoadMode

        ' Called directly, since the change event this assignment may raise exits early.
        UpdateProjectCombobox()
    End Sub

    ''' <summary>
    ''' 确定按钮加载组态
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Text is empty when no project exists.
        ProjectName = CboProjectName.Text
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' 取消按钮取消加载组态
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' 选择下拉框更改加载方式
    ''' </summary>
    Private Sub CboLoadProjectMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboLoadProjectMode.SelectedIndexChanged

        ' Skips reloading when nothing changed, e.g. during form load.
        If LoadMode = CboLoadProjectMode.SelectedIndex Then
            Exit Sub
        End If

        ' Index 1 becomes "1", which parses to the member whose value is 1.
        LoadMode = [Enum].Parse(GetType(ProjectInfo.InitializeModeEnum), CboLoadProjectMode.SelectedIndex.ToString())

        UpdateProjectCombobox()
    End Sub
#End Region

End Class
End Namespace
