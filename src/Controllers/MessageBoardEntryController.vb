' Serves the message board entry page and a set of JSON actions over message data.
' MessageBoardEntry reads the first two query string values, passes them to CommonModel for
' decryption only to learn the device type, and tells the view whether to use mobile mode. Every
' other action follows one pattern: take terminal and session ids from CommonFunction, log a start
' entry, delegate to a fresh CmMessageModel, log any exception, write an end entry in Finally, and
' return the outcome through Json. The class has no fields, so nothing is shared between actions
' or requests.
Imports System.Web.Mvc

Namespace Controllers
    Public Class MessageBoardEntryController
        Inherits System.Web.Mvc.Controller

        ''' <summary>
        ''' Renders the default view. A request with no query string skips all parsing and gets
        ''' MobileMode 0.
        ''' </summary>
        Function MessageBoardEntry() As ActionResult

            If (Me.Request.QueryString.Count > 0) Then

                Dim strQval As String
                Dim strQdata As String
                strQval = String.Empty
                strQdata = String.Empty

                ' Values are taken by position, not by name, so parameter order matters: for
                ' ?a=5&b=xyz, strQval becomes "5" and strQdata becomes "xyz".
                If (Me.Request.QueryString(0) IsNot Nothing) Then
                    strQval = Me.Request.QueryString(0)
                End If
                ' The Count test guards the second index. With a single parameter strQdata stays
                ' empty and no decryption happens.
                If (Me.Request.QueryString.Count > 1 AndAlso Me.Request.QueryString(1) IsNot Nothing) Then
                    strQdata = Me.Request.QueryString(1)
                End If

                ' The view gets both values as received, before any decryption.
                ViewData("Qval") = strQval
                ViewData("Qdata") = strQdata

                ' デバイスタイプ
                Dim DeviceType As String = CMModeType.WebCm
                Dim comModel As CommonModel
                Dim retHashTable As System.Collections.Hashtable

                ' Only a non-empty second value leads to decryption. Otherwise DeviceType keeps
                ' the WebCm default.
                If (strQdata <> "") Then
                    ' デバイスタイプ取得のためクエリ文字列を復号化
                    comModel = New CommonModel()
                    retHashTable = New System.Collections.Hashtable()
                    ' CType throws on a first value that is not an integer string, and nothing
                    ' here catches it, so the request fails. For ?a=5&b=xyz the call gets 5 and
                    ' "xyz".
                    retHashTable = comModel.GetDcryptQueryString(CType(strQval, Integer), strQdata)
                    ' For a table without a DeviceType entry the Hashtable indexer gives Nothing,
                    ' and ToString then throws NullReferenceException.
                    DeviceType = retHashTable("DeviceType").ToString()
                    ' 開放
                    If Not comModel Is Nothing Then
                        comModel = Nothing
                    End If
                    If Not retHashTable Is Nothing Then
                        ' Clear empties the table returned by GetDcryptQueryString after
                        ' DeviceType has already been copied out as a string.
                        retHashTable.Clear()
                        retHashTable = Nothing
                    End If
                End If
                ' DeviceType is a String compared with CMModeType values, so VB converts it
                ' numerically. "4" matches smp, and a non-numeric value throws.
                If (DeviceType = CMModeType.smp OrElse _
                    DeviceType = CMModeType.imp) Then
                    ' The view receives MobileMode as an Integer flag: 1 for these two device
                    ' types and 0 on every other path through this action.
                    ViewData("MobileMode") = 1
                Else
                    ViewData("MobileMode") = 0
                End If

            Else
                ViewData("MobileMode") = 0
            End If

            Return View()
        End Function

        ''' <summary>
        ''' Returns, as a JSON string, the destination name that CmMessageModel finds for
        ''' piModuleName within this terminal and session.
        ''' </summary>
        Function GetDestinationName(ByVal piModuleName As String) As ActionResult
            ' A new logger, helper and model are built on every call and belong to this call
            ' alone.
            Dim logAccess As New WebFunction.LogFileFunction
            Dim commFnc As New WebFunction.CommonFunction(Me)
            ' Both ids are read before the Try so the Catch and Finally log calls can use them. An
            ' exception while reading them leaves the action unlogged.
            Dim sessionId As String = commFnc.SessionId
            Dim terminalId As String = commFnc.TerminalId
            ' CmMessageModel
            Dim msgModel As New CmMessageModel
            Dim strDestinationName As String = String.Empty

            Try
                ' Entries for this action carry the source name CmMessageBoardListController,
                ' while the other actions use MessageBoardEntryController.
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "CmMessageBoardListController", _
                                   "GetDestinationName", _
                                   "開始 : SessionId = " & sessionId)
                strDestinationName = msgModel.GetDestinationName(terminalId, sessionId, piModuleName)
            Catch ex As Exception
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.ERR, _
                                   "CmMessageBoardListController", _
                                   "GetDestinationName", _
                                   ex.ToString)
                ' The string "99" replaces the name on any failure, so callers must treat "99" as
                ' an error marker and not as a destination name.
                strDestinationName = "99"
            Finally
                ' Finally writes the end entry on both the success and error paths, before the
                ' Return below runs.
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "CmMessageBoardListController", _
                                   "GetDestinationName", _
                                   "終了")
                ' 破棄処理
                If Not logAccess Is Nothing Then
                    logAccess = Nothing
                End If
                If Not commFnc Is Nothing Then
                    commFnc = Nothing
                End If
                If Not msgModel Is Nothing Then
                    msgModel = Nothing
                End If
            End Try
            ' Json is called without JsonRequestBehavior.AllowGet, so MVC refuses to write the
            ' result for a GET request here and in every action below. Callers must use POST.
            Return Json(strDestinationName)
        End Function

        ''' <summary>
        ''' Returns the send data for one message number as JSON, whether the model came from
        ''' CmMessageModel or was built in the Catch.
        ''' </summary>
        Public Function GetTargetMessageSendData(ByVal messageNo As String) As ActionResult
            Dim logAccess As New WebFunction.LogFileFunction
            Dim commFnc As New WebFunction.CommonFunction(Me)
            Dim terminalId As String = commFnc.TerminalId
            Dim sessionId As String = commFnc.SessionId
            Dim resModel As MessageSendDataResultModel

            ' CmMessageModel生成
            Dim msgModel As New CmMessageModel()
            Try
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "MessageBoardEntryController", _
                                   "GetTargetMessageSendData", _
                                   "開始 : SessionId = " & sessionId)
                ' If this throws, the catch answers a model that carries only the error.
                resModel = msgModel.GetTargetMessageSendData(terminalId, sessionId, messageNo)

            Catch ex As Exception
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.ERR, _
                                   "MessageBoardEntryController", _
                                   "GetTargetMessageSendData", _
                                   ex.ToString)
                ' ExceptionCheckResult is given the session id, terminal id and exception, and its
                ' result is the only property set on this model.
                resModel = New MessageSendDataResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)}

            Finally
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "MessageBoardEntryController", _
                                   "GetTargetMessageSendData", _
                                   "終了")
                ' 破棄処理
                If Not logAccess Is Nothing Then
                    logAccess = Nothing
                End If
                If Not commFnc Is Nothing Then
                    commFnc = Nothing
                End If
                If Not msgModel Is Nothing Then
                    msgModel = Nothing
                End If
            End Try
            Return Json(resModel)
        End Function

        ''' <summary>
        ''' Same flow as GetTargetMessageSendData, but the lookup is narrowed by addressId as well
        ''' as messageNo and produces a MessageReceiveDataResultModel.
        ''' </summary>
        Function GetTargetMessageReceiveData(ByVal messageNo As String, ByVal addressId As String) As ActionResult
            Dim logAccess As New WebFunction.LogFileFunction
            Dim commFnc As New WebFunction.CommonFunction(Me)
            Dim terminalId As String = commFnc.TerminalId
            Dim sessionId As String = commFnc.SessionId
            Dim resModel As MessageReceiveDataResultModel

            ' CmMessageModel生成
            Dim msgModel As New CmMessageModel()
            Try
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "MessageBoardEntryController", _
                                   "GetTargetMessageReceiveData", _
                                   "開始 : SessionId = " & sessionId)
                ' As with sent data, a failure answers a model that carries only the error.
                resModel = msgModel.GetTargetMessageReceiveData(terminalId, sessionId, messageNo, addressId)

            Catch ex As Exception
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.ERR, _
                                   "MessageBoardEntryController", _
                                   "GetTargetMessageReceiveData", _
                                   ex.ToString)
                resModel = New MessageReceiveDataResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)}

            Finally
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "MessageBoardEntryController", _
                                   "GetTargetMessageReceiveData", _
                                   "終了")
                ' 破棄処理
                If Not logAccess Is Nothing Then
                    logAccess = Nothing
                End If
                If Not commFnc Is Nothing Then
                    commFnc = Nothing
                End If
                If Not msgModel Is Nothing Then
                    msgModel = Nothing
                End If
            End Try
            Return Json(resModel)
        End Function

        ''' <summary>
        ''' Deletes the sent message identified by messageNo and addressId and returns, as JSON, the
        ''' Integer that CmMessageModel reports.
        ''' </summary>
        Function DeleteSendMessage(ByVal messageNo As String, ByVal addressId As String) As ActionResult
            Dim logAccess As New WebFunction.LogFileFunction
            Dim commFnc As New WebFunction.CommonFunction(Me)
            Dim sessionId As String = commFnc.SessionId
            Dim terminalId As String = commFnc.TerminalId
            Dim intDeleteRowCount As Integer

            ' CmMessageModel生成
            Dim msgModel As New CmMessageModel()

            Try
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "MessageBoardEntryController", _
                                   "DeleteSendMessage", _
                                   "開始 : SessionId = " & sessionId)
                intDeleteRowCount = msgModel.DeleteSendMessage(terminalId, sessionId, messageNo, addressId)
            Catch ex As Exception
                ' Nothing is assigned here, so after a failure intDeleteRowCount keeps its default
                ' 0 and the client receives 0, the same answer as when the model itself reports 0.
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.ERR, _
                                   "MessageBoardEntryController", _
                                   "DeleteSendMessage", _
                                   ex.ToString)

            Finally
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "MessageBoardEntryController", _
                                   "DeleteSendMessage", _
                                   "終了")
                ' 破棄処理
                If Not logAccess Is Nothing Then
                    logAccess = Nothing
                End If
                If Not commFnc Is Nothing Then
                    commFnc = Nothing
                End If
                If Not msgModel Is Nothing Then
                    msgModel = Nothing
                End If
            End Try
            ' The Integer is serialized as a bare JSON number.
            Return Json(intDeleteRowCount)
        End Function

        ''' <summary>
        ''' readFlg is a non-nullable Integer, so a request without it makes MVC throw during
        ''' parameter binding, before this body runs.
        ''' </summary>
        Function UpdateReadFlgByAddressId(ByVal messageNo As String, ByVal addressId As String, ByVal readFlg As Integer) As ActionResult
            Dim logAccess As New WebFunction.LogFileFunction
            Dim commFnc As New WebFunction.CommonFunction(Me)
            Dim terminalId As String = commFnc.TerminalId
            Dim sessionId As String = commFnc.SessionId
            Dim intUpdateCount As Integer

            ' CmMessageModel生成
            Dim msgModel As New CmMessageModel()

            Try
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "MessageBoardEntryController", _
                                   "UpdateReadFlgByAddressId", _
                                   "開始 : SessionId = " & sessionId)

                intUpdateCount = msgModel.UpdateReadFlgByAddressId(terminalId, sessionId, messageNo, addressId, readFlg)
            Catch ex As Exception
                ' As in DeleteSendMessage, a failure leaves intUpdateCount at 0, and that 0 is
                ' what the JSON carries.
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.ERR, _
                                   "MessageBoardEntryController", _
                                   "UpdateReadFlgByAddressId", _
                                   ex.ToString)

            Finally
                logAccess.WriteLog(terminalId, _
                                   WebFunction.LogFileFunction.LogType.INFO, _
                                   "MessageBoardEntryController", _
                                   "UpdateReadFlgByAddressId", _
                                   "終了")
                ' 破棄処理
                If Not logAccess Is Nothing Then
                    logAccess = Nothing
                End If
                If Not commFnc Is Nothing Then
                    commFnc = Nothing
                End If
                If Not msgModel Is Nothing Then
                    msgModel = Nothing
                End If
            End Try
            Return Json(intUpdateCount)
        End Function

    End Class
End Namespace
