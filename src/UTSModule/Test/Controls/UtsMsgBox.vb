' A modal message box with either one confirm button or Yes/No buttons that returns a
' DialogResult. It can be answered by clicking or by hardware key events from
' UtsKeyValueMonitor.UtsKeyDown. The shared ShowDialog sets the message, type and title, and the
' Shown handler lays out the buttons to match. The handler then subscribes to the key event, and
' FormClosed unsubscribes. Events arriving off the UI thread are marshalled through Invoke before
' UpdateKey maps Yes to OK and No to Cancel.
Imports UTS_Core.UTSModule.Test.StatusMonitor

Namespace UTSModule.Test.Controls
Public Class UtsMsgBox
    Public Enum UtsMsgBoxTypeEnum
        OkOnly = 0
        YesNo = 4
    End Enum

    Public Property MsgType As UtsMsgBoxTypeEnum
    Public Property MsgText As String
    Public Property MsgTitle As String

    ''' <summary>
    ''' Returns OK or Cancel, whichever path closed the form; the form is disposed once the result
    ''' is returned.
    ''' </summary>
    Public Overloads Shared Function ShowDialog(text As String, Optional type As UtsMsgBoxTypeEnum = UtsMsgBoxTypeEnum.OkOnly, Optional title As String = "") As DialogResult
        Using msgBox = New UtsMsgBox()
            msgBox.TopLevel = True
            msgBox.MsgText = text
            msgBox.MsgType = type
            msgBox.MsgTitle = title

            Return msgBox.ShowDialog()
        End Using
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnYes.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNo.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub UtsMsgBox_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Text = MsgTitle
        LblTipText.Text = MsgText

        ' With one button, No is hidden and its width is added to Yes so the remaining button
        ' fills the row; no CancelButton is set here.
        If MsgType = UtsMsgBoxTypeEnum.OkOnly Then
            AcceptButton = BtnYes
            BtnNo.Visible = False
            BtnYes.Text = "确定"
            BtnYes.Width += BtnNo.Width

        ElseIf MsgType = UtsMsgBoxTypeEnum.YesNo Then
            AcceptButton = BtnYes
            CancelButton = BtnNo
            BtnYes.Text = "是"
            BtnNo.Text = "否"
        End If

        ' Hardware keys are listened to only after the form is shown and its text is filled in,
        ' until it closes.
        AddHandler UtsKeyValueMonitor.UtsKeyDown, AddressOf UtsKeyDownCallback
    End Sub

    Private Sub UtsMsgBox_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Must name the same handler as the AddHandler call, otherwise the shared event keeps
        ' calling into this closed form.
        RemoveHandler UtsKeyValueMonitor.UtsKeyDown, AddressOf UtsKeyDownCallback
    End Sub

    ''' <summary>
    ''' The event may be raised on another thread, so control is moved to the UI thread before the
    ''' form is touched.
    ''' </summary>
    Private Sub UtsKeyDownCallback(sender As Object, e As UtsKeyDownEventArgs)
        If BtnYes.InvokeRequired Then
            BtnYes.Invoke(New Action(Of UtsKeyValueMonitor.UtsKeyValueEnum)(AddressOf UpdateKey), New Object() {e.KeyValue})

        Else
            UpdateKey(e.KeyValue)
        End If
    End Sub

    ''' <summary>
    ''' A failed Invoke is swallowed and the key is dropped.
    ''' </summary>
    Private Sub UpdateKey(ByVal key As UtsKeyValueMonitor.UtsKeyValueEnum)

        Try
            If BtnYes.InvokeRequired Then
                BtnYes.Invoke(New Action(Of UtsKeyValueMonitor.UtsKeyValueEnum)(AddressOf UpdateKey), New Object() {key})
                Return
            End If
        Catch ex As Exception
            Return
        End Try

        If key = UtsKeyValueMonitor.UtsKeyValueEnum.Yes Then

            DialogResult = Windows.Forms.DialogResult.OK
            Close()

        ElseIf key = UtsKeyValueMonitor.UtsKeyValueEnum.No Then


            ' In OkOnly mode a hardware No key is ignored, so that box can only be confirmed.
            If MsgType = UtsMsgBoxTypeEnum.YesNo Then
                DialogResult = Windows.Forms.DialogResult.Cancel
                Close()
            End If

        End If
    End Sub
End Class
End Namespace
