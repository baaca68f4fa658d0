''' <summary>
''' 保険パターン情報モデル
''' </summary>
Public Class InsurancePatternInfoModel
    ''' <summary>
    ''' 保険パターンコード
    ''' </summary>
    Public Property InsurancePatternNo() As String

    ''' <summary>
    ''' 保険パターン名称
    ''' </summary>
    Public Property InsurancePatternName() As String

    ''' <summary>
    ''' Code and name start empty so list entries never hold Nothing.
    ''' </summary>
    Public Sub New()
        With Me
            .InsurancePatternNo() = String.Empty
            .InsurancePatternName() = String.Empty
        End With
    End Sub
End Class
