''' <summary>
''' 病名表示番号検索結果情報モデル
''' </summary>
Public Class ProblemDispNoListModel
    ''' <summary>
    ''' 病名表示番号情報モデル
    ''' </summary>
    Public Property ProblemDispNoList() As New List(Of ProblemDispNoModel)
    ''' <summary>
    ''' リストの表示フラグ
    ''' </summary>
    Public Property ProblemDispNoListDispFlg As Integer = 0
    ''' <summary>
    ''' メッセージ情報
    ''' </summary>
    Public Property MessageInfo() As New MessageInfoModel
End Class
