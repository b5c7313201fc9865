Imports UTS_Core.Database
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.DbConnect
Imports UTS_Core.UTSModule.Test
Imports UTS_Core.UTSModule.Test.Command

''' <summary>
''' Set For DutSn List
''' </summary>
''' <remarks></remarks>
Public Class SetRecordCommand
    Inherits TestCommandExecutor

    ''' <summary>
    ''' Parameters in order: the barcode of the row to update, the column name, and the value to
    ''' store.
    ''' </summary>
    Public Sub New(ByVal command As TestCommand)
        MyBase.New(command)
        '三个参数  1.dutsn      2.Field     3.Value
        '传参的时候 参数之间用  |  隔断   所以下标是从  0 -->
        _dutSn = command.Parameter(0) 'Command中  { }  中间的第一个参数
        _filedName = command.Parameter(1) 'Command中  { }  中间的第二个参数
        _filedValue = command.Parameter(2) 'Command中  { }  中间的第三个参数
    End Sub


    Private _filedName As String '类型列表
    Private _filedValue As String
    Private _dutSn As String '当前SN

    ''' <summary>
    ''' 保存到本地数据库
    ''' </summary>
    Public Overrides Function Execute() As TestCommandReturn
        ' Success is the default; a remote failure is reported only through caching, while local
        ' failures set the result to False.
        CommandReturn.ExecuteResult = True
        CommandReturn.RecordValue = "True"
        ' Holds the remote UPDATE text only when the remote write failed, so it can be queued in
        ' the local cache table.
        Dim cmdstr4LocalSave As String = String.Empty

        '普通将命令保存到 Remote远程数据库
        Using dbExecutor As New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
            ' Backticks in the column name are doubled; the value and barcode have backslashes and
            ' single quotes doubled, so a'b becomes a''b.
            Dim cmdset As String = String.Format("`{0}` = '{1}'", Replace(_filedName, "`", "``"), Replace(Replace(_filedValue, "\", "\\"), "'", "''"))
            Dim cmdwhere As String = String.Format("`{0}` = '{1}'", DbTableModel.Customer.SnListTable.ColNames.BarCode, Replace(Replace(_dutSn, "\", "\\"), "'", "''"))
            Dim cmdstr As String = dbExecutor.CmdHelper.DbUpdate(UtsDb.RemotePrivateDb, DbTableModel.Customer.SnListTable.TableName, cmdset, cmdwhere)
            '缓储 SQL 命令 方便调试
            Try
                dbExecutor.Open()
                dbExecutor.ExecuteNonQuery(cmdstr)
                dbExecutor.Close()
            Catch ex As Exception
                '更新数据库失败，缓存下来
                cmdstr4LocalSave = cmdstr
            End Try
        End Using

        '记录到本地数据库
        Using dbExecutor As New DbExecutor(UtsDb.LocalDbType, UtsDb.LocalConnString)
            Try
                ' A failed local open returns at once, so a failed remote command is not cached
                ' either.
                dbExecutor.Open()
            Catch ex As Exception
                CommandReturn.ExecuteResult = False
                CommandReturn.RecordValue = "False"
                CommandReturn.ExecuteResultTipString = String.Format("本地数据库连接失败,{0}", ex.Message)
                Return CommandReturn
            End Try
            Try
                ' The local update doubles only single quotes and calls Update without a database
                ' name.
                Dim cmdset As String = String.Format("`{0}` = '{1}'", Replace(_filedName, "`", "``"), Replace(_filedValue, "'", "''"))
                Dim cmdwhere As String = String.Format("`{0}` = '{1}'", DbTableModel.Customer.SnListTable.ColNames.BarCode, Replace(_dutSn, "'", "''"))
                Dim cmdstr As String = dbExecutor.CmdHelper.Update(DbTableModel.Customer.SnListTable.TableName, cmdset, cmdwhere)
                dbExecutor.ExecuteNonQuery(cmdstr)
            Catch ex As Exception
                CommandReturn.ExecuteResult = False
                CommandReturn.RecordValue = "False"
                CommandReturn.ExecuteResultTipString = String.Format("本地数据库保存失败,{0}", ex.Message)
            End Try
            'Local    LocalCacheTable

            Try
                ' Both statements after Then belong to the single-line If, so the tip changes only
                ' when a command was cached, and only if the local update succeeded.
                If Not String.IsNullOrEmpty(cmdstr4LocalSave) Then DbConnector.SaveCmdStringToCacheTable(dbExecutor, cmdstr4LocalSave) : If CommandReturn.ExecuteResult Then CommandReturn.ExecuteResultTipString = "本地缓存成功"
            Catch ex As Exception
                CommandReturn.ExecuteResult = False
                CommandReturn.RecordValue = "False"
                CommandReturn.ExecuteResultTipString = String.Format("本地数据库缓存失败,{0}", ex.Message)
            End Try

            dbExecutor.Close()
        End Using
        Return CommandReturn
    End Function


End Class
