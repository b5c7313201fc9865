' Builds the SQL text that creates the program's tables and the triggers that track changes to
' them. Each class pairs an enum of column names with shared string builders. Every builder turns
' enum members into column names with ToString, so renaming a member renames the column in the
' generated DDL. The LocalPrivate cache table uses SQLite syntax, the three Customer tables are
' MySQL only, and SyncListTable and TestLogTable switch on DbExecutor.DbTypeEnum. SyncListTable
' records which tables are synchronised and emits triggers that raise a per-table RevisionID on
' row changes, so a table must be registered with AddSyncTableString before its triggers have a
' row to update. The shown methods only return strings; callers execute them.
Imports System.Text
Imports System.Data.Common
Imports UTS_Core.Database

Namespace UTSModule.DbTableModel
Namespace LocalPrivate
''' <summary>
''' 缓存表 每台测试电脑可对应多个不同的站位，记录各表缓存信息
''' </summary>
Public Class CacheTable
    ''' <summary>
    ''' A ReadOnly field fixed when the class loads, unlike the Customer classes, whose TableName is
    ''' a settable shared property; CreateTableString reads it to name the table.
    ''' </summary>
    Public Shared ReadOnly TableName As String = "TBL_Table_CaChe"
    ''' <summary>
    ''' <see cref="CacheTable"/>列名
    ''' </summary>
    Public Enum ColNamesEnum
        '主键
        ID = 0
        '操作人ID
        [Operator]
        '创建时间
        DateTime
        '执行的Sql
        SqlCmd
        '是否上传
        IsUpload
        '错误代码
        ErrorCode
        '附加信息备注
        ErrorMessage
        '备注
        Remark
    End Enum

    ''' <summary> 
    ''' 创建数据表字符串
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function CreateTableString() As String

        ' Emits SQLite syntax (INTEGER PRIMARY KEY AUTOINCREMENT) with no database prefix, so the
        ' statement targets whatever database the connection has open; this builder takes no
        ' dbType and has no other branch.
        Dim sb As New StringBuilder
        sb.Append(String.Format("Create Table If Not Exists `{0}`", CacheTable.TableName))
        sb.Append(" (")
        sb.Append(String.Format("`{0}` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,", CacheTable.ColNamesEnum.ID.ToString))
        ' DDL column order follows the Append calls, not the enum, so DateTime comes before
        ' Operator here; statements that name their columns are unaffected by this order.
        sb.Append(String.Format("`{0}` DateTime NOT NULL ,", CacheTable.ColNamesEnum.DateTime.ToString))
        sb.Append(String.Format("`{0}` integer,", CacheTable.ColNamesEnum.Operator.ToString))
        sb.Append(String.Format("`{0}` text NOT NULL ,", CacheTable.ColNamesEnum.SqlCmd.ToString))
        ' IsUpload is bit NOT NULL with no default, so every insert into the cache table must
        ' supply it, just as it must supply DateTime and SqlCmd.
        sb.Append(String.Format("`{0}` bit NOT NULL ,", CacheTable.ColNamesEnum.IsUpload.ToString))
        sb.Append(String.Format("`{0}` varchar(64) ,", CacheTable.ColNamesEnum.ErrorCode.ToString))
        sb.Append(String.Format("`{0}` varchar(255) ,", CacheTable.ColNamesEnum.ErrorMessage.ToString))
        ' The last column has no trailing comma, so adding a column after Remark means adding a
        ' comma here first.
        sb.Append(String.Format("`{0}` varchar(255)", CacheTable.ColNamesEnum.Remark.ToString))
        sb.Append(" );")
        Return sb.ToString
    End Function

End Class
End Namespace

Namespace Customer

''' <summary>
''' <see cref="StationPacketReleaseLogTable"/>表 客户工艺站包发布日志
''' </summary>
Public Class StationPacketReleaseLogTable
    ''' <summary>
    ''' A shared settable property: assigning it before calling CreateTableString changes the
    ''' created table's name, because the builder reads it at call time.
    ''' </summary>
    Public Shared Property TableName As String = "TBL_TP_Release_Log"
    ''' <summary>
    ''' <see cref="StationPacketReleaseLogTable"/>列名
    ''' </summary>
    Enum ColNames
        ''' <summary>主键</summary>
        ID
        ''' <summary>项目索引</summary>
        ProjectID
        ''' <summary>站位索引</summary>
        StationID
        ''' <summary>创建时间</summary>
        CreateTime
        ''' <summary>更新时间</summary>
        UpdateTime
        ''' <summary>测试站包包名</summary>
        PacketName
        ''' <summary>测试站包MD5值</summary>
        PacketMd5
        ''' <summary>当前版本说明</summary>
        Description
        ''' <summary>是否有效</summary>
        IsValid
        ''' <summary>当前登录用户索引</summary>
        UserID
        ''' <summary>当前登录用户名字</summary>
        UserName
        ''' <summary>发布电脑的公网IP</summary>
        PublicIP
        ''' <summary>发布电脑的电脑名</summary>
        ComputerName
        ''' <summary>发布电脑的SID</summary>
        SID
        ''' <summary>站位描述</summary>
        Remark
       
    End Enum

    ''' <summary>
    ''' Returns a MySQL CREATE TABLE qualified as `dbName`.`TBL_TP_Release_Log`, with dbName placed
    ''' inside backticks as given. Any other dbType throws; passing Sqlite gives the message
    ''' "TBL_TP_Release_Log-Invalid db type :Sqlite", because the enum formats as its member name.
    ''' </summary>
    Shared Function CreateTableString(ByVal dbName As String, Optional ByVal dbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql) As String
        Dim sb As New StringBuilder
        If dbType = DbExecutor.DbTypeEnum.Mysql Then
            sb.Append(String.Format("CREATE TABLE If Not Exists `{0}`.`{1}` ", dbName, TableName))
            sb.Append("(")
            sb.Append(String.Format("`{0}` int(11) NOT NULL AUTO_INCREMENT COMMENT '工艺站包索引',", ColNames.ID.ToString))
            sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '项目ID',", ColNames.ProjectID.ToString))
            sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '站位索引',", ColNames.StationID.ToString))
            ' Both timestamps default to current_timestamp() on insert, so callers can omit them;
            ' this statement gives UpdateTime no ON UPDATE clause, so only a trigger or an
            ' explicit value changes it later.
            sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',", ColNames.CreateTime.ToString))
            sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',", ColNames.UpdateTime.ToString))
            sb.Append(String.Format("`{0}` text NOT NULL COMMENT '版本说明',", ColNames.Description.ToString))
            ' Remark is appended out of enum order and is the only nullable column. Apart from ID,
            ' the two timestamps and IsValid, every other column is NOT NULL with no default and
            ' must be supplied on insert.
            sb.Append(String.Format("`{0}` varchar(128) DEFAULT NULL COMMENT ' 备注',", ColNames.Remark.ToString))
            sb.Append(String.Format("`{0}` varchar(128) NOT NULL COMMENT '工艺站包包名',", ColNames.PacketName.ToString))
            ' varchar(32) holds exactly the 32 hexadecimal characters of an MD5 digest written as
            ' text.
            sb.Append(String.Format("`{0}` varchar(32) NOT NULL COMMENT '工艺站包MD5值',", ColNames.PacketMd5.ToString))
            ' IsValid defaults to 1, so a newly inserted release row counts as valid unless the
            ' insert says otherwise.
            sb.Append(String.Format("`{0}` tinyint(4) NOT NULL DEFAULT 1 COMMENT '是否有效',", ColNames.IsValid.ToString))
            sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '登录用户索引',", ColNames.UserID.ToString))
            sb.Append(String.Format("`{0}` varchar(254) NOT NULL COMMENT '登录用户名称',", ColNames.UserName.ToString))
            sb.Append(String.Format("`{0}` varchar(64) NOT NULL COMMENT '发布电脑的公网IP',", ColNames.PublicIP.ToString))
            sb.Append(String.Format("`{0}` varchar(254) NOT NULL COMMENT '发布电脑用户名',", ColNames.ComputerName.ToString))
            sb.Append(String.Format("`{0}` varchar(64) NOT NULL COMMENT '发布电脑的SID',", ColNames.SID.ToString))
            sb.Append(String.Format("PRIMARY KEY (`{0}`) ", ColNames.ID.ToString))
            sb.Append(")")
            ' InnoDB, utf8, numbering from 1; MySQL accepts ENGINE directly after the closing
            ' parenthesis.
            sb.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
        Else
            Throw New Exception(String.Format("{0}-Invalid db type :{1}", TableName, dbType))
        End If
        Return sb.ToString
    End Function

End Class


''' <summary>
''' <see cref="VendorCustomerTable"/>表 客户数据库
''' </summary>
Public Class VendorCustomerTable
    Public Shared Property TableName As String = "TBL_Customer"
    ''' <summary>
    ''' <see cref="VendorCustomerTable"/>列名
    ''' </summary>
    Enum ColNames
        ''' <summary>主键</summary>
        ID
        ''' <summary>客户缩写</summary>
        CustomerAbbr
        ''' <summary>客户名称</summary>
        CustomerName

        ''' <summary>创建时间</summary>
        CreateTime
        ''' <summary>更新时间</summary>
        UpdateTime
    End Enum

    ''' <summary>
    ''' Same pattern as the release-log builder: MySQL only, qualified by dbName, and any other
    ''' dbType throws with the table name in the message.
    ''' </summary>
    Shared Function CreateTableString(ByVal dbName As String, Optional ByVal dbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql) As String
        Dim sb As New StringBuilder
        If dbType = DbExecutor.DbTypeEnum.Mysql Then
            sb.Append(String.Format("CREATE TABLE If Not Exists `{0}`.`{1}` ", dbName, TableName))
            sb.Append("(")
            sb.Append(String.Format("`{0}` int(11) NOT NULL AUTO_INCREMENT COMMENT 'ID',", ColNames.ID.ToString))
            ' CustomerAbbr has no default, so each insert must give it, while CustomerName falls
            ' back to an empty string when omitted.
            sb.Append(String.Format("`{0}` varchar(64) NOT NULL COMMENT '客户缩写',", ColNames.CustomerAbbr.ToString))
            sb.Append(String.Format("`{0}` varchar(64) NOT NULL DEFAULT '' COMMENT '客户名称',", ColNames.CustomerName.ToString))
            sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '创建时间',", ColNames.CreateTime.ToString))
            sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',", ColNames.UpdateTime.ToString))
            sb.Append(String.Format("PRIMARY KEY (`{0}`) ", ColNames.ID.ToString))
            sb.Append(")")
            sb.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
        Else
            Throw New Exception(String.Format("{0}-Invalid db type :{1}", TableName, dbType))
        End If
        Return sb.ToString
    End Function

End Class

''' <summary>
''' <see cref="StationListTable"/>表 用户工艺站列表  每个客户可对应多个工艺站，工艺站是通过配置文件获取路径的，
''' <para>把工艺站和项目通过外键联系起来</para>
''' </summary>
Public Class StationListTable
    Public Shared Property TableName As String = "TBL_StationList"
    ''' <summary>
    ''' <see cref="StationListTable"/>列名
    ''' </summary>
    Enum ColNames
        ''' <summary>主键</summary>
        ID
        ''' <summary>项目索引</summary>
        ProjectID
        ''' <summary>工艺站名</summary>
        StationName
        ''' <summary>站位类型</summary>
        StationType
        ''' <summary>测试站位序号</summary>
        ArtworkOrder
        ''' <summary>SN总表序号</summary>
        SnListOrder
        ''' <summary>站位描述</summary>
        StationDesc
        ''' <summary>最后一次更新日期时间</summary>
        LastUpdateDate
        ''' <summary>更新时间</summary>
        UpdateTime
        ''' <summary>最新测试记录表名</summary>
        LogTableName
        ''' <summary>工艺站预览图片信息</summary>
        PreviewImage
        ''' <summary>备注信息</summary>
        Remark
        ''' <summary>最新测试包包名</summary>
        PacketName
        ''' <summary>测试站包MD5值</summary>
        PacketMd5
        ''' <summary>是否有效</summary>
        Isvalid
        ''' <summary>测试ID序列号类型： 1：顺序 - 2:随机</summary>
        SnType
        ''' <summary>编辑密码:0000的时候表示没有设置</summary>
        EditPwd
        ''' <summary>发布密码:0000的时候表示没有设置</summary>
        ReleasePwd

    End Enum

    ''' <summary>
    ''' MySQL-only builder for the station list; for dbName "demo" the text begins CREATE TABLE If
    ''' Not Exists `demo`.`TBL_StationList`, and any other dbType throws.
    ''' </summary>
    Shared Function CreateTableString(ByVal dbName As String, Optional ByVal dbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql) As String
        Dim sb As New StringBuilder
        If dbType = DbExecutor.DbTypeEnum.Mysql Then
            sb.Append(String.Format("CREATE TABLE If Not Exists `{0}`.`{1}` ", dbName, TableName))
            sb.Append("(")
            sb.Append(String.Format("`{0}` int(11) NOT NULL AUTO_INCREMENT COMMENT '工艺站索引',", ColNames.ID.ToString))
            sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '项目ID',", ColNames.ProjectID.ToString))
            sb.Append(String.Format("`{0}` varchar(128) NOT NULL COMMENT '工艺站名',", ColNames.StationName.ToString))
            sb.Append(String.Format("`{0}` varchar(128) NOT NULL COMMENT '工艺站类型',", ColNames.StationType.ToString))
            ' ArtworkOrder and SnListOrder are required integers with no default, as are
            ' ProjectID, StationName and StationType; every column after SnListOrder is either
            ' nullable or has a default.
            sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT '测试站位序号',", ColNames.ArtworkOrder.ToString))
            sb.Append(String.Format("`{0}` int(11) NOT NULL COMMENT 'SN总表序号',", ColNames.SnListOrder.ToString))
            sb.Append(String.Format("`{0}` varchar(128) DEFAULT NULL COMMENT '站位描述',", ColNames.StationDesc.ToString))
            sb.Append(String.Format("`{0}` datetime DEFAULT NULL COMMENT '最后一次更新日期时间',", ColNames.LastUpdateDate.ToString))
            sb.Append(String.Format("`{0}` datetime NOT NULL DEFAULT current_timestamp() COMMENT '更新时间',", ColNames.UpdateTime.ToString))
            sb.Append(String.Format("`{0}` varchar(128) DEFAULT NULL COMMENT '测试记录表名',", ColNames.LogTableName.ToString))
            ' mediumblob stores up to 16 MB of binary data per row, enough for an image kept
            ' inline with the station record.
            sb.Append(String.Format("`{0}` mediumblob DEFAULT NULL COMMENT '预览图片',", ColNames.PreviewImage.ToString))
            sb.Append(String.Format("`{0}` varchar(128) DEFAULT NULL COMMENT ' 备注',", ColNames.Remark.ToString))
            sb.Append(String.Format("`{0}` varchar(128) DEFAULT NULL COMMENT '最新测试包名',", ColNames.PacketName.ToString))
            sb.Append(String.Format("`{0}` varchar(32) DEFAULT NULL COMMENT '测试站包MD5值',", ColNames.PacketMd5.ToString))
            sb.Append(String.Format("`{0}` tinyint(4) not NULL DEFAULT 1 COMMENT '是否有效',", ColNames.Isvalid.ToString))
            ' SnType defaults to 1, the first value listed in the enum summary, and Isvalid above
            ' also defaults to 1.
            sb.Append(String.Format("`{0}` int(11) not NULL DEFAULT 1,", ColNames.SnType.ToString))
            sb.Append(String.Format("`{0}` varchar(32) DEFAULT NULL COMMENT '编辑密码',", ColNames.EditPwd.ToString))
            sb.Append(String.Format("`{0}` varchar(32) DEFAULT NULL COMMENT '发布密码',", ColNames.ReleasePwd.ToString))
            sb.Append(String.Format("PRIMARY KEY (`{0}`) ", ColNames.ID.ToString))
            sb.Append(")")
            sb.Append("ENGINE=InnoDB AUTO_INCREMENT=1 DEFAULT CHARSET=utf8;")
        Else
            Throw New Exception(String.Format("{0}-Invalid db type :{1}", TableName, dbType))

        End If
        Return sb.ToString
    End Function

End Class


''' <summary>
''' <see cref="SyncListTable"/>表
''' </summary>
Public Class SyncListTable
    ''' <summary>
    ''' The property and an enum member share the name TableName. Inside this class the bare name
    ''' TableName means this property, so the column is always reached as ColNamesEnum.TableName.
    ''' </summary>
    Public Shared Property TableName() As String = "TBL_SyncList"

    ''' <summary>
    ''' <see cref="SyncListTable"/>列名
    ''' </summary>
    Enum ColNamesEnum
        ''' <summary>
        ''' Members run from ID = 0 to SyncCols = 5; only their names reach the SQL.
        ''' </summary>
        ID
        TableName
        RevisionID
        SyncTime
        SyncType
        SyncCols
    End Enum

    ''' <summary>
    ''' 创建使用表的初始化语句
    ''' </summary>
    ''' 
    Shared Function CreateTableString(ByVal dbType As DbExecutor.DbTypeEnum) As String
        ' Takes only the database type, so the MySQL branch leaves the table name unqualified and
        ' the table is created in the connection's current database; the overload below qualifies
        ' it with dbName.
        Dim sb As New StringBuilder
        Select Case dbType
            Case DbExecutor.DbTypeEnum.Sqlite
                sb.Append(String.Format("Create Table If Not Exists `{0}`", SyncListTable.TableName))
                sb.Append(" (")
                sb.Append(String.Format("`{0}` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,", SyncListTable.ColNamesEnum.ID.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL ,", SyncListTable.ColNamesEnum.TableName.ToString))
                sb.Append(String.Format("`{0}` integer NOT NULL Default 0 ,", SyncListTable.ColNamesEnum.RevisionID.ToString))
                ' SyncTime defaults to a fixed timestamp, so rows inserted without it, as
                ' AddSyncTableString inserts them, still satisfy NOT NULL.
                sb.Append(String.Format("`{0}` dateTime NOT NULL DEFAULT '2000-01-01 00:00:00' ,", SyncListTable.ColNamesEnum.SyncTime.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL DEFAULT 'ALL' ,", SyncListTable.ColNamesEnum.SyncType.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL DEFAULT '*' ", SyncListTable.ColNamesEnum.SyncCols.ToString))
                sb.Append(" );")
            ' The MySQL branch declares five columns, with no SyncTime, and writes the key column
            ' as `ID` literally instead of taking it from the enum.
            Case DbExecutor.DbTypeEnum.Mysql
                sb.Append(String.Format("Create Table If Not Exists `{0}`", SyncListTable.TableName))
                sb.Append(" (")
                sb.Append(String.Format("`{0}` int(11) Not NULL AUTO_INCREMENT,", SyncListTable.ColNamesEnum.ID.ToString))
                sb.Append(String.Format("`{0}` varchar(254) Not NULL COMMENT '需同步的表名',", SyncListTable.ColNamesEnum.TableName.ToString))
                sb.Append(String.Format("`{0}` int(11) Not NULL DEFAULT 0 COMMENT '表版本编号',", SyncListTable.ColNamesEnum.RevisionID.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL DEFAULT 'ALL' COMMENT '同步类型',", SyncListTable.ColNamesEnum.SyncType.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL DEFAULT '*' COMMENT '同步列名',", SyncListTable.ColNamesEnum.SyncCols.ToString))
                sb.Append("PRIMARY KEY (`ID`)")
                sb.Append(" );")
            Case Else
                ' Any type other than Sqlite or Mysql throws, with the member name after "Invalid
                ' db type:".
                Throw New Exception(String.Format("Invalid db type:{0}", dbType))
        End Select
        Return sb.ToString
    End Function

    ''' <summary>
    ''' A call with a single string argument resolves to this overload and uses the Mysql default.
    ''' The Sqlite branch ignores dbName, and the Mysql branch prefixes the table name with it.
    ''' </summary>
    Shared Function CreateTableString(ByVal dbName As String, Optional ByVal dbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql) As String
        Dim sb As New StringBuilder
        Select Case dbType
            Case DbExecutor.DbTypeEnum.Sqlite
                sb.Append(String.Format("Create Table If Not Exists `{0}`", SyncListTable.TableName))
                sb.Append(" (")
                sb.Append(String.Format("`{0}` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,", SyncListTable.ColNamesEnum.ID.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL ,", SyncListTable.ColNamesEnum.TableName.ToString))
                sb.Append(String.Format("`{0}` integer NOT NULL Default 0 ,", SyncListTable.ColNamesEnum.RevisionID.ToString))
                sb.Append(String.Format("`{0}` dateTime NOT NULL DEFAULT '2000-01-01 00:00:00' ,", SyncListTable.ColNamesEnum.SyncTime.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL DEFAULT 'ALL' ,", SyncListTable.ColNamesEnum.SyncType.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL DEFAULT '*' ", SyncListTable.ColNamesEnum.SyncCols.ToString))
                sb.Append(" );")
            Case DbExecutor.DbTypeEnum.Mysql
                sb.Append(String.Format("Create Table If Not Exists `{0}`.`{1}`", dbName, SyncListTable.TableName))
                sb.Append(" (")
                sb.Append(String.Format("`{0}` int(11) Not NULL AUTO_INCREMENT,", SyncListTable.ColNamesEnum.ID.ToString))
                sb.Append(String.Format("`{0}` varchar(254) Not NULL COMMENT '需同步的表名',", SyncListTable.ColNamesEnum.TableName.ToString))
                sb.Append(String.Format("`{0}` int(11) Not NULL DEFAULT 0 COMMENT '表版本编号',", SyncListTable.ColNamesEnum.RevisionID.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL DEFAULT 'ALL' COMMENT '同步类型',", SyncListTable.ColNamesEnum.SyncType.ToString))
                sb.Append(String.Format("`{0}` varchar(254) NOT NULL DEFAULT '*' COMMENT '同步列名',", SyncListTable.ColNamesEnum.SyncCols.ToString))
                sb.Append("PRIMARY KEY (`ID`)")
                sb.Append(" );")
            Case Else
                Throw New Exception(String.Format("Invalid db type:{0}", dbType))
        End Select
        Return sb.ToString
    End Function


    ''' <summary>
    ''' Joins three CREATE TRIGGER statements (after-delete, after-insert and before-update) into
    ''' one text, without the after-update builder. Each trigger raises tbName's RevisionID, so the
    ''' result counts every row inserted, deleted or updated; because of If Not Exists, running the
    ''' text again leaves existing triggers in place.
    ''' </summary>
    Public Shared Function SyncTrigger(ByVal dbName As String, ByVal tbName As String) As String
        Dim sb As New StringBuilder
        sb.Append(DbAfterDeleteDataTrigger(dbName, tbName))
        sb.Append(DbAfterInsertDataTrigger(dbName, tbName))
        sb.Append(DbBeforUpdateDataTrigger(dbName, tbName))
        Return sb.ToString
    End Function

    ''' <summary>
    ''' 添加需要记录同步的数据库表名
    ''' </summary>
    ''' <param name="dbName"></param>
    ''' <param name="tbName"></param>
    ''' <returns></returns>
    Public Shared Function AddSyncTableString(ByVal dbName As String, ByVal tbName As String, Optional ByVal syncType As String = "all", Optional ByVal syncCols As String = "*") As String
        Dim sb As New StringBuilder
        ' The delete runs first, so registering a table twice leaves one row, and that fresh row
        ' restarts at the RevisionID default of 0. String.Format renders ColNamesEnum.TableName as
        ' "TableName" without an explicit ToString.
        sb.Append(String.Format("Delete from `{0}`.`{1}` where `{2}` = '{3}';", dbName, TableName, ColNamesEnum.TableName, tbName))
        ' Writes only TableName, SyncType and SyncCols; ID, RevisionID and, in the SQLite schema,
        ' SyncTime come from column defaults. For example, ("demo", "TBL_Customer") inserts
        ' ('TBL_Customer','all','*'), whose lowercase 'all' differs from the column default 'ALL'.
        sb.Append(String.Format("Insert Into `{0}`.`{1}` (`{2}`,`{3}`,`{4}`) values ('{5}','{6}','{7}');", dbName, TableName, ColNamesEnum.TableName, ColNamesEnum.SyncType, ColNamesEnum.SyncCols, tbName, syncType, syncCols))
        Return sb.ToString
    End Function

    ''' <summary>
    ''' A row-level trigger named `&lt;tbName&gt;_AfterInsert`: inserting three rows in one
    ''' statement fires it three times and raises RevisionID by 3. Its UPDATE matches only the
    ''' sync-list row whose TableName equals tbName, so without an earlier AddSyncTableString it
    ''' changes nothing.
    ''' </summary>
    Public Shared Function DbAfterInsertDataTrigger(ByVal dbName As String, tbName As String) As String
        Dim sb As New StringBuilder
        sb.Append(String.Format("Create Trigger If Not Exists `{0}`.`{1}_AfterInsert` ", dbName, tbName))
        sb.Append(String.Format("After Insert On `{0}`.`{1}` ", dbName, tbName))
        sb.Append("For Each Row ")
        sb.Append("Begin ")
        sb.Append(String.Format("UPDATE `{0}`.`{1}` SET `{2}` = (`{3}` + 1) where `{4}` = '{5}';", dbName, TableName, ColNamesEnum.RevisionID.ToString, ColNamesEnum.RevisionID.ToString, ColNamesEnum.TableName.ToString, tbName))
        sb.Append("End;")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds the trigger for the after-update event, named with the suffix _AfterUpdate, using the
    ''' same sync-list UPDATE as the other triggers.
    ''' </summary>
    Public Shared Function DbAfterUpdateDataTrigger(ByVal dbName As String, tbName As String) As String
        Dim sb As New StringBuilder
        sb.Append(String.Format("Create Trigger If Not Exists `{0}`.`{1}_AfterUpdate` ", dbName, tbName))
        sb.Append(String.Format("After Update On `{0}`.`{1}` ", dbName, tbName))
        sb.Append("For Each Row ")
        sb.Append("Begin ")
        sb.Append("Set NEW.UpdateTime = NOW();")
        sb.Append(String.Format("UPDATE `{0}`.`{1}` SET `{2}` = (`{3}` + 1) where `{4}` = '{5}';", dbName, TableName, ColNamesEnum.RevisionID.ToString, ColNamesEnum.RevisionID.ToString, ColNamesEnum.TableName.ToString, tbName))
        sb.Append("End;")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Runs before each updated row is written. It sets NEW.UpdateTime to NOW() so the stored row
    ''' carries the update time, then raises RevisionID. The watched table must therefore have an
    ''' UpdateTime column for this body to refer to.
    ''' </summary>
    Public Shared Function DbBeforUpdateDataTrigger(ByVal dbName As String, tbName As String) As String
        Dim sb As New StringBuilder
        sb.Append(String.Format("Create Trigger If Not Exists `{0}`.`{1}_BeforeUpdate` ", dbName, tbName))
        sb.Append(String.Format("Before Update On `{0}`.`{1}` ", dbName, tbName))
        sb.Append("For Each Row ")
        sb.Append("Begin ")
        sb.Append("Set NEW.UpdateTime = NOW();")
        sb.Append(String.Format("UPDATE `{0}`.`{1}` SET `{2}` = (`{3}` + 1) where `{4}` = '{5}';", dbName, TableName, ColNamesEnum.RevisionID.ToString, ColNamesEnum.RevisionID.ToString, ColNamesEnum.TableName.ToString, tbName))
        sb.Append("End;")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Fires once per deleted row, with the suffix _AfterDelete, so RevisionID rises on deletions
    ''' as well as on inserts and edits.
    ''' </summary>
    Public Shared Function DbAfterDeleteDataTrigger(ByVal dbName As String, tbName As String) As String
        Dim sb As New StringBuilder
        sb.Append(String.Format("Create Trigger If Not Exists `{0}`.`{1}_AfterDelete` ", dbName, tbName))
        sb.Append(String.Format("After Delete On `{0}`.`{1}` ", dbName, tbName))
        sb.Append("For Each Row ")
        sb.Append("Begin ")
        sb.Append(String.Format("UPDATE `{0}`.`{1}` SET `{2}` = (`{3}` + 1) where `{4}` = '{5}';", dbName, TableName, ColNamesEnum.RevisionID.ToString, ColNamesEnum.RevisionID.ToString, ColNamesEnum.TableName.ToString, tbName))
        sb.Append("End;")
        Return sb.ToString
    End Function

End Class

''' <summary>
''' 测试记录表
''' </summary>
Public Class TestLogTable
    Public Shared ReadOnly CustomFiledType As String = "varchar(16)"
    ''' <summary>
    ''' <see cref="TestLogTable"/>固定列名 项目序列号和站位序列号两个自定义列 
    ''' </summary>
    Enum ColNames
        ID
        UserID
        ServiceID
        ProductionLineID
        OrderID
        AppName
        TestPlan
        DUT_SN
        StartTime
        UsedTime
        TestResult
        ErrCode
        FailSteps
        FailMsg
        CustomFiled
    End Enum

    ''' <summary>
    ''' Each project and station pair gets its own log table: TableName(3, 5) returns
    ''' "TBL_3_5_TestLog". A negative index keeps its minus sign, as in TBL_-1_5_TestLog.
    ''' </summary>
    Public Shared Function TableName(ByVal projectIndex As Integer, ByVal stationIndex As Integer) As String
        Return String.Format("TBL_{0}_{1}_TestLog", projectIndex, stationIndex)
    End Function

    ''' <summary>
    ''' 创建使用表的初始化语句
    ''' </summary>
    Shared Function CreateTableString(ByVal dbName As String, ByVal tableName As String, Optional ByVal dbType As DbExecutor.DbTypeEnum = DbExecutor.DbTypeEnum.Mysql) As String
        ' Unlike the other builders, this one takes the table name as a parameter, for example
        ' from TableName(project, station). The Sqlite branch ignores dbName, and the Mysql branch
        ' qualifies the table with it.
        Dim sb As New StringBuilder
        If dbType = DbExecutor.DbTypeEnum.Sqlite Then
            sb.Append(String.Format("Create Table If Not Exists `{0}`", tableName))
            sb.Append(" (")
            sb.Append(String.Format("`{0}` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,", ColNames.ID.ToString))
            sb.Append(String.Format("`{0}` INTEGER,", ColNames.UserID.ToString))
            sb.Append(String.Format("`{0}` INTEGER,", ColNames.ServiceID.ToString))
            sb.Append(String.Format("`{0}` varchar(64) DEFAULT NULL,", ColNames.AppName.ToString))
            sb.Append(String.Format("`{0}` varchar(128) DEFAULT NULL,", ColNames.TestPlan.ToString))
            sb.Append(String.Format("`{0}` varchar(32) DEFAULT NULL,", ColNames.DUT_SN.ToString))   '序列号
            sb.Append(String.Format("`{0}` datetime DEFAULT NULL,", ColNames.StartTime.ToString))  '开始时间
            sb.Append(String.Format("`{0}` double DEFAULT NULL,", ColNames.UsedTime.ToString)) '用时
            ' TestResult is int in SQLite but tinyint(1) in MySQL, so only values from -128 to 127
            ' fit in both schemas.
            sb.Append(String.Format("`{0}` int DEFAULT NULL,", ColNames.TestResult.ToString)) '测试结果
            sb.Append(String.Format("`{0}` varchar(16) DEFAULT NULL,", ColNames.ErrCode.ToString))  '错误代码
            sb.Append(String.Format("`{0}` varchar(128) DEFAULT NULL,", ColNames.FailSteps.ToString))  '失败步骤
            ' ProductionLineID and OrderID are appended after FailSteps, not in enum order.
            ' FailMsg comes last, so in this branch it has no trailing comma, while the MySQL
            ' branch follows it with the primary key clause.
            sb.Append(String.Format("`{0}` int DEFAULT NULL,", ColNames.ProductionLineID.ToString))  '生产线
            sb.Append(String.Format("`{0}` int DEFAULT NULL,", ColNames.OrderID.ToString))  '工单
            sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL", ColNames.FailMsg.ToString))
            sb.Append(" );")
        ElseIf dbType = DbExecutor.DbTypeEnum.Mysql Then
            sb.Append(String.Format("Create Table If Not Exists `{0}`.`{1}`", dbName, tableName))
            sb.Append(" (")
            sb.Append(String.Format("`{0}` int(11) NOT NULL AUTO_INCREMENT ,", ColNames.ID.ToString))
            sb.Append(String.Format("`{0}` int,", ColNames.UserID.ToString))
            sb.Append(String.Format("`{0}` int,", ColNames.ServiceID.ToString))
            sb.Append(String.Format("`{0}` varchar(64) DEFAULT NULL,", ColNames.AppName.ToString))
            sb.Append(String.Format("`{0}` varchar(128) DEFAULT NULL,", ColNames.TestPlan.ToString))
            sb.Append(String.Format("`{0}` varchar(32) DEFAULT NULL,", ColNames.DUT_SN.ToString))   '序列号
            sb.Append(String.Format("`{0}` datetime DEFAULT NULL,", ColNames.StartTime.ToString))  '开始时间
            sb.Append(String.Format("`{0}` double DEFAULT NULL,", ColNames.UsedTime.ToString)) '用时
            sb.Append(String.Format("`{0}` tinyint(1) DEFAULT NULL,", ColNames.TestResult.ToString)) '测试结果
            sb.Append(String.Format("`{0}` varchar(16) DEFAULT NULL,", ColNames.ErrCode.ToString))  '错误代码
            sb.Append(String.Format("`{0}` varchar(128) DEFAULT NULL,", ColNames.FailSteps.ToString))  '失败步骤
            sb.Append(String.Format("`{0}` int DEFAULT NULL,", ColNames.ProductionLineID.ToString))  '生产线
            sb.Append(String.Format("`{0}` int DEFAULT NULL,", ColNames.OrderID.ToString))  '工单
            sb.Append(String.Format("`{0}` varchar(254) DEFAULT NULL,", ColNames.FailMsg.ToString))
            sb.Append(String.Format("PRIMARY KEY (`{0}`)", ColNames.ID.ToString))
            sb.Append(" );")
        Else
            ' Any dbType other than Sqlite or Mysql throws; the message places the member name
            ' directly after "Unknown Type" with no space.
            Throw New Exception(String.Format("Unknown Type{0}!", dbType))
        End If
        Return sb.ToString
    End Function
End Class
End Namespace
End Namespace
