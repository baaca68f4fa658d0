''' <summary>
''' 分類情報リストモデル
''' </summary>
Public Class ClassItemListResultModel
    Implements IDisposable

    ''' <summary>
    ''' 分類情報リスト
    ''' </summary>
    Public Property ClassItemList() As New List(Of ClassItem)

    ''' <summary>
    ''' エラーメッセージ情報
    ''' </summary>
    Public Property ErrorMessageInfo() As New MessageInfoModel

    ''' <summary>
    ''' クラス生成時の初期化処理
    ''' </summary>
    Public Sub New()

        ' 初期化

    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' Becomes True after the first call, so a second Dispose skips the cleanup.
    ''' </summary>
    Private disposedValue As Boolean ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                With Me
                    ' Any exception while emptying the list is caught and ignored, so the
                    ' error-message reset below still runs.
                    Try
                        If Not .ClassItemList Is Nothing Then
                            For Each obj As ClassItem In .ClassItemList
                                If Not obj Is Nothing Then obj = Nothing
                            Next
                            ' Clear drops every entry before the property itself is released.
                            .ClassItemList.Clear()
                            ' After this, ClassItemList returns Nothing, so callers must not use
                            ' the list after disposal.
                            .ClassItemList = Nothing
                        End If
                    Catch ex As Exception
                        ' 何もしない
                    End Try
                    ' _ErrorMessageInfo is the backing field of the auto-property, so
                    ' ErrorMessageInfo also reads Nothing once disposed.
                    If Not ._ErrorMessageInfo Is Nothing Then ._ErrorMessageInfo = Nothing
                End With
            End If

        End If
        ' Set even when disposing is False, which marks the object as finished in both paths.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' IDisposableを実装
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' このコードは変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        ' Asks the runtime to skip finalization, since cleanup has already run here.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
