' These CommonModel methods connect the web layer to server classes on a Caché connection through
' CacheActiveX: mostly "Od.ElecPreLibrary" for electronic prescriptions, and "Mst.PrinterSettings"
' for the order print flag. Most methods open their own CacheFunction connection. They get a
' static class handle with Factory.Static, pass arguments directly or in a Syslist, call one
' server method, log any exception, and disconnect and release in Finally. PrintElecPrescription
' is the main entry point: it checks printability through one helper, then fetches print data
' through a helper chosen by print ID. The response model classes at the end each carry a
' LoginCheckResultModel that is created up front.
Imports System.Data.SqlClient
Imports CacheActiveX
Imports WebFunction

Partial Public Class CommonModel

#Region "電子処方環境設定データ取得（ALL）"
    ''' <summary>
    ''' 電子処方環境設定データ取得（ALL）
    ''' </summary>
    Public Function ElecPreGetEnvironmentSetupAllData(ByVal terminalId As String, ByVal sessionId As String, ByVal subId As String, ByVal processId As String, ByVal sectionId As String, ByVal ItemId As String, ByRef piCacheFunction As CacheFunction) As String
        ' The result stays empty if anything throws, because the exception is only logged. Callers
        ' get an empty string rather than an error.
        Dim result As String = String.Empty
        Dim log As New LogFileFunction

        Dim obj = New Object
        Dim paramList As Syslist = New CacheActiveX.Syslist

        Try

            ' This method uses the caller's piCacheFunction and never connects or disconnects it,
            ' so the caller must connect first and still owns the connection afterwards.
            obj = piCacheFunction.Factory.Static("Od.ElecPreLibrary")

            ' A Syslist keeps insertion order, so the server method receives subId, processId,
            ' sectionId and ItemId in exactly this order. Reordering the Add calls changes what is
            ' passed.
            paramList.Add(subId)
            paramList.Add(processId)
            paramList.Add(sectionId)
            paramList.Add(ItemId)

            result = obj.GetEnvironmentSetupAllValueData(paramList)

        Catch ex As Exception
            log.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "ElecPreGetEnvironmentSetupAllData", ex.ToString())
        Finally
            ' Release runs in Finally, so the handles on the caller's connection are freed on both
            ' the success and the exception paths.
            piCacheFunction.ReleaseObject(paramList)
            piCacheFunction.ReleaseObject(obj)

            If Not obj Is Nothing Then
                obj = Nothing
            End If

            If Not paramList Is Nothing Then
                paramList = Nothing
            End If

            If Not log Is Nothing Then
                log = Nothing
            End If
        End Try

        Return result
    End Function

#End Region

#Region "電子処方処方箋印刷"
    ''' <summary>
    ''' 電子処方処方箋印刷
    ''' </summary>
    Public Function PrintElecPrescription(ByVal piPatientId As String, _
                                          ByVal piSessionId As String, _
                                          ByVal piModuleName As String, _
                                          ByVal piOrderNo As String, _
                                          ByVal piStartClass As String, _
                                          ByVal piUpdateType As String, _
                                          ByVal piBootClass As String, _
                                          ByVal piTerminalId As String, _
                                          ByVal piUserId As String, _
                                          ByVal piTerminalIp As String, _
                                          ByVal piPrintID As String) As SendPrescriptionResultModel
        ' This model is returned on every path. On connection failure it carries the cache's
        ' error, on an exception it carries handle 99, and otherwise Result is "0" or "StartApp".
        Dim sendPresResultModel As New SendPrescriptionResultModel
        Dim log As New LogFileFunction
        Dim cache As New CacheFunction
        Dim obj = Nothing
        Dim paramList As CacheActiveX.Syslist = Nothing

        Try
            ' If the connection fails, the cache's error handle and message are copied into
            ' MessageInfo and the method returns at once. Finally still runs DisConnectCache.
            If cache.ConnectCache(piSessionId, piTerminalId, True) = False Then

                Dim msgInfoModel As MessageInfoModel = sendPresResultModel.MessageInfo

                msgInfoModel.ErrorHandle = cache.ErrorHandle
                msgInfoModel.ErrMsgInfo = cache.ErrorMessageInfo

                msgInfoModel = Nothing

                Return sendPresResultModel

            Else

                ' These defaults are set only after a successful connection. Result "0" means no
                ' print application should be started.
                With sendPresResultModel
                    .Result = "0"
                    .CooperationMethod = String.Empty
                    .OutputFileDirectory = String.Empty
                    .OutputFileName = String.Empty
                    .PrintParameter = String.Empty
                End With

            End If

            '電子処方印刷可能チェック
            If isTargetPrintElecPrescription(piSessionId, piModuleName, piOrderNo, piTerminalId) = False Then
                '印刷可能ではない場合、即処理抜ける
                sendPresResultModel.Result = "0"
                ' isTargetPrintElecPrescription opens and closes its own connection and returns
                ' False on a connection error or exception as well. Any such failure is therefore
                ' reported here as Result "0", not as an error.
                Return sendPresResultModel
            End If

            ' The print ID picks the extra data. "141" fills PrintParameter, "140" fills
            ' SummaryOrderNo, and any other ID still returns "StartApp" with PrintParameter left
            ' empty. A Nothing piPrintID makes Equals throw, which lands in the Catch block with
            ' handle 99.
            If piPrintID.Equals("141") = True Then
                sendPresResultModel.PrintParameter = GetElecPrescriptionPrintParameter(piSessionId, piModuleName, piOrderNo, piTerminalId)
            ElseIf piPrintID.Equals("140") = True Then
                sendPresResultModel.SummaryOrderNo = GetElecPrescriptionPrintOrderNo(piSessionId, piModuleName, piOrderNo, piTerminalId)
            End If

            ' "StartApp" is set even when a helper failed, because both helpers log the problem
            ' and return an empty string instead of throwing.
            sendPresResultModel.Result = "StartApp"

            Return sendPresResultModel

        Catch ex As Exception
            log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "PrintElecPrescription", ex.ToString())

            Dim msgInfoModel As MessageInfoModel = sendPresResultModel.MessageInfo

            ' 99 is the handle this method uses for unexpected exceptions. MessageFunction looks
            ' up its message text, passing the exception message as an extra argument.
            msgInfoModel.ErrorHandle = 99

            Dim msgFunc As New WebFunction.MessageFunction(cache)

            msgFunc.GetMessage(piSessionId, piTerminalId, "WebFunction", CStr(msgInfoModel.ErrorHandle), ex.Message)

            msgInfoModel.ErrMsgInfo = msgFunc.MessageInfo

            msgFunc = Nothing

            msgInfoModel = Nothing

        Finally
            ' Finally runs after every Return above as well, so the connection opened at the start
            ' is disconnected on all paths.
            cache.DisConnectCache(piTerminalId)
            cache.ReleaseObject(paramList)
            cache.ReleaseObject(obj)

            log = Nothing
            cache = Nothing
        End Try

        Return sendPresResultModel
    End Function

#Region "印刷関連"
    ''' <summary>
    ''' 電子処方印刷可能チェック
    ''' </summary>
    Private Function isTargetPrintElecPrescription(ByVal piSessionId As String, _
                                                    ByVal piModuleName As String, _
                                                    ByVal piOrderNo As String, _
                                                    ByVal piTerminalId As String) As Boolean

        Dim log As New LogFileFunction
        Dim cache As New CacheFunction

        Dim obj = New Object
        Dim paramList As CacheActiveX.Syslist = Nothing
        Dim result As Boolean = False

        Try

            ' The result is True only when the server method returns exactly 1. A failed
            ' connection, an exception or any other return value, for example 0 or 2, all give
            ' False.
            If cache.ConnectCache(piSessionId, piTerminalId, True) = False Then
                log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "isTargetPrintElecPrescription", "Cache接続エラー")
                Return False
            End If

            paramList = New CacheActiveX.Syslist

            ' The order number is stored at index 1 by indexer assignment rather than Add. Session
            ' ID and module name go to the server as separate arguments.
            paramList(1) = piOrderNo

            Dim rtn As Integer
            obj = cache.Factory.Static("Od.ElecPreLibrary")

            rtn = obj.isTargetPrintElecPrescription(piSessionId, piModuleName, paramList)

            If rtn = 1 Then
                result = True
            End If

        Catch ex As Exception

            log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "isTargetPrintElecPrescription", ex.ToString)

        Finally

            ' Disconnect and release also run after the early Return False, so a failed connection
            ' still goes through this cleanup.
            cache.DisConnectCache(piTerminalId)

            cache.ReleaseObject(obj)
            cache.ReleaseObject(paramList)

            If Not log Is Nothing Then log = Nothing

        End Try

        Return result

    End Function

    ''' <summary>
    ''' 電子処方連携チェック
    ''' </summary>
    Private Function isCooperationPrescription(ByVal piSessionId As String, _
                                               ByVal piModuleName As String, _
                                               ByVal piTerminalId As String) As Boolean

        Dim log As New LogFileFunction
        Dim cache As New CacheFunction

        Dim obj = New Object
        Dim result As Boolean = False

        Try

            If cache.ConnectCache(piSessionId, piTerminalId, True) = False Then
                log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "isCooperationPrescription", "Cache接続エラー")
                Return False
            End If

            Dim rtn As Integer
            obj = cache.Factory.Static("Od.ElecPreLibrary")

            ' This reads one environment setting, addressed by the four names plus the value 3.
            ' The feature counts as enabled only when the returned value equals 1.
            rtn = obj.GetEnvironmentSetupData("Od", "ElectronicPrescription", "Settings", "Common", 3)

            If rtn = 1 Then
                result = True
            End If

        Catch ex As Exception

            log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "isCooperationPrescription", ex.ToString)

        Finally

            ' Cleanup mirrors isTargetPrintElecPrescription: disconnect first, then release the
            ' class handle.
            cache.DisConnectCache(piTerminalId)

            cache.ReleaseObject(obj)

            If Not log Is Nothing Then log = Nothing

        End Try

        Return result

    End Function
#End Region

#End Region


#Region "電子処方（発行フォーム入力）"
    ''' <summary>
    ''' 発行フォーム入力情報の取得
    ''' </summary>
    Public Function GetElecPreIssueFormData(ByVal sessionId As String, _
                                  ByVal terminalId As String, _
                                  ByVal orderNo As String) As String
        Dim result As String = String.Empty
        Dim log As New LogFileFunction

        Dim obj = New Object
        Dim cache As New CacheFunction

        ' Unlike the other methods, this one connects outside Try and without the third argument.
        ' On failure the returned string is the numeric error handle converted to text, not form
        ' data.
        If cache.ConnectCache(sessionId, terminalId) = False Then
            result = cache.ErrorHandle
            Return result
        End If

        Try
            obj = cache.Factory.Static("Od.ElecPreLibrary")
            ' The order number is passed directly, with no Syslist. If the call throws, result
            ' stays empty and only a log entry records the failure.
            result = obj.GetElecPreIssueFormData(orderNo)

        Catch ex As Exception
            log.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetElecPreIssueFormData", ex.ToString())
        Finally
            cache.ReleaseObject(obj)

            cache.DisConnectCache(terminalId)

            If Not log Is Nothing Then
                log = Nothing
            End If
        End Try

        Return result
    End Function
#End Region
#Region "電子処方印刷"
    ''' <summary>
    ''' This returns the server's print parameter string for the order, or an empty string on a
    ''' connection failure or exception. PrintElecPrescription calls it only for print ID "141".
    ''' </summary>
    Private Function GetElecPrescriptionPrintParameter(ByVal piSessionId As String, _
                                                    ByVal piModuleName As String, _
                                                    ByVal piOrderNo As String, _
                                                    ByVal piTerminalId As String) As String

        Dim log As New LogFileFunction
        Dim cache As New CacheFunction

        Dim obj = New Object
        Dim paramList As CacheActiveX.Syslist = Nothing
        Dim result As String = String.Empty

        Try

            If cache.ConnectCache(piSessionId, piTerminalId, True) = False Then
                log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetElecPrescriptionPrintParameter", "Cache接続エラー")
                Return String.Empty
            End If

            paramList = New CacheActiveX.Syslist

            ' The Syslist layout matches isTargetPrintElecPrescription: the order number at index
            ' 1, with session and module passed separately.
            paramList(1) = piOrderNo

            obj = cache.Factory.Static("Od.ElecPreLibrary")

            result = obj.GetElecPrescriptionPrintParameter(piSessionId, piModuleName, paramList)

        Catch ex As Exception

            log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetElecPrescriptionPrintParameter", ex.ToString)

        Finally

            cache.DisConnectCache(piTerminalId)

            cache.ReleaseObject(obj)
            cache.ReleaseObject(paramList)

            If Not log Is Nothing Then log = Nothing

        End Try

        Return result

    End Function

    ''' <summary>
    ''' This returns the summary order number from GetSummaryPrintOrderNo, or an empty string on a
    ''' connection failure or exception. PrintElecPrescription calls it only for print ID "140".
    ''' </summary>
    Private Function GetElecPrescriptionPrintOrderNo(ByVal piSessionId As String, _
                                                     ByVal piModuleName As String, _
                                                     ByVal piOrderNo As String, _
                                                     ByVal piTerminalId As String) As String

        Dim log As New LogFileFunction
        Dim cache As New CacheFunction

        Dim obj = New Object
        Dim paramList As CacheActiveX.Syslist = Nothing
        Dim result As String = String.Empty

        Try

            If cache.ConnectCache(piSessionId, piTerminalId, True) = False Then
                log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetElecPrescriptionPrintOrderNo", "Cache接続エラー")
                Return String.Empty
            End If

            paramList = New CacheActiveX.Syslist

            ' This uses the same single-entry Syslist layout as the other print helpers, with the
            ' order number at index 1.
            paramList(1) = piOrderNo

            obj = cache.Factory.Static("Od.ElecPreLibrary")

            result = obj.GetSummaryPrintOrderNo(piSessionId, piModuleName, paramList)

        Catch ex As Exception

            log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetElecPrescriptionPrintOrderNo", ex.ToString)

        Finally

            cache.DisConnectCache(piTerminalId)

            cache.ReleaseObject(obj)
            cache.ReleaseObject(paramList)

            If Not log Is Nothing Then log = Nothing

        End Try

        Return result

    End Function
#End Region


    ''' <summary>
    ''' オーダ印刷済フラグの更新
    ''' </summary>
    Public Function UpdateOrderPrintFlg(ByVal piSessionId As String, _
                                        ByVal piTerminalId As String, _
                                        ByVal piModuleName As String, _
                                        ByVal piUserId As String, _
                                        ByVal piOrderNo As String, _
                                        ByVal piPrintId As String, _
                                        ByVal piOtherInfo As String) As Integer

        Dim obj = New Object
        Dim syslist As CacheActiveX.Syslist = New CacheActiveX.Syslist
        Dim cache As New CacheFunction
        Dim log As New LogFileFunction
        Dim RetInt As Integer = 0
        ' Return codes: 0 when the connection fails, the server's own value otherwise (1 meaning
        ' success), and -1 when an exception is caught.
        Dim result As Integer = 0

        Try

            ' The start trace goes through piModuleName as the log source, so these entries appear
            ' under the calling module rather than CommonModel.
            log.WriteLog(piTerminalId, LogFileFunction.LogType.TRACE, piModuleName, "UpdateOrderPrintFlg", "印刷フラグ更新:開始  帳票ID：" & piPrintId)

            cache = New CacheFunction

            If cache.ConnectCache(piSessionId, piTerminalId) = False Then
                log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, piModuleName, "UpdateOrderPrintFlg", "Cache接続に失敗しました。")
                Return result
            End If

            ' The server method receives these seven values in Add order: session, module,
            ' terminal, user, print ID, order number and other info.
            syslist.Add(piSessionId)
            syslist.Add(piModuleName)
            syslist.Add(piTerminalId)
            syslist.Add(piUserId)
            syslist.Add(piPrintId)
            syslist.Add(piOrderNo)
            syslist.Add(piOtherInfo)

            ' This uses the printer-settings server class, not the electronic-prescription library
            ' the other methods use.
            obj = cache.Factory.Static("Mst.PrinterSettings")

            RetInt = obj.UpdateOrderPrintFlg(syslist)

            result = RetInt
            ' Any value other than 1 is logged with the order number but still returned unchanged,
            ' so callers can inspect the server's code.
            If RetInt <> 1 Then
                log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, piModuleName, "UpdateOrderPrintFlg", "印刷フラグ更新エラー：" & piOrderNo)

            End If

        Catch ex As Exception
            result = -1
            log.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, piModuleName, "UpdateOrderPrintFlg", "印刷フラグ更新例外エラー：" & ex.Message)

        Finally

            ' The end trace is written in Finally, so it also follows the early connection-failure
            ' return and pairs with the start trace.
            log.WriteLog(piTerminalId, LogFileFunction.LogType.TRACE, piModuleName, "UpdateOrderPrintFlg", "印刷フラグ更新:終了")

            ' Disconnect happens before the handles are released, and the Syslist is released
            ' whether or not the server call ran.
            cache.DisConnectCache(piTerminalId)

            If Not obj Is Nothing Then
                cache.ReleaseObject(obj)
            End If

            cache.ReleaseObject(syslist)
            syslist = Nothing
            cache = Nothing
            log = Nothing

        End Try

        Return result

    End Function
End Class
'Response Model


Public Class LoginCheckResultModel

    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so ErrorHandle starts at 0. ErrMsgInfo is created
    ''' at construction, so callers can set its fields without first checking for Nothing.
    ''' </summary>
    Public Property ErrorHandle As Integer = Nothing
    Public Property ErrMsgInfo As WebFunction.MessageInfo = New WebFunction.MessageInfo

End Class
''' <summary>
''' MenuInfo is a public array field, not a property, and stays Nothing until an array is assigned.
''' UserName starts empty.
''' </summary>
Public Class MenuResultModel

    Public Property UserName As String = String.Empty
    Public Property MenuItemCount As Integer = Nothing
    Public MenuInfo() As MenuInfoModel
    ''' <summary>
    ''' LoginCheckResult is created with the model, so a login error can be recorded on it directly.
    ''' </summary>
    Public Property LoginCheckResult As LoginCheckResultModel = New LoginCheckResultModel

End Class
Public Class MenuInfoModel

    Public Property MenuItem As String = String.Empty
    Public Property MenuName As String = String.Empty
    ''' <summary>
    ''' FontSize, CallType and MultiFlg start at 0 through the Nothing initializers, and every
    ''' string property starts empty.
    ''' </summary>
    Public Property FontSize As Integer = Nothing
    Public Property IconType As String = String.Empty
    Public Property CallType As Integer = Nothing
    Public Property CallFunction As String = String.Empty
    Public Property Parameter As String = String.Empty
    Public Property ProgramTitle As String = String.Empty
    Public Property MultiFlg As Integer = Nothing

End Class
''' <summary>
''' All four position and size values and FormState start at 0.
''' </summary>
Public Class FormLayoutResultModel

    Public Property TopLocation As Integer = Nothing
    Public Property LeftLocation As Integer = Nothing
    Public Property HeightSize As Integer = Nothing
    Public Property WidthSize As Integer = Nothing
    Public Property FormState As Integer = Nothing
    ''' <summary>
    ''' OtherInfo has no initializer, so unlike the string properties in the other models it starts
    ''' as Nothing.
    ''' </summary>
    Public Property OtherInfo As String
    Public Property LoginCheckResult As LoginCheckResultModel = New LoginCheckResultModel

End Class
''' <summary>
''' Both path properties start empty, and LoginCheckResult is created with the model, as in the
''' other result models.
''' </summary>
Public Class OutputFileResultModel

    Public Property ClientFilePath As String = String.Empty
    Public Property TempFileURL As String = String.Empty
    Public Property LoginCheckResult As LoginCheckResultModel = New LoginCheckResultModel


End Class
