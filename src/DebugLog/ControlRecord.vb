' Appends timestamped lines to a RichTextBox and keeps it near MaxRecordCount lines. Calls from
' other threads are passed to the control's thread with Invoke, which waits until the append is
' done. When the line count exceeds the limit, the first line is cut before each append. With
' ShowRecord off or no control, AppendRecord does nothing.
Imports System.Runtime.CompilerServices

Namespace DebugLog
    ''' <summary>
    ''' Control记录
    ''' </summary>
    Public Class ControlRecord

        ''' <summary>
        ''' When True, layout is suspended around the trim and append, then resumed without forcing
        ''' a layout pass.
        ''' </summary>
        Public Property SuspendLayout As Boolean = False
        ''' <summary>
        ''' 是否显示记录
        ''' </summary>
        Public Property ShowRecord As Boolean = True
        ''' <summary>
        ''' 最大记录条数
        ''' </summary>
        Public Property MaxRecordCount As Integer = 512
        ''' <summary>
        ''' 日志控件
        ''' </summary>
        Public Property RtxRecord As RichTextBox

        ''' <summary>
        ''' 多线程下可以安全调用
        ''' </summary>
        Public Sub New(recordControl As RichTextBox)
            RtxRecord = recordControl
        End Sub

        ''' <summary>
        ''' 清空
        ''' </summary>
        Public Sub Clear()
            If RtxRecord Is Nothing Then
                Exit Sub
            End If
            RtxRecord.Clear()
        End Sub

        ''' <summary>
        ''' 追加日志
        ''' </summary>
        ''' <param name="logString">日志</param>
        Public Sub AppendRecord(logString As String)
            If Not ShowRecord Then
                Exit Sub
            End If
            If RtxRecord Is Nothing Then
                Exit Sub
            End If
            If RtxRecord.InvokeRequired Then
                ' Re-enters this method on the control's thread, where the ShowRecord and null
                ' checks run again.
                RtxRecord.Invoke(New Action(Of String)(AddressOf AppendRecord), logString)
            Else
                With RtxRecord
                    If SuspendLayout Then
                        .SuspendLayout()
                        ' Only one line is removed per call, so a box far over the limit shrinks
                        ' by one line per append.
                        If .Lines.Length > MaxRecordCount Then
                            ' ReadOnly is cleared for the edit and then set to True, so the box
                            ' ends read-only whatever its earlier state.
                            .ReadOnly = False
                            .SelectionStart = 0
                            ' The second line's first character index spans the whole first line
                            ' and its break.
                            .SelectionLength = .GetFirstCharIndexFromLine(1)
                            .SelectedText = String.Empty
                            .ReadOnly = True
                            ' The caret moves to the end so ScrollToCaret brings the newest line
                            ' into view.
                            .SelectionStart = .TextLength
                        End If
                        ' The date parts are joined by colons, as yyyy:MM:dd.
                        .AppendText($"{Now:yyyy:MM:dd HH:mm:ss} - {logString}{vbCrLf}")
                        .ScrollToCaret()
                        .ResumeLayout(False)
                    Else
                        If .Lines.Length > MaxRecordCount Then
                            .ReadOnly = False
                            .SelectionStart = 0
                            .SelectionLength = .GetFirstCharIndexFromLine(1)
                            .SelectedText = String.Empty
                            .ReadOnly = True
                            .SelectionStart = .TextLength
                        End If
                        .AppendText($"{Now:yyyy:MM:dd HH:mm:ss} - {logString}{vbCrLf}")
                        .ScrollToCaret()
                    End If

                End With
            End If
        End Sub

    End Class


End Namespace
