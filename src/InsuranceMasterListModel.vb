 ''' <summary>
 ''' 保険者マスタ一覧検索結果情報モデル
 ''' </summary>
Public Class InsuranceMasterListModel

    ''' <summary>
    ''' 保険者情報モデル
    ''' </summary>
    Public Property InsuranceMasterInfo() As New List(Of InsuranceMasterInfoModel)
    ''' <summary>
    ''' 件数
    ''' </summary>
    Public Property ItemCount() As Integer
    ''' <summary>
    ''' メッセージ情報
    ''' </summary>
    Public Property MessageInfo() As New MessageInfoModel
End Class
