''' <summary>
''' Appends lines to the day's log file (yyyyMMdd.log) in the folder that WebCommon.xml names
''' (Log/LogFolder, relative to the folder that holds WebCommon).
''' </summary>
Public Class LogFileFunction

    Public Enum LogType
        ERR = 0
        DEBUG = 1
        TRACE = 2
        INFO = 3
        FUNCTION_LOG = 4
        EXCEPTION = 5
    End Enum

    Private Shared ReadOnly TypeNames As String() = {"ERROR", "DEBUG", "TRACE", "INFO", "FUNCTION", "EXCEPTION"}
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
