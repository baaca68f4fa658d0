''' <summary>
''' Holds a stamp keyed by StampId, with preset importance, subject, body and read request fields.
''' Its relative date is kept both as a code string and as an Integer, alongside revision and login
''' check results.
''' </summary>
Public Class MessageStampDataResultModel
    Public Property StampId() As String
    Public Property StampName() As String
    Public Property Importance() As Integer
    Public Property ImportanceName() As String
    Public Property Subject() As String
    Public Property BodyText() As String
    ''' <summary>
    ''' RelativeDateCode and RelativeDate are set independently; nothing here derives one from the
    ''' other.
    ''' </summary>
    Public Property RelativeDateCode() As String
    Public Property RelativeDate() As Integer
    Public Property ReadRequestFlg() As Integer
    Public Property RevisionInfo() As RevisionInfoModel
    Public Property LoginCheckResult() As LoginCheckResultModel

    Public Sub New()
        Me._StampId = String.Empty
        Me._StampName = String.Empty
        Me._Importance = Nothing
        Me._ImportanceName = String.Empty
        Me._Subject = String.Empty
        Me._BodyText = String.Empty
        Me._RelativeDateCode = String.Empty
        Me._RelativeDate = Nothing
        Me._ReadRequestFlg = Nothing
        Me._RevisionInfo = New RevisionInfoModel
        Me._LoginCheckResult = New LoginCheckResultModel
    End Sub
End Class
