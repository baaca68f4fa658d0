''' <summary>
''' 職種マスタ結果情報モデル
''' </summary>
Public Class PostClassResultModel

    ''' <summary>
    ''' 件数
    ''' </summary>
    Public _RowCount As Integer

    ''' <summary>
    ''' 件数
    ''' </summary>
    Public Property RowCount() As Integer
        Get
            ' RowCount is backed by the public field _RowCount, so writes through the field and
            ' through the property change the same value.
            Return _RowCount
        End Get
        Set(value As Integer)
            _RowCount = value
        End Set
    End Property

    ''' <summary>
    ''' 職種コード
    ''' </summary>
    Public Property PostCode() As String

    ''' <summary>
    ''' 職種名称
    ''' </summary>
    Public Property PostName() As String

    ''' <summary>
    ''' 職種略称
    ''' </summary>
    Public Property PostSName() As String

    ''' <summary>
    ''' 職種略称２
    ''' </summary>
    Public Property PostSName2() As String

    ''' <summary>
    ''' 有効期間開始日
    ''' </summary>
    Public Property LimitStartDate() As Integer

    ''' <summary>
    ''' 有効期間終了日
    ''' </summary>
    Public Property LimitEndDate() As Integer

    ''' <summary>
    ''' 施設コード
    ''' </summary>
    Public Property HospitalNo() As String

    ''' <summary>
    ''' ログイン情報モデル
    ''' </summary>
    Public Property LoginCheckResult() As LoginCheckResultModel

    ''' <summary>
    ''' クラス生成時の初期化処理
    ''' </summary>
    Public Sub New()

        ' Text fields start empty and the validity dates start at 0 until real values are loaded.
        With Me
            .RowCount = 0
            .PostCode = String.Empty
            .PostName = String.Empty
            .PostSName = String.Empty
            .PostSName2 = String.Empty
            ' The validity dates are plain Integers. Nothing here checks their format or that the
            ' start date comes before the end date.
            .LimitStartDate = 0
            .LimitEndDate = 0
            .HospitalNo = String.Empty
            ' Each instance gets its own LoginCheckResultModel, so it is never Nothing and never
            ' shared.
            .LoginCheckResult = New LoginCheckResultModel
        End With

    End Sub

End Class
