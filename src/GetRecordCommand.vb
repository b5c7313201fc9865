Imports UTS_Core.Database
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Test
Imports UTS_Core.UTSModule.Test.Command

Public Class GetRecordCommand
    Inherits TestCommandExecutor

    ''' <summary>
    ''' Parameters in order: the barcode, the column to read, and the source mode that Execute
    ''' switches on.
    ''' </summary>
    Public Sub New(ByVal command As TestCommand)
        MyBase.New(command)
        _dutSn = command.Parameter(0) 'Command中  { }  中间的第一个参数
        _filedName = command.Parameter(1) 'Command中  { }  中间的第二个参数
        _mode = command.Parameter(2) 'Command中  { }  中间的第三个参数
    End Sub
    Private _filedName As String '类型列表
    Private _dutSn As String '当前SN
    Private _mode As String
    Private _LowerLimit As String = ""
    Private _UpperLimit As String = ""
    Private _stringLen_LowwerLimit As String = ""
    Private _stringLen_UpperLimit As String = ""
    Private _Char_VerfiyMode As String = ""

    ''' <summary>
    ''' Reads one column for the barcode from the local SN list table; a failed open returns at once
    ''' with an empty value, and a null scalar makes ToString throw, which the catch reports as a
    ''' query failure.
    ''' </summary>
    Private Sub GetByLocal()
        Using dbExecutor As New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
            Try
                dbExecutor.Open()
            Catch ex As Exception
                CommandReturn.ExecuteResult = False
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResultTipString = String.Format("本地数据库连接失败,{0}", ex.Message)
                Return
            End Try

            Try
                ' Only single quotes are doubled here, whereas the remote query also doubles
                ' backslashes.
                Dim cmdwhere As String = String.Format("`{0}` = '{1}'", DbTableModel.Customer.SnListTable.ColNames.BarCode, Replace(_dutSn, "'", "''"))
                Dim cmdstr = dbExecutor.CmdHelper.Search(_filedName, DbTableModel.Customer.SnListTable.TableName, cmdwhere)
                Dim result As Object = dbExecutor.ExecuteScalar(cmdstr)
                CommandReturn.RecordValue = result.ToString
                CommandReturn.ExecuteResult = True
                CommandReturn.ExecuteResultTipString = "本地数据库查询成功"
            Catch ex As Exception
                CommandReturn.ExecuteResult = False
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResultTipString = String.Format("本地数据库查询失败,{0}", ex.Message)
            End Try
            dbExecutor.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Returns True when the remote query failed, so the caller can fall back; on success the tip
    ''' string is left unchanged.
    ''' </summary>
    Private Function GetByRemote() As Boolean
        Dim err As Boolean = False 'False 没问题
        Using dbExecutor As New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
            Dim cmdwhere As String = String.Format("`{0}` = '{1}'", DbTableModel.Customer.SnListTable.ColNames.BarCode, Replace(Replace(_dutSn, "\", "\\"), "'", "''"))
            ' DbSearch names the remote private database, while the local path calls Search
            ' without a database name.
            Dim cmdstr = dbExecutor.CmdHelper.DbSearch(UtsDb.RemotePrivateDb, _filedName, DbTableModel.Customer.SnListTable.TableName, cmdwhere)
            Try
                dbExecutor.Open()
                Dim result As Object = dbExecutor.ExecuteScalar(cmdstr)
                CommandReturn.RecordValue = result.ToString
                CommandReturn.ExecuteResult = True
                dbExecutor.Close()
            Catch ex As Exception
                err = True '有问题
                CommandReturn.ExecuteResult = False
                CommandReturn.RecordValue = ""
                CommandReturn.ExecuteResultTipString = String.Format("远程数据库查询失败,{0}", ex.Message)
            End Try
        End Using
        Return err
    End Function


    Public Overrides Function Execute() As TestCommandReturn
        'Local 0	From Local
        'Remote 1	From Remote
        'Both 2	From Remote/Local
        '例如   Get:{Local}
        '例如   Get:{1}
        Select Case _mode
            Case "Local", "0"
                GetByLocal()
            Case "Both", "2"
                ' Both mode tries remote first and queries the local database only when remote
                ' reported an error, so the local outcome replaces the remote failure.
                If GetByRemote() Then
                    GetByLocal()
                End If
            Case "Remote", "1"
                GetByRemote()
            ' Any unrecognised mode, such as an empty string, reads from the remote database.
            Case Else
                '默认
                GetByRemote()
        End Select
        Return CommandReturn
    End Function

End Class
