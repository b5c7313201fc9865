Imports System.Text

Namespace Database.Sqlite
    ''' <summary>
    ''' 数据字段参数
    ''' </summary>
    Public Class DataParam

        ''' <summary>
        ''' 字段名称
        ''' </summary>
        Public Property ColumnName As String

        ''' <summary>
        ''' Value
        ''' </summary>
        Public Property Value As String

        ''' <summary>
        ''' Member names are written verbatim as the SQL type by ToAddColString, so renaming a
        ''' member changes the emitted column definition.
        ''' </summary>
        Public Enum DataTypeEnum
            Varchar
            Nchar
            Blob
            Bit
            Datetime
            [Decimal]
            Real
            UniqueIdentifier
            Int
            [Integer]
            TinyInt
            [Single]
            Nvarchar
            SmallInt
            SmallUint
            Uint
            UnsignedInteger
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
        ''' 是否唯一
        ''' </summary>
        Public Property IsUnique As Boolean

        ''' <summary>
        ''' 生成增加列的字符串
        ''' </summary>
        Public Function ToAddColString() As String
            ' Output shape is `name` TYPE[(len)] Default Null|Not Null [Default 'value'] [PRIMARY
            ' KEY [AUTOINCREMENT]]; Value and IsUnique are not used here.
            Dim addSb As New StringBuilder
            addSb.Append($"`{ColumnName}`")
            Select Case DataType
                Case DataTypeEnum.Varchar, DataTypeEnum.Nchar, DataTypeEnum.Nvarchar
                    ' Only text types get a length, e.g. Varchar with length 32 gives "
                    ' Varchar(32) ".
                    addSb.Append($" {DataType}({DataTypeLength}) ")
                Case DataTypeEnum.Int, DataTypeEnum.Integer
                    addSb.Append($" {DataType}")
                Case Else
                    addSb.Append($" {DataType}")
            End Select
            ' IsNull defaults to True, so a column is nullable unless this flag is cleared. A
            ' DefaultValue takes the place of the Null default.
            If IsNull Then
                If String.IsNullOrEmpty(DefaultValue) Then addSb.Append(" Default Null")
            Else
                addSb.Append(" Not Null")
            End If
            If Not String.IsNullOrEmpty(DefaultValue) Then
                addSb.Append($" Default '{DefaultValue.Replace("'", "''")}'")
            End If
            If IsPrimaryKey Then
                addSb.Append(" PRIMARY KEY")
            End If
            ' SQLite takes AUTOINCREMENT only after PRIMARY KEY.
            If IsAutoIncrement Then
                addSb.Append(" AUTOINCREMENT")
            End If
            Return addSb.ToString
        End Function
    End Class
End Namespace
