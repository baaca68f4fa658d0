''' <summary>Sign-in functions that use an open connection.</summary>
Public Class LoginFunction

    Private ReadOnly cache As CacheFunction

    ''' <summary>The server's error code of the last call (0 when it succeeded).</summary>
    Public Property ErrorHandle() As Integer

    Public Sub New(ByVal cacheFunction As CacheFunction)
        cache = cacheFunction
    End Sub

    ''' <summary>Moves the signed-in session to another AP server.</summary>
    Public Function ChangeAPServer(ByVal loginSid As String, ByVal terminalId As String, ByVal apServerAddress As String) As Boolean
        ErrorHandle = CInt(cache.Factory.Static("Sm.Session").ChangeAPServer(loginSid, terminalId, apServerAddress))
        Return ErrorHandle = 0
    End Function
End Class
