''' <summary>
''' 患者基本情報モデル
''' </summary>
Public Class PatientBaseInfoResultModel

    ''' <summary>
    ''' 患者ID
    ''' </summary>
    Public Property PatientId() As String

    ''' <summary>
    ''' カナ名称
    ''' </summary>
    Public Property PatientKanaName() As String

    ''' <summary>
    ''' 漢字名称
    ''' </summary>
    Public Property PatientKanjiName() As String

    ''' <summary>
    ''' カルテ画面の年齢
    ''' </summary>
    Public Property KaretAge() As String

    ''' <summary>
    ''' 年齢
    ''' </summary>
    Public Property Age() As String

    ''' <summary>
    ''' カルテ画面の誕生日
    ''' </summary>
    Public Property KarteBirthDay() As String

    ''' <summary>
    ''' 誕生日
    ''' </summary>
    Public Property BirthDay() As String

    ''' <summary>
    ''' sex
    ''' </summary>
    Public Property Sex() As String

    ''' <summary>
    ''' 患者写真のファイルパス
    ''' </summary>
    Public Property PatientPhoto() As String

    ''' <summary>
    ''' カルテのABOタイプ
    ''' </summary>
    Public Property KarteAboType() As String

    ''' <summary>
    ''' 病名集計に用いるabo型
    ''' </summary>
    Public Property AboType() As String

    ''' <summary>
    ''' rh型
    ''' </summary>
    Public Property RhType() As String

    ''' <summary>
    ''' カルテの汎用
    ''' </summary>
    Public Property KarteBloodType() As String

    ''' <summary>
    ''' 汎用
    ''' </summary>
    Public Property BloodType() As String

    ''' <summary>
    ''' 外部型
    ''' </summary>
    Public Property OtherBloodType() As String

    ''' <summary>
    ''' カルテの汎用型分類
    ''' </summary>
    Public Property KarteBloodTypeClass() As String

    ''' <summary>
    ''' 汎用型分類
    ''' </summary>
    Public Property BloodTypeClass() As String

    ''' <summary>
    ''' 外部型分類
    ''' </summary>
    Public Property OtherBloodTypeClass() As String

    ''' <summary>
    ''' 償還状態
    ''' </summary>
    Public Property RetState() As String

    ''' <summary>
    ''' 初期化
    ''' </summary>
    Public Sub New()

        ' Every string property starts as String.Empty, so a new model never holds Nothing and
        ' callers can compare or join values without null checks. The list is alphabetical, not in
        ' declaration order. A property added to the class also needs a line here, or it stays
        ' Nothing.
        Me.AboType() = String.Empty
        Me.Age() = String.Empty
        Me.BirthDay() = String.Empty
        Me.BloodType() = String.Empty
        Me.BloodTypeClass() = String.Empty
        Me.KaretAge() = String.Empty
        Me.KarteAboType() = String.Empty
        Me.KarteBirthDay() = String.Empty
        Me.KarteBloodType() = String.Empty
        Me.KarteBloodTypeClass() = String.Empty
        Me.OtherBloodType() = String.Empty
        Me.OtherBloodTypeClass() = String.Empty
        Me.PatientId() = String.Empty
        Me.PatientKanaName() = String.Empty
        Me.PatientKanjiName() = String.Empty
        Me.PatientPhoto() = String.Empty
        ' RetState also starts empty, so an empty value cannot tell "not set" apart from a state
        ' that really was returned as empty.
        Me.RetState() = String.Empty
        Me.RhType() = String.Empty
        Me.Sex() = String.Empty

    End Sub
End Class
