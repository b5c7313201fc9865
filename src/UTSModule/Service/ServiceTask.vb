' Abstract base for background tasks: it holds each task's type, name and status, and it makes
' subclasses provide start, stop, restart and parameter exchange through string dictionaries to
' satisfy IServiceTask. Nothing in this class sets TaskStatus, so keeping it in step with Start
' and Stop is left to the implementations.
Imports System.Xml.Serialization

Namespace UTSModule.Service
<XmlInclude(GetType(ServiceTask))>
Public MustInherit Class ServiceTask
    Implements IServiceTask

    ''' <summary>后台任务状态</summary>
    Public Enum ServiceTaskStatusEnum
        Start
        [Stop]
    End Enum

    ''' <summary>后台任务类型</summary>
    Public Enum ServiceTaskTypeEnum
        ''' <summary>
        ''' The set of task kinds is closed, so adding a new kind of task means adding a member
        ''' here.
        ''' </summary>
        DbSync
        ListenJsonFile
    End Enum

    ''' <summary> 任务类型</summary>
    Public Property TaskType As ServiceTaskTypeEnum

    ''' <summary> 任务名称</summary>
    Public Property TaskName As String

    ''' <summary> 任务状态</summary>
    Public Property TaskStatus As ServiceTaskStatusEnum

    ''' <summary> 启动后台任务线程</summary>
    Public MustOverride Sub Start() Implements IServiceTask.Start

    ''' <summary> 停止后台任务线程</summary>
    Public MustOverride Sub [Stop]() Implements IServiceTask.Stop

    ''' <summary> 重启后台任务线程</summary>
    Public MustOverride Sub Restart() Implements IServiceTask.Restart

    ''' <summary> 设置后台任务线程参数</summary>
    ''' <param name="params">Hashtable/List(string 待定)</param>
    Public MustOverride Sub SetParams(params As Dictionary(Of String, String)) Implements IServiceTask.SetParams

    ''' <summary> 获取后台任务线程参数</summary>
    Public MustOverride Function GetParams() As Dictionary(Of String, String) Implements IServiceTask.GetParams
End Class
End Namespace
