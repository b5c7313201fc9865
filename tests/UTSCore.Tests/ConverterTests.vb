''' <summary>
''' The converter commands, built through TestCommandManger as the runner builds them from a row.
''' </summary>
Public Class ConverterTests

    <Fact>
    Public Sub ConverterCommandsComputeTheirRecords()
        ' GetString returns its text unchanged, braces included.
        Assert.Equal("as is {x}", Run("Converter", "GetString", "as is {x}").RecordValue)
        ' The two numbers select two of the three bytes, and the record holds them decoded as
        ' text.
        Assert.Equal("BC", Run("Converter", "GetUTF8String", "41 42 43", "1", "2").RecordValue)
        Assert.Equal("9", Run("Converter", "GetValue", "(1+2)*3").RecordValue)
        Dim bool = Run("Converter", "GetBoolean", "3>2")
        Assert.True(bool.ExecuteResult)
        Assert.Equal("True", bool.RecordValue)
        ' Here start 2 and length 3 pick cde, which places a zero-based start at c.
        Assert.Equal("cde", Run("Converter", "SubString", "abcdef", "2", "3").RecordValue)

        ' The text is split on dots and each field is padded to three digits by default, or to the
        ' width of 0000, then joined with dashes.
        Assert.Equal("001-022-333", Run("Converter", "FormatString", "1.22.333", "1", ".", "", "1", "", "-", "").RecordValue)
        Assert.Equal("0001-0022-0333", Run("Converter", "FormatString", "1.22.333", "1", ".", "", "1", "0000", "-", "").RecordValue)
        ' The second comma field is picked and its spaces are trimmed.
        Assert.Equal("b", Run("Converter", "FormatString", "a, b ,c", "2", ",", "1", "2", "", "", "").RecordValue)
        ' Mode 3 records TRUE for 12ab and fails the command for 12xy.
        Assert.Equal("TRUE", Run("Converter", "FormatString", "12ab", "3", "1", "2", "8", "2", "", "").RecordValue)
        Assert.False(Run("Converter", "FormatString", "12xy", "3", "1", "2", "8", "2", "", "").ExecuteResult)

        ' Compare modes 1 to 6 run the number range, contains, string range, not-contains, equals
        ' and length checks in that order.
        Dim compare = Function(value As String, mode As String, lower As String, upper As String) _
            Run("Converter", "Compare", value, mode, lower, upper).ExecuteResult
        Assert.True(compare("5", "1", "0", "10"))
        Assert.False(compare("11", "1", "0", "10"))
        Assert.True(compare("hello world", "2", "world", ""))
        Assert.True(compare("b", "3", "a", "c"))
        Assert.False(compare("hello", "4", "ell", ""))
        Assert.True(compare("B", "5", "A", "B"))
        Assert.False(compare("abcde", "6", "2", "4"))
        ' An unknown mode records False.
        Assert.Equal("False", Run("Converter", "Compare", "d", "9", "a", "c").RecordValue)
    End Sub
End Class
