''' <summary>
''' WindowLayoutの情報をカプセル化する
''' </summary>
Public Class LayoutResultModel
    ''' <summary>
    ''' WindowLayoutの名称
    ''' </summary>
    Public Property LayoutName() As String

    ''' <summary>
    ''' WindowLayoutの上Location
    ''' </summary>
    Public Property TopLocation() As Integer

    ''' <summary>
    ''' WindowLayoutの左Location
    ''' </summary>
    Public Property LeftLocation() As Integer

    ''' <summary>
    ''' WindowLayoutの高さ
    ''' </summary>
    Public Property HeightSize() As Integer

    ''' <summary>
    ''' WindowLayoutの幅
    ''' </summary>
    Public Property WidthSize() As Integer

    ''' <summary>
    ''' WindowLayoutのステータス(最大化or通常?)
    ''' </summary>
    Public Property WindowStatus() As Integer

    ''' <summary>
    ''' 追加情報
    ''' </summary>
    Public Property OtherInfo() As String

    ''' <summary>
    ''' ログイン情報モデル
    ''' </summary>
    Public Property LoginCheckResult() As LoginCheckResultModel

    ''' <summary>
    ''' クラス生成時の初期化処理
    ''' </summary>
    Public Sub New()

        ' Position, size and status all start at 0, so a layout that was never filled is a
        ' zero-sized window at the origin. Callers should test for that before applying it.
        With Me
            .LayoutName = String.Empty
            .TopLocation = 0
            .LeftLocation = 0
            .HeightSize = 0
            .WidthSize = 0
            .WindowStatus = 0
            .OtherInfo = String.Empty
            ' LoginCheckResult gets its own instance so readers can reach its members without a
            ' null check.
            .LoginCheckResult = New LoginCheckResultModel
        End With
    End Sub

End Class
