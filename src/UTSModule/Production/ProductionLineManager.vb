' Reads production lines from the local database into one shared dictionary keyed by line name.
' ProductionLineManager is a read-only record of one line. ProductionLinesManager builds itself
' once under a lock through LoadProductionLines, then serves lookups by name or by position and
' lists the names. A row with a null ID or name stops the load with an exception, while a null
' description or remark becomes an empty string.
Imports System.Data.Common
Imports UTS_Core.Database
Imports UTS_Core.UTSModule.DbTableModel.Customer.ProductionLineTable

Namespace UTSModule.Production
''' <summary>
''' 生产线管理及操作
''' </summary>
Public Class ProductionLineManager
    ''' <summary>
    ''' These fields are set only by the constructors and have no setters, so a record is fixed once
    ''' built. The parameterless constructor leaves 0 and Nothing.
    ''' </summary>
    Private _id As Integer
    Private _name As String
    Private _description As String
    Private _remark As String

    Public Sub New()
    End Sub

    Public Sub New(id As Integer, name As String)
        _id = id
        _name = name
    End Sub


    Public Sub New(id As Integer, name As String, desc As String)
        _id = id
        _name = name
        _description = desc
    End Sub

    Public Sub New(id As Integer, name As String, desc As String, remark As String)
        _id = id
        _name = name
        _description = desc
        _remark = remark
    End Sub

    Public ReadOnly Property ID As Integer
        Get
            Return _id
        End Get
    End Property
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property Remark As String
        Get
            Return _remark
        End Get
    End Property
End Class

''' <summary>
''' 生产线动态地址查询和操作类；
''' </summary>
Public Class ProductionLinesManager
    Private Shared _manager As ProductionLinesManager

    ''' <summary>
    ''' Keyed by line name, so names must be unique: Add throws on a duplicate.
    ''' </summary>
    Private ReadOnly _lines As Dictionary(Of String, ProductionLineManager)
    Private Shared ReadOnly InitLock As New Object()
    ''' <summary>
    ''' 生产线管理及操作类
    ''' </summary>
    Private Sub New()
        _lines = New Dictionary(Of String, ProductionLineManager)
    End Sub

    ''' <summary>
    ''' 创建生产线管理器
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CreateManager() As ProductionLinesManager
        ' Double-checked creation. _manager is assigned only after the load succeeds, so a failed
        ' load leaves it Nothing and the next call tries again.
        If _manager Is Nothing Then
            SyncLock InitLock
                Threading.Thread.MemoryBarrier()
                If _manager Is Nothing Then
                    Dim manager As New ProductionLinesManager()
                    manager.LoadProductionLines()
                    _manager = manager
                End If
            End SyncLock
        End If
        Return _manager
    End Function

    ''' <summary>
    ''' 通过生产线名称获取生产线数据
    ''' </summary>
    ''' <param name="name">生产线名称</param>
    ''' <returns></returns>
    Default Public ReadOnly Property Item(name As String) As ProductionLineManager
        Get
            ' An unknown name throws KeyNotFoundException from the dictionary.
            Return _lines(name)
        End Get
    End Property

    ''' <summary>
    ''' 通过生产线索引号读取生产线数据
    ''' </summary>
    ''' <param name="index">索引号</param>
    ''' <returns></returns>
    Default Public ReadOnly Property Item(index As Integer) As ProductionLineManager
        Get
            ' Position follows the dictionary's enumeration order, which is the same order
            ' GetLineNames returns the names in.
            Return _lines.Values(index)
        End Get
    End Property

    ''' <summary>
    ''' 获取所有生产线名称
    ''' </summary>
    ''' <returns></returns>
    Public Function GetLineNames() As String()
        Return _lines.Keys.ToArray
    End Function

    ''' <summary>
    ''' 加载生产线数据
    ''' </summary>
    Public Sub LoadProductionLines()
        ' Clearing first makes a reload replace the lines. If a later row throws, only the rows
        ' read before it remain.
        _lines.Clear()

        Using executor As New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
            executor.Open()
            Dim strSQL As String = executor.CmdHelper.SearchAll(TableName, "")
            Using result As DbDataReader = executor.ExecuteReader(strSQL)
                While result.Read()
                    ' ID and Name are required; a null in either aborts the whole load.
                    Dim obj As Object = result(ColNames.ID.ToString)
                    If IsDBNull(obj) Then
                        Throw New Exception($"Load ProductionLines Error:ID is Null.")
                    End If
                    Dim id As Integer = CInt(obj)

                    obj = result(ColNames.Name.ToString)
                    If IsDBNull(obj) Then
                        Throw New Exception($"Load ProductionLines Error:Name is Null.")
                    End If
                    Dim name As String = CStr(obj)

                    ' Description and Remark are optional and default to empty strings.
                    obj = result(ColNames.Description.ToString)
                    Dim desc As String
                    If IsDBNull(obj) Then
                        desc = String.Empty
                    Else
                        desc = CStr(obj)
                    End If

                    obj = result(ColNames.Remark.ToString)
                    Dim remark As String
                    If IsDBNull(obj) Then
                        remark = String.Empty
                    Else
                        remark = CStr(obj)
                    End If
                    ' The record's name is also its key, so Item(name).Name returns that same
                    ' name.
                    _lines.Add(name, New ProductionLineManager(id, name, desc, remark))
                End While
                ' The reader and the executor are closed explicitly before their Using blocks
                ' dispose them.
                result.Close()
            End Using
            executor.Close()
        End Using
    End Sub
End Class

End Namespace
