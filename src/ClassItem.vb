''' <summary>
''' 分類情報モデル
''' </summary>
Public Class ClassItem

    ''' <summary>
    ''' 項目コード
    ''' </summary>
    Public Property ItemCode() As String

    ''' <summary>
    ''' 項目名称
    ''' </summary>
    Public Property ItemName() As String

    ''' <summary>
    ''' クラス生成時の初期化処理
    ''' </summary>
    Public Sub New()

        ' Code and name start empty, never Nothing, so callers can compare them without null
        ' checks.
        With Me
            .ItemCode = String.Empty
            .ItemName = String.Empty
        End With

    End Sub
End Class
