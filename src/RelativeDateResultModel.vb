''' <summary>
''' Holds a relative-date code and name with a calculation-method class and an add value, plus a
''' login-check result. The constructor zeroes the integers, empties the strings and creates the
''' check result.
''' </summary>
Public Class RelativeDateResultModel

	''' <summary>相対日付コード</summary>
	Public Property RelativeDateCode As String
	''' <summary>相対日付名称</summary>
	Public Property RelativeDateName As String
	''' <summary>算出方法区分</summary>
	Public Property CalculatedClass As Integer
	''' <summary>加算値</summary>
	Public Property AddValue As Integer
	''' <summary>共通チェック処理結果</summary>
	Public Property LoginCheckResult As LoginCheckResultModel

	Public Sub New()
		Me.RelativeDateCode = String.Empty
		Me.RelativeDateName = String.Empty
		Me.CalculatedClass = 0
		Me.AddValue = 0

		Me.LoginCheckResult = New LoginCheckResultModel
	End Sub
End Class
