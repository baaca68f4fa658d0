''' <summary>
''' 結果モデル
''' </summary>
Public Class ResultModel

    ''' <summary>
    ''' 結果
    ''' </summary>
    Public Property Result() As String

    ''' <summary>
    ''' メッセージ情報
    ''' </summary>
    Public Property MessageInfo() As New MessageInfoModel

    ''' <summary>
    ''' Result starts empty. MessageInfo is already created by its initializer.
    ''' </summary>
    Public Sub New()
        Me.Result = String.Empty
    End Sub

End Class
