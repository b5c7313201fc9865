Imports System.IO
Imports System.Net.Security
Imports UTS_Core.UTSModule.Test
Imports UTS_Core.UTSModule.Test.Command
Imports UTS_Core.UTSModule.Test.Controls

Namespace UTSModule.Test.Command.SystemCommand

	''' <summary>
	''' 检查UTS平台要求
	''' </summary>
	Public Class CheckUtsPlatformExecutor
		Inherits TestCommandExecutor

		''' <summary>
		''' Parameter 0 is the only input. The return starts out as a pass with both limits set to
		''' "True".
		''' </summary>
		Public Sub New(command As TestCommand)
			MyBase.New(command)
			_isWin = command.Parameter(0)
			CommandReturn.LowerLimit = "True"
			CommandReturn.UpperLimit = "True"
			CommandReturn.RecordValue = String.Empty
			CommandReturn.ExecuteResultTipString = String.Empty
			CommandReturn.ExecuteResult = True
		End Sub

		Private ReadOnly _isWin As String

		Public Overrides Function Execute() As TestCommandReturn
			' The text "False" or "0" is compared without regard to case and rejects the run. Any
			' other value, including an empty one, passes.
			If String.Compare(_isWin, "False", True) = 0 Then
				CommandReturn.ExecuteResult = False
				CommandReturn.RecordValue = "False"
				CommandReturn.ExecuteResultTipString = "流程未允许在当前平台测试"
			ElseIf String.Compare(_isWin, "0", True) = 0 Then
				CommandReturn.ExecuteResult = False
				CommandReturn.RecordValue = "False"
				CommandReturn.ExecuteResultTipString = "流程未允许在当前平台测试"
			Else
				CommandReturn.ExecuteResult = True
				CommandReturn.RecordValue = "True"
				CommandReturn.ExecuteResultTipString = "当前平台测试允许测试"
			End If
			Return CommandReturn
		End Function
	End Class

	''' <summary>
	''' 检查UTS版本
	''' </summary>
	Public Class CheckUtsVersionExecutor
		Inherits TestCommandExecutor

		''' <summary>
		''' The reference version is built as "major.minor.build" from parameters 0–2, and any
		''' non-numeric part becomes 0. For example, "2", "x" and "7" give "2.0.7". Both limits hold
		''' this string, and the recorded value is the running application's ProductVersion.
		''' </summary>
		Public Sub New(command As TestCommand)
			MyBase.New(command)
			Dim refVer As String
			If IsNumeric(command.Parameter(0)) Then
				refVer = command.Parameter(0)
			Else
				refVer = "0"
			End If
			If IsNumeric(command.Parameter(1)) Then
				refVer &= $".{command.Parameter(1)}"
			Else
				refVer &= ".0"
			End If
			If IsNumeric(command.Parameter(2)) Then
				refVer &= $".{command.Parameter(2)}"
			Else
				refVer &= ".0"
			End If

			_destVer = refVer

			CommandReturn.LowerLimit = _destVer
			CommandReturn.UpperLimit = _destVer
			CommandReturn.RecordValue = Application.ProductVersion
			CommandReturn.ExecuteResultTipString = String.Empty
			CommandReturn.ExecuteResult = True
		End Sub

		Private ReadOnly _destVer As String

		Public Overrides Function Execute() As TestCommandReturn
			Dim ver As Version = Version.Parse(CommandReturn.RecordValue)
			Dim desVer As New Version

			' Text that passed IsNumeric can still fail here. For example, "-1" as the major part
			' gives "-1.0.0", which Version.TryParse rejects.
			If Version.TryParse(_destVer, desVer) Then
				If ver < desVer Then
					CommandReturn.ExecuteResult = False
					CommandReturn.ExecuteResultTipString = $"应用程序版本 {ver} 低于 指定版本 {_destVer}"
				Else
					CommandReturn.ExecuteResult = True
					CommandReturn.ExecuteResultTipString = "版本校验成功"
				End If
			Else
				CommandReturn.ExecuteResult = False
				CommandReturn.ExecuteResultTipString = $"非法的字符串：{_destVer}"
			End If

			Return CommandReturn
		End Function

	End Class

	Public Class DelayMsExecutor
		Inherits TestCommandExecutor

		Public Sub New(command As TestCommand)
			MyBase.New(command)

			CommandReturn.LowerLimit = "True"
			CommandReturn.UpperLimit = "True"

			CommandReturn.RecordValue = String.Empty
			CommandReturn.ExecuteResultTipString = String.Empty
			CommandReturn.ExecuteResult = True
		End Sub

		Public Overrides Function Execute() As TestCommandReturn
			' The delay is read with CInt on each run, so "2.5" becomes 2 under banker's rounding.
			' Sleep blocks the calling thread for that many milliseconds.
			Dim time As Integer = CInt(TestCommand.Parameter(0))
			Threading.Thread.Sleep(time)
			CommandReturn.ExecuteResult = True
			CommandReturn.RecordValue = "True"
			CommandReturn.ExecuteResultTipString = $"成功延时 {time} ms"
			Return CommandReturn
		End Function
	End Class

	''' <summary>
	''' 显示信息输入框
	''' </summary>
	Public Class ShowInputBoxExecutor
		Inherits TestCommandExecutor

		''' <summary>
		''' These three checks stay as empty strings unless the command has more than five
		''' parameters.
		''' </summary>
		Private stringLen_LowwerLimit As String = "" '字符串最小长度 
		Private stringLen_UpperLimit As String = "" '字符串最大长度 
		Private Char_VerfiyMode As String = "" '待匹配的模式

		Private InputBox_InputString As String = ""

		Public Sub New(command As TestCommand)
			MyBase.New(command)
			_tipText = TestCommand.Parameter(0) '提示词 
			_title = TestCommand.Parameter(1) '标题 
			_defaultText = TestCommand.Parameter(2) '默认值 
			' Parameters 3 and 4 are stored in the limit fields but are used as the text given to
			' the containment check, not as numeric bounds.
			CommandReturn.LowerLimit = TestCommand.Parameter(3) '单模式包含 
			CommandReturn.UpperLimit = TestCommand.Parameter(4) '单模式包含 
			' Parameters 5 to 7 are read only together, as length bounds and a per-character
			' pattern, and each one is trimmed.
			If TestCommand.Parameter.Count > 5 Then

				stringLen_LowwerLimit = Trim(TestCommand.Parameter(5)) '字符串长度 
				stringLen_UpperLimit = Trim(TestCommand.Parameter(6)) '字符串长度 
				Char_VerfiyMode = Trim(TestCommand.Parameter(7)) '逐字符测试模式 
			End If
			CommandReturn.RecordValue = String.Empty
			CommandReturn.ExecuteResultTipString = String.Empty
			CommandReturn.ExecuteResult = True
		End Sub

		Private ReadOnly _tipText As String
		Private ReadOnly _title As String
		Private ReadOnly _defaultText As String

		Public Overrides Function Execute() As TestCommandReturn
			'显示对话框
			Using frm = New UtsInputBox()

				frm.DefaultText = _defaultText
				frm.TipText = _tipText
				frm.Title = _title
				frm.StartPosition = FormStartPosition.CenterScreen
				frm.TopMost = True
				' Only OK accepts the input, which is then trimmed. Any other dialog result fails
				' the step before any checks run.
				If frm.ShowDialog() = DialogResult.OK Then
					InputBox_InputString = Trim(frm.InputText)
				Else
					CommandReturn.RecordValue = String.Empty
					CommandReturn.ExecuteResultTipString = "已取消输入框的输入"
					CommandReturn.ExecuteResult = False
					Return CommandReturn
				End If
			End Using


			' The checks run in this order: containment, length, then per-character pattern. The
			' first one to fail sets the message, and the input is recorded only when all three
			' pass.
			If CompareFunction.StringContain_Momo(InputBox_InputString, CommandReturn.LowerLimit, CommandReturn.UpperLimit) Then

				If CompareFunction.StringLengthCheck(InputBox_InputString, stringLen_LowwerLimit, stringLen_UpperLimit) Then
					If CompareFunction.StringEachCharCheck(InputBox_InputString, Char_VerfiyMode) Then
						CommandReturn.ExecuteResult = True
						CommandReturn.RecordValue = InputBox_InputString
						CommandReturn.ExecuteResultTipString = "输入框显示成功"
					Else
						CommandReturn.ExecuteResult = False
						CommandReturn.RecordValue = ""
						CommandReturn.ExecuteResultTipString = $"返回值 {InputBox_InputString},长度：{InputBox_InputString.Length}, 逐字符格式匹配失败,匹配模式： {Char_VerfiyMode} "
					End If
				Else

					CommandReturn.ExecuteResult = False
					CommandReturn.RecordValue = ""
					CommandReturn.ExecuteResultTipString = $"返回值 {InputBox_InputString},长度：{InputBox_InputString.Length}, 不在 {stringLen_LowwerLimit} ~ {stringLen_UpperLimit} 之间"
				End If
			Else
				CommandReturn.ExecuteResult = False
				CommandReturn.RecordValue = ""
				CommandReturn.ExecuteResultTipString = $"返回值 {InputBox_InputString},长度：{InputBox_InputString.Length}, 未包含：{CommandReturn.LowerLimit} 或 {CommandReturn.UpperLimit} "

			End If

			Return CommandReturn
		End Function

	End Class

	''' <summary>
	''' 显示提示消息
	''' </summary>
	Public Class ShowMessageBoxExecutor
		Inherits TestCommandExecutor

		Public Sub New(command As TestCommand)
			MyBase.New(command)
			' Parameter 1 chooses the buttons: "4" gives Yes/No, while "0" and any other value
			' give OK only.
			If TestCommand.Parameter(1) = "0" Then
				_msgType = Controls.UtsMsgBox.UtsMsgBoxTypeEnum.OkOnly
			ElseIf TestCommand.Parameter(1) = "4" Then
				_msgType = Controls.UtsMsgBox.UtsMsgBoxTypeEnum.YesNo
			Else
				_msgType = Controls.UtsMsgBox.UtsMsgBoxTypeEnum.OkOnly
			End If
			_msgText = TestCommand.Parameter(0)
			_msgTitle = TestCommand.Parameter(2)

			' Parameter 3 is the expected answer ("Yes" or "No"). The upper limit is left empty
			' for StringCompare.
			CommandReturn.LowerLimit = TestCommand.Parameter(3)
			CommandReturn.UpperLimit = String.Empty
			CommandReturn.RecordValue = String.Empty
			CommandReturn.ExecuteResultTipString = String.Empty
			CommandReturn.ExecuteResult = True
		End Sub

		Private ReadOnly _msgText As String
		Private ReadOnly _msgType As Controls.UtsMsgBox.UtsMsgBoxTypeEnum
		Private ReadOnly _msgTitle As String

		Public Overrides Function Execute() As TestCommandReturn

			Using frm = New Controls.UtsMsgBox
				frm.MsgType = _msgType
				frm.MsgTitle = _msgTitle
				frm.MsgText = _msgText
				frm.StartPosition = FormStartPosition.CenterScreen
				frm.TopMost = True
				' A DialogResult of OK is recorded as "Yes" and any other result as "No". That
				' answer is then matched against the expected value to decide pass or fail.
				If frm.ShowDialog() = DialogResult.OK Then
					CommandReturn.RecordValue = $"Yes"
				Else
					CommandReturn.RecordValue = $"No"
				End If

				CommandReturn.ExecuteResult = CompareFunction.StringCompare(CommandReturn.RecordValue, CommandReturn.LowerLimit, CommandReturn.UpperLimit)

				If CommandReturn.ExecuteResult = True Then
					CommandReturn.ExecuteResultTipString = $"显示消息框执行成功"
				Else
					CommandReturn.ExecuteResultTipString = $"返回值 {CommandReturn.RecordValue} 不在 {CommandReturn.LowerLimit} ~ {CommandReturn.UpperLimit} 之间"
				End If

			End Using
			Return CommandReturn
		End Function
	End Class

	Public Class ShowTipImageExecutor
		Inherits TestCommandExecutor

		Private ReadOnly _imgPath As String

		Public Sub New(command As TestCommand)
			MyBase.New(command)

			' The image path is resolved once, at construction, through
			' TestCommandManger.ReplacePath.
			_imgPath = TestCommandManger.ReplacePath(TestCommand.Parameter(0))

			CommandReturn.LowerLimit = "True"
			CommandReturn.UpperLimit = "True"
			CommandReturn.RecordValue = String.Empty
			CommandReturn.ExecuteResultTipString = String.Empty
			CommandReturn.ExecuteResult = True
		End Sub

		''' <summary>
		''' This shared PictureBox has to be assigned before Execute. If it is Nothing, the
		''' assignment throws and the Catch reports a failure.
		''' </summary>
		Public Shared TipImageControl As PictureBox

		Public Overrides Function Execute() As TestCommandReturn
			' The file's existence is checked first, so a missing image is reported by its
			' resolved path instead of by an exception.
			If File.Exists(_imgPath) Then
				Try
					TipImageControl.Image = ImageProcessor.ImageProcessor.GetBitmapImage(_imgPath)
					CommandReturn.ExecuteResult = True
					CommandReturn.RecordValue = "True"
					CommandReturn.ExecuteResultTipString = "提示图像设置成功"
				Catch ex As Exception
					CommandReturn.ExecuteResult = False
					CommandReturn.RecordValue = "False"
					CommandReturn.ExecuteResultTipString = $"未知错误:{ex.Message}"
				End Try
			Else
				CommandReturn.ExecuteResult = False
				CommandReturn.RecordValue = "False"
				CommandReturn.ExecuteResultTipString = $"路径 {_imgPath} 不存在"
			End If
			Return CommandReturn
		End Function

	End Class

	Public Class SystemCommandManger

		''' <summary>
		''' The executor is chosen by matching the command name against the fixed strings below, and
		''' each executor reads its own parameters in its constructor. An unmatched name throws
		''' instead of returning Nothing.
		''' </summary>
		Public Shared Function CreateExecutor([command] As TestCommand) As TestCommandExecutor
			Select Case command.Name
				Case "Check_UTS_Platform"
					Return New CheckUtsPlatformExecutor(command)
				Case "Check_UTS_Version"
					Return New CheckUtsVersionExecutor(command)
				Case "Show_TipImage"
					Return New ShowTipImageExecutor(command)
				Case "Show_InputBox"
					Return New ShowInputBoxExecutor(command)
				Case "Show_MessageBox"
					Return New ShowMessageBoxExecutor(command)
				Case "Delay_mS"
					Return New DelayMsExecutor(command)
				Case "Show_Tips"
					Return New ShowTipsExecutor(command)
				Case "Get_DB_Data"
					Return New GetDBDataExecutor(command)
				Case "Call"
					Return New CallExecutor(command)
				Case "GetRecord"
					Return New GetRecordCommand(command)
				Case "SetRecord"
					Return New SetRecordCommand(command)
				Case "CombindRecord"
					Return New CombindRecordCommand(command)
				Case Else
					Throw New Exception($"System集,未知命令 ：{command.Name}")
			End Select
		End Function
	End Class

End Namespace
