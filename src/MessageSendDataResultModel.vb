''' <summary>
''' Holds a sent message's header as the sender wrote it, with separate RevisionInfoModel instances
''' for creation and for revision, and no recipient or processing lists.
''' </summary>
Public Class MessageSendDataResultModel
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
    Public Property RevisionInfo() As RevisionInfoModel
    Public Property LoginCheckResult() As LoginCheckResultModel

    ''' <summary>
    ''' DelFlg starts at 0 like the other Integer fields. CreationInfo and RevisionInfo are distinct
    ''' objects, so changing one leaves the other alone.
    ''' </summary>
    Public Sub New()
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
        Me._RevisionInfo = New RevisionInfoModel
        Me._LoginCheckResult = New LoginCheckResultModel
    End Sub

End Class
