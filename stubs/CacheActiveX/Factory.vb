' Stand-in for the Cache ActiveX client's Factory, the connection to the server. The server runs
' in this process: Static makes an instance of the stand-in class that carries the server class's
' name (the classes in Server/), and writes made between TransactionStart and TransactionCommit
' are undone by TransactionRollBack.
Public Class Factory

    Private undo As List(Of Action)

    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return address IsNot Nothing
        End Get
    End Property
    Private address As String

    ''' <summary>Connects to the server at the given address; only this machine serves one.</summary>
    Public Function Connect(ByVal serverAddress As String) As Boolean
        Dim ip As Net.IPAddress = Nothing
        If serverAddress = "localhost" OrElse (Net.IPAddress.TryParse(serverAddress, ip) AndAlso Net.IPAddress.IsLoopback(ip)) Then
            address = serverAddress
        End If
        Return IsConnected
    End Function

    Public Sub Close()
        If undo IsNot Nothing Then TransactionRollBack()
        address = Nothing
    End Sub

    ''' <summary>An object of the server class whose methods the caller calls.</summary>
    Public Function [Static](ByVal className As String) As Object
        If Not IsConnected Then Throw New InvalidOperationException("not connected")
        Dim serverType As Type = GetType(Factory).Assembly.GetType("CacheActiveX.Server." & className, False, True)
        If serverType Is Nothing Then Throw New MissingMemberException("class does not exist: " & className)
        Dim server As ServerObject = CType(Activator.CreateInstance(serverType), ServerObject)
        server.Connection = Me
        Return server
    End Function

    Public Function ResultSet(ByVal className As String, ByVal queryName As String) As ResultSet
        If Not IsConnected Then Throw New InvalidOperationException("not connected")
        Return New ResultSet(Me, className, queryName)
    End Function

    Public Sub TransactionStart()
        undo = New List(Of Action)
    End Sub

    Public Sub TransactionCommit()
        undo = Nothing
    End Sub

    Public Sub TransactionRollBack()
        If undo Is Nothing Then Return
        SyncLock Store.Gate
            For i As Integer = undo.Count - 1 To 0 Step -1
                undo(i)()
            Next
        End SyncLock
        undo = Nothing
    End Sub

    ''' <summary>Keeps how to undo a write while a transaction is open.</summary>
    Friend Sub Journal(ByVal undoStep As Action)
        If undo IsNot Nothing Then undo.Add(undoStep)
    End Sub
End Class
