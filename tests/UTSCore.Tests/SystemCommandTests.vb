Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Test.Command.SystemCommand
Imports UTS_Core.UTSModule.Test.Controls
Imports UTS_Core.UTSModule.Test.StatusMonitor

''' <summary>
''' The system and process commands that need no device, built through TestCommandManger. The
''' dialogs are answered in the test, and the tip controls are handed in as the host does.
''' </summary>
<Collection("Ui")>
Public Class SystemCommandTests

    ''' <summary>
    ''' Acts once on the first shown form of type T, from the UI thread's message loop.
    ''' </summary>
    Private Shared Function Answer(Of T As Form)(act As Action(Of T)) As Timer
        ' A WinForms Timer ticks only while the UI thread pumps messages, so polling every 100 ms
        ' finds the dialog while the command under test blocks in its modal loop.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim box = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   ' A form that is open but not yet visible is skipped, so no
                                   ' button is clicked before the dialog shows; the next tick
                                   ' tries again.
                                   If box Is Nothing OrElse Not box.Visible Then Return
                                   ' Stopping before acting keeps the action to one call, even if
                                   ' the action's click pumps messages again.
                                   timer.Stop()
                                   act(box)
                               End Sub
        timer.Start()
        ' The caller disposes the timer with Using, which also ends polling if the form never
        ' appears.
        Return timer
    End Function

    Private Shared Function ResourceDir() As String
        ' Each call makes a new random folder so that no two tests share resource files;
        ' StationPacketResourceDirPath is global, so the latest call decides where commands look.
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        UtsPath.StationPacketResourceDirPath = dir
        Return dir
    End Function

    <Fact>
    Public Sub SystemCommandsWithoutADevice()
        Assert.True(Run("System", "Check_UTS_Platform", "True").ExecuteResult)
        Assert.False(Run("System", "Check_UTS_Platform", "0").ExecuteResult)
        ' Each command is run once to pass and once to fail: version 0.0.1 passes, while 999 with
        ' empty parts fails.
        Assert.True(Run("System", "Check_UTS_Version", "0", "0", "1").ExecuteResult)
        Assert.False(Run("System", "Check_UTS_Version", "999", "", "").ExecuteResult)
        Dim watch = Stopwatch.StartNew()
        Assert.True(Run("System", "Delay_mS", "50").ExecuteResult)
        ' The lower bound proves the delay really waited; the upper bound only allows for a slow
        ' machine.
        Assert.InRange(watch.ElapsedMilliseconds, 50, 5000)

        ' The answer must be armed before Run, because Run blocks until the modal box closes.
        Using Answer(Of UtsInputBox)(Sub(box)
                                         ' The spaces and lower case are typed on purpose:
                                         ' RecordValue "sn42" shows the input is trimmed but keeps
                                         ' its case, whatever the given "SN42".
                                         box.TxtInputText.Text = " sn42 "
                                         box.BtnOk.PerformClick()
                                     End Sub)
            Dim input = Run("System", "Show_InputBox", "Scan the SN", "SN", "", "SN42", "", "2", "8", "3")
            Assert.True(input.ExecuteResult)
            Assert.Equal("sn42", input.RecordValue)
        End Using
        ' The box is kept so its DialogResult can still be read after the Using block ends.
        Dim answered As UtsMsgBox = Nothing
        Using Answer(Of UtsMsgBox)(Sub(box)
                                       answered = box
                                       box.BtnNo.PerformClick()
                                   End Sub)
            Dim message = Run("System", "Show_MessageBox", "Is the LED on?", "4", "LED", "Yes")
            Assert.False(message.ExecuteResult)
            Assert.Equal("No", message.RecordValue)
        End Using
        ' A station key pressed after the box has closed no longer reaches it.
        UtsKeyValueMonitor.UtsKeyValue = UtsKeyValueMonitor.UtsKeyValueEnum.Yes
        ' Setting Yes and then None imitates a press and release of a station key; the closed box
        ' keeps the Cancel it got from BtnNo.
        UtsKeyValueMonitor.UtsKeyValue = UtsKeyValueMonitor.UtsKeyValueEnum.None
        Assert.Equal(DialogResult.Cancel, answered.DialogResult)

        Dim tip As New utsLabel
        ' The executor writes into whatever label TipControl holds, so the test hands in its own
        ' label and clears it afterwards.
        ShowTipsExecutor.TipControl = tip
        ' The colours are RRGGBB hex: FF0000 becomes the red BackColor and 0000FF the blue
        ' ForeColor, compared by ToArgb so colour names play no part.
        Assert.True(Run("System", "Show_Tips", "Press the key", "FF0000", "0000FF", "", "12", "0", "1", "").ExecuteResult)
        Assert.Equal("Press the key", tip.Text)
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), tip.BackColor.ToArgb())
        Assert.Equal(Color.FromArgb(0, 0, 255).ToArgb(), tip.ForeColor.ToArgb())
        Assert.Equal((1, "0:0:0:0:0"), (tip.dispMode, tip.modePara))
        ShowTipsExecutor.TipControl = Nothing

        Dim dir = ResourceDir()
        Using image As New Bitmap(3, 2)
            image.Save(Path.Combine(dir, "tip.png"), Imaging.ImageFormat.Png)
        End Using
        Dim picture As New PictureBox
        ShowTipImageExecutor.TipImageControl = picture
        ' The leading "/" is resolved inside the resource folder, so "/tip.png" loads the 3×2 file
        ' saved above.
        Assert.True(Run("System", "Show_TipImage", "/tip.png").ExecuteResult)
        Assert.Equal(New Size(3, 2), picture.Image.Size)
        ' A missing file makes the step return False rather than throw.
        Assert.False(Run("System", "Show_TipImage", "/none.png").ExecuteResult)
        ShowTipImageExecutor.TipImageControl = Nothing
    End Sub

    <Fact>
    Public Sub ProcExecuteRunsAResourceProgramAndChecksOutputAndTimeOut()
        Dim dir = ResourceDir()
        ' The programs are copied into the resource folder because Proc_Execute finds "/echo" and
        ' "/sh" there; this needs a Unix host.
        File.Copy("/bin/echo", Path.Combine(dir, "echo"))
        File.Copy("/bin/sh", Path.Combine(dir, "sh"))
        Dim echo = Run("Process", "Proc_Execute", "/echo", "hello uts", "5000", "0", "uts")
        Assert.True(echo.ExecuteResult)
        Assert.Equal("hello uts", echo.RecordValue.TrimEnd())
        ' The last parameter is the text the output must contain: "hello uts" holds "uts", but
        ' "hello" does not.
        Assert.False(Run("Process", "Proc_Execute", "/echo", "hello", "5000", "0", "uts").ExecuteResult)
        ' The doubled quotes pass -c "exec sleep 5" as one argument, and exec makes sleep take the
        ' shell's place; a 5 s run meets the 300 ms limit.
        Dim slow = Run("Process", "Proc_Execute", "/sh", "-c ""exec sleep 5""", "300", "0", "")
        Assert.False(slow.ExecuteResult)
        Assert.Contains("进程超时退出", slow.ExecuteResultTipString)
    End Sub
End Class
