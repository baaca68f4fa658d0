''' <summary>The signed-in user's ids, read from the LoginSettings cookie of the request.</summary>
Public Class CommonFunction

    ''' <summary>
    ''' Filled once by the constructor; every property below reads its subkey from this same cookie
    ''' object.
    ''' </summary>
    Private ReadOnly cookie As Web.HttpCookie

    Public Sub New(ByVal controller As Web.Mvc.Controller)
        ' When the request carries no LoginSettings cookie this stays Nothing, and every property
        ' then returns Nothing rather than throwing.
        cookie = controller.Request.Cookies("LoginSettings")
    End Sub

    Private Function Value(ByVal key As String) As String
        If cookie Is Nothing Then Return Nothing
        ' The cookie indexer reads one subkey of a multi-value cookie, so a subkey that is absent
        ' gives Nothing.
        Return cookie(key)
    End Function

    Public ReadOnly Property SessionId() As String
        Get
            Return Value("LoginSId")
        End Get
    End Property

    Public ReadOnly Property TerminalId() As String
        Get
            Return Value("TerminalId")
        End Get
    End Property

    Public ReadOnly Property DeviceType() As String
        Get
            Return Value("DeviceType")
        End Get
    End Property

    Public ReadOnly Property UserId() As String
        Get
            Return Value("UserId")
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return Value("UserName")
        End Get
    End Property

    Public ReadOnly Property FontSize() As String
        Get
            Return Value("UserFontSize")
        End Get
    End Property

    Public ReadOnly Property ApsrvList() As String
        Get
            Return Value("ApsrvList")
        End Get
    End Property
End Class
