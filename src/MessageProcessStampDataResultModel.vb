''' <summary>
''' Describes one processing entry for a stamp document: its sequence number, activity type,
''' document type and derivation class and key, most paired with a display name. It also holds
''' revision info and a login-check result. The constructor sets every string to empty and every
''' integer to 0, and creates both nested models.
''' </summary>
Public Class MessageProcessStampDataResultModel
	''' <summary>印章文書ID</summary>
	Public Property StampId As String
	''' <summary>経過連番</summary>
	Public Property ProcessSeq As Integer
	''' <summary>作業区分</summary>
	Public Property ActivityType As Integer
	''' <summary>作業区分名</summary>
	Public Property ActivityTypeName As String
	''' <summary>文書種類</summary>
	Public Property MedicalDataType As String
	''' <summary>文書種類名</summary>
	Public Property MedicalDataTypeName As String
	''' <summary>由来区分</summary>
	Public Property DerivationClass As Integer
	''' <summary>由来キー</summary>
	Public Property DerivationKey As String
	''' <summary>由来キー名</summary>
	Public Property DerivationKeyName As String

	''' <summary>
	''' Revision information for this entry. It is created in the constructor, so it is never
	''' Nothing on a new instance.
	''' </summary>
	Public Property RevisionInfo As RevisionInfoModel
	''' <summary>共通チェック処理結果</summary>
	Public Property LoginCheckResult As LoginCheckResultModel

	Public Sub New()
		Me.StampId = String.Empty
		Me.ProcessSeq = 0
		Me.ActivityType = 0
		Me.ActivityTypeName = String.Empty
		Me.MedicalDataType = String.Empty
		Me.MedicalDataTypeName = String.Empty
		Me.DerivationClass = 0
		Me.DerivationKey = String.Empty
		Me.DerivationKeyName = String.Empty

		Me.RevisionInfo = New RevisionInfoModel
		Me.LoginCheckResult = New LoginCheckResultModel
	End Sub
End Class
