Imports System.ComponentModel
Imports System.Reflection

Namespace EnumExtend
    ''' <summary>
    ''' A value with no single named member, such as combined flags or an undefined number, makes
    ''' GetField return Nothing, so GetEnumDescription gives the value's own text.
    ''' </summary>
    Public Class EnumExtender
        ''' <summary>
        ''' 获取枚举的描述
        ''' </summary>
        ''' <param name="enumValue">枚举值</param>
        ''' <returns>枚举的描述</returns>
        Public Shared Function GetEnumDescription(ByVal enumValue As [Enum]) As String
            ' 获取该枚举的类型
            Dim enumType As Type = enumValue.[GetType]()

            ' 反射出每个字段信息
            Dim field As FieldInfo = enumType.GetField(enumValue.ToString())
            If field Is Nothing Then Return enumValue.ToString()

            ' 获取当前枚举值的描述
            Dim attributes As DescriptionAttribute() = DirectCast(field.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())

            ' 取出描述
            If attributes.Length > 0 Then
                ' Only the first DescriptionAttribute is used.
                Return attributes(0).Description
            End If

            ' Falls back to the member name when no DescriptionAttribute is present.
            Return field.Name
        End Function

        ''' <summary>
        ''' 获取枚举的所有描述
        ''' </summary>
        ''' <param name="enumType">枚举类型</param>
        ''' <returns>所有枚举的描述</returns>
        Public Shared Function GetEnumAllDesc(ByVal enumType As Type) As String()
            ' 反射出每个字段信息
            Dim fields As FieldInfo() = enumType.GetFields(BindingFlags.[Static] Or BindingFlags.[Public])

            ' 结果
            Dim result As List(Of String) = New List(Of String)()

            ' Public static fields are exactly the enum members; the instance value__ field is
            ' excluded.
            For Each field As FieldInfo In fields
                ' 获取当前枚举值的描述
                Dim attributes As DescriptionAttribute() = DirectCast(field.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())

                ' 添加描述
                If attributes.Length > 0 Then
                    result.Add(attributes(0).Description)
                Else
                    result.Add(field.Name)
                End If
            Next

            Return result.ToArray()
        End Function
    End Class
End Namespace
