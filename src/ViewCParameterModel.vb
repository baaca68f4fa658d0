''' <summary>
''' ビュー追加用のパラメータとメッセージ情報
''' </summary>
Public Class ViewCParameterModel

    ''' <summary>
    ''' URL
    ''' </summary>
    Public Property ViewURL() As String

    ''' <summary>
    ''' パラメータ
    ''' </summary>
    Public Property ExeParameter() As String

    ''' <summary>
    ''' メッセージ
    ''' </summary>
    Public Property MessageInfo() As New MessageInfoModel

    ''' <summary>
    ''' URL and parameter start empty. MessageInfo is already created by its initializer.
    ''' </summary>
    Public Sub New()
        Me.ViewURL = String.Empty
        Me.ExeParameter = String.Empty
    End Sub
End Class
