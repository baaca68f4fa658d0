''' <summary>
''' Describes one row of a received-message list: the message header (patient, importance, subject,
''' body, limit dates, read request), the receiving address and its group, the read, archive, reply
''' and forward state, and the message's processing steps. RowCount, ProcessCount and
''' ExistUnprocessed are plain integers set by whoever fills the model; nothing here keeps
''' ProcessCount in step with ProcessList.Count. Each RevisionInfoModel member (creation, read,
''' archive) keeps the date time, user and terminal for that event.
''' </summary>
Public Class MessageReceiveDataListResultModel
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
    Public Property CreationInfo() As RevisionInfoModel
    Public Property AddressId() As String
    Public Property AddressName() As String
    Public Property AddressGroupClass() As Integer
    Public Property AddressGroupClassName() As String
    Public Property AddressGroupId() As String
    Public Property AddressGroupName() As String
    Public Property ReadFlg() As Integer
    Public Property ReadInfo() As RevisionInfoModel
    Public Property ArchiveFlg() As Integer
    Public Property ArchiveInfo() As RevisionInfoModel
    Public Property ReplyFlg() As Integer
    Public Property ForwardFlg() As Integer
    Public Property ForwardSourceMessageNo() As String
    Public Property ProcessCount() As Integer
    Public Property ExistUnprocessed() As Integer
    ''' <summary>
    ''' Starts as an empty list, so callers can Add steps without a null check.
    ''' </summary>
    Public Property ProcessList() As List(Of MessageProcessDataResultModel)
    Public Property LoginCheckResult() As LoginCheckResultModel
    ''' <summary>
    ''' Declared after LoginCheckResult but an ordinary Integer like LimitDate, starting at 0.
    ''' </summary>
    Public Property LimitStartDate() As Integer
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
        Me._CreationInfo = New RevisionInfoModel
        Me._AddressId = String.Empty
        Me._AddressName = String.Empty
        Me._AddressGroupClass = Nothing
        Me._AddressGroupClassName = String.Empty
        Me._AddressGroupId = String.Empty
        Me._AddressGroupName = String.Empty
        Me._ReadFlg = Nothing
        Me._ReadInfo = New RevisionInfoModel
        Me._ArchiveFlg = Nothing
        Me._ArchiveInfo = New RevisionInfoModel
        Me._ReplyFlg = Nothing
        Me._ForwardFlg = Nothing
        Me._ForwardSourceMessageNo = String.Empty
        Me._ProcessCount = Nothing
        Me._ExistUnprocessed = Nothing
        ' A new list per instance, so two rows never share one ProcessList.
        Me._ProcessList = New List(Of MessageProcessDataResultModel)
        Me._LoginCheckResult = New LoginCheckResultModel
        Me._LimitStartDate = Nothing
    End Sub
End Class
