Imports UTS_Core.Expression

''' <summary>
''' The rules of StringExpression that the converter, compare and port commands rest on.
''' </summary>
Public Class ExpressionTests

    ''' <summary>
    ''' 1&lt;&lt;3+1 is 16 because + binds tighter than &lt;&lt;, and 6&amp;3|8 is 2|8, which is 10.
    ''' 6^3 is 5, so ^ is exclusive or. Comparisons give 1 or 0, &amp;&amp; binds tighter than ||,
    ''' and 10/3 equals 3.333 exactly, so results come back rounded to three places.
    ''' </summary>
    <Theory>
    <InlineData("1+2*3", 7)>
    <InlineData("(1+2)*3", 9)>
    <InlineData("10-4-3", 3)>
    <InlineData("2*3%4", 2)>
    <InlineData("7/2", 3.5)>
    <InlineData("10/3", 3.333)>
    <InlineData("-2+5", 3)>
    <InlineData("(-2)*3", -6)>
    <InlineData("1<<3+1", 16)>
    <InlineData("256>>4", 16)>
    <InlineData("6&3|8", 10)>
    <InlineData("6^3", 5)>
    <InlineData("1+1==2", 1)>
    <InlineData("3>=3", 1)>
    <InlineData("2!=2", 0)>
    <InlineData("2<>3", 1)>
    <InlineData("3>2&&2>3", 0)>
    <InlineData("3>2||2>3", 1)>
    <InlineData("1||0&&0", 1)>
    Public Sub OperatorsFollowTheirPrecedence(expression As String, expected As Double)
        Assert.Equal(expected, StringExpression.GetDoubleExpressionResult(expression))
    End Sub

    <Fact>
    Public Sub DivisionByZeroThrows()
        ' Division by zero raises an exception instead of giving infinity.
        Assert.ThrowsAny(Of Exception)(Function() StringExpression.GetDoubleExpressionResult("1/0"))
    End Sub

    <Fact>
    Public Sub BooleanResultsReadTrueAndFalseWords()
        Assert.True(StringExpression.GetBooleanResult("TRUE"))
        Assert.False(StringExpression.GetBooleanResult("true&&false"))
        ' Any nonzero result counts as true, as 6-5 = 1 does here, and a blank string gives false.
        Assert.True(StringExpression.GetBooleanResult("2*3-5"))
        Assert.False(StringExpression.GetBooleanResult(" "))
    End Sub

    <Fact>
    Public Sub ByteReferencesAreReplacedOrTheExpressionIsDropped()
        ' Bn stands for the byte at index n. A reference past the end of the array empties the
        ' whole expression.
        Assert.Equal("10+255", StringExpression.ReplaceBytes({10, 255}, "B0+B1"))
        Assert.Equal("", StringExpression.ReplaceBytes({10}, "B0+B1"))
        Assert.False(StringExpression.CheckExpressionString("1+x"))
        Dim limit As String = Nothing
        ' ExecuteLimit writes the evaluated result into limit through its ByRef argument and
        ' returns True.
        Assert.True(StringExpression.ExecuteLimit("2*5", limit))
        Assert.Equal("10", limit)
        Assert.False(StringExpression.ExecuteLimit("", limit))
    End Sub
End Class
