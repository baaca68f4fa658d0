''' <summary>
''' Carries one address group's ID, name and delete flag with a login-check result. The constructor
''' starts these at empty, 0 and a fresh LoginCheckResultModel.
''' </summary>
Public Class AddressGroupResultModel

	''' <summary>宛先グループID</summary>
	Public Property AddressGroupId As String
	''' <summary>宛先グループ名</summary>
	Public Property AddressGroupName As String
	''' <summary>削除フラグ</summary>
	Public Property DelFlg As Integer
	''' <summary>共通チェック処理結果</summary>
	Public Property LoginCheckResult As LoginCheckResultModel

	Public Sub New()
		Me.AddressGroupId = String.Empty
		Me.AddressGroupName = String.Empty
		Me.DelFlg = 0

		Me.LoginCheckResult = New LoginCheckResultModel
	End Sub
End Class
