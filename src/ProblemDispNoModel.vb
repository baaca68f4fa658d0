''' <summary>
''' 病名表示番号情報モデル
''' </summary>
Public Class ProblemDispNoModel
    ''' <summary>
    ''' 病名表示番号
    ''' </summary>
    Public Property ProblemDispNo() As String = ""
    ''' <summary>
    ''' 表示名称
    ''' </summary>
    Public Property ProblemDispNoKey() As String = ""
    ''' <summary>
    ''' 表示分類
    ''' </summary>
    Public Property DispType() As String = ""
End Class
