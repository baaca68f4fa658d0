#Region " Include "
Imports System.Web
Imports System.Web.Mvc
Imports System.Xml
Imports WebFunction
Imports WebFunction.LogFileFunction
Imports CmMessageEntry.Models
Imports System.Runtime.Serialization.Json

#End Region

Namespace Controllers
    ''' <summary>
    ''' Handles the shared POST actions that screens in many modules call. Most actions follow one
    ''' pattern: write a start entry, give the arguments to a new CommonModel, log any exception
    ''' instead of rethrowing it, write an end entry in Finally, and send the result through Json.
    ''' Identity comes from one of two places: some actions read the session and terminal IDs from a
    ''' CommonFunction built over this controller, and others take the IDs the client posts. When
    ''' the model call throws, the reply is whatever the result local held before the call, so each
    ''' local's starting value is the failure reply clients receive.
    ''' </summary>
    Public Class CommonController
        Inherits System.Web.Mvc.Controller


        ''' <summary>
        ''' メッセージの既読済み処理
        ''' </summary>
        ''' <param name="subId">機能ID</param>
        ''' <param name="msgId">メッセージID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function SaveUserMsgChecked(subId As String, msgId As String) As ActionResult
            ' Stays at Integer's default of 0 if the model call throws, and that 0 is what the
            ' client then receives.
            Dim nRetValue As Integer
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            ' Built over this controller so it can read the current request's session and terminal
            ' IDs. This action takes neither ID from the post.
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim oCommonModel As CommonModel = Nothing
            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId
            oCommonModel = New CommonModel

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "SaveUserMsgChecked",
                    "開始 : msgId = " & msgId & " subId = " & subId)

                ' The terminal ID comes before the session ID in this model call. Other
                ' CommonModel calls in this controller take the session first, so check each
                ' signature before reordering arguments.
                nRetValue = oCommonModel.SaveUserMsgChecked(strTerminal, strSession, subId, msgId)

            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "SaveUserMsgChecked", ex.ToString)
            Finally
                ' Written from Finally, so the end entry appears whether or not the model threw
                ' and always pairs with the start entry.
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "SaveUserMsgChecked", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            ' The Return comes after the Try block, so the value sent is either the one the model
            ' call assigned or the untouched default.
            Return Json(nRetValue)
        End Function



        ''' <summary>
        ''' メッセージとサブメッセージよりプログラムＩＤを取得する
        ''' </summary>
        ''' <param name="terminalId">端末ID</param>
        ''' <param name="sessionId">セッションID</param>
        ''' <param name="subId">機能ID</param>
        ''' <param name="msgId">メッセージID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetMessageInfo(terminalId As String, sessionId As String, subId As String, msgId As String, changeString As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim strSession As String = sessionId
            Dim strTerminal As String = terminalId

            ' A missing form field binds as Nothing. It is turned into an empty string here so
            ' that the Length test below cannot throw.
            If strSession Is Nothing Then
                strSession = ""
            End If
            If strTerminal Is Nothing Then
                strTerminal = ""
            End If
            ' Both IDs are replaced together when either one is empty. For example, a posted
            ' session ID of abc with an empty terminal ID ends up as the server-side pair from
            ' CommonFunction, never a mix of posted and server values.
            If strSession.Length = 0 OrElse strTerminal.Length = 0 Then
                strSession = oCommon.SessionId
                strTerminal = oCommon.TerminalId
            End If

            Dim oCommonModel As CommonModel = New CommonModel
            ' This fresh MessageInfo is the fallback reply. If GetMessageInfo throws, the empty
            ' instance is serialized instead of nothing.
            Dim oMessageInfo As WebFunction.MessageInfo = New WebFunction.MessageInfo

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetMessageInfo",
                "開始 : subId||msgId = " & subId & "||" & msgId)

                ' changeString goes to the model untouched. The log entries around this call
                ' record only the function and message IDs, joined with || so that both halves can
                ' be read in one field.
                oMessageInfo = oCommonModel.GetMessageInfo(strTerminal, strSession, subId, msgId, changeString)

            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetMessageInfo",
                "例外発生 : subId||msgId = " & subId & "||" & msgId & "ex=" & ex.ToString)
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetMessageInfo",
                "終了 : subId||msgId = " & subId & "||" & msgId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            Return Json(oMessageInfo)
        End Function


#Region "アクセス制限メニュー関数③"


        ''' <summary>
        ''' アクセス制限メニューを取得する
        ''' </summary>
        ''' <param name="moduleName">サブモジュール名</param>
        ''' <returns>アクセス制限メニュー情報モデル</returns>
        ''' <remarks>アクセス制限メニューを表示する</remarks>
        <HttpPost()> _
        Function GetMenuInfo(moduleName As String, programId As String, allFlag As String) As ActionResult

            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            ' The session, terminal and device type all come from server-side state rather than
            ' the post, so the menu returned depends on the logged-in request, not on IDs the
            ' client supplies.
            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId
            Dim strDevice As String = oCommon.DeviceType
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oMenuResultModel As MenuResultModel = New MenuResultModel

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetMenuInfo", _
                                    "開始 : moduleName = " & moduleName & " / programId = " & programId & " / allFlag = " & allFlag)
                ' The device type read above goes between the module name and the program ID.
                ' allFlag is passed as the posted string without conversion, and the start entry
                ' records all three posted values.
                oMenuResultModel = oCommonModel.GetMenuInfo(strTerminal, strSession, moduleName, strDevice, programId, allFlag)
            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetMenuInfo", ex.ToString())
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetMenuInfo", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oMenuResultModel)

        End Function

#End Region

#Region "各画面表示内容保存関数"

        ''' <summary>
        ''' 各画面表示内容を保存する
        ''' </summary>
        ''' <param name="terminalId">端末ID</param>
        ''' <param name="sessionId">セッションID</param>
        ''' <param name="prgId">プログラムID</param>
        ''' <param name="formTop">画面TOP</param>
        ''' <param name="formLeft">画面LEFT</param>
        ''' <param name="formHeight">画面高さ</param>
        ''' <param name="formWidth">画面幅</param>
        ''' <param name="formState">画面状態</param>
        ''' <param name="otherInfo">その他</param>
        ''' <returns>ステータス</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function SaveFormLayout(terminalId As String, sessionId As String, prgId As String, formTop As Integer, formLeft As Integer, _
                                formHeight As Integer, formWidth As Integer, formState As Integer, otherInfo As String) As ActionResult
            ' Holds 0 unless SaveFormLayout returns normally. A thrown exception therefore answers
            ' 0.
            Dim nRetValue As Integer

            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            ' The terminal and session IDs for this action come from the post, not from
            ' CommonFunction, so the layout is saved under whatever IDs the client sends.
            Dim oCommonModel As CommonModel = New CommonModel

            Try

                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "SaveFormLayout",
                                        "開始 : prgId = " & prgId)

                ' The five geometry and state values arrive as Integers bound by MVC from the
                ' form. otherInfo stays a free string, and all nine values keep the action's own
                ' parameter order.
                nRetValue = oCommonModel.SaveFormLayout(terminalId, sessionId, prgId, formTop, formLeft, formHeight, formWidth, formState, otherInfo)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "SaveFormLayout", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "SaveFormLayout",
                                       "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            Return Json(nRetValue)

        End Function

        ''' <summary>
        ''' プログラムの各画面表示内容を取得する
        ''' </summary>
        ''' <param name="terminalId">端末ID</param>
        ''' <param name="sessionId">セッションID</param>
        ''' <param name="prgId">プログラムID</param>
        ''' <returns>ステータス</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetFormLayout(terminalId As String, sessionId As String, prgId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction

            Dim oCommonModel As CommonModel = New CommonModel
            ' Returned as-is when GetFormLayout throws, so the client gets an empty result object
            ' rather than no object.
            Dim oFormLayoutResultModel As FormLayoutResultModel = New FormLayoutResultModel
            Try

                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetFormLayout",
                                        "開始 : prgId = " & prgId)

                ' Reads by program ID alone, under the posted terminal and session, which is the
                ' same key SaveFormLayout writes with.
                oFormLayoutResultModel = oCommonModel.GetFormLayout(terminalId, sessionId, prgId)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetFormLayout", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetFormLayout",
                                       "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            Return Json(oFormLayoutResultModel)

        End Function


#End Region

#Region "その他"

        ''' <summary>
        ''' 自動試験ログを書く
        ''' </summary>
        ''' <param name="terminalId">端末ID</param>
        ''' <param name="sessionId">セッションID</param>
        ''' <param name="prgId">プログラムID</param>
        ''' <param name="message">ログ内容</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function WriteDebugLog(terminalId As String, sessionId As String, prgId As String, message As String) As ActionResult
            ' There is no Try here. An exception from WriteLog leaves the action through MVC
            ' instead of producing the 0 reply.
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim retValue As Integer = 0

            ' The client's text is written verbatim as the log message under the posted terminal
            ' ID. The session ID and program ID do not appear in the entry.
            oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "WriteDebugLog", message)


            If Not oLogFileRW Is Nothing Then
                oLogFileRW = Nothing
            End If
            ' Always 0. The reply only tells the client that the write call returned.
            Return Json(retValue)
        End Function

        ''' <summary>
        ''' 患者基本情報を取得する
        ''' </summary>
        ''' <param name="piSessionId">セッションId</param>
        ''' <param name="piTerminalId">ターミナルID</param>
        ''' <param name="piPatientId">患者ID</param>
        ''' <param name="piNatMode">医療保険情報取得モード</param>
        ''' <param name="piBaseDate">基準日時</param>
        ''' <returns>保険情報モデル</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetPatientBaseInfo(piSessionId As String, piTerminalId As String, piPatientId As String,
                                        Optional piNatMode As String = "", Optional piBaseDate As String = "") As ActionResult

            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction

            Dim strSession As String = piSessionId
            Dim strTerminal As String = piTerminalId
            Dim oCommonModel As CommonModel = New CommonModel
            ' This empty model is the reply when the lookup throws.
            Dim oPatientBaseInfoResultModel As PatientBaseInfoResultModel = New PatientBaseInfoResultModel

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetPatientBaseInfo", "開始")
                ' The session ID comes before the terminal ID here, matching this action's own
                ' parameter order. The optional national-insurance mode and base date default to
                ' empty strings when the client omits them, and those empty strings are forwarded
                ' as they are.
                oPatientBaseInfoResultModel = oCommonModel.GetPatientBaseInfo(strSession, strTerminal, piPatientId, piNatMode, piBaseDate)
            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetPatientBaseInfo", ex.ToString())
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetPatientBaseInfo", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If

                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oPatientBaseInfoResultModel)

        End Function

        ''' <summary>
        ''' Print ways between client and server setting
        ''' </summary>
        ''' <param name="LoginSid">[I] LoginSid</param>
        ''' <param name="TerminalId">[I] Terminal Id</param>
        ''' <param name="DeviceType">[I] Device type of client</param>
        ''' <param name="UserId">[I] User Id</param>
        ''' <param name="ApsrvNow">[I] 使用するサーバFQDN</param>
        ''' <param name="PrintId">[I] print id</param>
        ''' <returns>取得する印刷方法設定データ（1:client-server,2:client-plugin-server,0:err)</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetPrintWay(LoginSid As String, TerminalId As String, DeviceType As String, UserId As String, ApsrvNow As String, PrintId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            ' Nothing assigns this before GetPrintWay returns, so a thrown exception replies 0,
            ' the value the summary gives as the error code.
            Dim nRetValue As Integer

            Dim oCommonModel As CommonModel = New CommonModel

            Try
                oLogFileRW.WriteLog(TerminalId, LogType.DEBUG, "CommonController", "GetPrintWay", _
                                    "開始 LoginSid=" & LoginSid & " TerminalId=" & TerminalId & " DeviceType=" & DeviceType & " UserId=" & UserId & " ApsrvNow=" & ApsrvNow & " PrintId=" & PrintId)

                ' All six posted values pass straight through in the order they arrive. None of
                ' them are read from CommonFunction.
                nRetValue = oCommonModel.GetPrintWay(LoginSid, TerminalId, DeviceType, UserId, ApsrvNow, PrintId)


            Catch ex As Exception
                oLogFileRW.WriteLog(TerminalId, LogType.ERR, "CommonController", "GetPrintWay", ex.ToString)
            Finally
                ' The end entry records the chosen print way, or 0 when the call threw, so the log
                ' alone shows what the client was told.
                oLogFileRW.WriteLog(TerminalId, LogType.DEBUG, "CommonController", "GetPrintWay", "終了 " & "retValue=" & nRetValue)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(nRetValue)

        End Function

        ''' <summary>
        ''' print ways between client and server setting
        ''' </summary>
        ''' <param name="LoginSid">[I] LoginSid</param>
        ''' <param name="TerminalId">[I] Terminal Id</param>
        ''' <param name="DeviceType">[I] Device type of client</param>
        ''' <param name="UserId">[I] User Id</param>
        ''' <param name="ApsrvNow">[I] 使用するサーバFQDN</param>
        ''' <param name="PrintId">[I] print id</param>
        ''' <param name="PrintKey">[I] print key</param>
        ''' <param name="PrintPara">[I] print parameter</param>
        ''' <returns>0:err,1:ok</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function SaveTpPrintCommonJnl(LoginSid As String, TerminalId As String, DeviceType As String, UserId As String, ApsrvNow As String, PrintId As String, PrintKey As String, PrintPara As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim nRetValue As Integer

            Dim oCommonModel As CommonModel = New CommonModel

            Try
                oLogFileRW.WriteLog(TerminalId, LogType.DEBUG, "CommonController", "SaveTpPrintCommonJnl", _
                                    "開始 LoginSid=" & LoginSid & " TerminalId=" & TerminalId & " DeviceType=" & DeviceType & " UserId=" & UserId & " ApsrvNow=" & ApsrvNow & " PrintId=" & PrintId & " PrintPara=" & PrintPara)

                ' All eight posted values are forwarded in order. PrintKey is passed on but is not
                ' part of the start entry, while PrintPara is. A thrown exception leaves 0, which
                ' the summary lists as the error result.
                nRetValue = oCommonModel.SaveTpPrintCommonJnl(LoginSid, TerminalId, DeviceType, UserId, ApsrvNow, PrintId, PrintKey, PrintPara)

            Catch ex As Exception
                oLogFileRW.WriteLog(TerminalId, LogType.ERR, "CommonController", "SaveTpPrintCommonJnl", ex.ToString)
            Finally
                oLogFileRW.WriteLog(TerminalId, LogType.DEBUG, "CommonController", "SaveTpPrintCommonJnl", "終了 " & "retValue=" & nRetValue)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(nRetValue)

        End Function

        ''' <summary>
        ''' apServerAddress has no declared type, so it binds as Object and reaches the model in
        ''' that form.
        ''' </summary>
        <HttpPost()> _
        Function ChangeAPServer(apServerAddress) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            ' The session and terminal IDs come from CommonFunction, so only the target address is
            ' taken from the post.
            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId


            Dim oCommonModel As CommonModel = New CommonModel
            Dim oProcessingResultModel As ProcessingResultModel = New ProcessingResultModel

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "ChangeAPServer", "開始")

                ' The session ID comes before the terminal ID in this call.
                oProcessingResultModel = oCommonModel.ChangeAPServer(strSession, strTerminal, apServerAddress)

            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "ChangeAPServer", ex.ToString)
                ' On failure the reply carries an error instead of an empty model. The model turns
                ' the exception text into a message, and ErrorHandle 99 marks it as an exception
                ' result. If GetExceptionErrorMessage itself throws, that exception leaves the
                ' action once Finally has run.
                oProcessingResultModel.ErrMsgInfo = oCommonModel.GetExceptionErrorMessage(strSession, strTerminal, ex.ToString).ErrMsgInfo
                oProcessingResultModel.ErrorHandle = 99
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "ChangeAPServer", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oProcessingResultModel)
        End Function


        ''' <summary>
        ''' メニュー内容を取得する。   MenuIDリストより対応する。
        ''' </summary>
        ''' <param name="LoginSid"></param>
        ''' <param name="TerminalId"></param>
        ''' <param name="MenuId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetMenuContentById(LoginSid As String, TerminalId As String, MenuId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            ' The fallback reply is an empty Hashtable. It is overwritten only if
            ' GetMenuContentById returns normally.
            Dim lstMenu As New Hashtable

            Try
                oLogFileRW.WriteLog(TerminalId, LogType.DEBUG, "CommonController", "GetMenuContentById", "開始 LoginSid=" & LoginSid & " TerminalId=" & TerminalId)

                ' MenuId is passed as a single string. How it is split or matched is left to the
                ' model.
                lstMenu = oCommonModel.GetMenuContentById(LoginSid, TerminalId, MenuId)

            Catch ex As Exception
                oLogFileRW.WriteLog(TerminalId, LogType.ERR, "CommonController", "GetMenuContentById", ex.ToString)
            Finally
                oLogFileRW.WriteLog(TerminalId, LogType.DEBUG, "CommonController", "GetMenuContentById", "終了LoginSid=" & LoginSid & " TerminalId=" & TerminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(lstMenu)
        End Function


        ''' <summary>
        ''' メニュー内容を取得する。（MenuCatetory対応）
        ''' </summary>
        ''' <param name="LoginSid"></param>
        ''' <param name="TerminalId"></param>
        ''' <param name="MenuCategory"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetMenuContentByCategory(LoginSid As String, TerminalId As String, MenuCategory As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            ' Same fallback as the by-ID lookup: an empty table when the category lookup throws.
            Dim lstMenu As New Hashtable

            Try
                oLogFileRW.WriteLog(TerminalId, LogType.DEBUG, "CommonController", "GetMenuContentByCategory", "開始 LoginSid=" & LoginSid & " TerminalId=" & TerminalId)

                ' This differs from GetMenuContentById only in passing a category instead of a
                ' menu ID. Both send back a Hashtable.
                lstMenu = oCommonModel.GetMenuContentByCategory(LoginSid, TerminalId, MenuCategory)

            Catch ex As Exception
                oLogFileRW.WriteLog(TerminalId, LogType.ERR, "CommonController", "GetMenuContentByCategory", ex.ToString)
            Finally
                oLogFileRW.WriteLog(TerminalId, LogType.DEBUG, "CommonController", "GetMenuContentByCategory", "終了LoginSid=" & LoginSid & " TerminalId=" & TerminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(lstMenu)
        End Function


        ''' <summary>
        ''' Keys are bound into a SortedDictionary, so the pairs are ordered by key whatever order
        ''' the client posted them in. This gives the model the same sequence for the same set of
        ''' pairs.
        ''' </summary>
        <HttpPost()> _
        Function GetEncryptQueryString(piLoginSid As String, piTerminalId As String, piObjData As System.Collections.Generic.SortedDictionary(Of String, String)) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel

            Dim data As String
            ' ERR is the reply both when no dictionary was posted and when the model throws.
            data = "ERR"
            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetEncryptQueryString", "開始 LoginSid=" & piLoginSid & " TerminalId=" & piTerminalId)
                ' A missing dictionary skips the model entirely instead of passing Nothing into
                ' it.
                If piObjData IsNot Nothing Then
                    data = oCommonModel.GetEncryptQueryString(piObjData)
                End If
            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetEncryptQueryString", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetEncryptQueryString", "終了LoginSid=" & piLoginSid & " TerminalId=" & piTerminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(data)
        End Function

        <HttpPost()> _
        Function GetDcryptQueryString(piLoginSid As String, piTerminalId As String, piVal As Integer, piData As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            ' This empty Hashtable is sent back when piData is Nothing. That path skips both the
            ' model and the count check, so the client gets an empty table rather than ERR.
            Dim data As System.Collections.Hashtable = New Hashtable
            Dim defData As String
            defData = "ERR"
            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetDcryptQueryString", "開始 LoginSid=" & piLoginSid & " TerminalId=" & piTerminalId)
                If piData IsNot Nothing Then
                    ' piVal is forwarded as an Integer ahead of the string. Its meaning is decided
                    ' by the model.
                    data = oCommonModel.GetDcryptQueryString(piVal, piData)
                    ' A result with no entries counts as a failure and is answered with ERR. A
                    ' Return inside Try still runs Finally, so the end entry is logged before the
                    ' reply leaves.
                    If data.Count < 1 Then
                        Return Json(defData)
                    End If
                End If
            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetDcryptQueryString", "LoginSid=" & piLoginSid & " TerminalId=" & piTerminalId & "例外発生:" + ex.ToString)
                ' The exception path also answers ERR. Unlike most actions here, this one signals
                ' failure with a sentinel string rather than a default value.
                Return Json(defData)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetDcryptQueryString", "終了LoginSid=" & piLoginSid & " TerminalId=" & piTerminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(data)
        End Function

        <HttpPost()> _
        Function SearchUsageHistory(terminalId As String, sessionId As String, moduleName As String, startRow As Integer, userId As String, itemType As String, subItemType As String, targetDate As Integer,
            searchString As String, privateList As List(Of String), piPatientId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            ' An empty list is the reply if either setting read or the search throws.
            Dim oReturnModelList As New List(Of UsageHistoryResultModel)
            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "SearchUsageHistory", "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId)
                '有効検索区分の設定を取得
                Dim strUseFrequently As String = oCommonModel.GetEnvironmentSetupData(terminalId, sessionId, "Cm", "GeneralSearch", "UsageHistoryFrequently", "Use", 1)
                'よく使う履歴区分の設定を取得
                Dim strClassCodes As String = oCommonModel.GetEnvironmentSetupData(terminalId, sessionId, "Cm", "GeneralSearch", "UsageHistoryFrequently", "Use", 2)
                ' The two reads above fetch values 1 and 2 of the same setting. Value 2 holds
                ' class codes separated by |, and an item type found among them is searched the
                ' ordinary way even when frequent-use search is switched on.
                Dim classCodeList As String()
                Dim blnSearchFre As Boolean = True
                ' In VB a Nothing string compares equal to an empty one, so an unset code list
                ' skips the split as well as an empty one.
                If strClassCodes <> "" Then
                    classCodeList = strClassCodes.Split("|")
                    ' With codes A|B, item type B sets the flag to False and leaves the loop at
                    ' once. Item type C runs through both codes and leaves the flag True.
                    For Each item As String In classCodeList
                        If itemType = item Then
                            blnSearchFre = False
                            Exit For
                        End If
                    Next
                End If
                ' Both conditions must hold: setting value 1 must be the string 1, and the item
                ' type must not be in the excluded list. Only this branch forwards piPatientId.
                If strUseFrequently = "1" AndAlso blnSearchFre Then
                    oReturnModelList = oCommonModel.SearchUsageHistoryFrequently(terminalId, sessionId, moduleName, startRow, userId, itemType, subItemType, targetDate, searchString, privateList, piPatientId)
                Else
                    ' The ordinary search takes the same arguments minus the patient ID. It is
                    ' also used whenever the setting is unset or holds anything other than 1.
                    oReturnModelList = oCommonModel.SearchUsageHistory(terminalId, sessionId, moduleName, startRow, userId, itemType, subItemType, targetDate, searchString, privateList)
                End If
            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "SearchUsageHistory", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "SearchUsageHistory", "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try
            Return Json(oReturnModelList)
        End Function

        <HttpPost()> _
        Function WriteUsageHistory(terminalId As String, sessionId As String, moduleName As String, userId As String, itemType As String, subItemType As String, itemCode As String, patientId As String, departmentCode As String, inOutClass As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim nResult As Integer
            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "WriteUsageHistory", "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId)
                ' The time passed is the server's Now at the moment of the call, not a client
                ' clock. Every write from this action goes through the frequently-used variant of
                ' the model method.
                nResult = oCommonModel.WriteUsageHistoryFrequently(terminalId, sessionId, moduleName, userId, itemType, subItemType, itemCode, Now, patientId, departmentCode, inOutClass)
            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "WriteUsageHistory", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "WriteUsageHistory", "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try
            Return Json(nResult)
        End Function

        <HttpPost()> _
        Function SetCookie(piKey As String, piValue As String) As ActionResult
            ' 0 is the reply both when the cookie was updated and when the request carried no
            ' LoginSettings cookie, so a 0 does not show that a write happened.
            Dim retValue As Integer = 0
            Dim myCookie As HttpCookie = Nothing
            Dim myController As System.Web.Mvc.Controller = Me

            Try
                ' Only an existing LoginSettings cookie is changed. When the request carries none,
                ' this action creates nothing and still replies 0.
                If myController.Request.Cookies("LoginSettings") IsNot Nothing Then
                    myCookie = myController.Request.Cookies("LoginSettings")
                    If myCookie IsNot Nothing Then
                        ' The whole request cookie is re-sent, so setting one sub-key keeps the
                        ' other sub-keys the request carried. Each call moves the expiry to one
                        ' day after the server's current time, and adding the cookie to
                        ' Response.Cookies makes the browser overwrite its stored copy.
                        myCookie(piKey) = piValue
                        myCookie.Expires = Now.AddDays(1)
                        Response.Cookies.Add(myCookie)
                    End If
                End If

            Catch ex As Exception
                ' -1 tells the client the update failed. The Finally block still runs before this
                ' reply leaves.
                Return Json(-1)
            Finally
                If myCookie IsNot Nothing Then
                    myCookie = Nothing
                End If
                If myController IsNot Nothing Then
                    myController = Nothing
                End If
            End Try
            Return Json(retValue)
        End Function

        <HttpPost()> _
        Function GetCookieAll() As ActionResult
            ' A new cookie object is filled only so it can be serialized into the JSON reply. It
            ' is never added to Response.Cookies, so the browser's stored cookie does not change.
            Dim myCookie As HttpCookie = New HttpCookie("LoginSettings")

            Try

                Dim strApsrvList As String
                Dim oCommon As WebFunction.CommonFunction = Nothing
                oCommon = New WebFunction.CommonFunction(Me)

                Dim strSession As String = oCommon.SessionId
                Dim strTerminal As String = oCommon.TerminalId
                Dim strDevice As String = oCommon.DeviceType
                Dim strUserId As String = oCommon.UserId
                Dim strUserName As String = oCommon.UserName
                Dim strUserFontSize As String = oCommon.FontSize
                strApsrvList = oCommon.ApsrvList

                ' These sub-key names, such as LoginSId and ApsrvList, are the names a client must
                ' look up in the reply. Each value is copied from the matching CommonFunction
                ' property for the current request.
                myCookie("LoginSId") = strSession
                myCookie("TerminalId") = strTerminal
                myCookie("DeviceType") = strDevice
                myCookie("UserId") = strUserId
                myCookie("UserName") = strUserName
                myCookie("UserFontSize") = strUserFontSize
                myCookie("ApsrvList") = strApsrvList

            Catch ex As Exception
                ' -1 replaces the cookie object whenever constructing CommonFunction or reading
                ' any of its values throws.
                Return Json(-1)
            Finally

            End Try
            Return Json(myCookie)
        End Function

        ''' <summary>
        ''' MyProfileグループ情報を取得する
        ''' </summary>
        ''' <param name="piSessionId">セッションId</param>
        ''' <param name="piTerminalId">ターミナルID</param>
        ''' <returns>グループ情報モデル</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetClassItemList(piSessionId As String, piTerminalId As String, piClassCode As String) As ActionResult

            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            ' An empty model is the reply when GetClassItemList throws.
            Dim oResult As ClassItemListResultModel = New ClassItemListResultModel

            Try
                ' The start entry is labelled GetCalendarInfo, while the error and end entries use
                ' GetClassItemList, so a log search for one call needs both labels.
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetCalendarInfo", _
                                    "開始 sessionId=" & piSessionId & " TerminalId=" & piTerminalId & " piClassCode=" & piClassCode)
                oResult = oCommonModel.GetClassItemList(piSessionId, piTerminalId, piClassCode)
            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetClassItemList", _
                                     ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetClassItemList", _
                                    "終了sessionId=" & piSessionId & " TerminalId=" & piTerminalId & " piClassCode=" & piClassCode)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oResult)

        End Function

        <HttpPost()> _
        Function GetCalendarInfo(terminalId As String, sessionId As String, moduleName As String, userId As String, BaseMonth As String, piThreeMonthFlg As String, Optional OriginalInfo As String() = Nothing) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            ' An empty list is the reply when the calendar lookup throws.
            Dim oClassCalendarInfoList As New List(Of ClassCalendarInfo)
            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetCalendarInfo", "開始 sessionId=" & sessionId & " TerminalId=" & terminalId)
                ' OriginalInfo is optional. When the client omits it, Nothing is forwarded to the
                ' model unchanged. The month and the three-month flag are passed as strings.
                oClassCalendarInfoList = oCommonModel.GetCalendarInfo(terminalId, sessionId, moduleName, userId, BaseMonth, piThreeMonthFlg, OriginalInfo)
            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetCalendarInfo", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetCalendarInfo", "終了sessionId=" & sessionId & " TerminalId=" & terminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try
            Return Json(oClassCalendarInfoList)
        End Function

        ''' <summary>
        ''' 環境設定の設定値を取得する。
        ''' </summary>
        ''' <param name="sessionId"></param>
        ''' <param name="terminalId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetEnvironmentSetupData(terminalId As String, sessionId As String, subId As String, processId As String, sectionId As String, ItemId As String, valueNumber As Integer) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = ""
            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetEnvironmentSetupData", "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId)
                ' The terminal ID comes before the session ID here. valueNumber selects which
                ' value of the item is read, as SearchUsageHistory does with 1 and 2 for the same
                ' setting.
                strResult = oCommonModel.GetEnvironmentSetupData(terminalId, sessionId, subId, processId, sectionId, ItemId, valueNumber)
            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetEnvironmentSetupData", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetEnvironmentSetupData", "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try
            Return Json(strResult)
        End Function

        ''' <summary>
        ''' 環境設定の設定値を取得する。
        ''' </summary>
        ''' <param name="sessionId"></param>
        ''' <param name="terminalId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetEnvironmentSetupAllData(terminalId As String, sessionId As String, subId As String, processId As String, sectionId As String, ItemId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = ""
            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetEnvironmentSetupAllData", "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId)
                ' Takes no valueNumber. GetApplicationName calls the same model method and splits
                ' its result on tabs, so this reply can hold several tab-separated values in one
                ' string.
                strResult = oCommonModel.GetEnvironmentSetupAllData(terminalId, sessionId, subId, processId, sectionId, ItemId)
            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetEnvironmentSetupAllData", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetEnvironmentSetupAllData", "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try
            Return Json(strResult)
        End Function

        ''' <summary>
        ''' 環境設定の設定値を取得する。
        ''' </summary>
        ''' <param name="sessionId"></param>
        ''' <param name="terminalId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetElecPreEnvironmentSetupData(terminalId As String, sessionId As String, subId As String, processId As String, sectionId As String, ItemId As String, valueNumber As Integer) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = ""
            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetElecPreEnvironmentSetupData", "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId)
                ' Same arguments as GetEnvironmentSetupData, but read through the model's
                ' electronic-prescription variant. The reply is an empty string if that call
                ' throws.
                strResult = oCommonModel.GetElecPreEnvironmentSetupData(terminalId, sessionId, subId, processId, sectionId, ItemId, valueNumber)
            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetElecPreEnvironmentSetupData", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetElecPreEnvironmentSetupData", "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try
            Return Json(strResult)
        End Function

        ''' <summary>
        ''' サーバー日時を取得する
        ''' </summary>
        ''' <returns>アクセス制限メニュー情報モデル</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetServerDateTime() As ActionResult

            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId
            Dim oCommonModel As CommonModel = New CommonModel
            ' String.Empty is the reply when the model throws, so an empty string means no server
            ' time was obtained.
            Dim strResult As String = String.Empty

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetServerDateTime", "開始")
                strResult = oCommonModel.GetServerDateTime(strTerminal, strSession)
            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetServerDateTime", ex.ToString())
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetServerDateTime", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)

        End Function

        ''' <summary>
        ''' 基準日と間隔、間隔区分より目指す日付を算出する。
        ''' </summary>
        ''' <param name="baseDate">基準日</param>
        ''' <param name="interval">間隔値</param>
        ''' <param name="changeValue">間隔区分</param>
        ''' <returns>日付</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function ChangeDate(baseDate As String, interval As String, changeValue As String) As ActionResult

            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = String.Empty

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "ChangeDate", "開始")
                ' The base date, interval and interval kind are passed as strings. Parsing and the
                ' calculation happen in the model, and an empty reply means that call threw.
                strResult = oCommonModel.ChangeDate(strTerminal, strSession, baseDate, interval, changeValue)
            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "ChangeDate", ex.ToString())
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "ChangeDate", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)

        End Function

        ''' <summary>
        ''' 日祭区分のよる目指す日付を算出する。
        ''' </summary>
        ''' <param name="patientId">キー情報</param>
        ''' <param name="baseDate">基準日</param>
        ''' <param name="dayMoveType">日祭区分</param>
        ''' <returns>日付</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetDayMoveDate(patientId As String, baseDate As String, dayMoveType As String, frontFlg As String) As ActionResult

            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = String.Empty

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetDayMoveDate", "開始")
                ' Six arguments go in: terminal, session, patient ID, base date, move type and
                ' front flag. Only the last four come from the post.
                strResult = oCommonModel.GetDayMoveDate(strTerminal, strSession, patientId, baseDate, dayMoveType, frontFlg)
            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetDayMoveDate", ex.ToString())
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetDayMoveDate", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)

        End Function

        ''' <summary>
        ''' 印鑑機能のデータを保存する。
        ''' </summary>
        ''' <param name="moduleName">各機能の名称</param>
        ''' <param name="pathFlg">0：Please Hand product Sen  1：スマート端末有り　2：認証が必要</param>
        ''' <param name="stampList">印鑑情报</param>
        ''' <returns>ステータス</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function SaveStamp(moduleName As String, pathFlg As Integer, stampList As List(Of String), detailList As List(Of String)) As ActionResult

            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId
            Dim oCommonModel As CommonModel = New CommonModel
            ' An empty ResultModel is the reply when SaveStamp throws.
            Dim oReturnModel As ResultModel = New ResultModel

            Try
                ' Entries from this action carry the label ChangeDate, so search the log under
                ' that label to find them.
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "ChangeDate", "開始")
                ' pathFlg is an Integer, with 0, 1 and 2 given in the summary. Both lists pass to
                ' the model exactly as MVC bound them from the post.
                oReturnModel = oCommonModel.SaveStamp(strTerminal, strSession, moduleName, pathFlg, stampList, detailList)
            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "ChangeDate", ex.ToString())
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "ChangeDate", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oReturnModel)

        End Function
        ''' <summary>
        ''' 各画面表示内容を保存する
        ''' </summary>
        ''' <param name="terminalId">端末ID</param>
        ''' <param name="sessionId">セッションID</param>
        ''' <param name="programId">プログラムID</param>
        ''' <point name="windowsStatus">画面TOP</point>
        ''' <point name="windowsStatus">画面LEFT</point>
        ''' <point name="height">画面高さ</point>
        ''' <point name="width">画面幅</point>
        ''' <point name="windowsStatus">画面状態</point>
        ''' <point name="otherInfo">その他</point>
        ''' <returns>ステータス</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function SaveScreenLayout(terminalId As String, sessionId As String, programId As String, admitClass As String, layoutCode As String, layoutName As String,
                             ctrl As String, topLocation As Integer, leftLocation As Integer, height As Integer, width As Integer, windowStatus As Integer, otherInfo As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            ' Set to 0 before the call, which is the reply if SetLayout throws.
            Dim nRetValue As Integer = 0

            Try

                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "SaveScreenLayout",
                                        "開始 : prgId = " & programId)

                ' The model method here is SetLayout. The thirteen arguments keep the action's own
                ' order, with the four key values ahead of the geometry.
                nRetValue = oCommonModel.SetLayout(terminalId, sessionId, programId, admitClass, layoutCode, layoutName, ctrl, topLocation, leftLocation, height, width, windowStatus, otherInfo)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "SaveScreenLayout", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "SaveScreenLayout",
                                       "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            Return Json(nRetValue)

        End Function
        ''' <summary>
        ''' プログラムの各画面表示内容を取得する
        ''' </summary>
        ''' <param name="terminalId">端末ID</param>
        ''' <param name="sessionId">セッションID</param>
        ''' <param name="programId">プログラムID</param>
        ''' <returns>ステータス</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetScreenLayout(terminalId As String, sessionId As String, programId As String, admitClass As String, layoutCode As String, ctrl As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oLayoutResultModel As LayoutResultModel = New LayoutResultModel

            Try

                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetScreenLayout",
                                        "開始 : prgId = " & programId)

                ' Reads with program ID, admit class, layout code and control, the same keys
                ' SaveScreenLayout passes to SetLayout ahead of the geometry.
                oLayoutResultModel = oCommonModel.GetLayout(terminalId, sessionId, programId, admitClass, layoutCode, ctrl)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetScreenLayout", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetScreenLayout",
                                       "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            Return Json(oLayoutResultModel)

        End Function

        ''' <summary>
        ''' スタッフのタグ情報を取得する。
        ''' </summary>
        ''' <param name="piUserId">[I]ユーザーID</param>
        ''' <param name="piTagName">[I]基準日</param>
        ''' <returns>スタッフのタグ名称｜世代</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetStaffTagValue(piUserId As String, piTagName As String, piTargetDate As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            ' Starts as an empty list. A thrown exception therefore replies with an empty list,
            ' while a model result of Nothing replies ERR.
            Dim lstModel As New List(Of String)
            Dim oCommon As New WebFunction.CommonFunction(Me)
            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId
            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetStaffTagValue", "開始")
                ' The session ID comes before the terminal ID, and both come from CommonFunction.
                ' Only the user, tag name and date are taken from the post.
                lstModel = oCommonModel.GetStaffTagValue(strSession, strTerminal, piUserId, piTagName, piTargetDate)

            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetStaffTagValue", ex.ToString)
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetStaffTagValue", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If

                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If

                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            ' Checked after Finally, so this test sees either the model's result or the initial
            ' empty list.
            If lstModel Is Nothing Then
                Return Json("ERR")
            Else
                Return Json(lstModel)
            End If

        End Function

#End Region

#Region "認証情報管理"

        ''' <summary>
        ''' 認証情報を更新する
        ''' </summary>
        ''' <param name="piSessionId">セッションID</param>
        ''' <param name="piModuleName">サブモジュール名</param>
        ''' <param name="piTerminalId">ターミナルID</param>
        ''' <param name="piPatientId">患者情報</param>
        ''' <param name="piAuthentication">認証情報</param>
        ''' <returns>更新結果情報</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function UpdateAuthentication(piSessionId As String, piModuleName As String, piTerminalId As String, piPatientId As String, piAuthentication As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            ' Its Result member is the reply when UpdateAuthentication throws.
            Dim oResult As ResultModel = New ResultModel
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "UpdateAuthentication", "開始")

                oResult = oCommonModel.UpdateAuthentication(piSessionId, piModuleName, piTerminalId, piPatientId, piAuthentication)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "UpdateAuthentication", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "UpdateAuthentication", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            ' Only the Result member is sent, not the whole ResultModel. On an exception it is the
            ' Result of the fresh instance created above.
            Return Json(oResult.Result)

        End Function

        ''' <summary>
        ''' 認証情報を削除する
        ''' </summary>
        ''' <param name="piSessionId">セッションID</param>
        ''' <param name="piModuleName">サブモジュール名</param>
        ''' <param name="piTerminalId">ターミナルID</param>
        ''' <returns>削除結果情報</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function DeleteAuthentication(piSessionId As String, piModuleName As String, piTerminalId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oResult As ResultModel = New ResultModel
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "DeleteAuthentication", "開始")

                ' Takes the same three identifying values as UpdateAuthentication, without a
                ' patient. The reply is again only Result.
                oResult = oCommonModel.DeleteAuthentication(piSessionId, piModuleName, piTerminalId)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "DeleteAuthentication", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "DeleteAuthentication", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            Return Json(oResult.Result)

        End Function

        ''' <summary>
        ''' 認証情報を取得する
        ''' </summary>
        ''' <param name="piSessionId">セッションID</param>
        ''' <param name="piModuleName">サブモジュール名</param>
        ''' <param name="piTerminalId">ターミナルID</param>
        ''' <param name="piPatientId">患者情報</param>
        ''' <returns>取得結果情報</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetAuthentication(piSessionId As String, piModuleName As String, piTerminalId As String, piPatientId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oResult As ResultModel = New ResultModel
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            Try
                ' Entries from this action carry the label GetPatientAuthentication.
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetPatientAuthentication", "開始")

                oResult = oCommonModel.GetAuthentication(piSessionId, piModuleName, piTerminalId, piPatientId)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetPatientAuthentication", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetPatientAuthentication", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            ' As with the update and delete actions, only Result is sent back.
            Return Json(oResult.Result)

        End Function

#End Region

#Region "病院・説明書情報取得"

        ''' <summary>
        ''' 病院情報を取得
        ''' </summary>
        ''' <param name="piItemId">アイテムID</param>
        ''' <param name="piDate">基準日時</param>
        ''' <returns>病院情報</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetHospitalInfo(piItemId As String, piDate As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = String.Empty
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetHospitalInfo", "開始")

                ' The session ID comes before the terminal ID, and both come from CommonFunction.
                ' The item ID and date are passed as posted strings.
                strResult = oCommonModel.GetHospitalInfo(strSession, strTerminal, piItemId, piDate)

            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetHospitalInfo", ex.ToString)
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetHospitalInfo", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)
        End Function

        ''' <summary>
        ''' 説明書情報を取得
        ''' </summary>
        ''' <param name="piViewId">viewID</param>
        ''' <returns>説明書情報</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetExplanatoryNoteURL(piViewId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = String.Empty
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId

            Try
                ' The log label starts with a lower-case g here. The model is called with the
                ' server-side session and terminal and the posted view ID.
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "getExplanatoryNoteURL", "開始")

                strResult = oCommonModel.GetExplanatoryNoteURL(strSession, strTerminal, piViewId)

            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "getExplanatoryNoteURL", ex.ToString)
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "getExplanatoryNoteURL", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)
        End Function

#End Region

#Region "カスタマイズなし"

        ''' <summary>
        ''' 性能ログを18003_access_log_TBLに書き込む
        ''' </summary>
        ''' <param name="piTerminalName">端末名</param>
        ''' <param name="piIpAddress">ip address</param>
        ''' <param name="piProgramId">プログラムID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function WritePerformanceLog(piTerminalName As String, piIpAddress As String, piProgramId As String, piSeq As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim nResult As Integer
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "WritePerformanceLog", "開始")
                ' The session and terminal IDs come from the server. The terminal name, IP
                ' address, program ID and sequence are whatever the client posts, all forwarded as
                ' strings. A thrown exception replies 0.
                nResult = oCommonModel.WritePerformanceLog(strSession, strTerminal, piTerminalName, piIpAddress, piProgramId, piSeq)

            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "WritePerformanceLog", ex.ToString)
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "WritePerformanceLog", "終了")


                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If

                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If

                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            Return Json(nResult)


        End Function


        ''' <summary>
        ''' スマホ用FTP情報を示す
        ''' </summary>
        ''' <param name="terminalId">[I] 端末ID</param>
        ''' <param name="sessionId">[I] セッションID</param>
        ''' <param name="moduleName">[I] サブモジュール名</param>
        ''' <returns>取得結果（医療記録）</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetFtpDataAll(terminalId As String, sessionId As String, moduleName As String, cameraMode As String, patientId As String, saveDate As String, docNo As String) As ActionResult
            ' Unqualified names such as LogFileFunction work here because WebFunction is imported
            ' at the top of the file.
            Dim oLogFileRW As LogFileFunction = New LogFileFunction
            Dim oCacheFunc As CacheFunction = Nothing
            Dim oWebClientFunc As WebClientFunction = Nothing
            Dim oCommon As CommonFunction = Nothing
            Dim oCommonModel As CommonModel = Nothing
            ' The RetInfo is returned in every case, success or failure. FtpReturnCode tells the
            ' client which one it is.
            Dim ftpConnInfo As RetInfo = New RetInfo

            Try

                oCacheFunc = New CacheFunction
                oCommon = New CommonFunction(Me)
                ' WebClientFunction receives the posted session and terminal IDs together with the
                ' cache object, and the FTP settings below are read from its properties.
                oWebClientFunc = New WebClientFunction(sessionId, terminalId, oCacheFunc)


                ' 使用できるFTP情報を取得する
                ftpConnInfo.FtpServer = oWebClientFunc.FtpServer
                ftpConnInfo.FtpPort = oWebClientFunc.FtpPort
                ftpConnInfo.FtpUserId = oWebClientFunc.FtpUserId
                ftpConnInfo.FtpPassword = oWebClientFunc.FtpPassword
                ftpConnInfo.FtpPassive = oWebClientFunc.FtpPassive
                ftpConnInfo.FtpRetry = oWebClientFunc.FtpRetry
                ftpConnInfo.FtpTimeout = oWebClientFunc.FtpTimeout
                ftpConnInfo.FtpWaitTime = oWebClientFunc.FtpWaitTime

                ' 0 marks success. The Catch overwrites it with RET_FTP_CONN_NG, so a failure in
                ' any step before or after this line reports that code.
                ftpConnInfo.FtpReturnCode = 0

                oCommonModel = New CommonModel

                ' The path lookup runs after the FTP fields are filled. If it throws, the reply
                ' still holds the FTP settings, but with the error return code and empty path
                ' fields.
                Dim fileInfo As AndroidFilePath = oCommonModel.GetSmartPhoneFolderPath(sessionId, terminalId, moduleName, cameraMode, patientId, saveDate, docNo)

                'FTPを作成されているデータのフォルダ・ファイル名（iSMプサイトのマニュアルフォルダまで）
                ftpConnInfo.IISName = fileInfo.IISName    'httpのヘッダー
                ftpConnInfo.ServerFilePath = fileInfo.FilePath    'ファイルパス
                ftpConnInfo.ServerFileName = fileInfo.FileName    'ファイル名
                ftpConnInfo.HttpFilePath = fileInfo.HttpFilePath    'View中のパス
                ftpConnInfo.HttpHeader = fileInfo.HttpHeader    'https等のヘッダー
                ftpConnInfo.SaveDate = fileInfo.SaveDate    '保存した日付


            Catch ex As Exception
                ' The error code is set before logging, so the reply carries it even if the log
                ' write fails.
                ftpConnInfo.FtpReturnCode = WebFunction.CommonConst.RET_FTP_CONN_NG

                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetFtpDataAll", ex.ToString())

            Finally
                ' The cache connection is closed under the posted terminal ID whenever the cache
                ' object was created, even when a later step failed.
                If Not IsNothing(oCacheFunc) Then
                    oCacheFunc.DisConnectCache(terminalId)
                    oCacheFunc = Nothing
                End If

                oCommon = Nothing
                oWebClientFunc = Nothing

                If oCommonModel IsNot Nothing Then oCommonModel = Nothing
                If oLogFileRW IsNot Nothing Then oLogFileRW = Nothing
            End Try

            '戻り値返却
            Return Json(ftpConnInfo)

        End Function

        ''' <summary>
        '''  iSMプはサーバーへ画像をアップロード完了後にCommonConstのAndroidHostNameからパススル―APIへ結果を伝える 
        ''' </summary>
        ''' <param name="terminalId"></param>
        ''' <param name="fileSuccessFlg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function PhotoDataUpload(moduleName As String, cameraMode As String, remoteFilePath As String, patientId As String, serverDataTime As String, _
                                 serverFileName As String, fileSize As String, documentNo As String, DocNameId As String, latitude As String, _
                                 longitude As String, Visit As String, Comment As String, patientName As String, title As String, DepertmentCode As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim responseMessage As String = String.Empty
            ' The session, terminal and user IDs come from the server. The user ID is used only by
            ' the document branch.
            Dim oCommonFunc As CommonFunction = New CommonFunction(Me)

            Dim strSessionId As String = oCommonFunc.SessionId
            Dim strTerminalId As String = oCommonFunc.TerminalId
            Dim strUserId As String = oCommonFunc.UserId
            Try
                ' Calling Equals on a Nothing cameraMode throws, and the outer Catch then leaves
                ' responseMessage as an empty string.
                oLogFileRW.WriteLog(strTerminalId, LogType.DEBUG, "CommonController", "PhotoDataUpload", "開始:" & cameraMode & "," & remoteFilePath & "," & serverFileName)

                ' Dispatch by mode: 0 and 2 store a medical photo, 3 saves a document, and every
                ' other value, including an empty string, stores a patient photo.
                If cameraMode.Equals("0") OrElse cameraMode.Equals("2") Then
                    '問診情報を追加する、文書モードに場合、文書のファイル情報を医療記録_文書テーブルに追加する
                    responseMessage = oCommonModel.SetMedicalPhoto(strSessionId, strTerminalId, moduleName, patientId, serverDataTime, remoteFilePath, serverFileName, fileSize)

                    ' responseMessage is a String compared with the number 0, so VB compares it
                    ' numerically: "0" and "00" both pass, and a non-numeric result throws, which
                    ' the outer Catch logs. Only mode 2 goes on past a successful first step.
                    If responseMessage = 0 AndAlso cameraMode.Equals("2") Then
                        Dim documentInfoList As List(Of String) = Nothing

                        Try
                            ' The nine values go in a fixed order: patient, time, remote path,
                            ' file name, size, document number, latitude, longitude, visit.
                            ' PhotoDataUploadExt appends two more after them, so reordering here
                            ' changes the layout both actions share.
                            documentInfoList = New List(Of String)
                            documentInfoList.Add(patientId)
                            documentInfoList.Add(serverDataTime)
                            documentInfoList.Add(remoteFilePath)
                            documentInfoList.Add(serverFileName)
                            documentInfoList.Add(fileSize)
                            documentInfoList.Add(documentNo)
                            documentInfoList.Add(latitude)
                            documentInfoList.Add(longitude)
                            documentInfoList.Add(Visit)

                            ' If this second step throws, the inner Catch logs it and
                            ' responseMessage keeps the first step's result, so the client still
                            ' receives that step's 0.
                            responseMessage = oCommonModel.SetMedicalImageToMedicalRecord(strSessionId, strTerminalId, moduleName, documentInfoList)

                        Catch ex As Exception
                            oLogFileRW.WriteLog(strTerminalId, LogType.ERR, "CommonController", "PhotoDataUpload", ex.ToString())
                        Finally
                            If Not IsNothing(documentInfoList) Then
                                documentInfoList.Clear()
                                documentInfoList = Nothing
                            End If
                        End Try

                    End If


                ElseIf cameraMode.Equals("3") Then
                    '評価専門Android機能]ユーザ操作ログ設定状況について
                    Dim strYYYYMMDD As String = Now.ToString("yyyyMMdd")
                    ' The date is formatted as yyyyMMdd and the time as HHmm from the server
                    ' clock, so 09:05 becomes 0905.
                    Dim strHHMM As String = Now.ToString("HHmm")
                    'iSMプよりファイルを受信し保存したファイル情報を文書テーブルに追加する
                    responseMessage = oCommonModel.SaveDocAndroid(strSessionId, strTerminalId, strUserId, DocNameId, patientId, patientName, title, strYYYYMMDD, strHHMM, Comment, moduleName, remoteFilePath, documentNo, serverFileName, DepertmentCode)
                Else
                    ' In this branch only the patient, remote path and file name go to the model.
                    responseMessage = oCommonModel.SetPatientPhoto(strSessionId, strTerminalId, moduleName, patientId, remoteFilePath, serverFileName)
                End If


            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminalId, LogType.ERR, "CommonController", "PhotoDataUpload", ex.ToString())
            Finally
                oLogFileRW.WriteLog(strTerminalId, LogType.DEBUG, "CommonController", "PhotoDataUpload", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonFunc Is Nothing Then
                    oCommonFunc = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(responseMessage)

        End Function

        ''' <summary>
        ''' Same dispatch as PhotoDataUpload. The only difference is that mode 2 appends SystemCode
        ''' and SystemSubCode as the tenth and eleventh list entries.
        ''' </summary>
        <HttpPost()> _
        Function PhotoDataUploadExt(moduleName As String, cameraMode As String, remoteFilePath As String, patientId As String, serverDataTime As String, _
                         serverFileName As String, fileSize As String, documentNo As String, DocNameId As String, latitude As String, _
                         longitude As String, Visit As String, Comment As String, patientName As String, title As String, DepertmentCode As String, SystemCode As String, SystemSubCode As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim responseMessage As String = String.Empty
            Dim oCommonFunc As CommonFunction = New CommonFunction(Me)

            Dim strSessionId As String = oCommonFunc.SessionId
            Dim strTerminalId As String = oCommonFunc.TerminalId
            Dim strUserId As String = oCommonFunc.UserId
            Try
                oLogFileRW.WriteLog(strTerminalId, LogType.DEBUG, "CommonController", "PhotoDataUploadExt", "開始:" & cameraMode & "," & remoteFilePath & "," & serverFileName)

                If cameraMode.Equals("0") OrElse cameraMode.Equals("2") Then
                    '問診情報を追加する、文書モードに場合、文書のファイル情報を医療記録_文書テーブルに追加する
                    responseMessage = oCommonModel.SetMedicalPhoto(strSessionId, strTerminalId, moduleName, patientId, serverDataTime, remoteFilePath, serverFileName, fileSize)

                    If responseMessage = 0 AndAlso cameraMode.Equals("2") Then
                        Dim documentInfoList As List(Of String) = Nothing

                        Try
                            documentInfoList = New List(Of String)
                            documentInfoList.Add(patientId)
                            documentInfoList.Add(serverDataTime)
                            documentInfoList.Add(remoteFilePath)
                            documentInfoList.Add(serverFileName)
                            documentInfoList.Add(fileSize)
                            documentInfoList.Add(documentNo)
                            documentInfoList.Add(latitude)
                            documentInfoList.Add(longitude)
                            documentInfoList.Add(Visit)
                            ' Appended after Visit, so the first nine positions match
                            ' PhotoDataUpload's list.
                            documentInfoList.Add(SystemCode)
                            documentInfoList.Add(SystemSubCode)

                            responseMessage = oCommonModel.SetMedicalImageToMedicalRecord(strSessionId, strTerminalId, moduleName, documentInfoList)

                        Catch ex As Exception
                            oLogFileRW.WriteLog(strTerminalId, LogType.ERR, "CommonController", "PhotoDataUploadExt", ex.ToString())
                        Finally
                            If Not IsNothing(documentInfoList) Then
                                documentInfoList.Clear()
                                documentInfoList = Nothing
                            End If
                        End Try

                    End If


                ElseIf cameraMode.Equals("3") Then
                    '評価専門Android機能]ユーザ操作ログ設定状況について
                    Dim strYYYYMMDD As String = Now.ToString("yyyyMMdd")
                    Dim strHHMM As String = Now.ToString("HHmm")
                    'iSMプよりファイルを受信し保存したファイル情報を文書テーブルに追加する
                    responseMessage = oCommonModel.SaveDocAndroid(strSessionId, strTerminalId, strUserId, DocNameId, patientId, patientName, title, strYYYYMMDD, strHHMM, Comment, moduleName, remoteFilePath, documentNo, serverFileName, DepertmentCode)
                Else
                    responseMessage = oCommonModel.SetPatientPhoto(strSessionId, strTerminalId, moduleName, patientId, remoteFilePath, serverFileName)
                End If


            Catch ex As Exception
                ' The error and end entries use the label PhotoDataUpload, while the start entry
                ' uses PhotoDataUploadExt.
                oLogFileRW.WriteLog(strTerminalId, LogType.ERR, "CommonController", "PhotoDataUpload", ex.ToString())
            Finally
                oLogFileRW.WriteLog(strTerminalId, LogType.DEBUG, "CommonController", "PhotoDataUpload", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonFunc Is Nothing Then
                    oCommonFunc = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(responseMessage)

        End Function

        ''' <summary>
        ''' ourseの名前を取得する
        ''' </summary>
        ''' <param name="terminalId">[I] [I] 端末ID</param>
        ''' <param name="sessionId">[I] セッションID</param>
        ''' <param name="moduleName">[I] サブモジュール名</param>
        ''' <param name="patientId">[I] 患者ID</param>
        ''' <returns>GetPostResultModelのリスト</returns>
        ''' <remarks>GetPostResultModelのリスト</remarks>
        <HttpPost()> _
        Function GetPost(terminalId As String, sessionId As String, moduleName As String, startRow As Integer, postClass As String, startDate As String, endDate As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strTerminal As String = terminalId
            ' An empty list is the reply when GetPost throws. startRow, postClass and the date
            ' range pass through unchanged.
            Dim oPostResultModelList As New List(Of PostClassResultModel)

            Try
                'ログ出し
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetPost", "開始")

                '画像リスト取得
                oPostResultModelList = oCommonModel.GetPost(terminalId, sessionId, moduleName, startRow, postClass, startDate, endDate)

            Catch ex As Exception
                'ログ出し
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetPost", ex.ToString)
            Finally
                'ログ出し
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetPost", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If

                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oPostResultModelList)

        End Function

        ''' <summary>
        ''' piEndFlg is optional and defaults to 0. The two mode values arrive as Integers.
        ''' </summary>
        <HttpPost()> _
        Function GetViewCParameter(piSessionId As String, piTerminalId As String, piPatientId As String,
                                   piOrderNo As String, piOrderType As String, piEnforcedDate As String,
                                   piModality As String, piGoGlobalMode As Integer, piNatMode As Integer, Optional piEndFlg As Integer = 0) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oModel As ViewCParameterModel = New ViewCParameterModel

            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetViewCParameter", "開始")

                ' The ten values are forwarded in the action's own order, with the session ID
                ' first.
                oModel = oCommonModel.GetViewCParameter(piSessionId, piTerminalId, piPatientId, piOrderNo,
                                                        piOrderType, piEnforcedDate, piModality, piGoGlobalMode, piNatMode, piEndFlg)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetViewCParameter", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetViewCParameter", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If

                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try


            'JSON形式で返却
            Return Json(oModel)

        End Function

        ''' <summary>
        ''' TargetPostコードを取得する
        ''' </summary>
        ''' <param name="piSessionId">セッションID</param>
        ''' <param name="piModuleName">サブモジュール名</param>
        ''' <param name="piTerminalId">クライアント端末ID</param>
        ''' <param name="piPostIdClass">PostID区分</param>
        ''' <param name="piBaseDate">基準時点</param>
        ''' <returns>TargetPostコード</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Public Function GetTargetPostCode(piSessionId As String, piModuleName As String, piTerminalId As String, piPostIdClass As Integer, piBaseDate As Integer) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strTargetPostId As String = String.Empty

            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetTargetPostCode", "開始")

                ' Argument order is session, module, terminal. postIdClass and baseDate are
                ' Integers, so the client must post the date as a number.
                strTargetPostId = oCommonModel.GetTargetPostCode(piSessionId, piModuleName, piTerminalId, piPostIdClass, piBaseDate)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetTargetPostCode", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetTargetPostCode", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If

                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strTargetPostId)

        End Function

        ''' <summary>
        ''' オーダー発行可能なposであるかチェックする
        ''' </summary>
        ''' <param name="terminalId">端末ID</param>
        ''' <param name="sessionId">セッションID</param>
        ''' <param name="moduleName">サブモジュール名</param>
        ''' <param name="patientId">患者ID</param>
        ''' <returns>0: null処理せず、1: 非null、2: null　-1:データ取得失敗</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function CheckCanMakeOrder(terminalId As String, sessionId As String, moduleName As String, patientId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel
            Dim nResult As Integer
            ' Built once before the Try and reused in both the start and error entries.
            Dim strPara As String = "terminalId=" & terminalId & " sessionId=" & sessionId & " moduleName=" & moduleName & " patientId=" & patientId

            oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "CheckCanMakeOrder", "開始:" & strPara)
            oCommonModel = New CommonModel
            nResult = 1

            Try
                nResult = oCommonModel.CheckCanMakeOrder(terminalId, sessionId, moduleName, patientId)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "CheckCanMakeOrder", "例外発生:" & strPara & "ex=" & ex.ToString)
                ' -2 marks an exception in this action, separate from the model's own codes, which
                ' the summary lists as 0, 1, 2 and -1.
                nResult = -2
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "CheckCanMakeOrder", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(nResult)

        End Function

        ''' <summary>
        ''' アクセスログ書込み
        ''' </summary>
        ''' <param name="piSessionId">セッションID</param>
        ''' <param name="piTerminalId">クライアント端末ID</param>
        ''' <param name="piModuleName">サブモジュール名</param>
        ''' <param name="piParaInfo">アクセスログ情報</param>
        ''' <returns>取得結果（アクセスログ）</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function WriteAccessLog(piSessionId As String, piTerminalId As String, piModuleName As String, piParaInfo As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim oCommonModel As CommonModel
            Dim oApiResultModel As ResultModel
            Dim oAccessLogParaInfo As AccessLogParaInfo
            ' The JSON is parsed before the Try, so malformed or missing piParaInfo makes the
            ' exception leave the action without a log entry. A Nothing string already fails in
            ' GetBytes.
            Dim oSerializer As System.Runtime.Serialization.Json.DataContractJsonSerializer = New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(AccessLogParaInfo))

            oCommonModel = New CommonModel
            oApiResultModel = New ResultModel

            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(piParaInfo))
                ' DataContractJsonSerializer maps JSON names to the data members of
                ' AccessLogParaInfo. Members absent from the JSON keep their default values.
                oAccessLogParaInfo = DirectCast(oSerializer.ReadObject(ms), AccessLogParaInfo)
            End Using

            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "WriteAccessLog", "開始")

                oApiResultModel = oCommonModel.WriteAccessLog(piTerminalId, piSessionId, piModuleName, oAccessLogParaInfo)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "WriteAccessLog", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "WriteAccessLog", "終了")
            End Try

            ' Sends the whole ResultModel, unlike the authentication actions, which send only
            ' Result.
            Return Json(oApiResultModel)
        End Function

        ''' <summary>
        ''' 進捗情報取得
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piModuleName">[I] サブモジュール名</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <returns>取得結果（アクセスログ）</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetProgressImfo(piSessionId As String, piModuleName As String, piTerminalId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim oCommonModel As CommonModel
            Dim oProgressInfo As List(Of String) = New List(Of String)

            oCommonModel = New CommonModel

            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetProgressImfo", "開始")

                oProgressInfo = oCommonModel.GetProgressImfo(piSessionId, piTerminalId, piModuleName)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetProgressImfo", ex.ToString)
                ' Nothing replaces the list on failure, so the reply carries no list at all. This
                ' error is logged at DEBUG level, not ERR.
                oProgressInfo = Nothing
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetProgressImfo", "終了")

                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If

            End Try

            Return Json(oProgressInfo)
        End Function
        ''' <summary>
        ''' Cache接続確認
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piModuleName">[I] サブモジュール名</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <returns>1:OK; 0:NG</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function CheckDBConnect(piSessionId As String, piModuleName As String, piTerminalId As String) As ActionResult
            Dim oCacheFunc As New CacheFunction
            ' Starts at the success code. Either a False from ConnectCache or an exception turns
            ' it into RET_API_EXEC_ERR.
            Dim nResult As Integer = CommonConst.RET_API_NO_ERR

            Try
                ' The connection is opened only to test it, with True as the third argument, and
                ' is closed again in Finally.
                If oCacheFunc.ConnectCache(piSessionId, piTerminalId, True) = False Then
                    nResult = CommonConst.RET_API_EXEC_ERR
                End If

            Catch ex As Exception
                nResult = CommonConst.RET_API_EXEC_ERR
            Finally
                ' Runs even when connecting failed or threw. An exception from DisConnectCache
                ' itself would leave the action.
                oCacheFunc.DisConnectCache(piTerminalId)
                oCacheFunc = Nothing
            End Try

            Return Json(nResult)
        End Function
        ''' <summary>
        ''' Server address取得
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piModuleName">[I] サブモジュール名</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetDBAddress(piSessionId As String, piModuleName As String, piTerminalId As String) As ActionResult
            Dim oXmlFunc As WebFunction.XmlFileFunction = New WebFunction.XmlFileFunction
            Dim strConfigFile As String
            Dim strDBAddress As String = String.Empty

            Try
                ' Outside a request there is no HttpContext, so the application base directory is
                ' used instead of the mapped application path plus bin.
                If System.Web.HttpContext.Current Is Nothing Then
                    strConfigFile = AppDomain.CurrentDomain.BaseDirectory
                Else
                    strConfigFile = System.Web.HttpContext.Current.Server.MapPath(System.Web.HttpContext.Current.Request.ApplicationPath)
                    strConfigFile = IO.Path.Combine(strConfigFile, "bin")
                End If

                ' Goes up two levels and then into WebCommon\Settings. Both starting points land
                ' on the same folder: C:\site\App\bin goes up to C:\site, and a base directory of
                ' C:\site\App\ also gives C:\site, because GetParent first drops the trailing
                ' separator.
                strConfigFile = IO.Path.Combine(IO.Directory.GetParent(IO.Directory.GetParent(strConfigFile).ToString).ToString, "WebCommon\Settings")
                oXmlFunc.FilePath = IO.Path.Combine(strConfigFile, "WebCommon.xml")
                strDBAddress = oXmlFunc.GetStringValue("Connect", "ServerName", "127.0.0.1")

            Catch ex As Exception
                ' Any failure, such as a missing settings file, is answered with an empty string.
                ' Nothing is logged.
                strDBAddress = String.Empty
            Finally

                If Not oXmlFunc Is Nothing Then
                    oXmlFunc = Nothing
                End If

            End Try

            Return Json(strDBAddress)

        End Function

        ''' <summary>
        ''' 機能権限チェック
        ''' </summary>
        ''' <param name="piSessionId">セッションID</param>
        ''' <param name="piModuleName">サブモジュール名</param>
        ''' <param name="piTerminalId">クライアント端末ID</param>
        ''' <param name="piStaffId">権限の対象項目</param>
        ''' <param name="piProgramId">プログラムID</param>
        ''' <param name="piDetailCode">関数名</param>
        ''' <param name="piBaseDate">基準日時</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetFuncRight(piSessionId As String, piModuleName As String, piTerminalId As String, piStaffId As String,
                              piProgramId As String, piDetailCode As String, piBaseDate As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oResult As New ResultModel

            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetFuncRight", "開始")

                ' The seven posted values are forwarded unchanged. The whole ResultModel is sent
                ' back, or the empty one created above if the call throws.
                oResult = oCommonModel.GetFuncRight(piSessionId, piModuleName, piTerminalId, piStaffId, piProgramId, piDetailCode, piBaseDate)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetFuncRight", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetFuncRight", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If

                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oResult)
        End Function

        ''' <summary>
        ''' Cache前日移行日付取得
        ''' </summary>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piModuleName">[I] サブモジュール名</param>
        ''' <param name="piDate">[I] 日付</param>
        ''' <param name="piTime">[I] 時間</param>
        ''' <param name="piPatientID">[I] 患者ID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetInPatientDepartment(piTerminalId As String, piSessionId As String, piModuleName As String,
                                        piDate As String, piTime As String, piPatientID As String) As ActionResult
            Dim oLogFileRW As New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel
            Dim oResult As GeneralReturnDataModel = New GeneralReturnDataModel
            oCommonModel = New CommonModel

            oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetInPatientDepartment", "開始")

            Try
                ' 9999 is turned into an empty time before the lookup. Any other value, including
                ' an empty one, passes unchanged.
                If piTime = "9999" Then
                    piTime = ""
                End If
                oResult = oCommonModel.GetInPatientDepartment(piTerminalId, piSessionId, piModuleName, piDate, piTime, piPatientID)
                ' Both success and failure return from inside the Try, so Finally writes the end
                ' entry after the reply has been built.
                Return Json(oResult)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetInPatientDepartment", ex.ToString)
                ' The exception text becomes an error message, and ErrorHandle 99 marks it as an
                ' exception result. The rest of the model stays empty.
                oResult.MessageInfo = oCommonModel.GetExceptionErrorMessage(piSessionId, piTerminalId, ex.ToString)
                oResult.MessageInfo.ErrorHandle = 99
                Return Json(oResult)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetInPatientDepartment", "終了")

                oLogFileRW = Nothing
            End Try
        End Function

        <HttpPost()> _
        Function AutoOutcomeDisease(piPatientId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim nResult As Integer = 0

            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)

            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId

            Try
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "AutoOutcomeDisease", "開始")

                ' The literal CommonController is passed in the module-name position, because this
                ' action receives no module name from the client.
                nResult = oCommonModel.AutoOutcomeDisease(strSession, "CommonController", strTerminal, piPatientId)

            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "AutoOutcomeDisease", ex.ToString)
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "AutoOutcomeDisease", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If

                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If

                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If

            End Try

            Return Json(nResult)
        End Function

        ''' <summary>
        ''' 環境設定QA用アドレス情報取得
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="piModuleName">[I] サブモジュール名</param>
        ''' <param name="piNatMode">[I] 医療保険情報取得モード</param>
        ''' <returns>HTTPアドレス</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetHttpAddress(piSessionId As String, piTerminalId As String, piModuleName As String, piNatMode As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = String.Empty
            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetHttpAddress", "開始")

                ' The session ID comes first, then terminal, module and mode. An empty string is
                ' the reply when this call throws.
                strResult = oCommonModel.GetHttpAddress(piSessionId, piTerminalId, piModuleName, piNatMode)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetHttpAddress", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetHttpAddress", "終了")

            End Try
            Return Json(strResult)
        End Function

#End Region

#Region "Flutter UI通信関数"

        <HttpPost()> _
        Function CheckConnect() As String
            ' Assigning True to a function that returns String yields the text True. Because the
            ' return type is not an ActionResult, MVC writes it as plain content rather than JSON.
            CheckConnect = True
        End Function

        ''' <summary>
        ''' 環境設定の設定値を取得する。
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] 端末ID</param>
        ''' <param name="piItemList">[I] 環境設定項目</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetEnvironmentSetupDataList(piTerminalId As String, piSessionId As String, piItemList As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim itemList As List(Of EnviromentSetupItemData)
            Dim oCommonModel As CommonModel = New CommonModel
            ' Nothing is the reply when the model throws.
            Dim oResultModel As EnviromentSetupDataModel = Nothing

            Dim objSerializer As System.Runtime.Serialization.Json.DataContractJsonSerializer = New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(List(Of EnviromentSetupItemData)))

            ' Parsed before the Try, so malformed JSON in piItemList leaves the action as an
            ' unlogged exception.
            Using ms As System.IO.MemoryStream = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(piItemList))
                itemList = DirectCast(objSerializer.ReadObject(ms), List(Of EnviromentSetupItemData))
            End Using

            Try
                ' get enviroment setup data
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetEnvironmentSetupDataList", "開始 LoginSid=" & piSessionId & " TerminalId=" & piTerminalId)

                oResultModel = oCommonModel.GetEnvironmentSetupDataList(piTerminalId, piSessionId, itemList)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetEnvironmentSetupDataList", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetEnvironmentSetupDataList", "終了LoginSid=" & piSessionId & " TerminalId=" & piTerminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oResultModel)
        End Function

        ''' <summary>
        ''' アプリケーション名を戻す
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] 端末ID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetApplicationName(piSessionId As String, piTerminalId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim resultList As List(Of String)
            Dim strPackageVersion As String
            Dim oXmlFileRW As WebFunction.XmlFileFunction = New WebFunction.XmlFileFunction
            ' Name and version, each "" until read; a blank follows them.
            resultList = New List(Of String) From {"", ""}


            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetApplicationName", "開始 LoginSid=" & piSessionId & " TerminalId=" & piTerminalId)
                ' Created inside the Try, so a failure while constructing the model is logged and
                ' answered with an empty list.
                Dim oCommonModel As New CommonModel
                ' get enviroment setup data
                strPackageVersion = oCommonModel.GetEnvironmentSetupAllData(piTerminalId, piSessionId, "Cm", "Package", "Version", "Version")
                ' A Nothing result makes Length throw, and the Catch turns that into an empty
                ' list.
                If strPackageVersion.Length > 0 Then
                    '「Cm@Package@Version@Version」の設定値：タブ区切りの２列
                    If strPackageVersion.Split(ControlChars.Tab).Length = 5 Then
                        'アプリケーション名
                        Dim appName As String = strPackageVersion.Split(ControlChars.Tab)(0)
                        ' Only a value that splits into exactly five tab-separated parts is used.
                        ' For App<tab>1.2<tab><tab><tab> the reply is App, 1.2 and a blank. With
                        ' four or six parts, both entries stay empty.
                        Dim appVersion As String = strPackageVersion.Split(ControlChars.Tab)(1)
                        If appName.Length > 0 Then
                            resultList(0) = appName
                        End If
                        If appVersion.Length > 0 Then
                            resultList(1) = appVersion
                        End If
                    End If
                End If
                ' The blank third entry is inserted after the value is read, so a call that does
                ' not throw always replies with three strings.
                resultList.Insert(2, "")

            Catch ex As Exception
                ' A new empty list replaces the partly filled one, so on error the client gets
                ' zero entries rather than three.
                resultList = New List(Of String)
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetApplicationName", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetApplicationName", "終了 LoginSid=" & piSessionId & " TerminalId=" & piTerminalId)

                If oXmlFileRW IsNot Nothing Then oXmlFileRW = Nothing
                If oLogFileRW IsNot Nothing Then oLogFileRW = Nothing
            End Try

            Return Json(resultList)
        End Function
        ''' <summary>
        ''' 患者分類を取得する
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="piModuleName">[I] サブモジュール名</param>
        ''' <param name="piPatientId">[I] 患者ID</param>
        ''' <param name="piConvExc">[I] 未定義はコンバーテッェクス</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetPatientClass(terminalId As String, sessionId As String, moduleName As String, patientId As String, convExc As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction

            Dim oCommonModel As CommonModel = Nothing
            Dim strResult As String = String.Empty

            Try

                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetPatientClass",
                        "開始 patientId=" & patientId & " convExc=" & convExc)
                oCommonModel = New CommonModel
                ' strResult is passed to the model as an argument. When the model returns False,
                ' anything it left there is discarded and an empty string is sent.
                If Not oCommonModel.GetPatientClass(terminalId, sessionId, moduleName, patientId, convExc, strResult) Then
                    strResult = String.Empty
                End If

            Catch ex As Exception
                ' The entry holds both ToString and Message, so the message text appears twice in
                ' one log line.
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetPatientClass", ex.ToString + " " + ex.Message)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetPatientClass", "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)


                If Not IsNothing(oLogFileRW) Then
                    oLogFileRW = Nothing
                End If

                If Not IsNothing(oCommonModel) Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)

        End Function

        ''' <summary>
        ''' Has no HttpPost attribute, unlike UnLockPatientData, so any HTTP verb routed here
        ''' reaches it.
        ''' </summary>
        Function LockPatientData(piParameterList As String()) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction

            Dim oCommonModel As CommonModel = Nothing
            Dim strResult As String = String.Empty

            'Set session id, module name, terminal id and patient id to parameter list
            Dim sessionId As String = piParameterList(0)
            Dim moduleName As String = piParameterList(1)
            Dim terminalId As String = piParameterList(2)
            Dim facilityId As String = piParameterList(3)
            ' The patient ID is at index 6, so the array needs at least seven entries. These reads
            ' run before the Try, so a shorter array throws out of the action unlogged.
            Dim patientId As String = piParameterList(6)

            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "LockPatientData",
                                    "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId & "patientId=" + patientId)
                oCommonModel = New CommonModel

                ' The whole parameter array goes to the model. The named locals above serve only
                ' the log entries.
                strResult = oCommonModel.LockPatientData(piParameterList)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "LockPatientData",
                                        ex.ToString + " " + ex.Message)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "LockPatientData",
                                                    "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not IsNothing(oLogFileRW) Then
                    oLogFileRW = Nothing
                End If

                If Not IsNothing(oCommonModel) Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)

        End Function

        ''' <summary>
        ''' Also has no HttpPost attribute. The array needs at least four entries, because index 3
        ''' is read before the Try.
        ''' </summary>
        Function LockMultiPatientData(piParameterList As String(), piIdKeyList As String(), piPatientIdList As String()) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction

            Dim oCommonModel As CommonModel = Nothing
            Dim strResult As String = String.Empty

            'Set session id, module name, terminal id and patient id to parameter list
            Dim sessionId As String = piParameterList(0)
            Dim moduleName As String = piParameterList(1)
            Dim terminalId As String = piParameterList(2)
            ' The ID keys and the patient IDs arrive as two separate arrays beside the parameter
            ' array, and all three are forwarded untouched.
            Dim facilityId As String = piParameterList(3)

            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "LockMultiPatientData",
                                    "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId)
                oCommonModel = New CommonModel

                ' The reply is the model's string. It is empty when the call throws.
                strResult = oCommonModel.LockMultiPatientData(piParameterList, piIdKeyList, piPatientIdList)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "LockMultiPatientData",
                                        ex.ToString + " " + ex.Message)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "LockMultiPatientData",
                                                    "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not IsNothing(oLogFileRW) Then
                    oLogFileRW = Nothing
                End If

                If Not IsNothing(oCommonModel) Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)

        End Function

        ''' <summary>
        ''' 患者別ロックの解除する
        ''' </summary>
        ''' <param name="piParameterList"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function UnLockPatientData(piParameterList As String()) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction

            Dim oCommonModel As CommonModel = Nothing
            Dim strResult As String = String.Empty

            'Set session id, module name, terminal id and patient id to parameter list
            Dim sessionId As String = piParameterList(0)
            Dim moduleName As String = piParameterList(1)
            Dim terminalId As String = piParameterList(2)
            Dim facilityId As String = piParameterList(3)
            ' The same index-6 patient read as LockPatientData, so the lock and unlock calls must
            ' share one array layout.
            Dim patientId As String = piParameterList(6)

            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "UnLockPatientData",
                                    "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId & "patientId=" + patientId)
                oCommonModel = New CommonModel

                strResult = oCommonModel.UnLockPatientData(piParameterList)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "UnLockPatientData",
                                        ex.ToString + " " + ex.Message)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "UnLockPatientData",
                                                    "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not IsNothing(oLogFileRW) Then
                    oLogFileRW = Nothing
                End If

                If Not IsNothing(oCommonModel) Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)

        End Function

        ''' <summary>
        ''' Like LockMultiPatientData, this has no HttpPost attribute and needs at least four
        ''' parameter entries.
        ''' </summary>
        Function UnLockMultiPatientData(piParameterList As String(), piIdKeyList As String(), piPatientIdList As String()) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction

            Dim oCommonModel As CommonModel = Nothing
            Dim strResult As String = String.Empty

            'Set session id, module name, terminal id and patient id to parameter list
            Dim sessionId As String = piParameterList(0)
            Dim moduleName As String = piParameterList(1)
            Dim terminalId As String = piParameterList(2)
            Dim facilityId As String = piParameterList(3)

            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "UnLockMultiPatientData",
                                    "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId)
                oCommonModel = New CommonModel

                strResult = oCommonModel.UnLockMultiPatientData(piParameterList, piIdKeyList, piPatientIdList)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "UnLockMultiPatientData",
                                        ex.ToString + " " + ex.Message)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "UnLockMultiPatientData",
                                                    "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not IsNothing(oLogFileRW) Then
                    oLogFileRW = Nothing
                End If

                If Not IsNothing(oCommonModel) Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)

        End Function

        ''' <summary>
        ''' コンバーテシックス情報を取得する
        ''' </summary>
        ''' <param name="piParameterList"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetConversionId(piParameterList As String()) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction

            Dim oCommonModel As CommonModel = Nothing
            Dim strResult As String = String.Empty

            'Set session id, module name, terminal id and patient id to parameter list
            Dim sessionId As String = piParameterList(0)
            Dim moduleName As String = piParameterList(1)
            Dim terminalId As String = piParameterList(2)
            Dim facilityId As String = piParameterList(3)
            ' Here the patient ID is read from index 4, not 6 as in the lock actions, so this
            ' array needs only five entries.
            Dim patientId As String = piParameterList(4)

            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetConversionId",
                                    "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId & "patientId=" + patientId)
                oCommonModel = New CommonModel

                strResult = oCommonModel.GetConversionId(piParameterList)

            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetConversionId",
                                        ex.ToString + " " + ex.Message)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetConversionId",
                                                    "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not IsNothing(oLogFileRW) Then
                    oLogFileRW = Nothing
                End If

                If Not IsNothing(oCommonModel) Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)

        End Function

        ''' <summary>
        ''' 西暦を和暦,D-And型に変換する
        ''' </summary>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piModuleName">[I] サブモジュール名</param>
        ''' <param name="piUserId">[I] ログインユーザーID</param>
        ''' <param name="piSeireki">[I] 西暦日時</param>
        ''' <param name="piConvertType">[I] "1"：和暦に変換する、"2"：年号無しD-And型に変換する</param>
        ''' <returns>和暦</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function ConvertWareki(piTerminalId As String, piSessionId As String, piModuleName As String, piUserId As String, piSeireki As String, piConvertType As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = String.Empty

            Try

                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "ConvertWareki",
                        "開始 LoginSid=" & piSessionId & " TerminalId=" & piTerminalId)

                ' piConvertType is forwarded as the string 1 or 2 given in the summary, without
                ' parsing. The reply is empty if the conversion throws.
                strResult = oCommonModel.ConvertWareki(piTerminalId, piSessionId, piModuleName, piUserId, piSeireki, piConvertType)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "ConvertWareki",
                            ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "ConvertWareki",
                        "終了LoginSid=" & piSessionId & " TerminalId=" & piTerminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)
        End Function

        ''' <summary>
        ''' 画面レイアウト情報をまとめて操作する
        ''' </summary>
        ''' <param name="piTerminalId"></param>
        ''' <param name="piSsessionId"></param>
        ''' <param name="piProgramId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function SaveScreenLayoutList(piTerminalId As String, piSsessionId As String, piProgramId As String, piLstLayoutModel As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim nRetValue As Integer = 0
            ' Replaced by the parsed list below. It is set to Nothing in Finally once the model
            ' has used it.
            Dim lstLayoutModel As List(Of LayOutModel)
            Dim objSerializer As System.Runtime.Serialization.Json.DataContractJsonSerializer = New System.Runtime.Serialization.Json.DataContractJsonSerializer(GetType(List(Of LayOutModel)))
            lstLayoutModel = New List(Of LayOutModel)

            Try
                ' Parsing runs inside the Try here, so bad JSON is logged and answered with 0,
                ' unlike the actions that parse before their Try.
                Using ms As System.IO.MemoryStream = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(piLstLayoutModel))
                    lstLayoutModel = DirectCast(objSerializer.ReadObject(ms), List(Of LayOutModel))
                End Using

                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "SaveScreenLayoutList",
                                        "開始 : prgId = " & piProgramId)

                ' The list is saved under the posted terminal, session and program ID in one model
                ' call.
                nRetValue = oCommonModel.SetLayoutList(piTerminalId, piSsessionId, piProgramId, lstLayoutModel)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "SaveScreenLayoutList", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "SaveScreenLayoutList",
                                       "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
                objSerializer = Nothing
                lstLayoutModel = Nothing
            End Try

            Return Json(nRetValue)
        End Function

        ''' <summary>
        ''' ドキュメント登録用の問題番号リストを取得する
        ''' </summary>
        ''' <param name="piParameterList">[S] 0.sessionId    1.moduleName    2.terminalId    3.facilityId    4.patientId
        ''' 5.dispNoticeFlg 6.strCategoryCode 7.strProblemCode</param>
        ''' <returns>問題番号リスト情報モデル</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetProblemNoListForDocument(piParameterList() As String) As ActionResult
            Dim oCommonModel As New CommonModel
            Dim oLogFileRW As New LogFileFunction
            Dim sessionId As String = piParameterList(0)
            Dim moduleName As String = piParameterList(1)
            Dim terminalId As String = piParameterList(2)
            Dim facilityId As String = piParameterList(3)
            Dim patientId As String = piParameterList(4)
            ' Index 5 is read as the category code and index 6 as the problem code. The seven
            ' values are passed one by one rather than as the array.
            Dim strCategoryCode As String = piParameterList(5)
            Dim strProblemCode As String = piParameterList(6)
            Dim oResultModel As New ProblemDispNoListModel

            Try
                'ログ出し
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetProblemNoListForDocument", "開始")

                oResultModel = oCommonModel.GetProblemNoListForDocument(sessionId, moduleName, terminalId, facilityId, patientId, strCategoryCode, strProblemCode)
            Catch ex As Exception
                'ログ出し
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetProblemNoListForDocument", "[例外発生]" + ex.ToString)
            Finally
                'ログ出し
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetProblemNoListForDocument", "終了")

                If Not oLogFileRW Is Nothing Then oLogFileRW = Nothing
                If Not oCommonModel Is Nothing Then oCommonModel = Nothing
            End Try

            Return Json(oResultModel)
        End Function
        ''' <summary>
        ''' 西暦を和暦,D-And型に変換する
        ''' </summary>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piWareki">[I] 和暦</param>
        ''' <param name="piConvertType">[I] "0"：8桁（西暦）に変換する、"1"：10桁（和暦）に変換する、"2"：18桁（西暦）に変換する</param>
        ''' <returns>8桁/10桁/18桁に変換しタイムスタンプ（西暦）情報</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function ConvertSeirkei(piTerminalId As String, piSessionId As String, piWareki As String, piConvertType As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = String.Empty

            Try

                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "ConvertSeirkei",
                        "開始 LoginSid=" & piSessionId & " TerminalId=" & piTerminalId)

                ' piConvertType selects an 8-, 10- or 18-character result according to the
                ' summary. An empty string is the reply on failure.
                strResult = oCommonModel.ConvertSeirkei(piTerminalId, piSessionId, piWareki, piConvertType)

            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "ConvertSeirkei",
                            ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "ConvertSeirkei",
                        "終了LoginSid=" & piSessionId & " TerminalId=" & piTerminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)
        End Function
        '**************************************
        ''' <summary>
        ''' 入院時詳細情報を取得する
        ''' </summary>
        ''' <param name="piPatientId">患者情報</param>
        ''' <param name="piTargetDate">対象日時</param>
        ''' <returns>取得結果（入院時詳細モデル）</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function getAdmissiondata(piPatientId As String, piTargetDate As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId
            ' Starts as Nothing, so a thrown exception leaves no result object in the reply.
            Dim oResult As AdmissionDateTime = Nothing

            Try
                'アクセスログの出力
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetAdmissiondata", "開始 : SessionId = " & strSession)
                oResult = oCommonModel.GetAdmissiondata(strTerminal, strSession, piPatientId, piTargetDate)
            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetAdmissiondata", ex.ToString)
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetAdmissiondata", "終了")
                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oResult)
        End Function
        ''' <summary>
        ''' マイプロフィール表示項目を作成する
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="piModuleName">[I] サブモジュール名</param>
        ''' <param name="piUserId">[I] ユーザーID</param>
        ''' <param name="piUniqueCode">[I] ユニークコード</param>
        ''' <param name="piTargetDate">[I] 対象日時</param>
        ''' <param name="piProfileClass">[I] プロファイル区分</param>
        ''' <param name="piItemIdList">[I] アイテムリスト</param>
        ''' <returns>更新結果</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function MakeMyProfileDispItem(piSessionId As String, piTerminalId As String, piModuleName As String, piUserId As String, piUniqueCode As String, piTargetDate As String, piProfileClass As String, piItemIdList As String()) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oResult As ResultModel = New ResultModel


            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "MakeMyProfileDispItem", "開始 piSessionId=" & piSessionId & " piTerminalId=" & piTerminalId)
                ' The IDs come from the post, and the item ID array is forwarded whole.
                oResult = oCommonModel.MakeMyProfileDispItem(piSessionId, piTerminalId, piModuleName, piUserId, piUniqueCode, piTargetDate, piProfileClass, piItemIdList)
            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "MakeMyProfileDispItem", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "MakeMyProfileDispItem", "終了")
                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oResult)
        End Function
        ''' <summary>
        ''' 施設全部取得する
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piModuleName">[I] サブモジュール名</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <returns>取得結果（Problemlist情報）</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function ImGetAllFacility(piSessionId As String, piModuleName As String, piTerminalId As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oFacilityList As List(Of String) = New List(Of String)
            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetAllFacility", "開始 : SessionId = " & piSessionId)
                ' Only the session and terminal reach the model. The entries here use the label
                ' GetAllFacility.
                oFacilityList = oCommonModel.ImGetAllFacility(piSessionId, piTerminalId)
            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetAllFacility", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetAllFacility", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oFacilityList)
        End Function

#End Region

#Region "Flutter その他関数"

        ''' <summary>
        ''' SetFlutterCommonDataを取得する
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="piParaInfo">[I] piParaInfo</param>
        ''' <returns>取得結果（カレンダー情報）</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function SetFlutterCommonData(piSessionId As String, piTerminalId As String, piParaInfo As List(Of String)) As ActionResult
            Dim oCommonModel As CommonModel = New CommonModel
            Dim nReturn As Integer = 0

            ' No Try or logging here. An exception from the model propagates to MVC, and otherwise
            ' the model's return value is the reply.
            nReturn = oCommonModel.SetFlutterCommonData(piSessionId, piTerminalId, piParaInfo)

            Return Json(nReturn)
        End Function
        ''' <summary>
        ''' GetFlutterCommonDataを取得する
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="piParaInfo">[I] piParaInfo</param>
        ''' <returns>取得結果（カレンダー情報）</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetFlutterCommonData(piSessionId As String, piTerminalId As String, piParaInfo As List(Of String)) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim lstResult As List(Of String) = New List(Of String)

            Try
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetFlutterCommonData", "開始 : SessionId = " & piSessionId)
                ' An empty list is the reply when the read throws.
                lstResult = oCommonModel.GetFlutterCommonData(piSessionId, piTerminalId, piParaInfo)
            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetFlutterCommonData", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetFlutterCommonData", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(lstResult)
        End Function
        ''' <summary>
        ''' setFlutterMapDataを取得する
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="key">[I] key</param>
        ''' <param name="value">[I] value</param>
        ''' <returns>取得結果（カレンダー情報）</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function setFlutterMapData(piSessionId As String, piTerminalId As String, key As String, value As String) As ActionResult
            Dim oCommonModel As CommonModel = New CommonModel
            Dim nReturn As Integer = 0

            ' Like SetFlutterCommonData, this has no Try or logging, and the reply is the model's
            ' return value.
            nReturn = oCommonModel.setFlutterMapData(piSessionId, piTerminalId, key, value)

            Return Json(nReturn)
        End Function
        ''' <summary>
        ''' GetFlutterMapDataを取得する
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="key">[I] key</param>
        ''' <returns>取得結果（カレンダー情報）</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetFlutterMapData(piSessionId As String, piTerminalId As String, key As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = String.Empty

            Try
                ' The entries here use the label GetFlutterCommonData, not GetFlutterMapData.
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetFlutterCommonData", "開始 : SessionId = " & piSessionId)
                strResult = oCommonModel.GetFlutterMapData(piSessionId, piTerminalId, key)
            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "GetFlutterCommonData", ex.ToString)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "GetFlutterCommonData", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(strResult)
        End Function

#End Region

#Region "電子処方箋"

        <HttpPost()> _
        Function PrintElecPrescription(piSessionId As String, piModuleName As String, piPatientId As String, piOrderNo As String, piStartClass As String, piUpdateType As String, piBootClass As String, piTerminalId As String, piUserId As String, piTerminalIp As String, piPrintID As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim oResult As SendPrescriptionResultModel = New SendPrescriptionResultModel
            Dim strLogPara As String = ""

            Try
                ' Built inside the Try, so a failure while building the string is logged like a
                ' model error.
                strLogPara = "PatientId=" & piPatientId & " SessionId=" & piSessionId & " ModuleName=" & piModuleName & " TerminalId=" & piTerminalId & " UserId=" & piUserId & " TerminalIp=" & piTerminalIp
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "PrintElecPrescription", "開始 : " & strLogPara)
                ' The model takes the patient ID first and the session ID second, which differs
                ' from this action's own parameter order.
                oResult = oCommonModel.PrintElecPrescription(piPatientId, piSessionId, piModuleName, piOrderNo, piStartClass, piUpdateType, piBootClass, piTerminalId, piUserId, piTerminalIp, piPrintID)
            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "PrintElecPrescription", ex.ToString())
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "PrintElecPrescription", "終了")

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try

            Return Json(oResult)
        End Function
        ''' <summary>
        ''' 指示情報から印刷フラグを更新する
        ''' </summary>
        ''' <param name="piSessionId">セッションID</param>
        ''' <param name="piTerminalId">クライアント端末ID</param>
        ''' <param name="piModuleName">サブモジュール名称</param>
        ''' <param name="piUserId">ユーザーID</param>
        ''' <param name="piOrderNo">指示番号</param>
        ''' <param name="piPrintId">印刷済フラグ</param>
        ''' <param name="piOtherInfo">その他情報</param>
        ''' <returns>適用結果</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function UpdateOrderPrintFlg(piSessionId As String, piTerminalId As String, piModuleName As String,
                                    piUserId As String, piOrderNo As String, piPrintId As String, piOtherInfo As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim oCommonModel As CommonModel = New CommonModel
            Dim nReturn As Integer = 0
            ' The start entry is written before the Try, so a failure in this log write leaves the
            ' action unhandled.
            oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "UpdateOrderPrintFlg",
                                   "開始")
            Try
                nReturn = oCommonModel.UpdateOrderPrintFlg(piSessionId, piTerminalId, piModuleName, piUserId,
                                                           piOrderNo, piPrintId, piOtherInfo)
            Catch ex As Exception
                oLogFileRW.WriteLog(piTerminalId, LogType.ERR, "CommonController", "UpdateOrderPrintFlg", ex.ToString)
                ' nReturn is still 0 here, because the assignment did not complete.
                Return Json(nReturn)
            Finally
                oLogFileRW.WriteLog(piTerminalId, LogType.DEBUG, "CommonController", "UpdateOrderPrintFlg", "終了")

                oLogFileRW = Nothing
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try
            Return Json(nReturn)
        End Function

        ''' <summary>
        ''' Has no HttpPost attribute. Only the session, terminal and order number reach the model.
        ''' </summary>
        Function GetElecPreIssueFormData(sessionId As String, terminalId As String, deviceType As String, userId As String, orderNo As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommonModel As CommonModel = New CommonModel
            Dim strResult As String = ""
            Try
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetElecPreIssueFormData", "開始 LoginSid=" & sessionId & " TerminalId=" & terminalId)
                ' The session ID comes first in this call. An empty string is the reply on
                ' failure.
                strResult = oCommonModel.GetElecPreIssueFormData(sessionId, terminalId, orderNo)
            Catch ex As Exception
                oLogFileRW.WriteLog(terminalId, LogType.ERR, "CommonController", "GetElecPreIssueFormData", ex.ToString)
            Finally
                oLogFileRW.WriteLog(terminalId, LogType.DEBUG, "CommonController", "GetElecPreIssueFormData", "終了LoginSid=" & sessionId & " TerminalId=" & terminalId)

                If Not oLogFileRW Is Nothing Then
                    oLogFileRW = Nothing
                End If
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
            End Try
            Return Json(strResult)
        End Function

#End Region

#Region "現在時間取得"
        ''' <summary>
        ''' 現在時間取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function GetNowDate() As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            Dim oCommon As WebFunction.CommonFunction = New WebFunction.CommonFunction(Me)
            Dim strSession As String = oCommon.SessionId
            Dim strTerminal As String = oCommon.TerminalId
            Dim oNowDateTimeModel As New NowDateTimeModel()

            oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetNowDate", "開始")
            Try
                ' Server time formatted as yyyyMMdd and HHmm, so 14:05 gives 1405. Now is read
                ' once for the date and once for the time.
                oNowDateTimeModel.NowDateTime.NowDate = Now.ToString("yyyyMMdd")
                oNowDateTimeModel.NowDateTime.NowTime = Now.ToString("HHmm")
                Return Json(oNowDateTimeModel)
            Catch ex As Exception
                oLogFileRW.WriteLog(strTerminal, LogType.ERR, "CommonController", "GetNowDate", ex.ToString())
                ' This model is created only on the error path, to build the exception message.
                ' ErrorHandle 99 marks the reply as an exception result.
                Dim oCommonModel As New CommonModel
                oNowDateTimeModel.MessageInfo = oCommonModel.GetExceptionErrorMessage(strSession, strTerminal, ex.ToString)
                oNowDateTimeModel.MessageInfo.ErrorHandle = 99
                If Not oCommonModel Is Nothing Then
                    oCommonModel = Nothing
                End If
                If Not oCommon Is Nothing Then
                    oCommon = Nothing
                End If
                Return Json(oNowDateTimeModel)
            Finally
                oLogFileRW.WriteLog(strTerminal, LogType.DEBUG, "CommonController", "GetNowDate", "終了")

                oLogFileRW = Nothing
            End Try
        End Function

#End Region

#Region "Debug"
        ''' <summary>
        ''' iPhonehihiとカメラ用
        ''' </summary>
        ''' <param name="piSessionId">[I] セッションID</param>
        ''' <param name="piTerminalId">[I] クライアント端末ID</param>
        ''' <param name="piMsg">[I] ログ内容</param>
        ''' <returns>正常終了:1</returns>
        ''' <remarks></remarks>
        <HttpPost()> _
        Function DebugLog(piSessionId As String, piTerminalId As String, piMsg As String) As ActionResult
            Dim oLogFileRW As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
            ' The reply is the string 1 whether or not the write succeeded, because the empty
            ' Catch swallows logging failures.
            Dim retValue As String = "1"

            Try
                ' Written at INFO level, unlike WriteDebugLog, which uses DEBUG for client text.
                oLogFileRW.WriteLog(piTerminalId, LogType.INFO, "CommonController", "DebugLog", piMsg)
            Catch ex As Exception
            Finally
                oLogFileRW = Nothing
            End Try
            Return Json(retValue)
        End Function
#End Region

    End Class
End Namespace
