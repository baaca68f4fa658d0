''' <summary>The FTP server that clients upload files to, as WebCommon.xml sets it (section Ftp).</summary>
Public Class WebClientFunction

    ''' <summary>
    ''' Every value comes from the Ftp section of WebCommon.xml, and each Setting call loads the
    ''' file again.
    ''' </summary>
    Public Sub New(ByVal sessionId As String, ByVal terminalId As String, ByVal cacheFunction As CacheFunction)
        FtpServer = Setting("Server", "127.0.0.1")
        FtpPort = Setting("Port", "21")
        FtpUserId = Setting("UserId", "")
        FtpPassword = Setting("Password", "")
        FtpPassive = Setting("Passive", "1")
        FtpRetry = Setting("Retry", "3")
        FtpTimeout = Setting("Timeout", "30")
        FtpWaitTime = Setting("WaitTime", "1")
    End Sub

    Private Shared Function Setting(ByVal key As String, ByVal defaultValue As String) As String
        Return XmlFileFunction.WebCommonValue("Ftp", key, defaultValue)
    End Function

    ''' <summary>
    ''' Values are kept as text and never parsed here, so a non-numeric Port or Timeout is not
    ''' detected by this class.
    ''' </summary>
    Public ReadOnly Property FtpServer() As String
    Public ReadOnly Property FtpPort() As String
    Public ReadOnly Property FtpUserId() As String
    Public ReadOnly Property FtpPassword() As String
    Public ReadOnly Property FtpPassive() As String
    Public ReadOnly Property FtpRetry() As String
    Public ReadOnly Property FtpTimeout() As String
    Public ReadOnly Property FtpWaitTime() As String
End Class
