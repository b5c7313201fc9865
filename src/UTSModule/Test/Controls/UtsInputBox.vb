' A modal text-entry dialog that returns the typed text when confirmed by the OK button, the Enter
' key or the hardware Yes key; otherwise the text is left unset (Nothing). The shared ShowDialog
' fills the plain properties before the form opens, and the Shown handler copies them into the
' controls. The Shown handler then starts a thread-pool loop that reads
' UtsKeyValueMonitor.UtsKeyValue every 50 ms until DialogResult leaves None. Each value read in
' that loop goes through UpdateKey, which marshals to the UI thread.
Imports System.Threading

Namespace UTSModule.Test.Controls
Public Class UtsInputBox

    ''' <summary>
    ''' Backing field for IsPassWord, also read by the Shown handler to reapply masking.
    ''' </summary>
    Private _isPwd As Boolean = False

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        ' Stored before Close so the shared ShowDialog can still read it after the form has
        ' closed.
        Me.InputText = TxtInputText.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCencle.Click
        Me.InputText = Nothing
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Property TipText As String
    Public Property Title As String
    Public Property DefaultText As String
    Public Property InputText As String


    ''' <summary>
    ''' The setter touches TxtInputText immediately, so masking takes effect even before the form is
    ''' shown.
    ''' </summary>
    Public Property IsPassWord As Boolean
        Get
            Return _isPwd
        End Get
        Set(value As Boolean)
            _isPwd = value

            If (_isPwd = True) Then
                TxtInputText.PasswordChar = "*"c
            Else
                ' Assigning Nothing to a Char gives the zero character, which turns masking off.
                TxtInputText.PasswordChar = Nothing
            End If
        End Set

    End Property


    ''' <summary>
    ''' Hides Form.ShowDialog, for example ShowDialog("Scan code") opens with an empty title and
    ''' empty text and returns Nothing unless confirmed.
    ''' </summary>
    Public Overloads Shared Function ShowDialog(tip As String, Optional title As String = "", Optional text As String = "", Optional isPwd As Boolean = False) As String

        Using inputbox = New UtsInputBox

            inputbox.TopLevel = True

            inputbox.TipText = tip
            inputbox.Title = title
            inputbox.DefaultText = text
            inputbox.IsPassWord = isPwd
            inputbox.ShowDialog()
            ' Read inside the Using block, before the form is disposed.
            Return inputbox.InputText
        End Using

    End Function

    ''' <summary>
    ''' Called from the polling thread; it re-enters itself on the UI thread, and if Invoke throws
    ''' it quietly does nothing; key values other than Yes and No are ignored.
    ''' </summary>
    Private Sub UpdateKey(ByVal key As StatusMonitor.UtsKeyValueMonitor.UtsKeyValueEnum)

        Try
            If BtnOk.InvokeRequired Then
                BtnOk.Invoke(New Action(Of StatusMonitor.UtsKeyValueMonitor.UtsKeyValueEnum)(AddressOf UpdateKey), New Object() {key})
                Return
            End If
        Catch ex As Exception
            Return
        End Try

        If key = StatusMonitor.UtsKeyValueMonitor.UtsKeyValueEnum.Yes Then

            InputText = TxtInputText.Text
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        ElseIf key = StatusMonitor.UtsKeyValueMonitor.UtsKeyValueEnum.No Then

            ' Unlike the Cancel button, InputText is not cleared here, so it keeps its current
            ' value.
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        End If
    End Sub

    Private Sub UtsInputBox_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Text = Title
        LblTip.Text = TipText
        If (_isPwd = True) Then
            TxtInputText.PasswordChar = "*"c
        Else
            TxtInputText.PasswordChar = Nothing
        End If

        TxtInputText.Text = DefaultText
        TxtInputText.Focus()
        TxtInputText.SelectAll()

        AcceptButton = BtnOk
        CancelButton = BtnCencle
        ' Polling starts only once the form is visible and stops as soon as any close path sets
        ' DialogResult.
        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf CheckKeyValue))

    End Sub

    Public Sub CheckKeyValue(ByVal obj As Object)

        While (DialogResult = Windows.Forms.DialogResult.None)
            UpdateKey(StatusMonitor.UtsKeyValueMonitor.UtsKeyValue)
            Application.DoEvents()
            Threading.Thread.Sleep(50)

        End While

    End Sub

    Private Sub UtsInputBox_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            BtnOk.PerformClick()
        End If
    End Sub
End Class
End Namespace
