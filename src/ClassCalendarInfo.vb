''' <summary>
''' カレンダー情報モデル
''' </summary>
Public Class ClassCalendarInfo

    ''' <summary>
    ''' 日付
    ''' </summary>
    Public Property CalendarDate() As String

    ''' <summary>
    ''' CSSクラス
    ''' </summary>
    Public Property CSSName() As String

    ''' <summary>
    ''' ツールチップ
    ''' </summary>
    Public Property ToolTip() As String

    ''' <summary>
    ''' ログイン情報モデル
    ''' </summary>
    Public Property LoginCheckResult() As LoginCheckResultModel

    ''' <summary>
    ''' クラス生成時の初期化処理
    ''' </summary>
    Public Sub New(ByVal piCalendarDate As String, ByVal piCSSName As String, ByVal piToolTip As String)

        ' There is no parameterless constructor, so every instance needs a date, CSS class and
        ' tooltip up front. They are stored exactly as passed, including Nothing.
        With Me
            .CalendarDate = piCalendarDate
            .CSSName = piCSSName
            .ToolTip = piToolTip
            ' LoginCheckResult is always created here.
            .LoginCheckResult = New LoginCheckResultModel

        End With

    End Sub

End Class
