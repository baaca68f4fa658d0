''' <summary>
''' Holds three message totals (all, unread and emergency) plus a login check result, which the
''' constructor always creates, so it is never Nothing at first.
''' </summary>
Public Class MessageCountModel
    Public Property Count() As Integer
    Public Property UnreadCount() As Integer
    Public Property EmergencyCount() As Integer
    Public Property LoginCheckResult() As LoginCheckResultModel
    Public Sub New()
        Me._Count = Nothing
        Me._UnreadCount = Nothing
        Me._EmergencyCount = Nothing
        Me._LoginCheckResult = New LoginCheckResultModel
    End Sub
End Class
