Imports System.IO
Imports System.Xml.Serialization

Namespace Serialize
Public Class Serializer
	''' <summary>
	''' Uses the object's runtime type, so a Nothing argument fails at GetType. The XML is built
	''' fully in memory and then written with StreamWriter, which overwrites an existing file.
	''' </summary>
	Public Shared Sub SerializeToXml(path As String, srcObject As Object)
		Dim xmlSerializer As XmlSerializer = New XmlSerializer(srcObject.GetType)
		Dim xmlstr As String = String.Empty
		Using sw As StringWriter = New StringWriter()
			xmlSerializer.Serialize(sw, srcObject)
			xmlstr = sw.ToString
		End Using
		Using file = New StreamWriter(path)
			file.Write(xmlstr)
		End Using
	End Sub

	''' <summary>
	''' Uses T rather than the runtime type, so a derived instance unknown to T's serializer makes
	''' Serialize throw.
	''' </summary>
	Public Shared Sub SerializeToXml(Of T)(path As String, srcObject As T)
		Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(T))
		Dim xmlstr As String
		Using sw As StringWriter = New StringWriter()
			xmlSerializer.Serialize(sw, srcObject)
			xmlstr = sw.ToString
		End Using
		Using file = New StreamWriter(path)
			file.Write(xmlstr)
		End Using
	End Sub

	''' <summary>
	''' The file's root element must match what XmlSerializer expects for T, or Deserialize throws
	''' InvalidOperationException.
	''' </summary>
	Public Shared Function DeserializeFormXml(Of T)(path As String) As T
		Dim xmlSerializer As XmlSerializer = New XmlSerializer(GetType(T))
		Using file = New StreamReader(path)
			Return CType(xmlSerializer.Deserialize(file), T)
		End Using
	End Function
End Class
End Namespace
