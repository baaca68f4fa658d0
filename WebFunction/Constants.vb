''' <summary>Message numbers of the WebFunction message master.</summary>
Public Class Constants
    Public Enum MessageId
        ''' <summary>An unexpected error in a common function.</summary>
        ERROR_FUNCTION = 98
    End Enum
End Class

''' <summary>Codes that the web API and the server share.</summary>
Public Class CommonConst
    Public Const RET_API_NO_ERR As Integer = 1
    Public Const RET_API_EXEC_ERR As Integer = 0
    Public Const RET_FTP_CONN_NG As Integer = -1

    ''' <summary>The result of a server update.</summary>
    Public Enum Result
        NG = 0
        OK = 1
    End Enum
End Class

''' <summary>The device type of the client (the DeviceType of the login settings).</summary>
Public Enum CMModeType
    WebCm = 1
    smp = 4
    imp = 6
End Enum

''' <summary>Whether an action was carried out.</summary>
Public Enum ActionFlg
    Success = 0
    Cancel = 1
End Enum

''' <summary>The error handle of a result model.</summary>
Public Enum ErrorHandle
    NoError = 0
End Enum
