''' <summary>
''' Holds one recipient's record of a message: the address, the address group, and per-recipient
''' flags for read, archive, delete, reply and forward. Read, archive and delete each have a
''' RevisionInfoModel beside their flag.
''' </summary>
Public Class MessageReceiveDataResultModel
    Public Property MessageNo() As String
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
    Public Property DelFlg() As Integer
    Public Property DelInfo() As RevisionInfoModel
    ''' <summary>
    ''' Unlike ReadFlg, ArchiveFlg and DelFlg, ReplyFlg and ForwardFlg have no matching
    ''' RevisionInfoModel.
    ''' </summary>
    Public Property ReplyFlg() As Integer
    Public Property ForwardFlg() As Integer
    Public Property ForwardSourceMessageNo() As String
    Public Property RevisionInfo() As RevisionInfoModel
    Public Property LoginCheckResult() As LoginCheckResultModel
    Public Sub New()
        Me._MessageNo = String.Empty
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
        Me._DelFlg = Nothing
        Me._DelInfo = New RevisionInfoModel
        Me._ReplyFlg = Nothing
        Me._ForwardFlg = Nothing
        Me._ForwardSourceMessageNo = String.Empty
        ' RevisionInfo is a fourth, separate instance, apart from ReadInfo, ArchiveInfo and
        ' DelInfo.
        Me._RevisionInfo = New RevisionInfoModel
        Me._LoginCheckResult = New LoginCheckResultModel
    End Sub
End Class
