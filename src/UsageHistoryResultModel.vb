''' <summary>
''' 使用履歴結果情報モデル
''' </summary>
Public Class UsageHistoryResultModel

    ''' <summary>
    ''' 件数
    ''' </summary>
    Public Property RowCount() As Integer

    ''' <summary>
    ''' 項目コード
    ''' </summary>
    Public Property ItemCode() As String

    ''' <summary>
    ''' 項目名称
    ''' </summary>
    Public Property ItemName() As String

    ''' <summary>
    ''' ログイン情報モデル
    ''' </summary>
    Public Property LoginCheckResult() As LoginCheckResultModel

    ''' <summary>
    ''' クラス生成時の初期化処理
    ''' </summary>
    Public Sub New()

        ' A zero RowCount and an empty code and name describe an empty history. LoginCheckResult
        ' is created here, so it is never Nothing after construction.
        With Me
            .RowCount = 0
            .ItemCode = String.Empty
            .ItemName = String.Empty
            .LoginCheckResult = New LoginCheckResultModel
        End With

    End Sub
End Class
