' Describes the tables of the management database. Most classes pair a table name with an enum
' whose member names are the column names, and callers turn a member into its column name with
' ToString. Some classes also build the Create Table text for their table, choosing MySQL or
' SQLite syntax from a DbExecutor.DbTypeEnum value. The builders only return a string, and the
' caller runs it. Every builder uses Create Table If Not Exists, so running the text against a
' table that already exists leaves that table's columns as they were. Builders that take dbName
' use it only in their MySQL text, where it qualifies the table name.
Imports System.Text

Namespace UTSModule.DbTableModel.Manage

    Public Class LicenseListTable

        ''' <summary>
        ''' A Shared Property, not a constant, so assigning it at runtime changes the table name for
        ''' every later caller in the process. The builders in the classes below read their own
        ''' TableName each time they run, so they pick up such a change too.
        ''' </summary>
        Public Shared Property TableName As String = "TBL_UTS_Manage_LicenseList"

        ''' <summary>
        ''' ID is pinned to 0 and the rest count up, so ReleaseDate is 2 and Remark is 4. Only the
        ''' member names reach SQL through ToString, so renaming a member renames the column that
        ''' callers ask for.
        ''' </summary>
        Public Enum ColNamesEnum
            ID = 0
            CompanyName
            ReleaseDate
            ValidDateTime
            Remark
        End Enum

    End Class

    ''' <summary>
    ''' Holds only column names; unlike its neighbours, this class supplies no table name of its
    ''' own.
    ''' </summary>
    Public Class SwReleaseLogTable
        Public Enum ColNamesEnum
            ID = 0
            SoftwareName
            ReleaseVersion
            ReleaseDate
            UserID
            Remark
        End Enum
    End Class

    Public Class ErrCodeTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_ErrCode"

        ''' <summary>
        ''' The first member is ErrCode rather than ID, so ErrCode is 0 and UpdateTime is 3.
        ''' </summary>
        Public Enum ColNamesEnum
            ErrCode = 0
            ErrMsg
            ErrColor
            UpdateTime
        End Enum
    End Class

    Public Class CustomerListTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_Company"

        Public Enum ColNamesEnum
            ID = 0
            CustomerName
            CreateTime
            UpdateTime
        End Enum
    End Class

    Public Class DbListTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_DBList"

        ''' <summary>
        ''' Column names run from ID at 0 to UpdateTime at 6. DatabasePassword is one of them, so a
        ''' caller that selects every column also reads that value.
        ''' </summary>
        Public Enum ColNamesEnum
            ID = 0
            CompanyID
            DatabaseName
            DatabaseUser
            DatabasePassword
            DatabaseDesc
            UpdateTime
        End Enum

    End Class

    Public Class UserOperationAuthTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_UserAuth_Operation"

        ''' <summary>
        ''' The three access columns are separate members, 3 to 5, so each is read or written on its
        ''' own.
        ''' </summary>
        Public Enum ColNamesEnum
            ID = 0
            UserID
            DatabaseID
            FullAccess
            ReadWriteAccess
            ReadOnlyAccess
        End Enum

    End Class

    Public Class TestPlanTipsTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_TestPlanTips"

        ''' <summary>
        ''' ColName, ColType, ColDesc and ColValue are ordinary members whose names become the
        ''' column names; they do not name this table's columns in any other way.
        ''' </summary>
        Public Enum ColNamesEnum
            ID = 0
            ColName
            ColType
            ColDesc
            ColValue
            UpdateTime
        End Enum
    End Class

    Public Class SwUpdateTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_SwUpdate"

        ''' <summary>
        ''' BinPackage and BinPackageMd5 sit next to each other, at 4 and 5, and PackageName comes
        ''' last at 6.
        ''' </summary>
        Public Enum ColNamesEnum
            ID = 0
            SoftwareName
            LastVersion
            ReleaseDate
            BinPackage
            BinPackageMd5
            PackageName
        End Enum
    End Class

    Public Class LogTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_Log"

        Public Enum ColNamesEnum
            ID = 0
            UserID
            DateTime
            Operation
        End Enum
    End Class

    Public Class OperationListTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_OperationList"

        Public Enum ColNamesEnum
            ID = 0
            OperationName
            OperationDesc
            OperationLevel
            UpdateTime
        End Enum
    End Class

    Public Class OrderStatusTable


        ''' <summary>
        ''' Same TableName pattern as the other tables.
        ''' </summary>
        Public Shared Property TableName As String = "TBL_UTS_Manage_OrderStatus"

        ''' <summary>
        ''' This enum is named ColNames, not ColNamesEnum, so code copied from the other tables must
        ''' use OrderStatusTable.ColNames.
        ''' </summary>
        Public Enum ColNames
            ID = 0
            StatusName
            Remark
        End Enum
    End Class

    Public Class DataServiceListTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_DataServiceList"

        ''' <summary>
        ''' Also named ColNames. It has 25 members, from ID at 0 to NetworkNeiborhood at 24. Names
        ''' such as BarnchNet and NetworkNeiborhood are used as column names exactly as they are
        ''' spelled here.
        ''' </summary>
        Public Enum ColNames
            ID = 0
            LicenseID
            LicenseValidDateTime
            CompanyName
            TerminalOS
            TerminalType
            TerminalName
            TerminalAlias
            TerminalMAC
            ProcessorId
            ServiceVersion
            ServiceRegisterDateTime
            ServiceLastActiveDateTime
            ServiceValid
            IsOnline
            ServiceOnlineDateTime
            ErrMsg
            USVer
            USIsOnline
            USErrMsg
            BarnchNet
            Roles
            IsDBProxyConn
            CacheCount
            NetworkNeiborhood
        End Enum
    End Class

    Public Class DataServiceLogTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_DataServiceLog"

        ''' <summary>
        ''' Builds the statement by appending one fragment per column, then returns it. For example,
        ''' with dbName "uts" and the default Mysql type, the text begins "Create Table If Not
        ''' Exists `uts`.`TBL_UTS_Manage_DataServiceLog` (`ID` int(11) NOT NULL AUTO_INCREMENT ,".
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String, Optional dbType As UTS_Core.Database.DbExecutor.DbTypeEnum = UTS_Core.Database.DbExecutor.DbTypeEnum.Mysql) As String
            Dim command As New Text.StringBuilder
            ' The SQLite text uses the bare table name, so dbName has no effect on this branch.
            If dbType = UTS_Core.Database.DbExecutor.DbTypeEnum.Sqlite Then
                command.Append($"Create Table If Not Exists `{TableName}`")
                command.Append($" (")
                ' In SQLite, a column of exact type INTEGER PRIMARY KEY becomes the row id. The
                ' key is declared inline here, so this branch needs no separate PRIMARY KEY
                ' clause.
                command.Append($"`{ColNames.ID.ToString()}` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,")
                command.Append($"`{ColNames.ServiceID.ToString()}` int(11) DEFAULT NULL ,")
                command.Append($"`{ColNames.ServiceVersion.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.UpdateServiceVersion.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.VendorName.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNames.PrivateIp.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.PublicIp.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.Mac.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.DateTime.ToString()}` DateTime DEFAULT NULL ,")
                command.Append($"`{ColNames.LogType.ToString()}` varchar(32) DEFAULT NULL ,")
                ' This is the last column in the SQLite text, so it has no trailing comma; a comma
                ' here would leave a dangling separator before the closing parenthesis.
                command.Append($"`{ColNames.LogText.ToString()}` text DEFAULT NULL ")
                command.Append($" );")
            ElseIf dbType = UTS_Core.Database.DbExecutor.DbTypeEnum.Mysql Then
                ' MySQL allows schema.table naming, so the table is created in dbName whatever
                ' database the connection has selected.
                command.Append($"Create Table If Not Exists `{dbName}`.`{TableName}`")
                command.Append($" (")
                ' In MySQL, AUTO_INCREMENT must be on a key column, which the PRIMARY KEY clause
                ' at the end provides. That is why the last column in this branch ends with a
                ' comma.
                command.Append($"`{ColNames.ID.ToString()}` int(11) NOT NULL AUTO_INCREMENT ,")
                command.Append($"`{ColNames.ServiceID.ToString()}` int(11) DEFAULT NULL ,")
                command.Append($"`{ColNames.ServiceVersion.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.UpdateServiceVersion.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.VendorName.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNames.PrivateIp.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.PublicIp.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.Mac.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNames.DateTime.ToString()}` DateTime DEFAULT NULL ,")
                command.Append($"`{ColNames.LogType.ToString()}` varchar(32) DEFAULT NULL ,")
                command.Append($"`{ColNames.LogText.ToString()}` text DEFAULT NULL ,")
                command.Append($"PRIMARY KEY (`{ColNames.ID.ToString()}`)")
                command.Append($" );")
            Else
                ' Any type other than Sqlite or Mysql throws. The enum name is placed straight
                ' after "Type" with no space, so the message reads like "Unknown TypeX!".
                Throw New Exception($"Unknown Type{dbType}!")
            End If

            Return command.ToString
        End Function

        ''' <summary>
        ''' The created table puts DateTime after Mac, while this enum gives DateTime the value 5.
        ''' The integer values here are therefore not column positions in that table, so read
        ''' columns by name.
        ''' </summary>
        Public Enum ColNames
            ID = 0
            ServiceID
            ServiceVersion
            UpdateServiceVersion
            VendorName
            DateTime
            PublicIp
            PrivateIp
            Mac
            LogType
            LogText
        End Enum
    End Class

    Public Class AppListTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_AppList"
        ''' <summary>
        ''' ID is 0 and Remark is 7. The created table places LastInfomation fourth, before
        ''' RegisterDateTime, so its position differs from its enum value of 6.
        ''' </summary>
        Public Enum ColNamesEnum
            ID = 0
            ServiceID
            AppName
            AppVersion
            RegisterDateTime
            LastActiveDateTime
            LastInfomation
            Remark
        End Enum

        ''' <summary>
        ''' Same two branches and the same throw as the DataServiceLogTable builder. The SQLite text
        ''' omits dbName, and the MySQL text qualifies the table with it and closes with a PRIMARY
        ''' KEY clause.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String, Optional dbType As UTS_Core.Database.DbExecutor.DbTypeEnum = UTS_Core.Database.DbExecutor.DbTypeEnum.Mysql) As String
            Dim command As New Text.StringBuilder
            If dbType = UTS_Core.Database.DbExecutor.DbTypeEnum.Sqlite Then
                command.Append($"Create Table If Not Exists `{TableName}`")
                command.Append($" (")
                command.Append($"`{ColNamesEnum.ID.ToString()}` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,")
                command.Append($"`{ColNamesEnum.ServiceID.ToString()}` int(11) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.AppName.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.AppVersion.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.LastInfomation.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.RegisterDateTime.ToString()}` DateTime DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.LastActiveDateTime.ToString()}` DateTime DEFAULT NULL ,")
                ' Remark is the last SQLite column, so it takes no trailing comma.
                command.Append($"`{ColNamesEnum.Remark.ToString()}` text DEFAULT NULL ")
                command.Append($" );")
            ElseIf dbType = UTS_Core.Database.DbExecutor.DbTypeEnum.Mysql Then
                command.Append($"Create Table If Not Exists `{dbName}`.`{TableName}`")
                command.Append($" (")
                command.Append($"`{ColNamesEnum.ID.ToString()}` int(11) NOT NULL AUTO_INCREMENT ,")
                command.Append($"`{ColNamesEnum.ServiceID.ToString()}` int(11) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.AppName.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.AppVersion.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.LastInfomation.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.RegisterDateTime.ToString()}` DateTime DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.LastActiveDateTime.ToString()}` DateTime DEFAULT NULL ,")
                ' In MySQL, Remark is followed by the PRIMARY KEY clause, so here it keeps its
                ' comma.
                command.Append($"`{ColNamesEnum.Remark.ToString()}` text DEFAULT NULL ,")
                command.Append($"PRIMARY KEY (`{ColNamesEnum.ID.ToString()}`)")
                command.Append($" );")
            Else
                Throw New Exception($"Unknown Type{dbType}!")
            End If

            Return command.ToString
        End Function
    End Class

    Public Class AppLogTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_AppLog"
        ''' <summary>
        ''' In this table the enum order matches the column order in the Create text, so ID is 0 and
        ''' LogText is 9 in both.
        ''' </summary>
        Public Enum ColNamesEnum
            ID = 0
            ServiceID
            AppName
            AppVersion
            ProjectName
            StationName
            TestPlan
            DateTime
            LogType
            LogText
        End Enum

        ''' <summary>
        ''' Builds the AppLog table text. It follows the same shape and type check as the other
        ''' builders in this file, and only the columns differ.
        ''' </summary>
        Public Shared Function CreateTableString(dbName As String, Optional dbType As UTS_Core.Database.DbExecutor.DbTypeEnum = UTS_Core.Database.DbExecutor.DbTypeEnum.Mysql) As String
            Dim command As New Text.StringBuilder
            If dbType = UTS_Core.Database.DbExecutor.DbTypeEnum.Sqlite Then
                command.Append($"Create Table If Not Exists `{TableName}`")
                command.Append($" (")
                command.Append($"`{ColNamesEnum.ID.ToString()}` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,")
                command.Append($"`{ColNamesEnum.ServiceID.ToString()}` int(11) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.AppName.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.AppVersion.ToString()}` varchar(64) DEFAULT NULL ,")
                ' ProjectName and StationName are declared varchar(64), while AppName and TestPlan
                ' get varchar(254).
                command.Append($"`{ColNamesEnum.ProjectName.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.StationName.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.TestPlan.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.DateTime.ToString()}` DateTime DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.LogType.ToString()}` varchar(32) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.LogText.ToString()}` text DEFAULT NULL ")
                command.Append($" );")
            ElseIf dbType = UTS_Core.Database.DbExecutor.DbTypeEnum.Mysql Then
                command.Append($"Create Table If Not Exists `{dbName}`.`{TableName}`")
                command.Append($" (")
                command.Append($"`{ColNamesEnum.ID.ToString()}` int(11) NOT NULL AUTO_INCREMENT ,")
                command.Append($"`{ColNamesEnum.ServiceID.ToString()}` int(11) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.AppName.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.AppVersion.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.ProjectName.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.StationName.ToString()}` varchar(64) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.TestPlan.ToString()}` varchar(254) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.DateTime.ToString()}` DateTime DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.LogType.ToString()}` varchar(32) DEFAULT NULL ,")
                command.Append($"`{ColNamesEnum.LogText.ToString()}` text DEFAULT NULL ,")
                command.Append($"PRIMARY KEY (`{ColNamesEnum.ID.ToString()}`)")
                command.Append($" );")
            Else
                Throw New Exception($"Unknown Type{dbType}!")
            End If

            Return command.ToString
        End Function
    End Class

    Public Class DevListTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_DevList"
        Public Enum ColNamesEnum
            ID = 0
            DevName
            DevType
            MAC
            FirstLoginDate
            LastOnlineDate
            UpdateTime
            OnlineStatus
            Valid
        End Enum

    End Class

    Public Class DevLogTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_DevLog"
        Public Enum ColNamesEnum
            ID = 0
            DevID
            DateTime
            Public_IP
            Private_IP
            LicFileName
            AppName
            AppVersion
            TestPlan
            UserID
            Operation
        End Enum
    End Class

    Public Class ServiceLogTable

        ''' <summary>
        ''' Unlike the other tables, this is a ReadOnly field, so its value cannot be reassigned at
        ''' runtime.
        ''' </summary>
        Public Shared ReadOnly TableName As String = "TBL_UTS_Manage_ServiceLog"
        Public Enum ColNamesEnum
            ID = 0
            CompanyName
            AppName
            AppVersion
            DateTime
            DevPublicIP
            DevPrivateIP
            DevMac
            DevOS
            DevName
            DevUserName
            DevOnline
            LogType
            LogText
        End Enum

        ''' <summary>
        ''' Takes no dbName, so the MySQL text names the table without a schema and it is created in
        ''' the connection's current database. Checks Mysql first, then Sqlite. Any other type
        ''' matches neither branch, and the method returns an empty string instead of throwing.
        ''' </summary>
        Public Shared Function CreateTableString(Optional dbType As UTS_Core.Database.DbExecutor.DbTypeEnum = UTS_Core.Database.DbExecutor.DbTypeEnum.Mysql) As String
            Dim command As New Text.StringBuilder
            If dbType = UTS_Core.Database.DbExecutor.DbTypeEnum.Mysql Then
                command.Append($"Create Table If Not Exists `{TableName}`")
                command.Append($" (")
                command.Append($"`{ColNamesEnum.ID.ToString()}` int(11) NOT NULL AUTO_INCREMENT ,")
                ' These columns carry no DEFAULT clause. Both MySQL and SQLite default a nullable
                ' column to NULL, so leaving a value out of an insert stores NULL.
                command.Append($"`{ColNamesEnum.CompanyName.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.AppName.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.AppVersion.ToString()}` varchar(254),")
                ' DateTime is the only NOT NULL column besides ID, so every insert must supply it.
                command.Append($"`{ColNamesEnum.DateTime.ToString()}` DateTime NOT NULL ,")
                command.Append($"`{ColNamesEnum.DevPublicIP.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevPrivateIP.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevMac.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevOS.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevName.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevUserName.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevOnline.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.LogType.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.LogText.ToString()}` text,")
                ' The key column is written as the literal ID rather than
                ' ColNamesEnum.ID.ToString(). Renaming that enum member would not change this
                ' clause.
                command.Append($"PRIMARY KEY (`ID`)")
                command.Append($" );")

            ElseIf dbType = UTS_Core.Database.DbExecutor.DbTypeEnum.Sqlite Then
                command.Append($"Create Table If Not Exists `{TableName}`")
                command.Append($" (")
                command.Append($"`{ColNamesEnum.ID.ToString()}` INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,")
                command.Append($"`{ColNamesEnum.CompanyName.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.AppName.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.AppVersion.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DateTime.ToString()}` DateTime NOT NULL ,")
                command.Append($"`{ColNamesEnum.DevPublicIP.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevPrivateIP.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevMac.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevOS.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevName.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevUserName.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.DevOnline.ToString()}` varchar(254),")
                command.Append($"`{ColNamesEnum.LogType.ToString()}` varchar(254),")
                ' The SQLite branch ends LogText without a comma because no PRIMARY KEY clause
                ' follows; the key is declared inline on ID.
                command.Append($"`{ColNamesEnum.LogText.ToString()}` text")
                command.Append($" );")
            End If

            Return command.ToString
        End Function

    End Class

    Public Class SyncListTable

        Public Shared Property TableName As String = "TBL_UTS_Manage_SyncList"
        ''' <summary>
        ''' The member TableName lives in the enum's scope, so a bare TableName inside this class
        ''' still means the Shared property.
        ''' </summary>
        Public Enum ColNamesEnum
            ID = 0
            TableName
            RevisionID
            SyncType
        End Enum

        ''' <summary>
        ''' Returns Create Table text for the given database type. Only the Sqlite case appends
        ''' anything.
        ''' </summary>
        Public Shared Function CreateString(type As UTS_Core.Database.DbExecutor.DbTypeEnum) As String
            Dim result As New StringBuilder

            Select Case type
                Case UTS_Core.Database.DbExecutor.DbTypeEnum.Sqlite
                    ' Unlike the other builders, the table and column names are not wrapped in
                    ' backticks.
                    result.Append($"Create Table If Not Exists {TableName}")
                    result.Append($" (")
                    ' The column names are taken from the Customer namespace's SyncListTable enum,
                    ' not from this class's ColNamesEnum. Renaming members here does not change
                    ' the columns this text creates.
                    result.Append($"{UTS_Core.UTSModule.DbTableModel.Customer.SyncListTable.ColNamesEnum.ID.ToString} INTEGER PRIMARY KEY AUTOINCREMENT NOT NULL ,")
                    result.Append($"{UTS_Core.UTSModule.DbTableModel.Customer.SyncListTable.ColNamesEnum.TableName.ToString} varchar(254) NOT NULL ,")
                    result.Append($"{UTS_Core.UTSModule.DbTableModel.Customer.SyncListTable.ColNamesEnum.RevisionID.ToString} integer NOT NULL ,")
                    result.Append($"{UTS_Core.UTSModule.DbTableModel.Customer.SyncListTable.ColNamesEnum.SyncType.ToString} varchar(254)")
                    result.Append($" );")
                Case UTS_Core.Database.DbExecutor.DbTypeEnum.Mysql
            End Select

            Return result.ToString

        End Function
    End Class

End Namespace
