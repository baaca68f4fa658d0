''' <summary>
''' 保険パターン一覧検索結果情報モデル
''' </summary>
Public Class InsurancePatternListModel


    ''' <summary>
    ''' 保険パターン一覧
    ''' </summary>
    Public Property InsurancePatternInfo() As New List(Of InsurancePatternInfoModel)

    ''' <summary>
    ''' メッセージ情報モデル
    ''' </summary>
    Public Property MessageInfo() As New MessageInfoModel
End Class
