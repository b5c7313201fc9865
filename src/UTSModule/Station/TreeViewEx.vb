' Changes mouse handling in the TreeView window procedure. For message &H203 on a node's state
' image, it flips Checked and skips the base handler. On right mouse down, it selects the node
' under the cursor and then lets the base handler run.
Imports System.Windows.Forms

Namespace UTSModule.Station
Public Class TreeViewEx
    Inherits System.Windows.Forms.TreeView

    Public Sub New()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case &H203
                ' Point(Integer) takes x from the low 16 bits of LParam and y from the high 16
                ' bits.
                Dim hti As TreeViewHitTestInfo = HitTest(New System.Drawing.Point(CInt(m.LParam)))
                If hti IsNot Nothing AndAlso hti.Location = TreeViewHitTestLocations.StateImage Then
                    m.Result = IntPtr.Zero
                    hti.Node.Checked = Not hti.Node.Checked
                    Return
                End If
            Case &H204
                'Right mouse down
                Dim hti As TreeViewHitTestInfo = HitTest(New System.Drawing.Point(CInt(m.LParam)))
                If hti IsNot Nothing Then
                    SelectedNode = hti.Node
                End If
        End Select

        MyBase.WndProc(m)
    End Sub

End Class
End Namespace
