''' <summary>
''' Bundles a message list, a message-board list and error message info for re-recording, and
''' implements IDisposable to drop references. Both lists and the error info are created by property
''' initializers, so they are non-Nothing until Dispose runs.
''' </summary>
Public Class ReGetMessageTabInfo
	Implements IDisposable
	''' <summary>メッセージ情報一覧</summary>
	Public Property MessageListList As List(Of MessageList) = New List(Of MessageList)
	''' <summary>掲示板情報一覧</summary>
	Public Property MessageBoardListList As List(Of MessageBoardList) = New List(Of MessageBoardList)
	''' <summary>エラーメッセージ情報</summary>
	Public Property ErrorMessageInfo As New MessageInfoModel
	''' <summary>
	''' 再記録で使う情報クラス
	''' </summary>
	Public Sub New()
	End Sub

	Private disposedValue As Boolean

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				Try
					If Not Me._MessageListList Is Nothing Then
						For Each message As MessageList In Me._MessageListList
							If Not message Is Nothing Then
								message = Nothing
							End If
						Next

						Me._MessageListList.Clear()
						' After Dispose, MessageListList and ErrorMessageInfo read Nothing through
						' their properties, so callers must not use them again.
						Me._MessageListList = Nothing
					End If

					If Not Me._ErrorMessageInfo Is Nothing Then
						Me._ErrorMessageInfo = Nothing
					End If
				Catch ex As Exception

				Finally

				End Try
			End If
		End If
		' The flag is set even when disposing is False, so any later Dispose call skips all the
		' work above.
		Me.disposedValue = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)

		GC.SuppressFinalize(Me)
	End Sub
End Class
