''' <summary>
''' Carries the outcome flag of a prescription send, a MessageInfoModel, and the output-file,
''' printing, order-number and boot details a following step reads. The constructor sets every
''' string field to empty and gives MessageInfo a new model. This matters for Result and
''' MessageInfo, whose declarations have no initializer and would otherwise be Nothing. The other
''' fields already start empty, so for them the reset only repeats their defaults. All values are
''' strings, so flags and order numbers are compared as text, and the setters store whatever they
''' are given without checks.
''' </summary>
Public Class SendPrescriptionResultModel
    ''' <summary>
    ''' Result=1:処方あり/Result=0:処方なし
    ''' </summary>
    Private _Result As String
    Public Property Result() As String
        Get
            Return _Result
        End Get
        Set(ByVal value As String)
            _Result = value
        End Set
    End Property
    Private _MessageInfo As MessageInfoModel
    Public Property MessageInfo() As MessageInfoModel
        Get
            Return _MessageInfo
        End Get
        Set(ByVal value As MessageInfoModel)
            _MessageInfo = value
        End Set
    End Property
    ''' <summary>
    ''' CooberationClass ＸＭＬファイル   依診不可ならば不要２
    ''' </summary>
    Private _CooperationMethod As String = String.Empty
    Public Property CooperationMethod() As String
        Get
            Return _CooperationMethod
        End Get
        Set(ByVal value As String)
            _CooperationMethod = value
        End Set
    End Property
    ''' <summary>
    '''FileDirectoryファイル出力先ディレクトリ
    ''' </summary>
    Private _OutputFileDirectory As String = String.Empty
    Public Property OutputFileDirectory() As String
        Get
            Return _OutputFileDirectory
        End Get
        Set(ByVal value As String)
            _OutputFileDirectory = value
        End Set
    End Property
    ''' <summary>
    ''' outputFileName ＸＭＬファイル名
    ''' </summary>
    Private _OutputFileName As String = String.Empty
    Public Property OutputFileName() As String
        Get
            Return _OutputFileName
        End Get
        Set(ByVal value As String)
            _OutputFileName = value
        End Set
    End Property
    ''' <summary>
    ''' PrintPatameter画面から遷移させる印刷処理
    ''' </summary>
    Private _PrintParameter As String = String.Empty
    Public Property PrintParameter() As String
        Get
            Return _PrintParameter
        End Get
        Set(ByVal value As String)
            _PrintParameter = value
        End Set
    End Property
    ''' <summary>
    ''' SumaryPrintFlg要約票印刷フラグ
    ''' </summary>
    Private _SummaryPrintFlg As String = String.Empty
    Public Property SummaryPrintFlg() As String
        Get
            Return _SummaryPrintFlg
        End Get
        Set(ByVal value As String)
            _SummaryPrintFlg = value
        End Set
    End Property
    ''' <summary>
    ''' CanselOrderNo削除オーダー
    ''' </summary>
    Private _CancelOrderNo As String = String.Empty
    Public Property CancelOrderNo() As String
        Get
            Return _CancelOrderNo
        End Get
        Set(ByVal value As String)
            _CancelOrderNo = value
        End Set
    End Property
    ''' <summary>
    ''' SammaryOrderNo要約オーダーNO
    ''' </summary>
    Private _SummaryOrderNo As String = String.Empty
    Public Property SummaryOrderNo() As String
        Get
            Return _SummaryOrderNo
        End Get
        Set(ByVal value As String)
            _SummaryOrderNo = value
        End Set
    End Property
    ''' <summary>
    ''' SummaryOrderType要約オーダー区分
    ''' </summary>
    Private _SummaryOrderType As String = String.Empty
    Public Property SummaryOrderType() As String
        Get
            Return _SummaryOrderType
        End Get
        Set(ByVal value As String)
            _SummaryOrderType = value
        End Set
    End Property
    Private _BootClass As String = String.Empty
    Public Property BootClass() As String
        Get
            Return _BootClass
        End Get
        Set(value As String)
            _BootClass = value
        End Set
    End Property
    Public Sub New()
        _Result = String.Empty
        _MessageInfo = New MessageInfoModel
        _CooperationMethod = String.Empty
        _OutputFileDirectory = String.Empty
        _OutputFileName = String.Empty
        _PrintParameter = String.Empty
        _SummaryPrintFlg = String.Empty
        _CancelOrderNo = String.Empty
        _SummaryOrderNo = String.Empty
        _SummaryOrderType = String.Empty
        _BootClass = String.Empty
    End Sub
End Class
