' Holds one test run's log fields and flattens them into a dictionary keyed by TestLogTable column
' names. InitTestResult sets the user and fresh collections, and ResetTestResult clears per-unit
' fields and stamps StartTime before each unit. AddCustomRecord sends the DUT_SN name to the
' serial field and other names to CustomRecord. ToStringDictionary builds the output last, letting
' custom records override standard columns.
Imports UTS_Core.UTSModule.DbTableModel

Namespace UTSModule.Test
    Public Class TestResult
        Public Enum TestResultEnum
            Fail
            Pass
        End Enum

        ''' <summary>
        ''' -1 marks an unset id and is written as "-1" by ToStringDictionary.
        ''' </summary>
        Public Property UserID As Integer = -1
        Public Property ServiceID As Integer = -1
        Public Property ProductionLineID As Integer = -1
        Public Property OrderID As Integer = -1
        Public Property AppName As String = String.Empty
        Public Property TestPlan As String = String.Empty
        Private _dutSn As String = String.Empty
        ''' <summary>
        ''' The setter upper-cases and needs a non-Nothing value. ResetTestResult and
        ''' AddCustomRecord write _dutSn directly, so their values are kept as given.
        ''' </summary>
        Public Property DUT_SN As String
            Get
                Return _dutSn
            End Get
            Set(value As String)
                _dutSn = value.ToUpper
            End Set
        End Property
        Public Property StartTime As DateTime
        Public Property UsedTime As TimeSpan
        Public Property TestResult As TestResultEnum = TestResultEnum.Fail
        Public Property ErrCode As String = String.Empty
        Public Property FailSteps As New List(Of Station.RowNode)
        Public Property CustomRecord As New Dictionary(Of String, String)

        ''' <summary>
        ''' Assigns new collections instead of clearing, so lists obtained earlier keep their
        ''' contents.
        ''' </summary>
        Public Sub InitTestResult(user As Integer)
            UserID = user
            TestResult = TestResultEnum.Fail
            FailSteps = New List(Of Station.RowNode)
            CustomRecord = New Dictionary(Of String, String)
        End Sub

        ''' <summary>
        ''' Clears per-unit data and restarts StartTime, but keeps UserID, ServiceID,
        ''' ProductionLineID, AppName and TestPlan. OrderID returns to -1, and the collections are
        ''' cleared in place.
        ''' </summary>
        Public Sub ResetTestResult()
            ErrCode = String.Empty
            _dutSn = String.Empty
            TestResult = TestResultEnum.Fail
            StartTime = Now
            UsedTime = Nothing
            OrderID = -1
            FailSteps.Clear()
            CustomRecord.Clear()
        End Sub
        ''' <summary>
        ''' 添加自定义记录, 如果记录名与数据库中 DUT_SN 一致,将直接更新 DUT_SN 值.
        ''' </summary>
        ''' <param name="name"></param>
        ''' <param name="value"></param>
        ''' <returns></returns>
        Public Function AddCustomRecord(name As String, value As String) As Boolean
            ' Case-sensitive match on the DUT_SN column name. Any other name adds or overwrites an
            ' entry, and the result is True in every case.
            If String.Compare(name, $"{DbTableModel.Customer.TestLogTable.ColNames.DUT_SN}") = 0 Then
                _dutSn = value
            Else
                If CustomRecord.ContainsKey(name) Then
                    CustomRecord(name) = value
                Else
                    CustomRecord.Add(name, value)
                End If
            End If
            Return True
        End Function

        Public Function ToStringDictionary() As Dictionary(Of String, String)
            ' TestResult becomes "0" or "1", and UsedTime becomes seconds with two decimals, e.g.
            ' 83.456 s → "83.46".
            Dim result As New Dictionary(Of String, String) From {{$"{DbTableModel.Customer.TestLogTable.ColNames.UserID}", UserID.ToString},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.ServiceID}", ServiceID.ToString},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.DUT_SN}", _dutSn},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.AppName}", AppName},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.TestPlan}", TestPlan},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.StartTime}", StartTime.ToString("yyyy-MM-dd HH:mm:ss")},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.UsedTime}", UsedTime.TotalSeconds.ToString("F2")},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.TestResult}", IIf(TestResult = TestResultEnum.Fail, 0, 1).ToString},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.ErrCode}", ErrCode},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.ProductionLineID}", ProductionLineID.ToString},
                                                        {$"{DbTableModel.Customer.TestLogTable.ColNames.OrderID}", OrderID.ToString}
                                                        }
            ' Fail steps are joined with commas in list order: rows 3 and 7 give FailSteps "3,7".
            ' FailMsg pairs each description with "value (lower,upper)".
            Dim stepNo As New Text.StringBuilder
            Dim stepDesc As New Text.StringBuilder
            For Each node In FailSteps
                If stepNo.Length > 0 Then
                    stepNo.Append(","c)
                    stepDesc.Append(","c)
                End If
                stepNo.Append(node.RowListIndex)
                stepDesc.Append(node.Desc4Record)
                stepDesc.Append($" {node.TestReturn.RecordValue} ({node.TestReturn.LowerLimit},{node.TestReturn.UpperLimit})")
            Next
            result.Add($"{DbTableModel.Customer.TestLogTable.ColNames.FailSteps}", stepNo.ToString)
            result.Add($"{DbTableModel.Customer.TestLogTable.ColNames.FailMsg}", stepDesc.ToString)
            ' Custom records are applied last, so a custom entry named like a standard column,
            ' e.g. ErrCode, replaces that column's value.
            For Each kv In CustomRecord
                If result.ContainsKey(kv.Key) Then
                    result(kv.Key) = kv.Value
                Else
                    result.Add(kv.Key, kv.Value)
                End If
            Next

            Return result
        End Function

    End Class
End Namespace
