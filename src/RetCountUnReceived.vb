''' <summary>
''' RetCountUnReceived情報モデル
''' </summary>
Public Class RetCountUnReceived
    Implements IDisposable

    ''' <summary>
    ''' 未受付検索結果
    ''' </summary>
    Public Property CountUnReceived() As Integer

    ''' <summary>
    ''' エラーメッセージ情報
    ''' </summary>
    Public Property ErrorMessageInfo() As New MessageInfoModel

    ''' <summary>
    ''' クラス生成時の初期化処理
    ''' </summary>
    Public Sub New()

        ' 初期化
        Me.CountUnReceived = 0

    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' This flag keeps a repeated Dispose call from doing anything.
    ''' </summary>
    Private disposedValue As Boolean ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Once disposed, later calls skip all cleanup.
        If Not Me.disposedValue Then
            If disposing Then
                With Me
                    Try
                        ' Only the message model is released. CountUnReceived is a value and keeps
                        ' its last count.
                        If Not ._ErrorMessageInfo Is Nothing Then ._ErrorMessageInfo = Nothing

                    Catch ex As Exception
                        ' 何もしない
                    End Try
                End With
            End If

        End If
        ' The object is marked disposed even when disposing is False.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' IDisposableを実装
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' このコードは変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        ' This tells the runtime not to run finalization for this object.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
