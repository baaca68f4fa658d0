''' <summary>
''' The connection to the Cache server whose address WebCommon.xml names (Connect/ServerName;
''' ImConnect/ServerName for the in-hospital information server). Each instance holds its own
''' connection.
''' </summary>
Public Class CacheFunction

    Public Enum ErrorStatus
        NoError = 0
        ''' <summary>The server could not be reached.</summary>
        ConnectError = 1
        ''' <summary>The session is not signed in at this terminal.</summary>
        LoginError = 2
    End Enum

    Public Property Factory() As CacheActiveX.Factory
    Public Property ImFactory() As CacheActiveX.Factory
    Public Property ErrorHandle() As ErrorStatus = ErrorStatus.NoError
    Public Property ErrorMessageInfo() As New MessageInfo

    ''' <summary>Connects; with checkLogin, also checks that the session is signed in at the terminal.</summary>
    Public Function ConnectCache(ByVal sessionId As String, ByVal terminalId As String, Optional ByVal checkLogin As Boolean = False) As Boolean
        Factory = Open("Connect", sessionId, terminalId)
        If Factory Is Nothing Then Return False
        If checkLogin AndAlso CInt(Factory.Static("Sm.Session").CheckLogin(sessionId, terminalId)) <> 1 Then
            Fail(ErrorStatus.LoginError, sessionId, terminalId, sessionId)
            DisConnectCache(terminalId)
            Return False
        End If
        Return True
    End Function

    Public Sub DisConnectCache(ByVal terminalId As String)
        If Factory IsNot Nothing Then Factory.Close()
        Factory = Nothing
    End Sub

    ''' <summary>Connects to the in-hospital information server.</summary>
    Public Function ImConnectCache(ByVal sessionId As String, ByVal terminalId As String) As Boolean
        ImFactory = Open("ImConnect", sessionId, terminalId)
        Return ImFactory IsNot Nothing
    End Function

    Public Sub ImDisConnectCache(ByVal terminalId As String)
        If ImFactory IsNot Nothing Then ImFactory.Close()
        ImFactory = Nothing
    End Sub

    ''' <summary>Releases a server object; the in-process client holds no handle to free.</summary>
    Public Sub ReleaseObject(ByVal obj As Object)
    End Sub

    Private Function Open(ByVal section As String, ByVal sessionId As String, ByVal terminalId As String) As CacheActiveX.Factory
        Dim connection As New CacheActiveX.Factory
        If connection.Connect(XmlFileFunction.WebCommonValue(section, "ServerName", "")) Then Return connection
        Fail(ErrorStatus.ConnectError, sessionId, terminalId, "Cache server " & section)
        Return Nothing
    End Function

    Private Sub Fail(ByVal status As ErrorStatus, ByVal sessionId As String, ByVal terminalId As String, ByVal detail As String)
        ErrorHandle = status
        Dim messages As New MessageFunction(Me)
        messages.GetMessage(sessionId, terminalId, "WebFunction", CStr(CInt(status)), detail)
        ErrorMessageInfo = messages.MessageInfo
    End Sub
End Class
