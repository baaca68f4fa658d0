Imports WebFunction

''' <summary>
''' ウィンドウ処理結果情報モデル
''' </summary>
Public Class ProcessingResultModel

    ''' <summary>
    ''' エラーハンドル
    ''' </summary>
    Public Property ErrorHandle() As Integer

    ''' <summary>
    ''' メッセージ情報
    ''' </summary>
    Public Property ErrMsgInfo() As New MessageInfo

    ''' <summary>
    ''' コンストラクタ処理
    ''' </summary>
    Public Sub New()

        ' ErrorHandle starts at 0. ErrMsgInfo is already created by its property initializer
        ' before this body runs, so it is never Nothing after construction.
        Me.ErrorHandle = 0

    End Sub

End Class
