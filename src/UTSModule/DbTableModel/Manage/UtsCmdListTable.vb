' Defines the command-list table as an enum of its columns plus a method that builds the
' MySQL-style statement creating it. Column names in the SQL come from the enum member names
' through string interpolation, so renaming a member renames the generated column. Each command
' row has six parameter slots, and every slot has description, type, lower, upper and value
' columns.
Imports System.Text

Namespace UTSModule.DbTableModel.Manage
Public Class UtsCmdListTable
    ''' <summary>
    ''' Members are numbered from 0 in declaration order, so ID is 0, ParamDesc1 is 6 and
    ''' ParamValue6 is 35; inserting a member shifts every later number.
    ''' </summary>
    Public Enum ColNamesEnum
        ID = 0
        CmdType
        CmdName
        CmdDesc
        UpdateTime
        ParamCount
        ParamDesc1
        ParamType1
        ParamLower1
        ParamUpper1
        ParamValue1
        ParamDesc2
        ParamType2
        ParamLower2
        ParamUpper2
        ParamValue2
        ParamDesc3
        ParamType3
        ParamLower3
        ParamUpper3
        ParamValue3
        ParamDesc4
        ParamType4
        ParamLower4
        ParamUpper4
        ParamValue4
        ParamDesc5
        ParamType5
        ParamLower5
        ParamUpper5
        ParamValue5
        ParamDesc6
        ParamType6
        ParamLower6
        ParamUpper6
        ParamValue6
    End Enum
    Public Shared ReadOnly Property TableName As String = "TBL_UTS_Manage_UtsCmdList"
    ''' <summary>
    ''' Returns one statement on a single line with no newlines; because of "If Not Exists", running
    ''' it against a database that already has the table changes nothing, so later edits here do not
    ''' reach an existing table.
    ''' </summary>
    Public Shared Function CreateTableString() As String
        Dim result = New StringBuilder
        result.Append($"Create Table If Not Exists `{TableName}`")
        result.Append(" (")
        ' Interpolating an enum value gives its member name, so this emits `ID` rather than the
        ' number 0.
        result.Append($"`{ColNamesEnum.ID}` int(11) NOT NULL AUTO_INCREMENT,")
        result.Append($"`{ColNamesEnum.CmdType}` varchar(254) NOT NULL,")
        result.Append($"`{ColNamesEnum.CmdName}` varchar(254) NOT NULL,")
        result.Append($"`{ColNamesEnum.CmdDesc}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.UpdateTime}` datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,")
        ' Defaults to 0 when an insert leaves the column out.
        result.Append($"`{ColNamesEnum.ParamCount}` int(11) NOT NULL DEFAULT 0,")
        ' Every parameter column is nullable text, so bounds and values are stored as strings
        ' whatever the matching type column holds.
        result.Append($"`{ColNamesEnum.ParamDesc1}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamType1}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamLower1}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamUpper1}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamValue1}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamDesc2}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamType2}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamLower2}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamUpper2}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamValue2}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamDesc3}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamType3}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamLower3}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamUpper3}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamValue3}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamDesc4}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamType4}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamLower4}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamUpper4}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamValue4}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamDesc5}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamType5}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamLower5}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamUpper5}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamValue5}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamDesc6}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamType6}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamLower6}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamUpper6}` varchar(254) DEFAULT NULL,")
        result.Append($"`{ColNamesEnum.ParamValue6}` varchar(254) DEFAULT NULL,")
        ' The key clause has no trailing comma because it is the last item before the closing
        ' parenthesis, while every column line before it must end with one.
        result.Append($"PRIMARY KEY (`{ColNamesEnum.ID}`)")
        result.Append(" );")
        Return result.ToString
    End Function
End Class
End Namespace
