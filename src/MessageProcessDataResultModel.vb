''' <summary>
''' Carries one processing step of a message, keyed by MessageNo and ProcessSeq, with its activity,
''' medical data, derivation and process values, each paired with a display name.
''' </summary>
Public Class MessageProcessDataResultModel
    Public Property MessageNo() As String
    Public Property ProcessSeq() As Integer
    Public Property ActivityType() As Integer
    Public Property ActivityTypeName() As String
    Public Property MedicalDataType() As String
    Public Property MedicalDataTypeName() As String
    Public Property DerivationClass() As Integer
    Public Property DerivationKey() As String
    Public Property DerivationKeyName() As String
    Public Property ProcessFlg() As Integer
    Public Property ProcessKey() As String
    Public Property ProcessKeyName() As String
    Public Property RevisionInfo() As RevisionInfoModel
    Public Property LoginCheckResult() As LoginCheckResultModel
    ''' <summary>
    ''' Strings start as String.Empty and numeric fields as 0, since Nothing on an Integer is 0.
    ''' Both nested models are created, so a new instance has no Nothing members.
    ''' </summary>
    Public Sub New()
        Me._MessageNo = String.Empty
        Me._ProcessSeq = Nothing
        Me._ActivityType = Nothing
        Me._ActivityTypeName = String.Empty
        Me._MedicalDataType = String.Empty
        Me._MedicalDataTypeName = String.Empty
        Me._DerivationClass = Nothing
        Me._DerivationKey = String.Empty
        Me._DerivationKeyName = String.Empty
        Me._ProcessFlg = Nothing
        Me._ProcessKey = String.Empty
        Me._ProcessKeyName = String.Empty
        Me._RevisionInfo = New RevisionInfoModel
        Me._LoginCheckResult = New LoginCheckResultModel
    End Sub
End Class
