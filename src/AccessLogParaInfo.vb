''' <summary>
''' アクセスログのパラメータモデル
''' </summary>
Public Class AccessLogParaInfo

    ''' <summary>
    ''' 接続デバイス種別
    ''' </summary>
    Public Property DeviceType() As String

    ''' <summary>
    ''' 端末識別コード
    ''' </summary>
    Public Property TerminalId() As String

    ''' <summary>
    ''' 接続元IP
    ''' </summary>
    Public Property TerminalIp() As String

    ''' <summary>
    ''' ユーザーID
    ''' </summary>
    Public Property UserID() As String

    ''' <summary>
    ''' ユーザ割り当てコード
    ''' </summary>
    Public Property UserAssignCode() As String

    ''' <summary>
    ''' 患者ID
    ''' </summary>
    Public Property PatientId() As String

    ''' <summary>
    ''' 診療科・担当部署コード
    ''' </summary>
    Public Property PatientDepartmentCode() As String

    ''' <summary>
    ''' 機能コード
    ''' </summary>
    Public Property FuncCode() As String

    ''' <summary>
    ''' 情報種別
    ''' </summary>
    Public Property InformationType() As String

    ''' <summary>
    ''' 操作種別
    ''' </summary>
    Public Property OperationType() As String

    ''' <summary>
    ''' 情報ID
    ''' </summary>
    Public Property InfoId() As String

    ''' <summary>
    ''' 情報枝番
    ''' </summary>
    Public Property InfoSeq() As String

    ''' <summary>
    ''' 情報サブID
    ''' </summary>
    Public Property InfoSubId() As String


    ''' <summary>
    ''' 情報種別
    ''' </summary>
    Public Property InfoType() As String

    ''' <summary>
    ''' 処理日
    ''' </summary>
    Public Property InfoDate() As String

    ''' <summary>
    ''' 処理時刻
    ''' </summary>
    Public Property InfoTime() As String

    ''' <summary>
    ''' コンストラクタ処理
    ''' </summary>
    Public Sub New()

        ' All sixteen fields start empty, so a log entry built before every value is known still
        ' has no Nothing field.
        With Me
            .DeviceType = String.Empty

            .TerminalId = String.Empty

            .TerminalIp = String.Empty

            .UserID = String.Empty

            .UserAssignCode = String.Empty


            .PatientId = String.Empty

            .PatientDepartmentCode = String.Empty

            .FuncCode = String.Empty

            ' InformationType and InfoType are separate properties. Setting one never sets the
            ' other.
            .InformationType = String.Empty

            .OperationType = String.Empty

            .InfoId = String.Empty

            .InfoSeq = String.Empty

            .InfoSubId = String.Empty

            .InfoType = String.Empty
            ' InfoDate and InfoTime are plain strings. No date or time format is checked here.
            .InfoDate = String.Empty
            .InfoTime = String.Empty
        End With

    End Sub

End Class
