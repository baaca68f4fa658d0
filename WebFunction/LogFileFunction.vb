''' <summary>
''' Appends lines to the day's log file (yyyyMMdd.log) in the folder that WebCommon.xml names
''' (Log/LogFolder, relative to the folder that holds WebCommon).
''' </summary>
Public Class LogFileFunction

    Public Enum LogType
        ERR = 0
        ERR_LOG = 0
        ERRLOG = 0
        ERROR_LOG = 0
        ERRORLOG = 0
        [ERROR] = 0
        LOG_ERROR = 0
        DEBUG = 1
        Trc = 2
        TraceLog = 2
        INFO = 3
        INFOR = 3
        LOG_INFO = 3
        FUNCTION_LOG = 4
        EXCEPTION = 5
        Summary = 6
        A = 7
    End Enum

    Private Shared ReadOnly TypeNames As String() = {"ERROR", "DEBUG", "TRACE", "INFO", "FUNCTION", "EXCEPTION", "SUMMARY", "A"}
    Private Shared ReadOnly Gate As New Object

    Public Sub WriteLog(ByVal terminalId As String, ByVal logType As LogType, ByVal className As String,
                        ByVal methodName As String, ByVal message As String)
        Dim folder As String = Path.Combine(XmlFileFunction.WebCommonFolder(),
                                            XmlFileFunction.WebCommonValue("Log", "LogFolder", "logs"))
        Dim line As String = String.Join(vbTab, Now.ToString("yyyy/MM/dd HH:mm:ss.fff"), TypeNames(logType),
                                         terminalId, className, methodName, message)
        SyncLock Gate
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, Now.ToString("yyyyMMdd") & ".log"), line & Environment.NewLine)
        End SyncLock
    End Sub
End Class
