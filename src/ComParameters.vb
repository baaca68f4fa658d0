''' <summary>
''' 共通パラメーター
''' </summary>
''' <remarks></remarks>
Public Class ComParameters
	''' <summary>
	''' セッションＩＤ
	''' </summary>
	''' <remarks></remarks>
	Public Property SessionId As String

	''' <summary>
	''' モジュール名
	''' </summary>
	''' <remarks></remarks>
	Public Property ModuleName As String

	''' <summary>
	''' 開始行カウント
	''' </summary>
	''' <remarks></remarks>
	Public Property StartRow As Integer

	''' <summary>
	''' ユーザーID
	''' </summary>
	''' <remarks></remarks>
	Public Property UserId As String

	''' <summary>
	''' 端末ＩＤ
	''' </summary>
	''' <remarks></remarks>
	Public Property TerminalId As String

	''' <summary>
	''' Every string starts empty and StartRow starts at 0. Callers must set SessionId, UserId and
	''' TerminalId themselves.
	''' </summary>
	Public Sub New()
		Me.SessionId = String.Empty
		Me.ModuleName = String.Empty
		Me.StartRow = 0
		Me.UserId = String.Empty
		Me.TerminalId = String.Empty
	End Sub

End Class
