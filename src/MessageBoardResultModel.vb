''' <summary>
''' Defines a message-board row type and a result wrapper that holds a list of those rows together
''' with a message-info result. Row properties get defaults in their declarations, so a row made
''' with New has no Nothing strings. RowCount and Importance are integers, while AddressGroupClass,
''' ReadFlg and the dates are kept as strings. The wrapper's constructor creates an empty list, so
''' callers add rows to it rather than assign one.
''' </summary>
Public Class MessageBoardList
	''' <summary>カウント</summary>
	Public Property RowCount As Integer = 0
	''' <summary>メッセージ番号</summary>
	Public Property MessageNo As String = String.Empty
	''' <summary>患者ID</summary>
	Public Property PatientId As String = String.Empty
	''' <summary>患者名</summary>
	Public Property PatientName As String = String.Empty
	''' <summary>重要度区分</summary>
	Public Property Importance As Integer = 0
	''' <summary>本文</summary>
	Public Property BodyText As String = String.Empty
	''' <summary>作成日時</summary>
	Public Property CreationDateTime As String = String.Empty
	''' <summary>作成者</summary>
	Public Property CreationUserName As String = String.Empty
	''' <summary>宛先ID</summary>
	Public Property AddressId As String = String.Empty
	''' <summary>宛先名</summary>
	Public Property AddressName As String = String.Empty
	''' <summary>宛先グループ区分</summary>
	Public Property AddressGroupClass As String = String.Empty
	''' <summary>宛先グループ区分名</summary>
	Public Property AddressGroupClassName As String = String.Empty
	''' <summary>宛先グループID</summary>
	Public Property AddressGroupId As String = String.Empty
	''' <summary>宛先グループ名</summary>
	Public Property AddressGroupName As String = String.Empty
	''' <summary>既読フラグ</summary>
	Public Property ReadFlg As String = String.Empty
	''' <summary>既読日時</summary>
	Public Property ReadDateTime As String = String.Empty
	''' <summary>既読者</summary>
	Public Property ReadUserName As String = String.Empty
	''' <summary>更新日時</summary>
	Public Property RevisionDateTime As String = String.Empty
	''' <summary>更新者</summary>
	Public Property RevisionUserName As String = String.Empty
	''' <summary>背景色区分</summary>
	Public Property BackGroundColorClass As String = String.Empty
	''' <summary>アイコン区分</summary>
	Public Property iconClass As String = String.Empty
End Class
''' <summary>
''' ボード情報リスト
''' </summary>
Public Class MessageBoardResultModel
	''' <summary>共通チェック処理結果</summary>
	Public Property MessageInfo As MessageInfoModel
	''' <summary>ボード一覧情報</summary>
	Public Property MessageBoardList As List(Of MessageBoardList)

	''' <summary>
	''' The list starts empty, not Nothing, so a result with zero rows has Count 0 and can be looped
	''' over without a check.
	''' </summary>
	Public Sub New()
		Me.MessageInfo = New MessageInfoModel
		Me.MessageBoardList = New List(Of MessageBoardList)
	End Sub
End Class
