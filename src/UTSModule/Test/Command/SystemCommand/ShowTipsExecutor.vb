Imports UTS_Core.Database
Imports UTS_Core.UTSModule.Test.Controls
Namespace UTSModule.Test.Command.SystemCommand
	''' <summary>
	''' 显示提示信息
	''' </summary>
	Public Class ShowTipsExecutor
		Inherits TestCommandExecutor

		''' <summary>
		''' 提示栏控件 (需配置）
		''' </summary>
		Public Shared TipControl As utsLabel

		''' <summary>
		''' Parameters 0–7 give the text, background colour, font colour, font name, size, bold
		''' flag, mode and mode parameter. If a number cannot be parsed, the size becomes 12 and the
		''' bold flag and mode become 0. An empty mode parameter becomes "0:0:0:0:0".
		''' </summary>
		Public Sub New(command As TestCommand)
			MyBase.New(command)

			_tipTxt = TestCommand.Parameter(0)
			_bgColor = TestCommand.Parameter(1)
			_fontColor = TestCommand.Parameter(2)
			_fontName = TestCommand.Parameter(3)

			If Not Integer.TryParse(TestCommand.Parameter(4), _fontSize) Then
				_fontSize = 12
			End If

			If Not Integer.TryParse(TestCommand.Parameter(5), _fontBold) Then
				_fontBold = 0
			End If

			If Not Integer.TryParse(TestCommand.Parameter(6), _mode) Then
				_mode = 0
			End If

			If String.IsNullOrEmpty(TestCommand.Parameter(7)) Then
				_modeParam = "0:0:0:0:0"
			Else
				_modeParam = TestCommand.Parameter(7)
			End If


			' The return starts out as a pass with both limits set to "True"; Execute then
			' overwrites the result fields.
			CommandReturn.LowerLimit = "True"
			CommandReturn.UpperLimit = "True"
			CommandReturn.RecordValue = String.Empty
			CommandReturn.ExecuteResultTipString = String.Empty
			CommandReturn.ExecuteResult = True
		End Sub

		''' <summary>
		''' 提示文字
		''' </summary>
		Private ReadOnly _tipTxt As String

		''' <summary>
		'''背景色
		''' </summary>
		Private ReadOnly _bgColor As String

		''' <summary>
		''' 字体色
		''' </summary>
		Private ReadOnly _fontColor As String

		''' <summary>
		''' 字体名称
		''' </summary>
		Private ReadOnly _fontName As String

		''' <summary>
		''' 字号
		''' </summary>
		Private ReadOnly _fontSize As Integer

		''' <summary>
		''' 粗体
		''' </summary>
		Private ReadOnly _fontBold As Integer

		''' <summary>
		''' 显示模式
		''' </summary>
		Private ReadOnly _mode As Integer

		''' <summary>
		''' 模式参数
		''' </summary>
		Private ReadOnly _modeParam As String

		''' <summary>
		''' The string is read as a base-16 integer, and its lowest three bytes become red, green
		''' and blue. For example, "FF8000" is 16744448, which gives red 255, green 128 and blue 0.
		''' Text that is not valid hex throws, and the Catch in Execute handles it.
		''' </summary>
		Private Function HexStringToColor(hexString As String) As System.Drawing.Color
			Dim colorValue As Integer = Convert.ToInt32(hexString, 16)
			Dim red As Integer = (colorValue >> 16) And 255
			Dim green As Integer = (colorValue >> 8) And 255
			Dim blue As Integer = colorValue And 255
			Return System.Drawing.Color.FromArgb(red, green, blue)
		End Function

		Public Overrides Function Execute() As TestCommandReturn

			' With no label configured, the step fails before any UI property is touched.
			If TipControl Is Nothing Then
				CommandReturn.ExecuteResult = False
				CommandReturn.RecordValue = "False"
				CommandReturn.ExecuteResultTipString = "未指定控件"
				Return CommandReturn
			End If

			' When called off the control's UI thread, the whole of Execute is re-run on that
			' thread through Invoke. In that second call InvokeRequired is False, so the code
			' below runs there and its return is passed back.
			If TipControl.InvokeRequired Then
				Return TipControl.Invoke(New System.Func(Of TestCommandReturn)(
						Function()
							Return Execute()
						End Function))
			End If

			Try
				TipControl.Text = _tipTxt
				TipControl.BackColor = HexStringToColor(_bgColor)
				TipControl.ForeColor = HexStringToColor(_fontColor)

				' The font is replaced only when a font name is given. The bold style is applied
				' only when the flag is exactly 1.
				If Not String.IsNullOrEmpty(_fontName) Then
					If (_fontBold = 1) Then
						TipControl.Font = New System.Drawing.Font(_fontName, _fontSize, System.Drawing.FontStyle.Bold)
					Else
						TipControl.Font = New System.Drawing.Font(_fontName, _fontSize)
					End If
				End If

				TipControl.modePara = _modeParam
				TipControl.dispMode = _mode

				CommandReturn.ExecuteResult = True
				CommandReturn.RecordValue = "True"
				CommandReturn.ExecuteResultTipString = "提示文字设置成功"

			Catch ex As Exception
				CommandReturn.ExecuteResult = False
				CommandReturn.RecordValue = "False"
				CommandReturn.ExecuteResultTipString = $"未知错误:{ex.Message}"
			End Try


			Return CommandReturn
		End Function
	End Class
End Namespace
