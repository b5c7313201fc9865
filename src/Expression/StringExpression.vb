Namespace Expression
''' <summary>
''' Evaluates infix arithmetic, bitwise, comparison and logical expressions over Doubles.
''' Two-character operators are first rewritten to one-letter codes, and the rewritten text is then
''' reduced with a number stack and an operator stack ranked by GetCharacterPriority. Comparisons
''' and logic yield 1 or 0.
''' </summary>
Public Class StringExpression
	''' <summary>
	''' Tolerance used when treating Doubles as zero or equal: the divisor check, '=', '==',
	''' '&lt;&gt;'/'!=' and the truth test in GetBooleanResult.
	''' </summary>
	Private Shared _doublePrecision As Double = 0.000001
	Public Shared Function UseMarkSymbolReplace(str As String) As String
		Dim sb = New Text.StringBuilder
		' Order matters here: '>>' and '<<' are mapped before '>=' and '<=', so '>>=' becomes 'r='
		' rather than '>g'.
		str = str.Replace(" ", "")
		str = str.Replace(">>", "r")
		str = str.Replace("<<", "l")
		str = str.Replace("||", "o")
		str = str.Replace("&&", "a")
		str = str.Replace(">=", "g")
		str = str.Replace("<=", "s")
		str = str.Replace("<>", "u")
		str = str.Replace("!=", "u")
		str = str.Replace("==", "e")

		' A '-' at the start or right after '(' gets a '0' in front, which turns unary minus into
		' subtraction: '-3*(-2)' becomes '0-3*(0-2)', which gives 6.
		For i As Integer = 0 To str.Length - 1
			If i = 0 Then
				If str(i) = "-"c Then sb.Append("0"c)
				sb.Append(str(i))
			ElseIf str(i) = "-"c AndAlso str(i - 1) = "("c Then
				sb.Append("0"c)
				sb.Append(str(i))
			Else
				sb.Append(str(i))
			End If
		Next
		Return sb.ToString
	End Function

	''' <summary>
	''' Replaces each 'B' followed by decimal digits with the decimal text of that byte of buf and
	''' copies other characters unchanged, so with buf = {5, 200}, 'B1+B0' becomes '200+5'. Returns
	''' an empty string when a 'B' ends the text, has no digit after it, or indexes past buf.
	''' </summary>
	Public Shared Function ReplaceBytes(buf As Byte(), expressionString As String) As String
		Dim ch As Char
		Dim con As Integer = 0
		Dim temp As String = ""
		Dim indexText As String
		Dim index As Integer
		For i As Integer = 0 To expressionString.Length - 1
			If expressionString(i) <> "B"c Then
				temp = temp & expressionString(i)
				Continue For
			End If
			If i + 1 >= expressionString.Length Then Return ""
			' con counts the digits after the 'B'; the loop stops at the first non-digit or at the
			' end of the text.
			ch = expressionString(i + con + 1)
			Do While IsNumeric(ch)
				con += 1
				If i + con + 1 >= expressionString.Length Then
					Exit Do
				ElseIf i + con + 1 < expressionString.Length Then
					ch = expressionString(i + con + 1)
				Else
					Exit Do
				End If
			Loop
			If con <= 0 Then
				Return ""
			End If
			' Mid is 1-based, so start i + 2 is the character right after the 'B'. A digit run too
			' long for Int32 makes Convert.ToInt32 throw.
			indexText = Mid(expressionString, i + 1 + 1, con)
			index = Convert.ToInt32(indexText)
			If index > (buf.Length - 1) Then
				Return ""
			End If
			temp = temp & buf(index).ToString
			' Skips the digits just consumed; the For step then moves past the last one.
			i += con
			con = 0
		Next
		Return temp
	End Function

	Public Shared Function GetBooleanResult(exp As String) As Boolean
		If exp Is Nothing Then Return False
		If String.IsNullOrWhiteSpace(exp) Then Return False

		' Lowercasing matches any casing of true/false and keeps the operator codes lowercase;
		' 'TRUE&&false' becomes '1&&0', which evaluates to 0 and returns False.
		exp = exp.ToLower()
		If exp.Equals("false") Then Return False
		If exp.Equals("true") Then Return True
		exp = exp.Replace("false", "0")
		exp = exp.Replace("true", "1")
		Dim result = GetDoubleExpressionResult(exp).ToString
		Console.WriteLine($"Result:{result}")
		' Any result whose magnitude exceeds 1e-6 counts as true, so -1 gives True. Exceptions
		' from evaluation are not caught here.
		Return Math.Abs(GetDoubleExpressionResult(exp) - 0) > _doublePrecision
	End Function

	''' <summary>
	''' Each operator first reduces stacked operators of equal or higher priority down to the
	''' nearest '(' (left-associative), then is pushed. For '2+3*4', '*' outranks '+', so both wait
	''' and the final pass gives 12, then 14. The result is rounded to 3 decimals. Empty input
	''' leaves nothing to pop, so Stack.Pop throws.
	''' </summary>
	Public Shared Function GetDoubleExpressionResult(str As String) As Double
		Dim stackNums As New Stack(Of Double)
		Dim stackChars As New Stack(Of Char)
		Dim tempc As Char
		Dim epress As Boolean = False
		str = UseMarkSymbolReplace(str)
		For i As Integer = 0 To str.Length - 1
			tempc = str(i)
			' Reads a run of digits and '.' as one number; a '.' that does not follow a digit goes
			' to the operator branch, where GetCharacterPriority throws.
			If tempc >= "0"c AndAlso tempc <= "9"c Then
				Dim num As String = String.Empty
				Dim step1 As Integer = 1
				num &= tempc
				epress = True
				Do While epress
					If i + step1 >= str.Length Then Exit Do
					tempc = str(i + step1)
					If tempc >= "0"c AndAlso tempc <= "9"c Then
						num &= tempc
						step1 += 1
					ElseIf tempc = "."c Then
						num &= tempc
						step1 += 1
					Else
						epress = False
					End If
				Loop
				stackNums.Push(Double.Parse(num))
				' Leaves i on the last digit, so the end-of-text check below still fires on this
				' pass and the For step lands on the next character.
				i += step1 - 1
			Else
				' Characters rated -1 are passed over without effect.
				Dim characterType As Integer = CheckCharValidity(tempc)
				If characterType = 1 Then
					If stackChars.Count = 0 Then
						stackChars.Push(tempc)
					Else
						Dim currentPriority As Integer = GetCharacterPriority(tempc)
						Dim num1 As Double
						' '(' (priority 11) stops the loop. ')' (priority 0) reduces everything
						' back to '(' and then pops the '(' itself, so '(1+2)*3' becomes 3 before
						' '*' is read.
						Do While stackChars.Count > 0 AndAlso GetCharacterPriority(stackChars.Peek) < 11 AndAlso Not currentPriority > GetCharacterPriority(stackChars.Peek)
							Dim num2 As Double = stackNums.Pop
							num1 = stackNums.Pop
							stackNums.Push(GetDoubleResult(num1, num2, stackChars.Pop))
						Loop
						If currentPriority = 0 Then
							stackChars.Pop()
						Else
							stackChars.Push(tempc)
						End If
					End If
				End If
			End If
			' After the last character, priority -1 forces every remaining operator down to '(' to
			' be applied.
			If i = str.Length - 1 Then
				Dim currentPriority As Integer = -1
				Dim num1 As Double
				Do While stackChars.Count > 0 AndAlso GetCharacterPriority(stackChars.Peek) < 11 AndAlso Not currentPriority > GetCharacterPriority(stackChars.Peek)
					Dim num2 As Double = stackNums.Pop
					num1 = stackNums.Pop
					stackNums.Push(GetDoubleResult(num1, num2, stackChars.Pop))
				Loop
			End If
		Next
		Return Math.Round(stackNums.Pop(), 3)
	End Function

	''' <summary>
	''' num1 is the left operand. '&amp;&amp;' and '||' treat only values above 0 as true.
	''' </summary>
	Public Shared Function GetDoubleResult(num1 As Double, num2 As Double, c As Char) As Double
		Dim result As Double
		Select Case c
			Case "*"c
				result = num1 * num2
			Case "/"c
				' '%' has no such check; a Double Mod by 0 gives NaN.
				If Math.Abs(num2 - 0) < _doublePrecision Then Throw New Exception("除数为0执行失败")
				result = num1 / num2
			Case "%"c
				result = num1 Mod num2
			Case "+"c
				result = num1 + num2
			Case "-"c
				result = num1 - num2
			' Operands of shift and bitwise operators pass through CInt, which rounds halves to
			' even (2.5 gives 2). Integer shift counts are masked to their low 5 bits.
			Case "l"c
				result = CInt(num1) << CInt(num2)
			Case "r"c
				result = CInt(num1) >> CInt(num2)
			Case "&"c
				result = CInt(num1) And CInt(num2)
			' '^' is bitwise XOR, not power.
			Case "^"c
				result = CInt(num1) Xor CInt(num2)
			Case "|"c
				result = CInt(num1) Or CInt(num2)
			Case ">"c
				result = CInt(IIf(num1 > num2, 1, 0))
			Case "<"c
				result = CInt(IIf(num1 < num2, 1, 0))
			Case "="c
				result = CInt(IIf(Math.Abs(num1 - num2) < _doublePrecision, 1, 0))
			Case "g"c
				result = CInt(IIf(num1 >= num2, 1, 0))
			Case "s"c
				result = CInt(IIf(num1 <= num2, 1, 0))
			Case "u"c
				result = CInt(IIf(Math.Abs(num1 - num2) > _doublePrecision, 1, 0))
			Case "e"c
				result = CInt(IIf(Math.Abs(num1 - num2) < _doublePrecision, 1, 0))
			Case "a"c
				If num1 > 0 AndAlso num2 > 0 Then
					result = 1
				Else
					result = 0
				End If
			Case "o"c
				If num1 > 0 OrElse num2 > 0 Then
					result = 1
				Else
					result = 0
				End If
			Case Else
				Throw New Exception($"未知的操作符：[{c}]")
		End Select
		Return result
	End Function

	''' <summary>
	''' Larger numbers bind tighter. Any other character, including '.', throws.
	''' </summary>
	Private Shared Function GetCharacterPriority(c As Char) As Integer
		Dim priority As Integer
		Select Case c
			Case "("c
				priority = 11
			Case "*"c, "/"c, "%"c
				priority = 10
			Case "+"c, "-"c
				priority = 9
			Case "l"c, "r"c
				priority = 8
			Case ">"c, "<"c, "g"c, "s"c
				priority = 7
			Case "="c, "e"c, "u"c
				priority = 6
			Case "&"c
				priority = 5
			Case "^"c
				priority = 4
			Case "|"c
				priority = 3
			Case "a"c
				priority = 2
			Case "o"c
				priority = 1
			Case ")"c
				priority = 0
			Case Else
				Throw New Exception($"未知的操作符：[{c}]")
		End Select
		Return priority
	End Function

	''' <summary>
	''' Returns 0 for digits, 1 for operators, parentheses, '.' and the one-letter codes, and -1
	''' otherwise.
	''' </summary>
	Private Shared Function CheckCharValidity(c As Char) As Integer
		Select Case c
			Case "0"c To "9"c
				Return 0
			Case "+"c, "-"c, "*"c, "/"c, "("c, ")"c, "&"c, "^"c, "|"c, "%"c, ">"c, "<"c, "="c, "."c, "a"c, "o"c, "r"c, "l"c, "g"c, "s"c, "u"c, "e"c
				Return 1
			Case Else
				Return -1
		End Select
	End Function

	''' <summary>
	''' Runs on the raw text with spaces removed, before any operator rewriting.
	''' </summary>
	Public Shared Function CheckExpressionString(str As String) As Boolean
		str = str.Replace(" ", "")
		For i As Integer = 0 To str.Length - 1
			If CheckCharValidity(str(i)) = -1 Then
				Return False
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' dblResult is set only on success, through Double.ToString in the current culture; blank
	''' text, a rejected character or any exception returns False.
	''' </summary>
	Public Shared Function ExecuteLimit(strExpression As String, ByRef dblResult As String) As Boolean
		If String.IsNullOrWhiteSpace(strExpression) Then
			Return False
		End If
		If Not CheckExpressionString(strExpression) Then
			Return False
		End If
		Try
			'计算方案1
			dblResult = GetDoubleExpressionResult(strExpression).ToString
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

End Class
End Namespace
