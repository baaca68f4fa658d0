''' <summary>
''' Describes one screen layout entry for a program. Position, size and window state are kept as
''' strings that all start empty, and nothing here converts or validates them.
''' </summary>
Public Class LayOutModel
    Public Property programId() As String = ""
    Public Property admitClass() As String = ""
    Public Property layoutCode() As String = ""
    Public Property layoutName() As String = ""
    Public Property ctrl() As String = ""
    Public Property topLocation() As String = ""
    Public Property leftLocation() As String = ""
    Public Property height() As String = ""
    Public Property width() As String = ""
    Public Property windowStatus() As String = ""
    Public Property otherInfo() As String = ""
End Class
