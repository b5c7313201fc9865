Imports UTS_Core.UTSModule.Test.Command

''' <summary>
''' The modes and limits of CompareFunction that the commands judge their values by.
''' </summary>
Public Class CompareFunctionTests

    <Fact>
    Public Sub StringModes()
        ' The value passes when it equals either limit, and fails when it matches neither.
        Assert.True(CompareFunction.StringEquals("B", "A", "B"))
        Assert.False(CompareFunction.StringEquals("C", "A", "B"))
        ' When both limits are empty, any value passes.
        Assert.True(CompareFunction.StringEquals("x", "", ""))
        ' A value passes when it does not contain the lower limit. In the third case it still
        ' fails, even with an empty lower limit, because the value appears inside the upper
        ' argument.
        Assert.True(CompareFunction.StringIsNotContain("hello", "xyz", ""))
        Assert.False(CompareFunction.StringIsNotContain("hello", "ell", ""))
        Assert.False(CompareFunction.StringIsNotContain("ab", "", "xaby"))
        ' The value passes when it contains the lower limit or appears inside the upper one.
        Assert.True(CompareFunction.StringContain("AB", "A", "XABY"))
        Assert.False(CompareFunction.StringContain("AB", "C", ""))
        ' Surrounding spaces and case are ignored. The value abd passes against ABC when no upper
        ' limit is given, but fails once one is, and a blank value always fails.
        Assert.True(CompareFunction.StringContain_Momo(" abc ", "ABC", ""))
        Assert.True(CompareFunction.StringContain_Momo("abd", "ABC", ""))
        Assert.False(CompareFunction.StringContain_Momo("abd", "ABC", "XYZ"))
        Assert.False(CompareFunction.StringContain_Momo(" ", "", ""))
        ' The value must fall between the two limits by string order. Case is ignored, so A lies
        ' within a range from a to a.
        Assert.True(CompareFunction.StringCompare("b", "A", "C"))
        Assert.False(CompareFunction.StringCompare("d", "A", "C"))
        Assert.True(CompareFunction.StringCompare("A", "a", "a"))
    End Sub

    <Fact>
    Public Sub LengthAndCharacterModes()
        ' Both length limits are inclusive, and an empty upper limit leaves the length unbounded.
        Assert.True(CompareFunction.StringLengthCheck("abc", "2", "4"))
        Assert.False(CompareFunction.StringLengthCheck("a", "2", "4"))
        Assert.False(CompareFunction.StringLengthCheck("abcde", "2", "4"))
        Assert.True(CompareFunction.StringLengthCheck("abcdef", "0", ""))
        ' Mode 1 accepts a sign and a decimal point along with digits, but rejects letters.
        Assert.True(CompareFunction.StringEachCharCheck("-1.5", "1"))
        Assert.False(CompareFunction.StringEachCharCheck("1a", "1"))
        ' Mode 2 accepts hex digits and spaces but not g. Mode 3 rejects a tab, while mode 0
        ' accepts it.
        Assert.True(CompareFunction.StringEachCharCheck("0a ff", "2"))
        Assert.False(CompareFunction.StringEachCharCheck("0g", "2"))
        Assert.False(CompareFunction.StringEachCharCheck("a" & vbTab, "3"))
        Assert.True(CompareFunction.StringEachCharCheck("a" & vbTab, "0"))
    End Sub

    <Fact>
    Public Sub NumberLimitsAreInclusiveAndNonNumericLimitsAreIgnored()
        ' Both limits are inclusive, so 5 and 10 pass a range from 5 to 10 and 4.9 does not.
        Assert.True(CompareFunction.DoubleCompare("5", "5", "10"))
        Assert.True(CompareFunction.DoubleCompare("10", "5", "10"))
        Assert.False(CompareFunction.DoubleCompare("4.9", "5", "10"))
        ' A value that is not a number passes only while no numeric limit is set.
        Assert.True(CompareFunction.DoubleCompare("x", "", ""))
        Assert.False(CompareFunction.DoubleCompare("x", "1", ""))
        Assert.True(CompareFunction.DoubleCompare("7", "a", "b"))
        ' These asserts fit rounding half to even: 2.5 becomes 2 and fails a lower limit of 3,
        ' while 3.5 becomes 4 and passes 4 to 4.
        Assert.False(CompareFunction.IntegerCompare("2.5", "3", ""))
        Assert.True(CompareFunction.IntegerCompare("3.5", "4", "4"))
    End Sub

    <Fact>
    Public Sub ListsAreJudgedFieldByField()
        ' The value 7 lies outside 0 to 5, yet the call passes when 6 and 9 are added and fails
        ' when 8 and 9 are, so the later pair decides the result here.
        Assert.True(CompareFunction.ParamDoubleListCompare({"7"}.ToList(), "0", "5", "6", "9"))
        Assert.False(CompareFunction.ParamDoubleListCompare({"7"}.ToList(), "0", "5", "8", "9"))
        ' Colons split the limits by field. The value 20 fails its upper limit of 10, but with a
        ' single limit the second field goes unchecked.
        Assert.False(CompareFunction.ParamDoubleListCompare({"1", "20"}.ToList(), "0:0", "5:10"))
        Assert.True(CompareFunction.ParamDoubleListCompare({"1", "20"}.ToList(), "0", "5"))
        Assert.False(CompareFunction.ParamIntegerListCompare({"5", "7"}.ToList(), "0:0", "10:6"))
        ' With an empty upper limit, z passes a lower limit of b in the second field, and a does
        ' not.
        Assert.True(CompareFunction.ParamStringListCompare({"a", "z"}.ToList(), "a:b", ""))
        Assert.False(CompareFunction.ParamStringListCompare({"a", "a"}.ToList(), "a:b", ""))
    End Sub
End Class
