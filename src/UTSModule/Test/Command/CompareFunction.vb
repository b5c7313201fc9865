' Pass/fail checks that judge a test value held as text against lower and upper limits also held
' as text, returning True when the value is acceptable. A blank limit usually leaves that side
' unchecked. The Param*ListCompare methods split colon-separated limit strings, pair the i-th
' value with the i-th fields, hand each pair to the matching single-value check and stop at the
' first failure. The TestCommandReturn overloads read RecordValue and the limits from a step
' result.
Namespace UTSModule.Test.Command
Public Class CompareFunction

    Public Shared Function StringCompare(testReturn As TestCommandReturn) As Boolean
        Return StringCompare(testReturn.RecordValue, testReturn.LowerLimit, testReturn.UpperLimit)
    End Function

    ''' <summary>
    ''' Passes when the value equals either non-blank limit by ordinal String.Equals, and a
    ''' lower-limit match returns at once. Both limits blank leave True. Example: value "OK", lower
    ''' "PASS", upper "OK" misses the lower limit, matches the upper one and returns True.
    ''' </summary>
    Public Shared Function StringEquals(value As String, lowerLimit As String, upperLimit As String) As Boolean
        Dim result As Boolean = True

        If Not String.IsNullOrWhiteSpace(lowerLimit) Then
            If Not String.Equals(value, lowerLimit) Then
                result = False
            Else
                Return True
            End If
        End If

        If Not String.IsNullOrWhiteSpace(upperLimit) Then
            If Not String.Equals(value, upperLimit) Then
                result = False
            Else
                Return True
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Fails at once when the value contains the non-blank lower limit. A non-blank upper limit
    ''' fails the value when the upper-limit text contains it. Example: value "ERR" with upper "NO
    ''' ERROR" returns False.
    ''' </summary>
    Public Shared Function StringIsNotContain(value As String, lowerLimit As String, upperLimit As String) As Boolean
        Dim result As Boolean = True

        If Not String.IsNullOrWhiteSpace(lowerLimit) Then
            If value.Contains(lowerLimit) Then
                result = False
                Return result
            End If
        End If

        If Not String.IsNullOrWhiteSpace(upperLimit) Then
            If upperLimit.Contains(value) Then
                result = False
            End If
        End If

        Return result
    End Function


    ''' <summary>
    ''' Inverse of StringIsNotContain: the value must contain a non-blank lower limit, and a
    ''' non-blank upper limit must contain the value. Example: "V1" passes with lower "V" and upper
    ''' "V1.2".
    ''' </summary>
    Public Shared Function StringContain(value As String, lowerLimit As String, upperLimit As String) As Boolean
        Dim result As Boolean = True

        If Not String.IsNullOrWhiteSpace(lowerLimit) Then
            If value.Contains(lowerLimit) = False Then
                result = False
                Return result
            End If
        End If

        If Not String.IsNullOrWhiteSpace(upperLimit) Then
            If upperLimit.Contains(value) = False Then
                result = False
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' All three arguments are upper-cased and trimmed first, so none may be null. A blank value
    ''' fails. Otherwise the value fails only when both limits are non-blank and it equals neither
    ''' of them, so with either limit blank any non-blank value passes. Example: " abc " becomes
    ''' "ABC" and passes with lower "ABC".
    ''' </summary>
    Public Shared Function StringContain_Momo(value As String, lowerLimit As String, upperLimit As String) As Boolean
        Dim result As Boolean = True
        value = Trim(value.ToUpper)
        lowerLimit = Trim(lowerLimit.ToUpper)
        upperLimit = Trim(upperLimit.ToUpper)
        If String.IsNullOrWhiteSpace(value) Then
            result = False
            Return result
        End If

        If Not String.IsNullOrWhiteSpace(lowerLimit) Then
            If value <> lowerLimit Then
                If Not String.IsNullOrWhiteSpace(upperLimit) Then
                    If value <> upperLimit Then
                        result = False
                        Return result
                    End If
                End If
            End If

        End If

        Return result
    End Function


    ''' <summary>
    ''' String.Compare with ignoreCase True orders text by the current culture without regard to
    ''' case. Both bounds are inclusive, and the lower one is tested first. Example: "b" with limits
    ''' "A" and "C" passes, while "D" clears "A" but sorts after "C" and fails.
    ''' </summary>
    Public Shared Function StringCompare(value As String, lowerLimit As String, upperLimit As String) As Boolean
        Dim result As Boolean = True

        If Not String.IsNullOrWhiteSpace(lowerLimit) Then
            If String.Compare(value, lowerLimit, True) < 0 Then
                result = False
                Return result
            End If
        End If

        If Not String.IsNullOrWhiteSpace(upperLimit) Then
            If String.Compare(value, upperLimit, True) > 0 Then
                result = False
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Non-blank limits go through CInt, which throws on non-numeric text. A limit of zero or less
    ''' disables its side just like a blank one. Example: "ABCDE" with lower "3" and upper "4" meets
    ''' the minimum but is longer than 4, so the result is False.
    ''' </summary>
    Public Shared Function StringLengthCheck(value As String, lowerLimit As String, upperLimit As String) As Boolean
        Dim result As Boolean = True
        Dim LowerLimit_int As Integer = 0
        Dim UpperLimit_int As Integer = 0

        If String.IsNullOrWhiteSpace(lowerLimit) Then
            LowerLimit_int = 0
        Else
            LowerLimit_int = CInt(lowerLimit)
        End If

        If String.IsNullOrWhiteSpace(upperLimit) Then
            UpperLimit_int = 0
        Else
            UpperLimit_int = CInt(upperLimit)
        End If


        If Not String.IsNullOrWhiteSpace(lowerLimit) Then
            If LowerLimit_int > 0 Then
                If value.Length < LowerLimit_int Then
                    result = False
                    Return result
                End If
            End If

        End If

        If Not String.IsNullOrWhiteSpace(upperLimit) Then
            If UpperLimit_int > 0 Then
                If value.Length > UpperLimit_int Then
                    result = False
                    Return result
                End If
            End If
        End If

        Return result


    End Function

    ''' <summary>
    ''' 字符串每个字符是否符合chareMode
    ''' </summary>
    ''' <param name="value">判断目标字符串</param>
    ''' <param name="charMode">模式：0、任意；  1、数字；  2、16进制；  3、ASCII  </param>
    ''' <returns></returns>
    Public Shared Function StringEachCharCheck(value As String, charMode As String) As Boolean
        Dim result As Boolean = True
        Dim strCompare As String = value
        Dim intCharMode As Integer = 0
        Dim i As Integer = 0
        ' CInt throws on a non-numeric mode. An empty value, mode 0 and any mode outside 1 to 3
        ' all leave result True.
        If String.IsNullOrWhiteSpace(charMode) Then
            intCharMode = 0
        Else
            intCharMode = CInt(charMode)
        End If


        If value.Length > 0 Then
            Select Case intCharMode
                Case 0 : Exit Select
                Case 1
                    ' Mode 1 tests the whole string with IsNumeric rather than each character, so
                    ' signed or decimal text such as "-1.5" passes.
                    If Not IsNumeric(strCompare) Then
                        Return False
                    End If

                Case 2
                    If strCompare.Length > 0 Then
                        For i = 1 To strCompare.Length
                            ' Mid is 1-based, hence the loop starts at 1. Upper-casing admits a to
                            ' f, and spaces are allowed so byte text like "0a ff" passes.
                            Dim chr As Char = Mid(strCompare, i, 1).ToUpper
                            Select Case Asc(chr)
                                Case Asc("0") To Asc("9"), Asc("A") To Asc("F"), Asc(" ")
                                    Exit Select
                                Case Else
                                    Return False
                            End Select
                        Next
                    End If
                Case 3
                    If strCompare.Length > 0 Then
                        For i = 1 To strCompare.Length
                            Dim chr As Char = Mid(strCompare, i, 1)
                            Select Case Asc(chr)
                                ' Only printable ASCII from space through tilde is accepted;
                                ' control characters and anything above tilde fail.
                                Case Asc(" ") To Asc("~")
                                    Exit Select
                                Case Else
                                    Return False
                            End Select
                        Next
                    End If
            End Select
        End If

        Return result


    End Function


    ''' <summary>
    ''' Values beyond the number of ':' fields get empty limits and are left unchecked. Example:
    ''' values {"A","Z"}, lower "A:B", upper "C": "A" lies within A..C and "Z" is checked only
    ''' against B, so the result is True. Both limit strings must be non-null because Split is
    ''' called on them.
    ''' </summary>
    Public Shared Function ParamStringListCompare(param As List(Of String), lowerLimit As String, upperLimit As String) As Boolean
        Dim arrayL As String() = lowerLimit.Split(New Char() {":"c})

        Dim arrayH As String() = upperLimit.Split(New Char() {":"c})

        ' An empty list is judged by checking "" against the first fields, so it fails when the
        ' first lower field is non-blank, because "" sorts before it.
        If param.Count = 0 Then
            If Not StringCompare("", arrayL(0), arrayH(0)) Then
                Return False
            End If
        End If

        For i = 0 To param.Count - 1
            Dim l = If(i >= arrayL.Count, String.Empty, arrayL(i))
            Dim h = If(i >= arrayH.Count, String.Empty, arrayH(i))

            If Not StringCompare(param(i), l, h) Then
                Return False
            End If
        Next

        Return True
    End Function

    Public Shared Function DoubleCompare(testReturn As TestCommandReturn) As Boolean
        Return DoubleCompare(testReturn.RecordValue, testReturn.LowerLimit, testReturn.UpperLimit)
    End Function

    ''' <summary>
    ''' Limits that IsNumeric rejects are ignored, and a non-numeric value fails only if some limit
    ''' is numeric. Otherwise the CDbl values are compared inclusively, lower limit first. Example:
    ''' "3.30" with "3.0" and "3.6" passes; "abc" with lower "3.0" fails; "abc" with limits "x" and
    ''' "y" passes.
    ''' </summary>
    Public Shared Function DoubleCompare(value As String, lowerLimit As String, upperLimit As String) As Boolean
        If String.IsNullOrEmpty(lowerLimit) AndAlso String.IsNullOrEmpty(upperLimit) Then
            Return True
        End If

        Dim result As Boolean = True
        Dim l = IsNumeric(lowerLimit)
        Dim h = IsNumeric(upperLimit)
        If Not IsNumeric(value) Then
            If l OrElse h Then
                result = False
            End If
        Else
            Dim v = CDbl(value)
            If l Then
                If v < CDbl(lowerLimit) Then
                    result = False
                    Return result
                End If
            End If

            If h Then
                If v > CDbl(upperLimit) Then
                    result = False
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Numeric list check with an optional second range. Each value passes if it lies inside its
    ''' first range or, where a second-range field exists at that index, inside either range.
    ''' Second-range fields are read only where the first range also has a field on the same side.
    ''' Example: "5" with first range 0..3 and second range 4..6 passes through the second range.
    ''' </summary>
    Public Shared Function ParamDoubleListCompare(param As List(Of String), lowerLimit As String, upperLimit As String,
                                                  Optional ByVal lowerLimit_2 As String = "",
                                                  Optional ByVal upperLimit_2 As String = "") As Boolean

        Dim arrayL As String() = lowerLimit.Split(New Char() {":"c})
        Dim arrayH As String() = upperLimit.Split(New Char() {":"c})
        Dim l As String
        Dim h As String

        Dim arrayL_2 As String() = lowerLimit_2.Split(New Char() {":"c})
        Dim arrayH_2 As String() = upperLimit_2.Split(New Char() {":"c})
        Dim l_2 As String
        Dim h_2 As String

        Dim inRange As Boolean = False
        Dim inRange_2 As Boolean = False

        ' 只有第一个值在空的状况下做判断
        If param.Count = 0 Then
            ' An empty list fails only when "" fails both ranges at index 0. DoubleCompare fails
            ' "" whenever the range has a numeric limit.
            If Not DoubleCompare("", arrayL(0), arrayH(0)) Then
                If Not DoubleCompare("", arrayL_2(0), arrayH_2(0)) Then
                    Return False
                End If
            End If
        End If

        For i = 0 To param.Count - 1

            If i >= arrayL.Count Then
                l = String.Empty
                l_2 = String.Empty
            Else
                l = arrayL(i)
                l_2 = If(i >= arrayL_2.Count, String.Empty, arrayL_2(i))
            End If

            If i >= arrayH.Count Then
                h = String.Empty
                h_2 = String.Empty
            Else
                h = arrayH(i)
                h_2 = If(i >= arrayH_2.Count, String.Empty, arrayH_2(i))
            End If

            inRange = DoubleCompare(param(i), l, h)
            inRange_2 = DoubleCompare(param(i), l_2, h_2)

            If String.IsNullOrEmpty(l_2) AndAlso String.IsNullOrEmpty(h_2) Then
                If Not inRange Then
                    Return False
                End If
            Else
                If Not inRange AndAlso Not inRange_2 Then
                    Return False
                End If
            End If

        Next

        Return True
    End Function

    Public Shared Function IntegerCompare(testReturn As TestCommandReturn) As Boolean
        Return IntegerCompare(testReturn.RecordValue, testReturn.LowerLimit, testReturn.UpperLimit)
    End Function

    ''' <summary>
    ''' Follows the same rules as DoubleCompare but uses CInt, which rounds fractional text to the
    ''' nearest integer with halves going to even and throws outside the Integer range. Example:
    ''' "2.5" becomes 2 and passes a lower limit of "2". When both limits are blank, the code falls
    ''' through to True.
    ''' </summary>
    Public Shared Function IntegerCompare(value As String, lowerLimit As String, upperLimit As String) As Boolean
        Dim result As Boolean = True
        Dim l = IsNumeric(lowerLimit)
        Dim h = IsNumeric(upperLimit)
        If Not IsNumeric(value) Then
            If l OrElse h Then
                result = False
            End If
        Else
            Dim v = CInt(value)
            If l Then
                If v < CInt(lowerLimit) Then
                    result = False
                    Return result
                End If
            End If

            If h Then
                If v > CInt(upperLimit) Then
                    result = False
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Integer counterpart of ParamStringListCompare, with the same index pairing, unchecked
    ''' missing fields and rule for an empty list.
    ''' </summary>
    Public Shared Function ParamIntegerListCompare(param As List(Of String), lowerLimit As String, upperLimit As String) As Boolean
        Dim arrayL As String() = lowerLimit.Split(":"c)
        Dim arrayH As String() = upperLimit.Split(":"c)
        If param.Count = 0 Then
            If Not IntegerCompare("", arrayL(0), arrayH(0)) Then
                Return False
            End If
        End If

        For i = 0 To param.Count - 1
            Dim l = If(i >= arrayL.Count, String.Empty, arrayL(i))
            Dim h = If(i >= arrayH.Count, String.Empty, arrayH(i))

            If Not IntegerCompare(param(i), l, h) Then
                Return False
            End If
        Next

        Return True
    End Function

End Class
End Namespace
