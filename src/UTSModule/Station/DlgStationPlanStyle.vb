' Edits the display style that RowNode.NodeStyles keeps for each row type. On load, the type combo
' is filled and selected, and the selected type's style is copied into the sample labels, the
' preview and the checklist. The font, icon and background buttons change only these controls. OK
' copies the controls back into the style for the current RowType. Cancel closes without writing,
' and changing the combo reloads the controls, so unsaved edits for the previous type are lost.
Namespace UTSModule.Station
Public Class DlgStationPlanStyle


    ''' <summary>
    ''' Reads the checklist by position, so indices 0 to 10 must follow the order in which
    ''' UpdateFormByType adds the items.
    ''' </summary>
    Private Sub UpdateStyleByForm()
        Dim s As RowNodeStyle = RowNode.NodeStyles(RowType)
        s.NodeFont = LblPriview.Font
        s.NodeForeColor = LblPriview.ForeColor
        s.NodeImage = LblPriview.Image
        s.NodeBackColor = LblPriview.BackColor
        s.ShowRowType = CheckedListBox1.GetItemChecked(0)
        s.ShowLabel = CheckedListBox1.GetItemChecked(1)
        s.ShowDescription = CheckedListBox1.GetItemChecked(2)
        s.ShowAction = CheckedListBox1.GetItemChecked(3)
        s.ShowRecord = CheckedListBox1.GetItemChecked(4)
        s.ShowRetry = CheckedListBox1.GetItemChecked(5)
        s.ShowRetryInterval = CheckedListBox1.GetItemChecked(6)
        s.ShowErrorCode = CheckedListBox1.GetItemChecked(7)
        s.ShowErrorMessage = CheckedListBox1.GetItemChecked(8)
        s.ShowCommand = CheckedListBox1.GetItemChecked(9)
        s.ShowParameter = CheckedListBox1.GetItemChecked(10)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        UpdateStyleByForm()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Chooses which entry of RowNode.NodeStyles is loaded into the form and which one OK
    ''' overwrites.
    ''' </summary>
    Property RowType As RowNode.RowTypeEnum


    Private Sub BtnFont_Click(sender As Object, e As EventArgs) Handles BtnFont.Click
        ' The dialog starts from the preview's current font and colour. On OK, both the font
        ' sample and the preview take the chosen values.
        Using d As FontDialog = New FontDialog
            d.ShowColor = True
            d.Color = LblPriview.ForeColor
            d.Font = LblPriview.Font
            If d.ShowDialog = Windows.Forms.DialogResult.OK Then
                LblFont.ForeColor = d.Color
                LblFont.Font = d.Font
                LblPriview.ForeColor = d.Color
                LblPriview.Font = d.Font
            End If
        End Using
    End Sub

    Private Sub BtnIcon_Click(sender As Object, e As EventArgs) Handles BtnIcon.Click
        Using d As OpenFileDialog = New OpenFileDialog()
            d.Title = "选择图像"
            d.Multiselect = False
            d.Filter = "(*.jpg,*.png,*.jpeg,*.bmp,*.gif)|*.jpg;*.png;*.jpeg;*.bmp;*.gif|All files(*.*)|*.*"
            If d.ShowDialog = Windows.Forms.DialogResult.OK Then
                Try
                    ' Each label gets its own Bitmap from the file. A file that cannot be decoded
                    ' throws here and is reported in the message box.
                    LblIcon.Image = New Bitmap(d.FileName)
                    LblPriview.Image = New Bitmap(d.FileName)
                Catch ex As Exception
                    MsgBox($"加载图像错误,{ex.Message}")
                End Try
            End If
        End Using
    End Sub

    Private Sub BtnBackground_Click(sender As Object, e As EventArgs) Handles BtnBackground.Click
        Using d As ColorDialog = New ColorDialog
            d.Color = LblBackground.BackColor
            If d.ShowDialog = Windows.Forms.DialogResult.OK Then
                LblBackground.BackColor = d.Color
                LblPriview.BackColor = d.Color
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The checklist is cleared and rebuilt on every call, so each item's checked state comes from
    ''' the chosen type's style.
    ''' </summary>
    Private Sub UpdateFormByType(type As RowNode.RowTypeEnum)
        Dim s As RowNodeStyle = RowNode.NodeStyles(type)

        LblFont.Font = s.NodeFont
        LblFont.ForeColor = s.NodeForeColor
        LblIcon.Image = s.NodeImage
        LblBackground.BackColor = s.NodeBackColor

        LblPriview.Font = s.NodeFont
        LblPriview.ForeColor = s.NodeForeColor
        LblPriview.Image = s.NodeImage
        LblPriview.BackColor = s.NodeBackColor

        CheckedListBox1.Items.Clear()
        CheckedListBox1.Items.Add("ShowRowType", s.ShowRowType)
        CheckedListBox1.Items.Add("ShowLabel", s.ShowLabel)
        CheckedListBox1.Items.Add("ShowDescription", s.ShowDescription)
        CheckedListBox1.Items.Add("ShowAction", s.ShowAction)
        CheckedListBox1.Items.Add("ShowRecord", s.ShowRecord)
        CheckedListBox1.Items.Add("ShowRetry", s.ShowRetry)
        CheckedListBox1.Items.Add("ShowRetryInterval", s.ShowRetryInterval)
        CheckedListBox1.Items.Add("ShowErrorCode", s.ShowErrorCode)
        CheckedListBox1.Items.Add("ShowErrorMessage", s.ShowErrorMessage)
        CheckedListBox1.Items.Add("ShowCommand", s.ShowCommand)
        CheckedListBox1.Items.Add("ShowParameter", s.ShowParameter)
    End Sub

    Private Sub InitForm()
        ' This Flow value does not last. Setting SelectedIndex to 0 below changes the index from
        ' -1 and raises SelectedIndexChanged, which sets RowType to FixedModule, the first item
        ' added.
        RowType = RowNode.RowTypeEnum.Flow
        CboType.Items.Clear()
        CboType.Items.Add(RowNode.RowTypeEnum.FixedModule.ToString)
        CboType.Items.Add(RowNode.RowTypeEnum.Module.ToString)
        CboType.Items.Add(RowNode.RowTypeEnum.Control.ToString)
        CboType.Items.Add(RowNode.RowTypeEnum.Flow.ToString)

        CboType.SelectedIndex = 0

        ' By this point the combo handler has already loaded FixedModule, so this call loads the
        ' same style again.
        UpdateFormByType(RowType)
    End Sub

    Private Sub DlgStationPlanStyle_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        InitForm()
    End Sub

    Private Sub CboType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboType.SelectedIndexChanged
        ' The combo items are enum names, so parsing turns, for example, "Module" back into
        ' RowTypeEnum.Module.
        RowType = [Enum].Parse(GetType(RowNode.RowTypeEnum), CboType.SelectedItem.ToString)
        UpdateFormByType(RowType)
    End Sub
End Class
End Namespace
