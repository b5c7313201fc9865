Imports UTS_Core.Database
Imports UTS_Core.UTSModule
Imports UTS_Core.UTSModule.Test
Imports UTS_Core.UTSModule.Test.Command

''' <summary>
''' 命令修改的记录,同时修改多个字段
''' </summary>
''' <remarks></remarks>
Public Class CombindRecordCommand
    Inherits TestCommandExecutor

    ''' <summary>
    ''' Parameter 0 is the barcode of the row to change, parameter 1 the barcode to copy from, and
    ''' parameter 2 a colon-separated list of field names.
    ''' </summary>
    Public Sub New(ByVal command As TestCommand)
        MyBase.New(command)
        '三个参数  1.dutsn     data     测试  CmbTaker
        '传参的时候 参数之间用  |  隔断   所以下标是从  0 -->

        _dutSn = command.Parameter(0) 'Command中  { }  中间的第一个参数
        _dutSn2 = command.Parameter(1) 'Command中  { }  中间的第二个参数

        ' Split always yields at least one item, so Execute can read index 0; for example " A : B"
        ' gives the fields A and B.
        _filedNames.AddRange(command.Parameter(2).Split(":").Select(Function(x) x.Trim))

    End Sub


    Private _filedNames As New List(Of String) '类型列表
    Private _dutSn As String '当前SN
    Private _dutSn2 As String '从哪个SN取数据


    Public Overrides Function Execute() As TestCommandReturn
        ' Success is assumed up front; only the catch below turns the result into a failure.
        CommandReturn.ExecuteResult = True
        CommandReturn.RecordValue = "True"

        Dim fieldName, setClause As String
        ' Backticks inside a name are doubled so each name stays one quoted identifier; fields A
        ' and B give "t1.`A` = t2.`A`,t1.`B` = t2.`B` ".
        fieldName = _filedNames(0).Replace("`", "``")
        setClause = String.Format("t1.`{0}` = t2.`{1}`", fieldName, fieldName)
        For i As Integer = 1 To _filedNames.Count - 1
            fieldName = _filedNames(i).Replace("`", "``")
            setClause = setClause & String.Format(",t1.`{0}` = t2.`{1}` ", fieldName, fieldName)
        Next

        Using dbExecutor As New DbExecutor(UtsDb.RemoteDbType, UtsDb.RemoteConnString)
            ' This self-joins the SN list table: t2 is the row whose barcode is the source SN and
            ' t1 the row for the current SN, so each listed field is copied from source to target.
            Dim cmdstr As String = String.Format("UPDATE `{0}`.`{1}` t1 JOIN `{2}`.`{3}` t2 On t2.`{4}` = '{5}' SET {6} WHERE t1.`{7}` = '{8}';",
                    UtsDb.RemotePrivateDb, DbTableModel.Customer.SnListTable.TableName, UtsDb.RemotePrivateDb, DbTableModel.Customer.SnListTable.TableName,
                    DbTableModel.Customer.SnListTable.ColNames.BarCode, Replace(Replace(_dutSn2, "\", "\\"), "'", "''"), setClause, DbTableModel.Customer.SnListTable.ColNames.BarCode, Replace(Replace(_dutSn, "\", "\\"), "'", "''"))
            '缓储 SQL 命令 方便调试
            Try
                dbExecutor.Open()
                dbExecutor.ExecuteNonQuery(cmdstr)
                ' If Open or ExecuteNonQuery throws, Close is skipped and the Using block disposes
                ' the executor.
                dbExecutor.Close()
            Catch ex As Exception
                '更新数据库失败
                '并且显示到结果面板
                CommandReturn.ExecuteResult = False
                CommandReturn.RecordValue = "False"
                CommandReturn.ExecuteResultTipString = String.Format("数据库更新失败,{0}", ex.Message)
            End Try
        End Using
        Return CommandReturn
    End Function

End Class
