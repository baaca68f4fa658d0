' Stand-in for the Cache ActiveX client's ResultSet: Execute runs the query of the server class
' and Next walks its rows. GetData(1) is a row's fields joined by tabs.
Public Class ResultSet

    Private connection As Factory
    Private className As String
    Private queryName As String
    Private result As Rows
    Private position As Integer

    ''' <summary>A result set bound to no query; Factory.ResultSet makes one that is.</summary>
    Public Sub New()
    End Sub

    Friend Sub New(ByVal connection As Factory, ByVal className As String, ByVal queryName As String)
        Me.connection = connection
        Me.className = className
        Me.queryName = queryName
    End Sub

    Public Sub Execute(ByVal ParamArray args() As Object)
        Dim server As Object = connection.Static(className)
        result = CType(CallByName(server, queryName, CallType.Method, args), Rows)
        position = -1
    End Sub

    Public Function [Next]() As Boolean
        If result Is Nothing Then Return False
        position += 1
        Return position < result.Count
    End Function

    Public Function GetData(ByVal column As Integer) As Object
        Dim row As String() = result(position)
        If column = 1 Then Return String.Join(vbTab, row)
        Return row(column - 1)
    End Function

    Public Function GetDataByName(ByVal name As String) As Object
        Return result(position)(Array.IndexOf(result.Columns, name))
    End Function

    Public Sub Close()
        result = Nothing
    End Sub
End Class

''' <summary>The rows that a server query returns, with its column names where it names them.</summary>
Public Class Rows
    Inherits List(Of String())

    Public Property Columns() As String()

    Public Sub New(ByVal ParamArray columns() As String)
        Me.Columns = columns
    End Sub
End Class
