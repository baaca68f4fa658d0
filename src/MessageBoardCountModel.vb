''' <summary>
''' Holds message-board totals (the overall count and the unread count) with the icon and
''' background-color class strings, plus a login-check result.
''' </summary>
Public Class MessageBoardCountModel

	''' <summary>件数</summary>
	Public Property Count As Integer
	''' <summary>未読件数</summary>
	Public Property UnreadCount As Integer
	''' <summary>表示アイコン区分</summary>
	Public Property DIspIconClass As String
	''' <summary>背景色区分</summary>
	Public Property BackGroundColorClass As String
	''' <summary>共通チェック処理結果</summary>
	Public Property LoginCheckResult As LoginCheckResultModel

	''' <summary>
	''' Counts start at 0 and both class strings start empty, so an unfilled result reports zero
	''' messages.
	''' </summary>
	Public Sub New()
		Me.Count = 0
		Me.UnreadCount = 0
		Me.DIspIconClass = String.Empty
		Me.BackGroundColorClass = String.Empty
		Me.LoginCheckResult = New LoginCheckResultModel
	End Sub
End Class
