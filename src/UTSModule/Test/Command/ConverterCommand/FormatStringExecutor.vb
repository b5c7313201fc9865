' Reformats or checks a source string according to eight command parameters. The constructor
' copies parameters 0 to 7 into _Para by their ParasEnum position. Execute rejects an empty
' source, reads FormatMode through Val and hands the relevant parameters to one of three Run_
' methods, which give back success plus an output string and error text by reference. Execute then
' copies those into CommandReturn, so it decides the final record, tip and result. Some Run_ paths
' also write CommandReturn.ExecuteResult themselves, and Execute sets it again afterwards.
Namespace UTSModule.Test.Command.ConverterCommand

    Public Class FormatStringExecutor
        Inherits TestCommandExecutor

        ''' <summary>
        ''' Position of each command parameter in _Para; MAX serves as the array bound and is not
        ''' filled from a parameter.
        ''' </summary>
        Private Enum ParasEnum
            SourceString = 0
            FormatMode = 1
            Symbol_Of_Split = 2
            Len_Of_SplitByFixedLength = 3
            Element_Convet_Mode = 4
            Length_Format = 5
            Connect_Symbol = 6
            OutputString = 7
            MAX = 8
        End Enum

        ''' <summary>
        ''' Values of the FormatMode parameter, compared after Val, so "1" and "1.0" both select
        ''' mode 1.
        ''' </summary>
        Private Enum FormatModeEnum
            FormatMode_Split_Alignment_And_Regroup = 1      ' 以指定字符分割源字符串后，对分割出来的每个字符串进行对齐、补零，然后将处理后的字符串重组并返回一个字符串。
            FormatMode_Split_String = 2                     ' 以指定字符分割源字符串后，返回指定位置的字符串。
            FormatMode_Check_Each_Character = 3             ' 检查源字符串中的每个字符是否都为指定的字符。
        End Enum

        ''' <summary>
        ''' The Run_ methods match the Element_Convet_Mode parameter against these values.
        ''' </summary>
        Private Enum ElementConvetModeEnum
            ElementConvetModeEnum_FixedLenght_Front_Fill_Zero = 1   ' 最小固定长度，不足时在前面填0
            FormatMode_Split_String_GetElement_By_Idx = 2           ' 根据索引获取指定分割后字符串的元素
        End Enum

        ''' <summary>
        ''' A bound of MAX (8) gives nine slots, indexes 0 to 8, of which the constructor fills 0
        ''' through OutputString (7).
        ''' </summary>
        Private ReadOnly _Para(ParasEnum.MAX) As String

        Public Sub New(
                       command As TestCommand)

            MyBase.New(command)
            For i = 0 To ParasEnum.OutputString
                _Para(i) = command.Parameter(i)
            Next
        End Sub

        Public Overrides Function Execute() As TestCommandReturn

            Dim strOutputStringTemp As String = ""
            Dim strErrMsgTemp As String = ""

            ' Checked before any mode runs, so an empty source fails here even for mode 3, whose
            ' own empty check is then not reached from Execute.
            If String.IsNullOrEmpty(_Para(ParasEnum.SourceString)) Then
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResultTipString = "源字符串不能为空"
                CommandReturn.ExecuteResult = False
                Return CommandReturn
            End If


            ' Val turns text such as "2abc" into 2 and empty or non-numeric text into 0, which
            ' lands in Case Else.
            Select Case Val(_Para(ParasEnum.FormatMode))
                Case FormatModeEnum.FormatMode_Split_Alignment_And_Regroup
                    If Run_FormatMode_Split_Alignment_And_Regroup(_Para(ParasEnum.SourceString), _Para(ParasEnum.Symbol_Of_Split), _Para(ParasEnum.Element_Convet_Mode), _Para(ParasEnum.Length_Format), _Para(ParasEnum.Connect_Symbol), strOutputStringTemp, strErrMsgTemp) Then
                        CommandReturn.RecordValue = strOutputStringTemp
                        CommandReturn.ExecuteResultTipString = ""
                        CommandReturn.ExecuteResult = True
                    Else
                        CommandReturn.RecordValue = ""
                        CommandReturn.ExecuteResultTipString = strErrMsgTemp
                        CommandReturn.ExecuteResult = False
                    End If
                Case FormatModeEnum.FormatMode_Split_String
                    If Run_FormatMode_Split_String(_Para(ParasEnum.SourceString), _Para(ParasEnum.Symbol_Of_Split), _Para(ParasEnum.Len_Of_SplitByFixedLength), _Para(ParasEnum.Element_Convet_Mode), strOutputStringTemp, strErrMsgTemp) Then
                        CommandReturn.RecordValue = strOutputStringTemp
                        CommandReturn.ExecuteResultTipString = ""
                        CommandReturn.ExecuteResult = True
                    Else
                        CommandReturn.RecordValue = ""
                        CommandReturn.ExecuteResultTipString = strErrMsgTemp
                        CommandReturn.ExecuteResult = False
                    End If
                Case FormatModeEnum.FormatMode_Check_Each_Character
                    ' Mode 3 gives the parameter slots other meanings: Symbol_Of_Split switches
                    ' the length check on, Len_Of_SplitByFixedLength and Element_Convet_Mode give
                    ' the minimum and maximum length, and Length_Format chooses the character
                    ' check.
                    If Run_FormatMode_Check_Each_Character(_Para(ParasEnum.SourceString), _Para(ParasEnum.Symbol_Of_Split), _Para(ParasEnum.Len_Of_SplitByFixedLength), _Para(ParasEnum.Element_Convet_Mode), _Para(ParasEnum.Length_Format), strOutputStringTemp, strErrMsgTemp) Then
                        CommandReturn.RecordValue = strOutputStringTemp
                        CommandReturn.ExecuteResultTipString = ""
                        CommandReturn.ExecuteResult = True
                    Else
                        ' Unlike the other modes, a failed check still records the Run_ output,
                        ' which is "FALSE".
                        CommandReturn.RecordValue = strOutputStringTemp

                        CommandReturn.ExecuteResultTipString = strErrMsgTemp
                        CommandReturn.ExecuteResult = False
                    End If
                Case Else
                    CommandReturn.RecordValue = ""
                    CommandReturn.ExecuteResultTipString = "FormatMode 参数不正确"
                    CommandReturn.ExecuteResult = False
                    Return CommandReturn
            End Select

            Return CommandReturn
        End Function

        ''' <summary>
        ''' Returns True with output "TRUE" only when the string passes the optional length range
        ''' and the chosen character class. The first rule that fails sets output "FALSE" and an
        ''' error text and returns False.
        ''' </summary>
        Public Function Run_FormatMode_Check_Each_Character(strSourceString As String, strSymbol_Of_Split As String, strLen_Of_SplitByFixedLength As String,
                                                            strElement_Convet_Mode As String, strLength_Format As String,
                                                            ByRef strOutputString As String, ByRef strErrMsg As String) As Boolean

            Dim strInput As String = strSourceString
            Dim intSymbol_Of_Split As Integer = Val(strSymbol_Of_Split)
            ' Val turns empty or non-numeric text into 0.
            Dim intLength_Min As Integer = Val(strLen_Of_SplitByFixedLength)
            Dim intLength_Max As Integer = Val(strElement_Convet_Mode)
            Dim intLength_Format As Integer = Val(strLength_Format)

            Dim intPos As Integer = 0
            Dim ch As Char

            If String.IsNullOrEmpty(strInput) Then
                strOutputString = "FALSE"
                strErrMsg = "空字符串"
                CommandReturn.ExecuteResult = False
                Return False
            End If

            ' 检查字符串是否为指定的长度
            If intSymbol_Of_Split > 0 Then
                ' Runs only when Symbol_Of_Split is positive. The bounds are inclusive, so with
                ' minimum 4 and maximum 8 lengths 4 and 8 pass and 9 fails. A maximum of 0 from an
                ' empty parameter fails every non-empty string.
                If strInput.Length < intLength_Min OrElse strInput.Length > intLength_Max Then
                    strOutputString = "FALSE"
                    strErrMsg = "字符串长度不正确"
                    CommandReturn.ExecuteResult = False
                    Return False
                End If
            End If

            ' A Length_Format of 0, or any value outside 1 to 3, applies no character check.
            Select Case intLength_Format
                Case 0  ' 0 - 不检查

                Case 1  ' 检查数字字符是否都为数字
                    ' IsNumeric accepts any text VB can convert to a number, so a sign, a decimal
                    ' point or surrounding spaces also pass.
                    If Not IsNumeric(strInput) Then
                        strOutputString = "FALSE"
                        strErrMsg = "字符串中包含非数字内容"
                        CommandReturn.ExecuteResult = False
                        Return False
                    End If
                Case 2  ' 检查数字字符是否都为HEX数字
                    If strInput.Length > 0 Then
                        ' Mid is 1-based, so positions run from 1 to Length.
                        For intPos = 1 To strInput.Length
                            ch = Mid(strInput, intPos, 1).ToUpper()
                            ' Accepts 0-9 and, after upper-casing, A-F, plus the space (code 32).
                            ' So "0A ff" passes, while "0x1F" fails on the x.
                            If Not ((Asc(ch) >= Asc("0") AndAlso Asc(ch) <= Asc("9")) OrElse (Asc(ch) >= Asc("A") AndAlso Asc(ch) <= Asc("F")) OrElse (Asc(ch) = 32)) Then
                                strOutputString = "FALSE"
                                strErrMsg = "字符串中包含非 hex 字符"
                                CommandReturn.ExecuteResult = False
                                Return False
                            End If
                        Next
                    End If
                Case 3  ' 检查数字字符是否都为字符
                    If strInput.Length > 0 Then
                        For intPos = 1 To strInput.Length
                            ch = Mid(strInput, intPos, 1)
                            ' Only printable ASCII from space (&H20) to tilde (&H7E) passes, so
                            ' tab, newline and any non-ASCII character fail.
                            If Not (Asc(ch) >= &H20 AndAlso Asc(ch) <= &H7E) Then
                                strOutputString = "FALSE"
                                strErrMsg = "字符串中包含非文本字符"
                                CommandReturn.ExecuteResult = False
                                Return False
                            End If
                        Next
                    End If
            End Select

            strOutputString = "TRUE"
            strErrMsg = ""
            CommandReturn.ExecuteResult = True
            Return True
        End Function


        ''' <summary>
        '''  以指定字符分割源字符串后，返回指定位置的字符串。
        ''' </summary>
        ''' <param name="strSourceString"></param>
        ''' <param name="strSymbol_Of_Split"></param>
        ''' <param name="strReturnIdx"></param>
        ''' <param name="strElemnetConvetMode"></param>
        ''' <param name="strOutputString"></param>
        ''' <param name="strErrMsg"></param>
        ''' <returns></returns>
        Public Function Run_FormatMode_Split_String(strSourceString As String, strSymbol_Of_Split As String, strReturnIdx As String,
                                                    strElemnetConvetMode As String,
                                                    ByRef strOutputString As String, ByRef strErrMsg As String) As Boolean

            Dim strOperatorStringAry() As String
            ' Val makes an empty or non-numeric index 0, which selects the first element.
            Dim retIdx As Integer = Val(strReturnIdx)


            Try
                ' VB Split with an empty delimiter returns the whole source as one element.
                ' Example: "A, B ,C" split on "," with index 1 gives " B ", which is trimmed to
                ' "B".
                strOperatorStringAry = Split(strSourceString, strSymbol_Of_Split)

                ' Only mode 2, FormatMode_Split_String_GetElement_By_Idx, is accepted here.
                Select Case Val(strElemnetConvetMode)
                    Case ElementConvetModeEnum.FormatMode_Split_String_GetElement_By_Idx
                        ' A negative index passes this test and then throws on the array access;
                        ' the Catch turns that into a False result with the exception message.
                        If retIdx < strOperatorStringAry.Count Then
                            ' Trim removes only leading and trailing spaces.
                            strOutputString = Trim(strOperatorStringAry(retIdx))
                            strErrMsg = ""
                        End If
                    Case Else
                        strOutputString = ""
                        strErrMsg = "Element_Convet_Mode 参数不正确"
                        CommandReturn.ExecuteResult = False
                        Return False
                End Select

                strErrMsg = ""
                Return True
            Catch ex As Exception
                strOutputString = ""
                strErrMsg = ex.Message
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Splits the source, pads each numeric element with Format$ and joins the results with the
        ''' connect symbol. Example: source "1.22.333" split on "." in mode 1 with an empty format
        ''' gives "001", "022" and "333", joined with "-" as "001-022-333".
        ''' </summary>
        Public Function Run_FormatMode_Split_Alignment_And_Regroup(strSourceString As String, strSymbol_Of_Split As String, strElement_Convet_Mode As String,
                                                                   strLength_Format As String, strConnect_Symbol As String,
                                                                   ByRef strOutputString As String, ByRef strErrMsg As String) As Boolean

            Dim strOperatorStringAry() As String
            Dim strOutputStringAry() As String

            Dim idx As Integer

            Try
                strOperatorStringAry = Split(strSourceString, strSymbol_Of_Split)
                ReDim strOutputStringAry(strOperatorStringAry.Count)

                For idx = 0 To strOperatorStringAry.Count - 1
                    ' The mode is checked for each element, so any value other than 1 fails on the
                    ' first element before any output is built.
                    Select Case Val(strElement_Convet_Mode)
                        ' Val reads each element's leading number, so a non-numeric element
                        ' formats as 0. A value wider than the format keeps all its digits: 1234
                        ' with "000" gives "1234".
                        Case ElementConvetModeEnum.ElementConvetModeEnum_FixedLenght_Front_Fill_Zero
                            ' An empty length format pads to three digits.
                            strOutputStringAry(idx) = Format$(Val(strOperatorStringAry(idx)), If(String.IsNullOrEmpty(strLength_Format), "000", strLength_Format))
                        Case Else
                            strOutputString = ""
                            strErrMsg = "Element_Convet_Mode 参数不正确"
                            CommandReturn.ExecuteResult = False
                            Return False
                    End Select
                Next

                strOutputString = ""
                ' The connect symbol goes only between elements, never after the last one; an
                ' empty connect symbol simply concatenates them.
                For idx = 0 To strOperatorStringAry.Count - 1
                    strOutputString = strOutputString & strOutputStringAry(idx)
                    If idx < strOperatorStringAry.Count - 1 Then
                        strOutputString = strOutputString & strConnect_Symbol
                    End If
                Next
                strErrMsg = ""
                Return True
            Catch ex As Exception
                strOutputString = ""
                strErrMsg = ex.Message
                Return False
            End Try

        End Function

    End Class
End Namespace
