''' <summary>
''' Holds one address-group detail row (group class, item class and item code, each code with its
''' name) plus a login-check result. The constructor sets every property to 0, empty or a new
''' instance.
''' </summary>
Public Class AddressGroupDetailResultModel

	''' <summary>宛先グループ区分</summary>
	Public Property AddressGroupClass As Integer
	''' <summary>項目分類</summary>
	Public Property ItemClass As String
	''' <summary>項目分類名</summary>
	Public Property ItemClassName As String
	''' <summary>項目コード</summary>
	Public Property ItemCode As String
	''' <summary>項目コード名</summary>
	Public Property ItemCodeName As String
	''' <summary>共通チェック処理結果</summary>
	Public Property LoginCheckResult As LoginCheckResultModel

	Public Sub New()
		Me.AddressGroupClass = 0
		Me.ItemClass = String.Empty
		Me.ItemClassName = String.Empty
		Me.ItemCode = String.Empty
		Me.ItemCodeName = String.Empty

		' Each instance gets its own check-result object, so callers can fill it without a Nothing
		' check.
		Me.LoginCheckResult = New LoginCheckResultModel
	End Sub
End Class
