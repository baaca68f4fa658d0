''' <summary>
''' 操作権限結果モデル
''' </summary>
Public Class RightFuncList

    ''' <summary>
    ''' 操作権限のリスト
    ''' </summary>
    Public Property RightFuncList() As New List(Of RightFunc)

    ''' <summary>
    ''' メッセージ情報
    ''' </summary>
    Public Property MessageInfo() As New MessageInfoModel

End Class
