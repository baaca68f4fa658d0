''' <summary>
''' Flattens one sent message into a single row. The row holds the message itself (patient,
''' importance, subject, body, limit date, flags), one recipient and its address group, that
''' recipient's read, archive, reply and forward state, and a list of processing entries. Creation,
''' read and archive info each use a separate RevisionInfoModel. The constructor creates all three,
''' the process list and the login-check result, so none starts as Nothing. Flags and
''' AddressGroupClass are integers here, unlike the string ReadFlg and AddressGroupClass in the
''' board row model.
''' </summary>
Public Class MessageSendDetailDataListResultModel
	''' <summary>カウント</summary>
	Public Property RowCount As Integer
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
	''' <summary>未読</summary>
	Public Property ExistUnread As Integer
	''' <summary>スタンプ件数</summary>
	Public Property ProcessCount As Integer
	''' <summary>未処理あり</summary>
	Public Property ExistUnprocessed As Integer

	''' <summary>宛先ID</summary>
	Public Property AddressId As String
	''' <summary>宛先名</summary>
	Public Property AddressName As String
	''' <summary>宛先グループ区分</summary>
	Public Property AddressGroupClass As Integer
	''' <summary>宛先グループ区分名</summary>
	Public Property AddressGroupClassName As String
	''' <summary>宛先グループID</summary>
	Public Property AddressGroupId As String
	''' <summary>宛先グループ名</summary>
	Public Property AddressGroupName As String

	''' <summary>既読フラグ</summary>
	Public Property ReadFlg As Integer
	''' <summary>既読情報</summary>
	Public Property ReadInfo As RevisionInfoModel
	''' <summary>アーカイブフラグ</summary>
	Public Property ArchiveFlg As Integer
	''' <summary>アーカイブ情報</summary>
	Public Property ArchiveInfo As RevisionInfoModel
	''' <summary>返信済フラグ</summary>
	Public Property ReplyFlg As Integer
	''' <summary>転送フラグ</summary>
	Public Property ForwardFlg As Integer
	''' <summary>転送元メッセージ番号</summary>
	Public Property ForwardSourceMessageNo As String

	''' <summary>処理情報リスト</summary>
	Public Property ProcessList As List(Of MessageProcessDataResultModel)
	''' <summary>共通チェック処理結果</summary>
	Public Property LoginCheckResult As LoginCheckResultModel
	''' <summary>
	''' Like the other integer fields, these three integers start at 0 in the constructor.
	''' </summary>
	Public Property readcheckFlg As Integer
	Public Property processcheckFlg As Integer
	Public Property LimitStartDate As Integer
	''' <summary>
	''' Every property is assigned explicitly, and no assignment depends on another, so reordering
	''' these lines is harmless.
	''' </summary>
	Public Sub New()
		Me.RowCount = 0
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
		Me.CreationInfo = New RevisionInfoModel
		Me.ExistUnread = 0
		Me.ProcessCount = 0
		Me.ExistUnprocessed = 0
		Me.AddressId = String.Empty
		Me.AddressName = String.Empty
		Me.AddressGroupClass = 0
		Me.AddressGroupClassName = String.Empty
		Me.AddressGroupId = String.Empty
		Me.AddressGroupName = String.Empty
		Me.ReadFlg = 0
		' ReadInfo and ArchiveInfo each get their own instance, distinct from CreationInfo, so
		' writing one never changes another.
		Me.ReadInfo = New RevisionInfoModel
		Me.ArchiveFlg = 0
		Me.ArchiveInfo = New RevisionInfoModel
		Me.ReplyFlg = 0
		Me.ForwardFlg = 0
		Me.ForwardSourceMessageNo = String.Empty
		' ProcessList starts empty. Nothing here ties ProcessCount or ExistUnprocessed to this
		' list's Count, so they must be set on their own.
		Me.ProcessList = New List(Of MessageProcessDataResultModel)
		Me.LoginCheckResult = New LoginCheckResultModel
		Me.readcheckFlg = 0
		Me.processcheckFlg = 0
		Me.LimitStartDate = 0
	End Sub
End Class
