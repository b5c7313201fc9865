' Defines the JSON message that a client app and the service exchange: a command name, identity
' fields, task data and reply status in one object. SerializeToJson reads CmdName and IsReply to
' build a TaskJsonSettings resolver whose whitelist holds only the fields that matter for that
' command and direction, then writes the object through Json.NET. DeserializeFormJson reads
' without any filter. The shared JsonFilter and JsonFormat switches apply to every serialization
' in the process. Every constructor allocates the three collections, so they are not Nothing after
' construction.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization

Namespace UTSModule.Service
''' <summary>客户端app与服务端uts.service通信时使用的json数据控制类</summary>
Public Class TaskJsonParam

#Region "枚举类型-客户端与服务端之间的通信枚举"

    ''' <summary>客户端与服务端之间的通信枚举</summary>
    Public Enum CmdNamesEnum
        ''' <summary>
        ''' StringEnumConverter writes CmdName as the member name, so renaming a member changes the
        ''' wire text, while reordering members does not.
        ''' </summary>
        AddTasks
        SetTasks
        GetTasks
        GetAllTasks
        DeleteTasks
        DeleteAllTasks
        StartTasks
        StartAllTasks
        StopTasks
        StopAllTasks
        RestartTasks
        RestartAllTasks
        GetServiceVersion
        InitApp
        AppMsg
        ServiceMsg
    End Enum

    ''' <summary>服务端的通信返回状态</summary>
    Public Enum CmdStatusEnum
        Pass
        Fail
    End Enum

    ''' <summary>交互消息</summary>
    Public Enum AppMsgTypes
        AppStart
        AppClose
        StationChanged
        AppAlive
        SnListChanged
    End Enum

    ''' <summary>交互消息</summary>
    Public Enum ServiceMsgTypes
        DbHostChange
        FtpHostChange
    End Enum
#End Region

#Region "Json共用基础信息 可根据需要添加/删除字段"

    ''' <summary>客户端app登陆账户</summary>
    ''' <remarks>共用的基础信息 也可根据需要删除</remarks>
    Public User As String

    ''' <summary>客户端app名称</summary>
    ''' <remarks>共用的基础信息 也可根据需要删除</remarks>
    Public AppName As String

#End Region

#Region "必要字段 通信命令及回复"

    ''' <summary>客户端app与服务端uts.service通信的指令</summary>
    ''' <remarks>必要字段 名称不能更改</remarks>
    <JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
    Public CmdName As CmdNamesEnum

    ''' <summary>客户端的通信指令中(Set,Add)需要操作的任务信息<br/>
    ''' 以Dictionary(Of String, String)存储进行序列化传输,请严格按照字符串配对写入Dictionary<br/>
    ''' 并且在Add/Set的情况下必须包含指令Key=Value:"TaskType":"任务的类型"</summary>
    ''' <remarks>必要字段 名称不能更改</remarks>
    Public TasksInfo As List(Of Dictionary(Of String, String))

    ''' <summary>客户端的通信指令中(Get,Delete,Start,Stop,Restart等)需要操作的任务名称</summary>
    ''' <remarks>必要字段 名称不能更改</remarks>
    Public TasksName As List(Of String)

    ''' <summary>服务端的通信反馈状态 CmdStatusEnum 0:Pass 1:Fail</summary>
    ''' <remarks>必要字段 名称不能更改</remarks>
    Public CmdStatus As String

    ''' <summary>服务端的通信反馈状态,Fail时服务端返回的错误消息</summary>
    ''' <remarks>必要字段 名称不能更改</remarks>
    Public CmdMsg As String

#End Region

#Region "可选字段 客户端与服务端的信息交互字段"

    ''' <summary>客户端获取服务器uts.service后台服务版本号</summary>
    ''' <remarks>用于客户端查询服务器后台服务的更新版本 必要字段 名称不能更改</remarks>
    Public ServiceVersion As String
    ''' <summary>服务端解析后的客户端信息,包括:User,AppName,Stations,SnFilters 等</summary>
    ''' <remarks>可选字段 名称不能更改</remarks>
    Public AppInfo As Dictionary(Of String, String)
#End Region

#Region "JSON序列化属性设置 不序列化 && 过滤实体类的字段"

    ''' <summary>标识当前json回复标记,非序列化内容</summary>
    <JsonIgnore()>
    Public IsReply As Boolean = False
    ''' <summary>Json序列的过滤开关,true过滤掉不需要的字段,false序列化所有实体类字段</summary>
    <JsonIgnore()>
    Public Shared Property JsonFilter As Boolean = True
    ''' <summary>Json序列的格式设置,None不格式化输出,Indented格式化输出</summary>
    <JsonIgnore()>
    Public Shared Property JsonFormat As Formatting = Formatting.None

    ''' <summary>指定仅序列化reply的回复字段</summary>
    ''' <param name="reply">标记客户端接收到的回复:true,发送的指令:false</param>
    Public Sub New(reply As Boolean)
        ' IsReply chooses which whitelist applies, but it is JsonIgnore and never travels, so a
        ' deserialized instance always starts with False.
        Me.IsReply = reply

        ' Allocating here lets callers Add without null checks, and a whitelisted empty list is
        ' written as [] rather than null.
        TasksName = New List(Of String)
        TasksInfo = New List(Of Dictionary(Of String, String))
        AppInfo = New Dictionary(Of String, String)
    End Sub
    ''' <summary>默认都不序列化回复的字段</summary>
    Public Sub New()
        ' Json.NET uses this parameterless constructor when it deserializes, so CmdName stays at
        ' AddTasks (value 0) unless the JSON supplies it.
        TasksName = New List(Of String)
        TasksInfo = New List(Of Dictionary(Of String, String))
        AppInfo = New Dictionary(Of String, String)
    End Sub
    ''' <summary>仅序列化指定的's'命令字段</summary>
    ''' <param name="cmd">指定过滤的字段等级</param>
    Public Sub New(cmd As CmdNamesEnum)
        ' IsReply stays False here, so serialization uses the sending whitelist for this command.
        CmdName = cmd

        TasksName = New List(Of String)
        TasksInfo = New List(Of Dictionary(Of String, String))
        AppInfo = New Dictionary(Of String, String)
    End Sub
    ''' <summary>仅序列化指定的's'命令字段
    ''' <para>可同时序列化reply的回复字段</para></summary>
    ''' <param name="cmd">指定过滤的字段等级</param>
    ''' <param name="reply">标记客户端接收到的回复:true,发送的指令:false</param>
    Public Sub New(cmd As CmdNamesEnum, reply As Boolean)
        Me.IsReply = reply
        CmdName = cmd

        TasksName = New List(Of String)
        TasksInfo = New List(Of Dictionary(Of String, String))
        AppInfo = New Dictionary(Of String, String)
    End Sub
    ''' <summary>仅序列化指定的's'命令字段
    ''' <para>可同时初始化USU AppName的信息</para></summary>
    ''' <param name="cmd">指定过滤的字段等级</param>
    ''' <param name="usr">客户端登陆的账户名</param>
    ''' <param name="app">客户端的app名</param>
    Public Sub New(cmd As CmdNamesEnum, usr As String, app As String)
        CmdName = cmd
        User = usr
        AppName = app

        TasksName = New List(Of String)
        TasksInfo = New List(Of Dictionary(Of String, String))
        AppInfo = New Dictionary(Of String, String)
    End Sub
    ''' <summary>仅序列化指定的's'命令字段
    ''' <para>可同时初始化USU AppName的信息,序列化reply的回复字段</para></summary>
    ''' <param name="cmd">指定过滤的字段等级</param>
    ''' <param name="usr">客户端登陆的账户名</param>
    ''' <param name="app">客户端的app名</param>
    ''' <param name="reply">标记客户端接收到的回复:true,发送的指令:false</param>
    Public Sub New(cmd As CmdNamesEnum, usr As String, app As String, reply As Boolean)
        ' This is the only constructor that sets identity, command and reply direction together.
        ' The reply whitelist ignores User and AppName anyway.
        Me.IsReply = reply
        CmdName = cmd
        User = usr
        AppName = app

        TasksName = New List(Of String)
        TasksInfo = New List(Of Dictionary(Of String, String))
        AppInfo = New Dictionary(Of String, String)
    End Sub
#End Region

    ''' <summary>Json序列化仅序列化设置的字段</summary>
    ''' <returns>序列化过滤后的Json文本</returns>
    Public Shared Function SerializeToJson(jsonParam As TaskJsonParam) As String
        ' With JsonFilter off, every non-ignored field is written, including reply fields in a
        ' request, and the reverse.
        If JsonFilter Then
            Dim setting As New JsonSerializerSettings
            ' A new resolver is built on each call because Json.NET caches contracts per resolver
            ' instance, and a reused instance would keep the first command's field list.
            setting.ContractResolver = FilterFiled(jsonParam.CmdName, jsonParam.IsReply)
            Return JsonConvert.SerializeObject(jsonParam, JsonFormat, setting)
        Else
            Return JsonConvert.SerializeObject(jsonParam, JsonFormat)
        End If
    End Function

    ''' <summary>反序列化Json字符串至new TaskJsonParam</summary>
    ''' <returns>反序列化Json后的new TaskJsonParam</returns>
    Public Shared Function DeserializeFormJson(jsonString As String) As TaskJsonParam
        ' Fields absent from the JSON keep their constructor values, so a reply without TasksInfo
        ' still yields an empty list. An explicit JSON null replaces a field with Nothing.
        Return JsonConvert.DeserializeObject(Of TaskJsonParam)(jsonString)
    End Function

    ''' <summary>选择需要序列化的Json字段</summary>
    ''' <returns>仅含有需要序列化字段的TaskJsonSettings</returns>
    Private Shared Function FilterFiled(cmd As CmdNamesEnum, Optional isReply As Boolean = False) As TaskJsonSettings
        ' Replies and requests carry different field sets even for the same command, so direction
        ' is decided before command.
        If isReply Then
            Return FilterReplyFiled(cmd)
        Else
            Return FilterSendFiled(cmd)
        End If
    End Function

    ''' <summary>剔除TaskJsonParam需要序列化的Json字段</summary>
    ''' <returns>仅含有需要序列化字段的TaskJsonSettings</returns>
    Private Shared Function FilterSendFiled(cmd As CmdNamesEnum) As TaskJsonSettings
        ' Every request carries User, AppName and CmdName. For example, StartTasks adds TasksName,
        ' giving four fields.
        Dim filter As New List(Of String)
        filter.Add("User")
        filter.Add("AppName")
        filter.Add("CmdName")

        Select Case cmd
            ' AddTasks,SetTasks需要序列化的基本字段(不包括修饰符flag, flag修饰符仅用于回复反馈标记,客户端可不发出flag)
            Case CmdNamesEnum.AddTasks, CmdNamesEnum.SetTasks
                filter.Add("TasksInfo")
            ' GetTasks,DeleteTasks,StartTasks,StopTasks,RestartTasks需要序列化的基本字段
            Case CmdNamesEnum.GetTasks, CmdNamesEnum.DeleteTasks, CmdNamesEnum.StartTasks, CmdNamesEnum.StopTasks, CmdNamesEnum.RestartTasks
                filter.Add("TasksName")
            ' InitApp,AppMsg,ServiceMsg需要序列化的基本字段
            Case CmdNamesEnum.InitApp, CmdNamesEnum.AppMsg, CmdNamesEnum.ServiceMsg
                filter.Add("AppInfo")
            ' GetServiceVersion需要序列化的基本字段
            Case CmdNamesEnum.GetServiceVersion
                filter.Add("ServiceVersion")
            ' GetAllTasks, DeleteAllTasks, StartAllTasks, StopAllTasks and RestartAllTasks fall
            ' here and send only the three base fields.
            Case Else
        End Select

        ' The names must equal the member names exactly, because no naming strategy is set. A
        ' renamed field whose string here is not updated disappears from the output without any
        ' error.
        Return New TaskJsonSettings(filter.ToArray)
    End Function

    ''' <summary>剔除TaskJsonParam需要序列化的Json字段</summary>
    ''' <returns>仅含有需要序列化字段的TaskJsonSettings</returns>
    Private Shared Function FilterReplyFiled(cmd As CmdNamesEnum) As TaskJsonSettings
        ' Replies never carry User or AppName. A GetTasks reply, for example, has CmdName,
        ' CmdStatus, CmdMsg and TasksInfo.
        Dim filter As New List(Of String)
        filter.Add("CmdName")
        filter.Add("CmdStatus")
        filter.Add("CmdMsg")

        ' Commands without a Case, such as AddTasks or StopTasks, reply with only the three status
        ' fields.
        Select Case cmd

            ' GetTasks回复中需要序列化的基本字段
            Case CmdNamesEnum.GetTasks
                filter.Add("TasksInfo")
            ' GetAllTasks回复中需要序列化的基本字段
            Case CmdNamesEnum.GetAllTasks
                filter.Add("TasksInfo")
            ' GetServiceVersion需要序列化的基本字段
            Case CmdNamesEnum.GetServiceVersion
                filter.Add("ServiceVersion")
            ' InitApp,AppMsg,ServiceMsg需要序列化的基本字段
            Case CmdNamesEnum.InitApp, CmdNamesEnum.AppMsg, CmdNamesEnum.ServiceMsg
                filter.Add("AppInfo")

        End Select

        Return New TaskJsonSettings(filter.ToArray)
    End Function

End Class
''' <summary>剔除实体类需要序列化的Json字段</summary>
Public Class TaskJsonSettings
    Inherits DefaultContractResolver

    ''' <summary>
    ''' Matched against Json.NET property names with case-sensitive equality.
    ''' </summary>
    Private ReadOnly _name As String() ' 自定义需要序列化的字段
    ''' <summary>
    ''' With True, only the listed names are written. With False, the listed names are dropped and
    ''' all others are kept.
    ''' </summary>
    Private ReadOnly _retain As Boolean ' true 保留字段 false 剔除字段

    ''' <summary>实例化 TaskJsonSettings 并设置序列化字段</summary>
    ''' <param name="names">需要序列化的字段名称</param>
    ''' <param name="retain">true序列化指定字段, false序列化剩余字段 (默认为序列化指定字段)</param>
    Public Sub New(names As String(), Optional retain As Boolean = True)
        _name = names
        _retain = retain
    End Sub

    ''' <summary>Json序列化属性拦截器 用以过滤实体类需要序列化的字段</summary>
    ''' <param name="type"></param>
    ''' <param name="memberSerialization"></param>
    ''' <returns></returns>
    Protected Overrides Function CreateProperties([type] As Type, memberSerialization As MemberSerialization) As IList(Of JsonProperty)
        Dim list = MyBase.CreateProperties([type], memberSerialization)
        ' The base contract is computed first and then narrowed by name. With retain True and
        ' {"CmdName"}, only CmdName survives; with retain False, every member except CmdName is
        ' kept. Fields already marked JsonIgnore never reach this list.
        Return list.Where(Function(x) If(_retain, _name.Contains(x.PropertyName), Not _name.Contains(x.PropertyName))).ToList()
    End Function
End Class
End Namespace
