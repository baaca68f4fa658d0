''' <summary>
''' Carries an admission date and an admission time as two separate strings, each starting empty.
''' Nothing here parses or checks them, so their format is whatever the code that sets them uses.
''' </summary>
Public Class AdmissionDateTime
    Private _AdmissionDate As String = String.Empty
    Public Property AdmissionDate() As String
        Get
            Return _AdmissionDate
        End Get
        Set(ByVal value As String)
            _AdmissionDate = value
        End Set
    End Property
    Private _AdmissionTime As String = String.Empty
    Public Property AdmissionTime() As String
        Get
            Return _AdmissionTime
        End Get
        Set(ByVal value As String)
            _AdmissionTime = value
        End Set
    End Property
End Class
