''' <summary>
''' Reports import progress as plain strings: finished, total and error counts, an error flag and a
''' process class. The counts are strings that start empty rather than numbers. A caller working out
''' a percentage, for example 30 of 120 done giving 25%, must parse them first and deal with the
''' empty default. No member relates the counts to one another.
''' </summary>
Public Class ImportProgressInfo
    Private _EndCount As String = String.Empty
    Public Property EndCount() As String
        Get
            Return _EndCount
        End Get
        Set(ByVal value As String)
            _EndCount = value
        End Set
    End Property
    Private _TotalCount As String = String.Empty
    Public Property TotalCount() As String
        Get
            Return _TotalCount
        End Get
        Set(ByVal value As String)
            _TotalCount = value
        End Set
    End Property
    Private _ErrorCount As String = String.Empty
    Public Property ErrorCount() As String
        Get
            Return _ErrorCount
        End Get
        Set(ByVal value As String)
            _ErrorCount = value
        End Set
    End Property
    Private _ErrorFlg As String = String.Empty
    Public Property ErrorFlg() As String
        Get
            Return _ErrorFlg
        End Get
        Set(ByVal value As String)
            _ErrorFlg = value
        End Set
    End Property
    Private _ProcessClass As String = String.Empty
    Public Property ProcessClass() As String
        Get
            Return _ProcessClass
        End Get
        Set(ByVal value As String)
            _ProcessClass = value
        End Set
    End Property
End Class
