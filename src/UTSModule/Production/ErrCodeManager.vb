' Loads error codes, each with a message and a display color, from the database into one lazily
' created shared manager. Lookups by code are case-insensitive. CreateManager builds the instance
' once under a lock and fills it through InitializeErrCode. A lookup by string goes through
' IndexOf and then the integer indexer, which falls back to a shared blank entry when the code is
' not found. CodeMsgToCode cuts a "code:message" string down to its code, and the listing methods
' return arrays in load order.
Imports System.Data.Common
Imports UTS_Core.UTSModule.DbConnect
Imports UTS_Core.UTSModule.DbTableModel.Manage.ErrCodeTable

Namespace UTSModule.Production

''' <summary>
''' 错误码
''' </summary>
Public Class ErrCode
    Public Property Code As String
    Public Property Msg As String
    Public Property Color As Color
    Public Sub New()
        Code = ""
        Msg = ""
        Color = Color.White
    End Sub
    Public Sub New(code As String, msg As String, color As System.Drawing.Color)
        Me.Code = code
        Me.Msg = msg
        Me.Color = color
    End Sub

    ''' <summary>
    ''' Uses String.Compare with ignoreCase True, so "e01" matches "E01".
    ''' </summary>
    Public Function CodeEqual(srcCode As String) As Boolean
        If String.Compare(Code, srcCode, True) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class


''' <summary>
''' 错误码管理
''' </summary>
Public Class ErrCodeManager
    Private Shared _manager As ErrCodeManager
    Private ReadOnly _errCodeList As List(Of ErrCode)
    Private ReadOnly _defaultErrCode As ErrCode
    Private Shared ReadOnly InitLock As New Object()

    ''' <summary>
    ''' 创建错误码管理器
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CreateManager() As ErrCodeManager
        ' Double-checked creation. The outer test skips the lock once the manager exists, and the
        ' inner test stops two threads that both saw Nothing from each building one. _manager is
        ' assigned only after InitializeErrCode finishes, so other threads never see a half-loaded
        ' list, and a failed load leaves it Nothing for the next call to retry.
        If _manager Is Nothing Then
            SyncLock InitLock
                Threading.Thread.MemoryBarrier()
                If _manager Is Nothing Then
                    Dim manager As New ErrCodeManager()
                    manager.InitializeErrCode()
                    _manager = manager
                End If
            End SyncLock
        End If
        Return _manager
    End Function

    ''' <summary>
    ''' 创建错误码管理器
    ''' 私有化
    ''' </summary>
    Private Sub New()
        _errCodeList = New List(Of ErrCode)
        _defaultErrCode = New ErrCode
    End Sub

    ''' <summary>
    ''' 初始化错误码
    ''' </summary>
    Public Sub InitializeErrCode()
        ' The query runs before Clear, so a query that throws leaves the existing list intact. A
        ' successful call replaces the codes instead of appending to them.
        Dim queryTable As DataTable = DbConnector.GetAllErrCode()

        _errCodeList.Clear()
        For Each row As DataRow In queryTable.Rows
            Dim newErrCode As String = row(ColNamesEnum.ErrCode.ToString).ToString
            Dim newErrMsg As String = row(ColNamesEnum.ErrMsg.ToString).ToString
            ' The color column is parsed as hexadecimal text; text that does not parse throws out
            ' of this method.
            Dim newErrColor As Color = HexStringToColor(row(ColNamesEnum.ErrColor.ToString).ToString)

            _errCodeList.Add(New ErrCode(newErrCode, newErrMsg, newErrColor))
        Next
    End Sub

    ''' <summary>
    ''' 返回指定错误码的序号
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    Public Function IndexOf(code As String) As Integer
        ' A linear scan that returns the first match, so with duplicate codes the one loaded
        ' earlier wins. A result of -1 means not found.
        For i = 0 To _errCodeList.Count - 1
            If _errCodeList(i).CodeEqual(code) = True Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' 获取指定序号的ErrCode
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    Default Public ReadOnly Property Item(index As Integer) As ErrCode
        Get
            ' -1 and any index at or past Count return the single shared default entry (empty code
            ' and message, white). Every miss therefore gets the same object. Other negative
            ' values reach the list indexer, which throws.
            If (index = -1) OrElse (Not index < _errCodeList.Count) Then
                Return _defaultErrCode
            Else
                Return _errCodeList(index)
            End If
        End Get
    End Property

    ''' <summary>
    ''' 获取指定错误码的ErrCode
    ''' </summary>
    ''' <param name="code"></param>
    ''' <returns></returns>
    Default Public ReadOnly Property Item(code As String) As ErrCode
        Get
            ' An unknown code gives -1 from IndexOf and so yields the default entry.
            Return Item(IndexOf(code))
        End Get
    End Property


    Private Function HexStringToColor(hexString As String) As Color
        ' Only the low 24 bits become red, green and blue, and alpha is 255. For example, "FF8000"
        ' gives R=255, G=128, B=0.
        Dim argb As Integer = Convert.ToInt32(hexString, 16)
        Return Color.FromArgb(argb >> 16 And &HFF, argb >> 8 And &HFF, argb And &HFF)
    End Function

    ''' <summary>
    ''' 错误码捕获
    ''' </summary>
    ''' <param name="codeMsg">错误码信息</param>
    ''' <returns></returns>
    Public Shared Function CodeMsgToCode(codeMsg As String) As String
        ' Mid is 1-based. For "E01:Timeout" the colon is at 3, and Mid(…,1,3) gives "E01". A
        ' string with no colon, or one that starts with a colon, comes back unchanged.
        Dim index As Integer = codeMsg.IndexOf(":"c)
        If index > 0 Then
            Return Mid(codeMsg, 1, codeMsg.IndexOf(":"c))
        End If
        Return codeMsg
    End Function

    Private Function Count() As Integer
        Return _errCodeList.Count
    End Function

    ''' <summary>
    ''' 获取所有错误码
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAllCodes() As String()
        ' With no codes loaded, the bound of -1 makes a zero-length array.
        Dim codes(_errCodeList.Count - 1) As String
        For i = 0 To _errCodeList.Count - 1
            codes(i) = _errCodeList(i).Code
        Next
        Return codes
    End Function

    ''' <summary>
    ''' 获取所有错误码与Msg
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAllCodeAndMsg() As String()
        Dim codeAndMsgs(_errCodeList.Count - 1) As String
        For i = 0 To _errCodeList.Count - 1
            ' Builds the "code:msg" form that CodeMsgToCode reduces back to the code.
            codeAndMsgs(i) = $"{_errCodeList(i).Code}:{_errCodeList(i).Msg}"
        Next
        Return codeAndMsgs
    End Function

End Class
End Namespace
