' Writes filtered debug lines to the console. Each line can carry the time and the milliseconds
' since the previous printed line, then the category and text. A shared bit mask picks which
' categories print, and ShowAllData turns everything off.
Imports System.Text

Namespace DebugLog
    ''' <summary>
    ''' 调试打印
    ''' </summary>
    Public Class DebugPrintClass
        Public Shared Property ShowAllData As Boolean = True
        Public Shared Property ShowSystemData As Byte = 1
        Public Shared Property ShowComportData As Byte = 1
        Public Shared Property ShowDatabaseData As Byte = 1
        Public Shared Property ShowNetWorkData As Byte = 1
        Public Shared Property ShowFtpData As Byte = 1

        Public Enum DebugPrintType
            System = 0
            Comport = 1
            Database = 2
            NetWork = 3
            Ftp = 4
        End Enum

        ''' <summary>
        ''' Computed once at type start from the flags above, which must be declared first. Changing
        ''' a Show...Data flag later does not update it, so set ShowDataType directly. With all
        ''' flags at 1 the mask is 1+2+4+8+16 = 31.
        ''' </summary>
        Public Shared Property ShowDataType As Integer = (ShowSystemData << DebugPrintType.System) Or (ShowComportData << DebugPrintType.Comport) Or (ShowDatabaseData << DebugPrintType.Database) Or (ShowNetWorkData << DebugPrintType.NetWork) Or (ShowFtpData << DebugPrintType.Ftp)

        Public Shared Property ShowTime As Boolean = True
        Public Shared Property ShowTimeSpan As Boolean = True

        Private Shared _lastShowTime As DateTime = Now
        Private Shared _timeSpan As TimeSpan

        Private Overloads Shared Sub DebugPrint(printString As String)
            Console.WriteLine(printString)
        End Sub

        Public Overloads Shared Sub DebugPrint(type As DebugPrintType, printString As String)
            If Not ShowAllData Then
                Exit Sub
            End If
            ' For Database (2) with mask 31, 31 >> 2 = 7 and 7 And 1 = 1, so the line prints. With
            ' mask 27, 27 >> 2 = 6 gives 0, so the call returns.
            If ((ShowDataType >> type) And 1) = 0 Then
                Exit Sub
            End If
            ' Filtered calls return before this point, so the interval covers only printed lines.
            _timeSpan = (Now - _lastShowTime)
            _lastShowTime = Now
            Dim printSb As New StringBuilder
            If ShowTime Then
                printSb.Append($"{Now:yyyy-MM-dd HH:mm:ss} - ")
            End If
            If ShowTimeSpan Then
                ' The milliseconds are right-aligned in eight characters.
                printSb.Append($"{_timeSpan.TotalMilliseconds,8} - ")
            End If
            printSb.Append($"{type} - ")
            printSb.Append($"{printString}")
            DebugPrint(printSb.ToString)
        End Sub

        Public Overloads Shared Sub DebugPrint(type As DebugPrintType, tip As String, printString As String)
            DebugPrint(type, $"{tip}:{printString}")
        End Sub
    End Class
End Namespace
