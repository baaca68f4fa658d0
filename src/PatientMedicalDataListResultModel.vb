''' <summary>
''' One row of a patient's document list: row count, key code, display date text, document type with
''' its name, and title, plus a login-check result. The constructor sets the strings empty, RowCount
''' to 0 and creates the check result.
''' </summary>
Public Class PatientMedicalDataListResultModel
	''' <summary>カウント</summary>
	Public Property RowCount As Integer
	''' <summary>キーコード</summary>
	Public Property KeyCode As String
	''' <summary>表示用日時</summary>
	Public Property DispDate As String
	''' <summary>文書種類</summary>
	Public Property DataType As String
	''' <summary>文書種類名</summary>
	Public Property DataTypeName As String
	''' <summary>タイトル</summary>
	Public Property Title As String
	''' <summary>共通チェック処理結果</summary>
	Public Property LoginCheckResult As LoginCheckResultModel

	Public Sub New()
		Me.RowCount = 0
		Me.KeyCode = String.Empty
		Me.DispDate = String.Empty
		Me.DataType = String.Empty
		Me.DataTypeName = String.Empty
		Me.Title = String.Empty
		Me.LoginCheckResult = New LoginCheckResultModel
	End Sub
End Class
