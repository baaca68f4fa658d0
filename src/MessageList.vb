''' <summary>
''' A message summary row with every property defaulted in its declaration to an empty string or 0.
''' </summary>
Public Class MessageList
	Public Property Title As String = String.Empty
	Public Property CreateDate As String = String.Empty
	Public Property CreateAuthor As String = String.Empty
	Public Property Message As String = String.Empty
	Public Property Importance As Integer = 0
	Public Property AutoFlg As Integer = 0
	Public Property RelationFlg As Integer = 0
	Public Property MessageNo As String = String.Empty
End Class
