''' <summary>
''' Records who acted and when: a date time kept as a String, the user, the terminal, and the user's
''' assignment, license and position, each as a code and name pair.
''' </summary>
Public Class RevisionInfoModel
    ''' <summary>
    ''' The brackets let the property share the name of the DateTime type; its value is text, not a
    ''' DateTime, and it starts as String.Empty.
    ''' </summary>
    Public Property [DateTime]() As String
    Public Property UserId() As String
    Public Property UserName() As String
    Public Property AssignCode() As String
    Public Property AssignName() As String
    Public Property LicenseCode() As String
    Public Property LicenseName() As String
    Public Property PositionCode() As String
    Public Property PositionName() As String
    Public Property TerminalId() As String

    Public Sub New()
        Me._DateTime = String.Empty
        Me._UserId = String.Empty
        Me._UserName = String.Empty
        Me._AssignCode = String.Empty
        Me._AssignName = String.Empty
        Me._LicenseCode = String.Empty
        Me._LicenseName = String.Empty
        Me._PositionCode = String.Empty
        Me._PositionName = String.Empty
        Me._TerminalId = String.Empty
    End Sub

End Class
