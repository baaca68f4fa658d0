''' <summary>
''' Carries a message being sent: patient, importance, subject, body, limit date, read-request and
''' delete flags, creation and revision info, its address group and a login-check result.
''' AddressGroupClass is a string here, while the address-group detail model holds it as an Integer.
''' The constructor creates both revision models and the check result, and sets the remaining values
''' to empty or 0.
''' </summary>
Public Class WkMessageSendDataResultModel

	''' <summary>メッセージ番号</summary>
	Public Property MessageNo As String
	''' <summary>患者ID</summary>
	Public Property PatientId As String
	''' <summary>患者名</summary>
	Public Property PatientName As String
	''' <summary>重要度区分</summary>
	Public Property Importance As Integer
	''' <summary>重要度区分名</summary>
	Public Property ImportanceName As String
	''' <summary>件名</summary>
	Public Property Subject As String
	''' <summary>本文</summary>
	Public Property BodyText As String
	''' <summary>期限</summary>
	Public Property LimitDate As Integer
	''' <summary>既読要求フラグ</summary>
	Public Property ReadRequestFlg As Integer
	''' <summary>削除フラグ</summary>
	Public Property DelFlg As Integer
	''' <summary>作成情報</summary>
	Public Property CreationInfo As RevisionInfoModel
	''' <summary>更新情報</summary>
	Public Property RevisionInfo As RevisionInfoModel
	''' <summary>宛先グループ区分</summary>
	Public Property AddressGroupClass As String
	''' <summary>宛先グループID</summary>
	Public Property AddressGroupId As String
	''' <summary>宛先グループ名</summary>
	Public Property AddressGroupName As String
	''' <summary>共通チェック処理結果</summary>
	Public Property LoginCheckResult As LoginCheckResultModel

	Public Sub New()
		Me.MessageNo = String.Empty
		Me.PatientId = String.Empty
		Me.PatientName = String.Empty
		Me.Importance = 0
		Me.ImportanceName = String.Empty
		Me.Subject = String.Empty
		Me.BodyText = String.Empty
		Me.LimitDate = 0
		Me.ReadRequestFlg = 0
		Me.DelFlg = 0
		' CreationInfo and RevisionInfo are separate instances, so writing one leaves the other
		' unchanged.
		Me.CreationInfo = New RevisionInfoModel
		Me.RevisionInfo = New RevisionInfoModel
		' An unset AddressGroupClass reads "0", unlike the other string fields.
		Me.AddressGroupClass = "0"
		' Unlike the class, the group ID and name start empty, so a new instance carries a class
		' but no group.
		Me.AddressGroupId = String.Empty
		Me.AddressGroupName = String.Empty
		Me.LoginCheckResult = New LoginCheckResultModel
	End Sub
End Class
