''' <summary>
''' Pairs an external system code with that system's document ID and a message-info result, each set
''' by the constructor to empty or a new instance.
''' </summary>
Public Class DocInfoExternal
	''' <summary>外部システムコード</summary>
	Public Property SystemCode As String
	''' <summary>外部システム文書ID</summary>
	Public Property SystemDocId As String
	''' <summary>共通チェック処理結果</summary>
	Public Property MessageInfo As MessageInfoModel

	Public Sub New()
		Me.SystemCode = String.Empty
		Me.SystemDocId = String.Empty
		Me.MessageInfo = New MessageInfoModel
	End Sub
End Class
