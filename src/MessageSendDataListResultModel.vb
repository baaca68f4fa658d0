''' <summary>
''' One row of a sent-message list: the header as written by the sender, the nested ReceiveList and
''' ProcessList, and the summary integers ExistUnread, ProcessCount and ExistUnprocessed. Those
''' integers are stored as given rather than computed from the lists.
''' </summary>
Public Class MessageSendDataListResultModel
    Public Property RowCount() As Integer
    Public Property MessageNo() As String
    Public Property PatientId() As String
    Public Property PatientName() As String
    Public Property Importance() As Integer
    Public Property ImportanceName() As String
    Public Property Subject() As String
    Public Property BodyText() As String
    Public Property LimitDate() As Integer
    Public Property ReadRequestFlg() As Integer
    Public Property DelFlg() As Integer
    Public Property CreationInfo() As RevisionInfoModel
    Public Property ExistUnread() As Integer
    Public Property ProcessCount() As Integer
    Public Property ExistUnprocessed() As Integer
    Public Property LimitStartDate() As Integer
    ''' <summary>
    ''' Each element is a per-recipient MessageReceiveDataResultModel; this list and ProcessList
    ''' both start empty rather than Nothing.
    ''' </summary>
    Public Property ReceiveList() As List(Of MessageReceiveDataResultModel)
    Public Property ProcessList() As List(Of MessageProcessDataResultModel)
    Public Property LoginCheckResult() As LoginCheckResultModel
    Public Sub New()
        Me._RowCount = Nothing
        Me._MessageNo = String.Empty
        Me._PatientId = String.Empty
        Me._PatientName = String.Empty
        Me._Importance = Nothing
        Me._ImportanceName = String.Empty
        Me._Subject = String.Empty
        Me._BodyText = String.Empty
        Me._LimitDate = Nothing
        Me._ReadRequestFlg = Nothing
        Me._DelFlg = Nothing
        Me._CreationInfo = New RevisionInfoModel
        Me._ExistUnread = Nothing
        Me._ProcessCount = Nothing
        Me._ExistUnprocessed = Nothing
        Me._ReceiveList = New List(Of MessageReceiveDataResultModel)
        Me._ProcessList = New List(Of MessageProcessDataResultModel)
        Me._LoginCheckResult = New LoginCheckResultModel
        Me._LimitStartDate = Nothing
    End Sub
End Class
