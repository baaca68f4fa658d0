''' <summary>
''' メッセージ受信情報リスト
''' </summary>
''' <remarks></remarks>
Public Class MessageReciveInfo
	''' <summary>
	''' グループ情報
	''' </summary>
	Public Property GrpName As String
	''' <summary>
	''' 宛先ID
	''' </summary>
	Public Property AddressId As String
	''' <summary>
	''' 宛先名
	''' </summary>
	Public Property AddressName As String
	''' <summary>
	''' 既読
	''' </summary>
	Public Property ReadFlg As String
	''' <summary>
	''' 確認時間
	''' </summary>
	Public Property ReadDateTime As String
	''' <summary>
	''' 共通チェック処理結果 (an exception's error on the first element; Nothing on the rows)
	''' </summary>
	Public Property LoginCheckResult As LoginCheckResultModel

	''' <summary>
	''' ReadFlg and ReadDateTime are strings and start empty. An unread or unset row therefore holds
	''' an empty string, not 0.
	''' </summary>
	Public Sub New()
		GrpName = String.Empty
		AddressId = String.Empty
		AddressName = String.Empty
		ReadFlg = String.Empty
		ReadDateTime = String.Empty
	End Sub

End Class
