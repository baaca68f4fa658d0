' Stand-in for the Cache ActiveX client's Syslist: a 1-based list of values that the server
' reads as arguments and fills as results.
Public Class Syslist
    Implements IEnumerable

    Private ReadOnly values As New List(Of Object)

    Public Sub Add(ByVal value As Object)
        values.Add(value)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return values.Count
        End Get
    End Property

    ''' <summary>Item i (1-based). Setting an item past the end grows the list.</summary>
    Default Public Property Item(ByVal index As Integer) As Object
        Get
            Return values(index - 1)
        End Get
        Set(ByVal value As Object)
            While values.Count < index
                values.Add(Nothing)
            End While
            values(index - 1) = value
        End Set
    End Property

    Public Function Data(ByVal index As Integer) As Object
        Return Item(index)
    End Function

    ''' <summary>Item i as a nested list.</summary>
    Public Property ItemList(ByVal index As Integer) As Syslist
        Get
            Return CType(Item(index), Syslist)
        End Get
        Set(ByVal value As Syslist)
            Item(index) = value
        End Set
    End Property

    ''' <summary>The items as text, Nothing as "".</summary>
    Public Function ToStrings() As String()
        Return values.Select(Function(v) If(v Is Nothing, "", v.ToString())).ToArray()
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return values.GetEnumerator()
    End Function

    ''' <summary>A new list holding the given values.</summary>
    Public Shared Function [Of](ByVal ParamArray items() As Object) As Syslist
        Dim list As New Syslist
        For Each v In items
            list.Add(v)
        Next
        Return list
    End Function
End Class
