Imports System.Web.Mvc
Imports WebFunction

Namespace Controllers
    ''' <summary>
    ''' Two kinds of action live here. The page actions copy the first two query-string values into
    ''' ViewData and render their view. The JSON actions share one shape: build a LogFileFunction, a
    ''' CommonFunction for the session and terminal IDs, and a model. They then call one model
    ''' method inside Try, write start, error and end entries, and return Json. An exception from
    ''' the model call is logged and not rethrown. Because Json is called without
    ''' JsonRequestBehavior.AllowGet, MVC refuses to serve these results to GET requests, so clients
    ''' must POST.
    ''' </summary>
    Public Class MessageEntryController
        Inherits System.Web.Mvc.Controller

        '
        'メッセージ入力
        '
        Function MessageEntry() As ActionResult
            'クエリー文字列がある場合、保存する
            '(メッセージテンプレートから実行された場合はテンプレートコード、ステータス)
            If Request.QueryString.Count > 0 Then
                ' Both start empty rather than Nothing, so the later getData <> "" checks treat a
                ' missing second value the same as an empty one.
                Dim getVal As String = String.Empty
                Dim getData As String = String.Empty

                ' Values are taken by position, not by key name. For example, ?a=X&b=Y gives
                ' getVal = "X" and getData = "Y", and ?b=Y&a=X swaps them. The order the caller
                ' builds the URL in therefore matters.
                If Not Request.QueryString.Item(0) Is Nothing Then
                    getVal = Request.QueryString.Item(0)
                End If
                ' Count is checked first because indexing past the end of the collection throws.
                ' With a single parameter getData stays empty, and the decoding branches below are
                ' skipped.
                If Request.QueryString.Count > 1 AndAlso Not Request.QueryString.Item(1) Is Nothing Then
                    getData = Request.QueryString.Item(1)
                End If

                ' The raw, still-encoded pair is handed to the view so it can pass both values on
                ' unchanged.
                ViewData("Qval") = getVal  'val値
                ViewData("Qdata") = getData 'クエリ値
                'クエリ文字列をハッシュテーブルに格納
                Dim htQueryString As Hashtable = New Hashtable
                ' Defaults to the web mode, so a request without a second value ends with
                ' MobileMode = 0.
                Dim strDeviceType As String = CMModeType.WebCm
                ' Decoding needs both values, so it only runs when the second one is present.
                If getData <> "" Then
                    'クエリー文字列の中に端末IDがあった場合SessionIdとセットで返す。
                    Dim comModel As CommonModel = New CommonModel
                    'クエリー文字列を取得する
                    htQueryString = comModel.GetDcryptQueryString(getVal, getData)
                    ' Only the device type is used from this first decode; the terminal and
                    ' session IDs are read from a second decode further down.
                    strDeviceType = htQueryString("DeviceType").ToString()
                    If Not comModel Is Nothing Then
                        comModel = Nothing
                    End If
                End If
                ' The table is emptied and dropped here, which is why the terminal and session IDs
                ' must come from htResult below rather than from htQueryString.
                If Not htQueryString Is Nothing Then
                    'ハッシュテーブルをクリア
                    htQueryString.Clear()
                    htQueryString = Nothing
                End If
                'モバイル画面レイアウト設定の場合
                If strDeviceType = CMModeType.smp OrElse strDeviceType = CMModeType.imp Then
                    ViewData("MobileMode") = 1
                Else
                    ViewData("MobileMode") = 0
                End If
                ' Always 0 on this path; the else branch sets the same value, so the view can rely
                ' on the key existing.
                ViewData("expirationDate") = 0 ' ログインの時チェック)
                ' 制限開始日を条件に加えるかどうか
                Dim objLogFile As New LogFileFunction
                Dim objCommon As New CommonModel
                Dim setUp As String = String.Empty
                ' Decodes the same pair again to get the IDs. Without a second value an empty
                ' Hashtable is used, and its indexer returns Nothing for absent keys. So
                ' strTerminalId and strLoginSId become Nothing instead of throwing.
                Dim htResult As Hashtable = If(getData <> "", objCommon.GetDcryptQueryString(getVal, getData), New Hashtable)
                Dim strTerminalId As String = htResult("TerminalId")
                Dim strLoginSId As String = htResult("LoginSId")
                ' If the setting lookup throws, the error is logged under the terminal ID and
                ' LimitStartDateDispFlg is never written. The view then renders without that key,
                ' while MobileMode and expirationDate are already set.
                Try
                    ' 環境設定マスタより、制限開始日を条件に加えるかどうかを判定するためのユーザIDリスト取得処理
                    setUp = objCommon.GetEnvironmentSetupData(strTerminalId, strLoginSId, "Cm", "MessageEntry", "Settings",
                                                            "LimitStartDateDispFlg", 1)
                    ' An empty setting is normalised to "0"; any other returned string, such as
                    ' "1", is passed to the view as is.
                    If setUp = "" Then
                        ViewData("LimitStartDateDispFlg") = "0"
                    Else
                        ViewData("LimitStartDateDispFlg") = setUp
                    End If
                Catch ex As Exception
                    ' エラーの場合はログ書き込みを行う
                    objLogFile.WriteLog(strTerminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "MessageEntry", ex.ToString)
                Finally
                    ' Setting the locals to Nothing only drops these references; it runs whether
                    ' or not the lookup failed.
                    If Not objLogFile Is Nothing Then
                        objLogFile = Nothing
                    End If
                    If Not objCommon Is Nothing Then
                        objCommon = Nothing
                    End If
                End Try
            Else
                ' Without any query string only MobileMode and expirationDate are set. Qval, Qdata
                ' and LimitStartDateDispFlg are absent from ViewData, so the view must tolerate
                ' their absence.
                ViewData("MobileMode") = 0
                ViewData("expirationDate") = 0 ' ログインの時チェック)
            End If
            ' Renders the view matching the action name, using whatever ViewData keys the branches
            ' above set.
            Return View()
        End Function

        '
        'メッセージ設定
        '
        Function MessageEntrySettings() As ActionResult
            ' Set before the query-string check, so it is present even when no parameters are
            ' passed.
            ViewData("expirationDate") = 0 ' ログインの時チェック)

            'クエリー文字列がある場合、保存する
            '(メッセージテンプレートから実行された場合はテンプレートコード、ステータス)
            If Request.QueryString.Count > 0 Then
                Dim getVal As String = String.Empty
                Dim getData As String = String.Empty

                ' Positional read: the first parameter becomes Qval whatever its key name is.
                If Not Request.QueryString.Item(0) Is Nothing Then
                    getVal = Request.QueryString.Item(0)
                End If
                ' The Count guard prevents an out-of-range index when only one parameter is
                ' supplied; Qdata then stays empty.
                If Request.QueryString.Count > 1 AndAlso Not Request.QueryString.Item(1) Is Nothing Then
                    getData = Request.QueryString.Item(1)
                End If

                ViewData("Qval") = getVal  'val値
                ViewData("Qdata") = getData 'クエリ値
            End If
            Return View()
        End Function

        '
        'メッセージ宛先
        '
        Function MessageDestination() As ActionResult
            'クエリー文字列がある場合、保存する
            '(メッセージテンプレートから実行された場合はテンプレートコード、ステータス)
            If Request.QueryString.Count > 0 Then
                ' Same positional copy as the other page actions, but no expirationDate or
                ' MobileMode is set for this view.
                Dim getVal As String = String.Empty
                Dim getData As String = String.Empty

                ' Item(0) is taken as the val value regardless of its key name.
                If Not Request.QueryString.Item(0) Is Nothing Then
                    getVal = Request.QueryString.Item(0)
                End If
                ' A missing second parameter leaves Qdata as an empty string rather than absent.
                If Request.QueryString.Count > 1 AndAlso Not Request.QueryString.Item(1) Is Nothing Then
                    getData = Request.QueryString.Item(1)
                End If

                ViewData("Qval") = getVal  'val値
                ViewData("Qdata") = getData 'クエリ値
            End If

            Return View()
        End Function

        '
        'メッセージ添付
        '
        Function MessageAppend() As ActionResult

            'クエリー文字列がある場合、保存する
            '(メッセージテンプレートから実行された場合はテンプレートコード、ステータス)
            If Request.QueryString.Count > 0 Then
                ' Same positional copy; with no query string, neither Qval nor Qdata exists in
                ' ViewData.
                Dim getVal As String = String.Empty
                Dim getData As String = String.Empty

                ' The first query value is stored as Qval.
                If Not Request.QueryString.Item(0) Is Nothing Then
                    getVal = Request.QueryString.Item(0)
                End If
                ' The second value is read only when at least two parameters exist.
                If Request.QueryString.Count > 1 AndAlso Not Request.QueryString.Item(1) Is Nothing Then
                    getData = Request.QueryString.Item(1)
                End If

                ViewData("Qval") = getVal  'val値
                ViewData("Qdata") = getData 'クエリ値
            End If

            Return View()
        End Function
        '
        '関連患者
        '
        Function MessagePatientRelated() As ActionResult
            'クエリー文字列がある場合、保存する
            '(メッセージテンプレートから実行された場合はテンプレートコード、ステータス)
            If Request.QueryString.Count > 0 Then
                ' Same positional copy as the other page actions; only Qval and Qdata are set.
                Dim getVal As String = String.Empty
                Dim getData As String = String.Empty

                ' The first query value becomes Qval.
                If Not Request.QueryString.Item(0) Is Nothing Then
                    getVal = Request.QueryString.Item(0)
                End If
                ' Guarded read of the second value, which becomes Qdata.
                If Request.QueryString.Count > 1 AndAlso Not Request.QueryString.Item(1) Is Nothing Then
                    getData = Request.QueryString.Item(1)
                End If

                ViewData("Qval") = getVal  'val値
                ViewData("Qdata") = getData 'クエリ値
            End If

            Return View()
        End Function

        ''' <summary>
        ''' 相対日付依頼処理
        ''' </summary>
        ''' <returns>処理結果</returns>
        ''' <remarks></remarks>
        Function GetRelativeDateList() As ActionResult

            '相対日付依頼データクラス
            Dim result As List(Of RelativeDateResultModel)

            'ログ
            Dim logger As New LogFileFunction

            ' Built outside the Try, so a failure while constructing it or reading its IDs is not
            ' caught or logged here and reaches MVC's own error handling.
            Dim commonFunction As New CommonFunction(Me)

            ' The session and terminal IDs come from the CommonFunction built around this
            ' controller and are passed first to every model call.
            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            ' On success the model's list is serialized. If the model throws, result is never
            ' assigned and stays Nothing; JsonResult writes no body for Nothing, so the client
            ' gets an empty response.
            Try
                ' The start entry here pairs with the end entry in Finally, so each call leaves
                ' both trace lines even when an error entry sits between them.
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetRelativeDateList", "開始")

                'モデルクラスの処理を呼び出し
                result = model.GetRelativeDateList(terminalId, sessionId)

            Catch ex As Exception

                ' The full exception text is logged, and the exception is swallowed rather than
                ' rethrown.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetRelativeDateList", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetRelativeDateList", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function

        ''' <summary>
        ''' メッセージスタンプ設定取得処理
        ''' </summary>
        ''' <param name="stampId">スタンプID</param>
        ''' <param name="importance">重要度</param>
        ''' <param name="subject">件名</param>
        ''' <param name="bodyText">本文</param>
        ''' <param name="relativeDateCode">相対日付コード</param>
        ''' <param name="relativeDate">相対日付</param>
        ''' <param name="readRequestFlg">開封確認要求フラグ</param>
        ''' <param name="processInfo">処理情報</param>
        ''' <param name="stampCategory">スタンプカテゴリ</param>
        ''' <param name="parentId">親ID</param>
        ''' <param name="stampManageName">スタンプ管理名</param>
        ''' <param name="detailName">詳細名</param>
        ''' <returns>処理結果</returns>
        ''' <remarks></remarks>
        Function SetMessageStampData(stampId As String, importance As Integer, subject As String, bodyText As String,
                                     relativeDateCode As String, relativeDate As Integer, readRequestFlg As Integer,
                                     processInfo As String, stampCategory As String, parentId As String,
                                     stampManageName As String, detailName As String) As ActionResult

            'メッセージスタンプ設定取得処理データクラス
            Dim result As String

            'ログ
            Dim logger As New LogFileFunction

            ' The IDs are resolved before the Try, as in every JSON action here.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            ' importance, relativeDate and readRequestFlg are non-nullable Integers, so MVC's
            ' binder rejects a request missing them before this body runs. The twelve values are
            ' forwarded in declaration order after the two IDs.
            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "SetMessageStampData", "開始")

                'モデルクラスの処理を呼び出し
                result = model.SetMessageStampData(terminalId, sessionId, stampId, importance, subject, bodyText, relativeDateCode, relativeDate,
                                                   readRequestFlg, processInfo, stampCategory, parentId, stampManageName, detailName)

            Catch ex As Exception

                ' On failure result stays Nothing, so an empty body is returned instead of the
                ' model's string.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "SetMessageStampData", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "SetMessageStampData", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)

        End Function
        ''' <summary>
        ''' Unlike its neighbours, this action uses CommonModel rather than CmMessageModel. It
        ''' passes two empty strings for the model's last two arguments, so callers cannot set them
        ''' from here.
        ''' </summary>
        Function GetPost(moduleName As String, startRow As Integer, postClass As String) As ActionResult
            Dim result As List(Of PostClassResultModel)

            'ログ
            Dim logger As New LogFileFunction

            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CommonModel

            ' startRow must bind as an Integer; moduleName and postClass may arrive as Nothing and
            ' are forwarded as received.
            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetPost", "開始")

                'モデルクラスの処理を呼び出し
                result = model.GetPost(terminalId, sessionId, moduleName, startRow, postClass, String.Empty, String.Empty)

            Catch ex As Exception

                ' A failed lookup is logged, and result is left as Nothing.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetPost", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetPost", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function

        ''' <summary>
        ''' 患者診療記録一覧取得処理
        ''' </summary>
        ''' <param name="moduleName">モジュール名</param>
        ''' <param name="startRow">開始行</param>
        ''' <param name="patientId">患者ID</param>
        ''' <param name="startDate">開始日</param>
        ''' <param name="endDate">終了日</param>
        ''' <param name="activityType">活動履歴種類</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetPatientMedicalDataList(moduleName As String, startRow As Integer, patientId As String, startDate As Integer, endDate As Integer, activityType As Integer) As ActionResult

            '依頼メッセージ情報クラス
            Dim result As List(Of PatientMedicalDataListResultModel)

            'ログ
            Dim logger As New LogFileFunction

            ' startDate, endDate and activityType are bound as Integers, so the client must send
            ' numeric values. The model receives them unchanged, after moduleName, startRow and
            ' patientId.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            ' The list returned by the model is serialized as is; no filtering or paging happens
            ' in the controller.
            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetPatientMedicalDataList", "開始")

                'モデルクラスの処理を呼び出し
                result = model.GetPatientMedicalDataList(terminalId, sessionId, moduleName, startRow, patientId, startDate, endDate, activityType)

            Catch ex As Exception

                ' The exception is recorded against the terminal ID, and the response body is
                ' empty.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetPatientMedicalDataList", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetPatientMedicalDataList", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function

        ''' <summary>
        ''' 指定店スタンプ取得処理
        ''' </summary>
        ''' <param name="messageNo">メッセージNo</param>
        ''' <returns>処理結果</returns>
        ''' <remarks></remarks>
        Function GetTargetMessageSendData(messageNo As String) As ActionResult

            'メッセージ一覧クラス
            Dim result As MessageSendDataResultModel

            'ログ
            Dim logger As New LogFileFunction

            ' Resolves the IDs for the single-record lookup keyed by messageNo.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            ' messageNo is passed as a string without validation; an empty or missing value is
            ' left for the model to handle.
            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetTargetMessageSendData", "開始")

                'モデルクラスの処理を呼び出し
                result = model.GetTargetMessageSendData(terminalId, sessionId, messageNo)

            Catch ex As Exception

                ' On error result is Nothing, so no JSON body is written.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetTargetMessageSendData", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetTargetMessageSendData", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function


        ''' <summary>
        ''' メッセージ送信更新処理
        ''' </summary>
        ''' <param name="messageNo"></param>
        ''' <param name="patientId"></param>
        ''' <param name="importance"></param>
        ''' <param name="subject"></param>
        ''' <param name="bodyText"></param>
        ''' <param name="relativeDateCode"></param>
        ''' <param name="relativeDate"></param>
        ''' <param name="readRequestFlg"></param>
        ''' <param name="addressInfo"></param>
        ''' <param name="processInfo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function SetMessageSendData(messageNo As String, patientId As String, importance As String, subject As String, bodyText As String,
                                     relativeDateCode As String, relativeDate As String, readRequestFlg As String,
                                     addressInfo As String, processInfo As String, inputUserId As String, draftFlg As String, limitStartDate As String) As ActionResult

            'メッセージスタンプ設定取得処理データクラス
            Dim result As String

            'ログ
            Dim logger As New LogFileFunction

            ' Every parameter here is a String, so missing form fields bind as Nothing instead of
            ' failing binding as the Integer parameters of SetMessageStampData do. inputUserId,
            ' draftFlg and limitStartDate are forwarded after processInfo.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            ' The model's returned string is sent back to the client as JSON.
            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "SetMessageSendData", "開始")

                'モデルクラスの処理を呼び出し
                result = model.SetMessageSendData(terminalId, sessionId, messageNo, patientId, importance, subject, bodyText, relativeDateCode, relativeDate,
                                                   readRequestFlg, addressInfo, processInfo, inputUserId, draftFlg, limitStartDate)

            Catch ex As Exception

                ' A thrown error leaves result unassigned, so the client receives an empty
                ' response.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "SetMessageSendData", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "SetMessageSendData", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)

        End Function

        ''' <summary>
        ''' 指定メッセージスタンプデータ作成
        ''' </summary>
        ''' <param name="stampId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTargetMessageStampData(stampId As String) As ActionResult
            'ログ
            Dim logger As New LogFileFunction

            ' Same ID resolution as the other JSON actions.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            ' Unlike the other lookups, result starts as a new empty model. When the model call
            ' throws, that empty object is serialized, so the client gets an object with default
            ' fields rather than an empty body.
            Dim result As New MessageStampDataResultModel

            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetTargetMessageStampData", "開始")

                'モデルクラスの処理を呼び出し
                result = model.GetTargetMessageStampData(terminalId, sessionId, stampId)

            Catch ex As Exception

                ' The initial empty model survives this path and is what gets returned.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetTargetMessageStampData", ex.ToString())

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetTargetMessageStampData", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try
            'データをJSonで返す
            Return Json(result)
        End Function


        ''' <summary>
        ''' ステータス選択一覧取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetMessageProcessStampDataList(stampId As String) As ActionResult
            'メッセージスタンプ設定取得処理データクラス
            Dim result As List(Of MessageProcessStampDataResultModel)

            'ログ
            Dim logger As New LogFileFunction

            ' Resolves the IDs for the status list keyed by stampId.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            ' A successful call returns the model's list unchanged as JSON.
            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetMessageProcessStampDataList", "開始")

                'モデルクラスの処理を呼び出し
                result = model.GetMessageProcessStampDataList(terminalId, sessionId, stampId)

            Catch ex As Exception

                ' On error result stays Nothing, so the body is empty.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetMessageProcessStampDataList", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetMessageProcessStampDataList", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function

        ''' <summary>
        ''' 返信完了フラグが"0"の場合、更新処理
        ''' </summary>
        ''' <param name="messageNo">メッセージNo</param>
        ''' <param name="replyFlg">返信完了フラグ</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function UpdateReplyFlg(messageNo As String, replyFlg As Integer) As ActionResult

            'ログ
            Dim logger As New LogFileFunction

            ' The IDs are read before the Try; replyFlg must bind as an Integer.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            '処理件数
            Dim iRet As Integer

            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "UpdateReplyFlg", "開始")

                '処理件数を取得
                iRet = model.UpdateReplyFlg(terminalId, sessionId, messageNo, replyFlg)

            Catch ex As Exception

                ' The swallowed exception is only visible in the error log.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "UpdateReplyFlg", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "UpdateReplyFlg", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(iRet)

        End Function

        ''' <summary>
        ''' Same pattern as UpdateReplyFlg, with forwardSrcNo passed through as the last argument.
        ''' </summary>
        Function UpdateForwardFlg(messageNo As String, forwardFlg As Integer, forwardSrcNo As String) As ActionResult

            'ログ
            Dim logger As New LogFileFunction

            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            '処理件数
            Dim iRet As Integer

            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "UpdateForwardFlg", "開始")

                '処理件数を取得
                iRet = model.UpdateForwardFlg(terminalId, sessionId, messageNo, forwardFlg, forwardSrcNo)

            Catch ex As Exception

                ' Error entries are tagged UpdateForwardFlg under the caller's terminal ID.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "UpdateForwardFlg", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "UpdateForwardFlg", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(iRet)
        End Function

        ''' <summary>
        ''' Returns the model's list for messageNo serialized as JSON, not a count, despite sharing
        ''' the update actions' structure.
        ''' </summary>
        Function GetMessageProcessDataList(messageNo As String) As ActionResult

            'ログ
            Dim logger As New LogFileFunction

            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            Dim result As List(Of MessageProcessDataResultModel)

            ' On failure result stays Nothing, and an empty body is returned.
            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetMessageProcessDataList", "開始")

                '処理件数を取得
                result = model.GetMessageProcessDataList(terminalId, sessionId, messageNo)

            Catch ex As Exception

                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetMessageProcessDataList", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetMessageProcessDataList", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function

        ''' <summary>
        ''' メッセージワーク読込
        ''' </summary>
        ''' <param name="messageNo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetTargetWkMessageData(ByVal messageNo As String) As ActionResult

            'メッセージ一覧クラス
            Dim result As WkMessageSendDataResultModel

            'ログ
            Dim logger As New LogFileFunction

            ' Resolves the IDs used to read the work-table copy of the message.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            ' Only messageNo is forwarded; the model decides what an unknown number yields.
            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetTargetWkMessageData", "開始")

                'モデルクラスの処理を呼び出し
                result = model.GetTargetWkMessageData(terminalId, sessionId, messageNo)

            Catch ex As Exception

                ' A logged exception leaves result as Nothing, and the client gets no body.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetTargetWkMessageData", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetTargetWkMessageData", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function

        ''' <summary>
        ''' 発信・下書更新
        ''' </summary>
        ''' <param name="messageNo"></param>
        ''' <param name="patientId"></param>
        ''' <param name="importance"></param>
        ''' <param name="subject"></param>
        ''' <param name="bodyText"></param>
        ''' <param name="relativeDateCode"></param>
        ''' <param name="relativeDate"></param>
        ''' <param name="readRequestFlg"></param>
        ''' <param name="addressInfo"></param>
        ''' <param name="processInfo"></param>
        ''' <param name="departmentCode"></param>
        ''' <param name="enforcedInfoUserId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function SetWkMessageSendData(messageNo As String, patientId As String, importance As String, subject As String, bodyText As String,
                                     relativeDateCode As String, relativeDate As String, readRequestFlg As String,
                                     addressInfo As String, processInfo As String, departmentCode As String, enforcedInfoUserId As String) As ActionResult

            'メッセージスタンプ設定取得処理データクラス
            Dim result As String

            'ログ
            Dim logger As New LogFileFunction

            ' Same ID resolution as SetMessageSendData, but departmentCode and enforcedInfoUserId
            ' replace that action's last three arguments.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            ' Trace and error entries here are tagged SetMessageSendData rather than
            ' SetWkMessageSendData, so log searches for this action must use that tag.
            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "SetMessageSendData", "開始")

                'モデルクラスの処理を呼び出し
                result = model.SetWkMessageSendData(terminalId, sessionId, messageNo, patientId, importance, subject, bodyText, relativeDateCode, relativeDate,
                                                   readRequestFlg, addressInfo, processInfo, departmentCode, enforcedInfoUserId)

            Catch ex As Exception

                ' On error result is Nothing, and the response body is empty.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "SetMessageSendData", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "SetMessageSendData", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function

        ''' <summary>
        ''' メッセージワーク物理削除
        ''' </summary>
        ''' <param name="messageNo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function DeleteWkMessageSendData(ByVal messageNo As String) As ActionResult
            'メッセージスタンプ設定取得処理データクラス
            Dim result As String

            'ログ
            Dim logger As New LogFileFunction

            ' Resolves the IDs for the work-table delete keyed by messageNo.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            Try
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "DeleteWkMessageSendData", "開始")

                ' The model's returned string is forwarded to the client unchanged.
                result = model.DeleteWkMessageSendData(terminalId, sessionId, messageNo)

            Catch ex As Exception

                ' The exception is logged and swallowed; the client receives an empty body.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "DeleteWkMessageSendData", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "DeleteWkMessageSendData", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function

        ''' <summary>
        ''' 指定メッセージDB取得
        ''' </summary>
        ''' <param name="messageNo">メッセージNo</param>
        ''' <returns>処理結果</returns>
        ''' <remarks></remarks>
        Function GetTargetMessageData(messageNo As String) As ActionResult

            'メッセージ一覧クラス
            Dim result As MessageSendDataListResultModel

            'ログ
            Dim logger As New LogFileFunction

            ' Resolves the IDs for the message lookup keyed by messageNo.
            Dim commonFunction As New CommonFunction(Me)

            Dim sessionId As String = commonFunction.SessionId

            Dim terminalId As String = commonFunction.TerminalId

            Dim model As New CmMessageModel

            Try
                ' Entries are tagged GetTargetMessageSendData, the same tag that action uses, so
                ' the two actions' log lines share one name.
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetTargetMessageSendData", "開始")

                'モデルクラスの処理を呼び出し
                result = model.GetTargetMessageData(terminalId, sessionId, messageNo)

            Catch ex As Exception

                ' On failure result stays Nothing, and no JSON body is written.
                logger.WriteLog(terminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetTargetMessageSendData", ex.ToString)

            Finally
                logger.WriteLog(terminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetTargetMessageSendData", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not commonFunction Is Nothing Then
                    commonFunction = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If
            End Try

            'データをJSonで返す
            Return Json(result)
        End Function

        ''' <summary>
        ''' Takes the terminal and session IDs as request parameters instead of building a
        ''' CommonFunction, so it works without the controller-derived IDs. Every log entry is
        ''' written under the caller-supplied piTerminalId.
        ''' </summary>
        Function GetDocInfoExternal(piTerminalId As String, piSessionId As String, piModuleName As String, piDocNo As String) As ActionResult

            Dim result As DocInfoExternal

            Dim logger As New LogFileFunction
            Dim model As New CmMessageModel

            ' The four parameters are forwarded to the model in the same order they are received.
            Try
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetDocInfoExternal", "開始")

                result = model.GetDocInfoExternal(piTerminalId, piSessionId, piModuleName, piDocNo)

            Catch ex As Exception
                ' When the model throws, result stays Nothing and the client receives an empty
                ' response.
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "MessageEntryController", "GetDocInfoExternal", ex.ToString)

            Finally
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.TRACE, "MessageEntryController", "GetDocInfoExternal", "終了")

                If Not logger Is Nothing Then
                    logger = Nothing
                End If

                If Not model Is Nothing Then
                    model = Nothing
                End If

            End Try

            'データをJSonで返す
            Return Json(result)

        End Function
    End Class
End Namespace
