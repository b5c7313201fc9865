' Describes one MySQL table column and renders it as a column-definition fragment for adding that
' column. Callers fill the properties and then call ToAddColString, which reads the name,
' DataType, DataTypeLength, the flags and DefaultValue. Value is not read there. Type names are
' written as the enum member's name.
Imports System.Text

Namespace Database.Mysql
    Public Class DataParam
        ''' <summary>
        ''' 字段名称
        ''' </summary>
        Public Property ColumnName As String

        ''' <summary>
        ''' Value
        ''' </summary>
        Public Property Value As String

        Public Enum DataTypeEnum
            Tinyint
            Smallint
            Mediumint
            [Int]
            [Integer]
            Bigint
            [Float]
            [Double]
            [Decimal]
            [Date]
            Time
            Year
            Datetime
            Timestamp
            [Char]
            Varchar
            Tinyblob
            Tinytext
            Blob
            Text
            Mediumblob
            Mediumtext
            Longblob
            Longtext
        End Enum

        ''' <summary>
        ''' 默认值
        ''' </summary>
        Public Property DefaultValue As String
        ''' <summary>
        ''' 数据类型
        ''' </summary>
        Public Property DataType As DataTypeEnum
        ''' <summary>
        ''' 数据长度
        ''' </summary>
        Public Property DataTypeLength As Integer
        ''' <summary>
        ''' Read only when DataType is Int.
        ''' </summary>
        Public Property IsUnsigned As Boolean
        ''' <summary>
        ''' 是否可以为空
        ''' </summary>
        Public Property IsNull As Boolean = True
        ''' <summary>
        ''' 是否自动增加
        ''' </summary>
        Public Property IsAutoIncrement As Boolean
        ''' <summary>
        ''' 是否主键
        ''' </summary>
        Public Property IsPrimaryKey As Boolean

        ''' <summary>
        ''' 生成增加列的字符串
        ''' </summary>
        Public Function ToAddColString() As String
            ' Output shape is `name` TYPE[(len) ] Default Null|Not Null [Default 'value'] [PRIMARY
            ' KEY].
            Dim addSb As New StringBuilder
            addSb.Append($"`{ColumnName}`")
            Select Case DataType
                ' Only the character types get a length. For example, Name, Varchar, length 32,
                ' nullable, no default gives "`Name` Varchar(32)  Default Null", with a double
                ' space from the trailing blank.
                Case DataTypeEnum.Varchar, DataTypeEnum.Char
                    addSb.Append($" {DataType}({DataTypeLength}) ")
                ' Only Int takes Unsigned and AUTO_INCREMENT. Integer, Bigint and the other
                ' numeric types fall to Case Else, so IsUnsigned and IsAutoIncrement are ignored
                ' for them.
                Case DataTypeEnum.Int
                    addSb.Append($" {DataType}")
                    If Me.IsUnsigned Then
                        addSb.Append(" Unsigned")
                    End If
                    If Me.IsAutoIncrement Then
                        addSb.Append($" AUTO_INCREMENT")
                    End If
                Case Else
                    addSb.Append($" {DataType}")
            End Select
            ' IsNull defaults to True, so columns are nullable unless cleared. A DefaultValue takes
            ' the place of the Null default.
            If IsNull Then
                If String.IsNullOrEmpty(DefaultValue) Then addSb.Append(" Default Null")
            Else
                ' A cleared IsNull with a default gives "Not Null Default 'x'".
                addSb.Append(" Not Null")
            End If
            If Not String.IsNullOrEmpty(DefaultValue) Then
                ' Backslashes and single quotes are doubled so the value stays inside the quoted
                ' literal. For example, O'Brien becomes 'O''Brien'.
                addSb.Append($" Default '{DefaultValue.Replace("\", "\\").Replace("'", "''")}'")
            End If
            If IsPrimaryKey Then
                addSb.Append(" PRIMARY KEY")
            End If
            Return addSb.ToString
        End Function
    End Class
End Namespace
