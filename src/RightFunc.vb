''' <summary>
''' 操作権限情報モデル
''' </summary>
Public Class RightFunc

    ''' <summary>
    ''' 操作権限コード
    ''' </summary>
    Public Property RightCode() As String

    ''' <summary>
    ''' 操作権限名称
    ''' </summary>
    Public Property RightName() As String

    ''' <summary>
    ''' Code and name start empty so callers can compare them without null checks.
    ''' </summary>
    Public Sub New()
        With Me
            .RightCode() = String.Empty
            .RightName() = String.Empty
        End With
    End Sub
End Class
