' Wraps calls to server-side classes reached through a per-session cache connection: environment
' settings, a login check, patient base data, print way and print journal, application-server
' change, context menus and screen layouts. Most functions follow the same order: connect with the
' session and terminal IDs, obtain a static class or result set from the connection's Factory,
' call it late-bound, then in Finally release what was obtained and disconnect by terminal ID.
' Exceptions inside the Try blocks are caught and either logged through LogFileFunction or written
' into the returned model, so callers get a default or error-bearing result. No state is kept
' between calls; each function opens its own connection and creates its own logger.
Imports WebFunction
Partial Public Class CommonModel

    ''' <summary>
    ''' 環境設定データを取得
    ''' </summary>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piLstEnviromentSetupItemData">環境設定項目リスト</param>
    ''' <returns>環境設定データ</returns>
    Public Function GetEnvironmentSetupDataList(ByVal piTerminalId As String,
                                                ByVal piSessionId As String,
                                                ByVal piLstEnviromentSetupItemData As List(Of EnviromentSetupItemData)) As EnviromentSetupDataModel
        Dim returnValue As New EnviromentSetupDataModel
        ' The list is created before any return, so callers get a non-null EnviromentSetupList
        ' even when the connection fails or a lookup throws.
        returnValue.EnviromentSetupList = New List(Of EnviromentSetupItemData)
        Dim LogFunc As LogFileFunction = New LogFileFunction
        Dim objFact As Object = New Object
        Dim wkCacheObject As New CacheFunction
        ' On connection failure the helper's error handle is copied and the function returns
        ' before the Try, so no release or disconnect is attempted on this path.
        If Not wkCacheObject.ConnectCache(piSessionId, piTerminalId) Then      'CacheObject取得（セッションID指定）
            returnValue.MessageInfo.ErrMsgInfo.Message = "Cache接続に失敗しました。"
            returnValue.MessageInfo.ErrorHandle = wkCacheObject.ErrorHandle
            Return returnValue     'キャッシュオブジェクトを取得できなかったときは、処理終了
        End If
        Try
            ' Mst.EnvironmentSetup is obtained as a static class object; because objFact is typed
            ' Object, the call below is late-bound and resolved at run time.
            objFact = wkCacheObject.Factory.Static("Mst.EnvironmentSetup")
            ' Each requested item is looked up by its five key fields, its setValue filled from
            ' the reply, and the item appended in input order. If a lookup throws, items already
            ' processed stay in the list and the rest are skipped.
            For Each item As EnviromentSetupItemData In piLstEnviromentSetupItemData
                item.setValue = objFact.GetEnvironmentSetupData(item.subId, item.processId, item.sectionId, item.itemId, item.valueNumber)
                returnValue.EnviromentSetupList.Add(item)
            Next
        Catch ex As Exception
            LogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetEnvironmentSetupDataList", ex.ToString)
            returnValue.MessageInfo.ErrMsgInfo.Message = ex.ToString
            ' 99 marks an unexpected exception; the full exception text goes into the message as
            ' well as the log.
            returnValue.MessageInfo.ErrorHandle = 99
        Finally
            ' Runs whether the loop finished or threw; if Static itself failed, ReleaseObject
            ' receives the plain Object created at declaration.
            wkCacheObject.ReleaseObject(objFact)
            wkCacheObject.DisConnectCache(piTerminalId) 'CacheObject解放
            If Not LogFunc Is Nothing Then
                LogFunc = Nothing
            End If
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' ログインチェック
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    Public Function CheckLogin(terminalId As String, sessionId As String) As LoginCheckResultModel
        Dim ret = New LoginCheckResultModel()
        Dim CacheObject As CacheFunction = New CacheFunction

        Try
            ' Defaults describe a no-error message with a single OK button. ErrMsgInfo is built
            ' before connecting so the Catch below can write into Message.
            With ret
                .ErrorHandle = ErrorHandle.NoError
                .ErrMsgInfo = New MessageInfo()
                .ErrMsgInfo.MsgId = String.Empty
                .ErrMsgInfo.Message = String.Empty
                .ErrMsgInfo.FontSize = MessageInfo.FontSizeType.Normal
                .ErrMsgInfo.FontColor = MessageInfo.FontColorType.Black
                .ErrMsgInfo.Icon = MessageInfo.IconType.None
                .ErrMsgInfo.BottonCount = 1
                .ErrMsgInfo.BottonCaption = New String() {"OK"}
                .ErrMsgInfo.MessageType = MessageInfo.MsgType.Normal
                .ErrMsgInfo.BottonFocus = 1
            End With

            ' Cache Object取得（セッションID指定）
            If Not CacheObject.ConnectCache(sessionId, terminalId, True) Then
                'キャッシュオブジェクトを取得できなかったときは、処理終了
                With ret
                    ' On failure the helper's error handle and message replace the defaults. The
                    ' Return still passes through Finally, so DisConnectCache runs on this path
                    ' too.
                    .ErrorHandle = CacheObject.ErrorHandle
                    .ErrMsgInfo = CacheObject.ErrorMessageInfo
                End With
                Return ret
            End If
        Catch ex As Exception
            ret.ErrMsgInfo.Message = ex.ToString
            ret.ErrorHandle = 99
        Finally
            ' Runs on every exit, including the early Return and the exception path; the check
            ' passes exactly when a session-bound connection could be opened.
            CacheObject.DisConnectCache(terminalId)
        End Try
        Return ret
    End Function

#Region "Changed"
    ''' <summary>
    ''' 患者基本情報を取得
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <returns>患者基本情報</returns>
    ''' <remarks></remarks>
    Public Function GetPatientBaseInfo(ByVal piSessionId As String,
                                       ByVal piTerminalId As String,
                                       ByVal piPatientId As String,
                                       Optional ByVal piNatMode As String = "0",
                                       Optional ByVal piBaseDate As String = "") As PatientBaseInfoResultModel
        Dim returnValue As New PatientBaseInfoResultModel
        Dim LogFunc As LogFileFunction = New LogFileFunction
        ' Every field starts empty and RetState starts as ERR; only a complete parse below
        ' switches it to OK, so callers should test RetState before trusting the fields.
        With returnValue
            .PatientId = piPatientId
            .PatientKanaName = String.Empty
            .PatientKanjiName = String.Empty
            .KaretAge = String.Empty
            .Age = String.Empty
            .KarteBirthDay = String.Empty
            .BirthDay = String.Empty
            .Sex = String.Empty
            .PatientPhoto = String.Empty
            .KarteAboType = String.Empty
            .AboType = String.Empty
            .RhType = String.Empty
            .KarteBloodType = String.Empty
            .BloodType = String.Empty
            .OtherBloodType = String.Empty
            .KarteBloodTypeClass = String.Empty
            .BloodTypeClass = String.Empty
            .OtherBloodTypeClass = String.Empty
            .RetState = "ERR"
        End With
        Dim wkCacheObject As New CacheFunction
        ' A failed connection returns the ERR defaults without logging.
        If Not wkCacheObject.ConnectCache(piSessionId, piTerminalId, True) Then      'CacheObject取得（セッションID指定）
            Return returnValue     'キャッシュオブジェクトを取得できなかったときは、処理終了
        End If
        Dim objFact As Object = New Object
        Dim objLib As New CacheActiveX.Syslist
        Dim getData As String
        Try
            wkCacheObject.ReleaseObject(objLib)
            objLib = New CacheActiveX.Syslist
            objFact = wkCacheObject.Factory.Static("Pp.Library")
            '患者状態取得
            If piNatMode Is Nothing OrElse piNatMode.Length = 0 Then
                piNatMode = "0"
            End If
            getData = objFact.GetPatientBaseInfo(piPatientId, CInt(piNatMode), piBaseDate)
            ' An empty reply leaves the ERR defaults in place; a Nothing reply makes Length throw,
            ' which is caught the same way.
            If getData.Length > 0 Then
                ' The reply is one tab-separated record read by position, index 0 for the kana
                ' name through 16 for the other blood-type class, so at least 17 fields are
                ' needed. With only 5 fields, for example, list(5) throws after indexes 0 to 4 are
                ' copied, leaving those fields filled but RetState still ERR.
                Dim list = getData.Split(vbTab)
                With returnValue
                    .PatientKanaName = list(0)
                    .PatientKanjiName = list(1)
                    .KaretAge = list(2)
                    .Age = list(3)
                    .KarteBirthDay = list(4)
                    .BirthDay = list(5)
                    .Sex = list(6)
                    .PatientPhoto = list(7)
                    .KarteAboType = list(8)
                    .AboType = list(9)
                    .RhType = list(10)
                    .KarteBloodType = list(11)
                    .BloodType = list(12)
                    .OtherBloodType = list(13)
                    .KarteBloodTypeClass = list(14)
                    .BloodTypeClass = list(15)
                    .OtherBloodTypeClass = list(16)
                    .RetState = "OK"
                End With
            End If
        Catch ex As Exception
            ' The exception is only logged; the caller sees it as RetState ERR with whatever
            ' fields were set before it.
            LogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetPatientInfo", ex.ToString)
        Finally
            wkCacheObject.ReleaseObject(objFact)
            wkCacheObject.ReleaseObject(objLib)
            wkCacheObject.DisConnectCache(piTerminalId) 'CacheObject解放
            If Not LogFunc Is Nothing Then
                LogFunc = Nothing
            End If
        End Try
        Return returnValue
    End Function
#End Region

    ''' <summary>
    ''' カルテから納品書に出力
    ''' </summary>
    ''' <param name="LoginSid"></param>
    ''' <param name="TerminalId"></param>
    ''' <param name="DeviceType"></param>
    ''' <param name="UserId"></param>
    ''' <param name="ApsrvNow"></param>
    ''' <param name="PrintId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPrintWay(ByVal LoginSid As String, ByVal TerminalId As String, ByVal DeviceType As String, ByVal UserId As String, ByVal ApsrvNow As String, ByVal PrintId As String) As Integer
        Dim LogFunc As LogFileFunction = New LogFileFunction
        Dim objWay As Object
        ' 0 is returned when the connection fails or the call throws, as well as when the server
        ' itself returns 0.
        Dim getValue As Integer = 0
        ' Cache Object取得（セッションID指定）
        Dim CacheObject As CacheFunction = New CacheFunction
        If Not CacheObject.ConnectCache(LoginSid, TerminalId, True) Then
            'キャッシュオブジェクトを取得できなかったときは、処理終了
            Return getValue
        End If
        objWay = New Object

        Try
            ' Mst.PrinterSettings is called late-bound with the device type converted by CInt; a
            ' non-numeric DeviceType throws there and is caught and logged, leaving 0.
            objWay = CacheObject.Factory.Static("Mst.PrinterSettings")

            '取得
            getValue = objWay.GetPrintWay(CInt(DeviceType), PrintId)

        Catch ex As Exception
            LogFunc.WriteLog(TerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetPrintWay", ex.ToString)
        Finally
            CacheObject.ReleaseObject(objWay)
            ' Cache Object解放
            CacheObject.DisConnectCache(TerminalId)
            If Not LogFunc Is Nothing Then
                LogFunc = Nothing
            End If
        End Try
        Return getValue
    End Function
    ''' <summary>
    ''' カルテから納品書に出力
    ''' </summary>
    ''' <param name="LoginSid"></param>
    ''' <param name="TerminalId"></param>
    ''' <param name="DeviceType"></param>
    ''' <param name="UserId"></param>
    ''' <param name="ApsrvNow"></param>
    ''' <param name="PrintId"></param>
    ''' <returns></returns>
    ''' <remarks>セットされた印刷履歴情報のVB電文配列を保存（Jqueryから）</remarks>
    Public Function SaveTpPrintCommonJnl(ByVal LoginSid As String, ByVal TerminalId As String, ByVal DeviceType As String, ByVal UserId As String, ByVal ApsrvNow As String, ByVal PrintId As String, ByVal PrintKey As String, ByVal PrintPara As String) As Integer
        Dim LogFunc As LogFileFunction = New LogFileFunction
        Dim objJnl As Object
        ' The result is whatever SaveJnlData returns; 0 also stands for a failed connection or a
        ' caught exception.
        Dim getValue As Integer = 0
        ' Cache Object取得（セッションID指定）
        Dim CacheObject As CacheFunction = New CacheFunction
        If Not CacheObject.ConnectCache(LoginSid, TerminalId, True) Then
            'キャッシュオブジェクトを取得できなかったときは、処理終了
            Return getValue
        End If
        objJnl = New Object

        Try
            ' Session, print ID, print key, terminal, user and parameter string are passed
            ' positionally to SaveJnlData, so their order must match that server method's
            ' arguments.
            objJnl = CacheObject.Factory.Static("Tp.CommonPrintJnl")

            '取得
            getValue = objJnl.SaveJnlData(LoginSid, PrintId, PrintKey, TerminalId, UserId, PrintPara)

        Catch ex As Exception
            LogFunc.WriteLog(TerminalId, LogFileFunction.LogType.ERR, "CommonModel", "SaveTpPrintCommonJnl", ex.ToString)
        Finally
            CacheObject.ReleaseObject(objJnl)
            ' Cache Object解放
            CacheObject.DisConnectCache(TerminalId)
            If Not LogFunc Is Nothing Then
                LogFunc = Nothing
            End If
        End Try
        Return getValue
    End Function

    ''' <summary>
    ''' APサーバ変更処理
    ''' </summary>
    ''' <param name="LoginSid">セッションID</param>
    ''' <param name="TerminalId">端末ID</param>
    ''' <param name="APServerAddress">APサーバアドレス</param>
    Public Function ChangeAPServer(LoginSid As String, TerminalId As String, APServerAddress As String) As ProcessingResultModel
        ' Same no-error defaults as CheckLogin; ErrMsgInfo exists before anything can throw, so
        ' the Catch can write into it.
        Dim ret = New ProcessingResultModel()
        Dim CacheObject As CacheFunction = New CacheFunction

        Try
            With ret
                .ErrorHandle = ErrorHandle.NoError
                .ErrMsgInfo = New MessageInfo()
                .ErrMsgInfo.MsgId = String.Empty
                .ErrMsgInfo.Message = String.Empty
                .ErrMsgInfo.FontSize = MessageInfo.FontSizeType.Normal
                .ErrMsgInfo.FontColor = MessageInfo.FontColorType.Black
                .ErrMsgInfo.Icon = MessageInfo.IconType.None
                .ErrMsgInfo.BottonCount = 1
                .ErrMsgInfo.BottonCaption = New String() {"OK"}
                .ErrMsgInfo.MessageType = MessageInfo.MsgType.Normal
                .ErrMsgInfo.BottonFocus = 1
            End With

            ' Cache Object取得（セッションID指定）
            If Not CacheObject.ConnectCache(LoginSid, TerminalId, True) Then
                'キャッシュオブジェクトを取得できなかったときは、処理終了
                ret.ErrorHandle = CacheObject.ErrorHandle
                ret.ErrMsgInfo = CacheObject.ErrorMessageInfo
                ' This Return passes through Finally, so the connection is still closed.
                Return ret
            End If

            ' LoginFunction is handed the already-open connection, so it must be created after
            ' ConnectCache succeeds and used before Finally disconnects.
            Dim objLogin As LoginFunction = New LoginFunction(CacheObject)
            If Not objLogin.ChangeAPServer(LoginSid, TerminalId, APServerAddress) Then
                ret.ErrorHandle = objLogin.ErrorHandle
                ' The login helper's error handle is turned into a string message ID and looked up
                ' under the WebFunction category, so the returned text matches that code;
                ' MessageFunction shares the same open connection.
                Dim objMsg As MessageFunction = New MessageFunction(CacheObject)
                objMsg.GetMessage(LoginSid, TerminalId, "WebFunction", CStr(ret.ErrorHandle), "")
                ret.ErrMsgInfo = objMsg.MessageInfo
                If Not objMsg Is Nothing Then
                    objMsg = Nothing
                End If
            End If
        Catch ex As Exception
            ret.ErrMsgInfo.Message = ex.ToString
            ret.ErrorHandle = 99
        Finally
            CacheObject.DisConnectCache(TerminalId)
        End Try
        Return ret
    End Function


    ''' <summary>
    ''' Returns a Hashtable with at most one entry, MenuId mapped to its content; it stays empty
    ''' when the connection fails or the lookup throws.
    ''' </summary>
    Public Function GetMenuContentById(ByVal LoginSid As String, ByVal TerminalId As String, ByVal MenuId As String) As Hashtable
        Dim LogFunc As LogFileFunction = New LogFileFunction
        Dim ctxMnu As Object
        Dim values As Hashtable = New Hashtable

        ' Cache Object取得（セッションID指定）
        Dim CacheObject As CacheFunction = New CacheFunction
        If Not CacheObject.ConnectCache(LoginSid, TerminalId, True) Then
            'キャッシュオブジェクトを取得できなかったときは、処理終了
            Return values
        End If
        ctxMnu = New Object

        Try
            Dim content As String
            ctxMnu = CacheObject.Factory.Static("Mst.ContextMenu")

            '取得
            content = ctxMnu.GetMenuContentById(MenuId)

            ' Added only after the lookup succeeded. A Nothing MenuId makes Hashtable.Add throw,
            ' which is caught and logged, leaving the table empty.
            values.Add(MenuId, content)

        Catch ex As Exception
            LogFunc.WriteLog(TerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetMenuContentById", ex.ToString)
        Finally
            CacheObject.ReleaseObject(ctxMnu)
            ' Cache Object解放
            CacheObject.DisConnectCache(TerminalId)
            If Not LogFunc Is Nothing Then
                LogFunc = Nothing
            End If
        End Try

        Return values
    End Function


    ''' <summary>
    ''' Fills a Hashtable from the GetMenuContentByCategory query on Mst.ContextMenu, keyed by the
    ''' MenuId column with MenuContent as the value.
    ''' </summary>
    Public Function GetMenuContentByCategory(ByVal LoginSid As String, ByVal TerminalId As String, ByVal MenuCategory As String) As Hashtable
        Dim LogFunc As LogFileFunction = New LogFileFunction
        Dim oRes As CacheActiveX.ResultSet
        Dim values As Hashtable = New Hashtable

        ' Cache Object取得（セッションID指定）
        Dim CacheObject As CacheFunction = New CacheFunction
        If Not CacheObject.ConnectCache(LoginSid, TerminalId, True) Then
            'キャッシュオブジェクトを取得できなかったときは、処理終了
            Return values
        End If

        oRes = New CacheActiveX.ResultSet

        Try
            ' The ResultSet created before the Try is replaced by the query object from the
            ' Factory; that one is what Finally releases.
            oRes = CacheObject.Factory.ResultSet("Mst.ContextMenu", "GetMenuContentByCategory")
            oRes.Execute(MenuCategory)
            ' Rows are read until Next returns False. A repeated MenuId makes Hashtable.Add throw;
            ' the exception is caught and logged, and rows read before it stay in the returned
            ' table.
            While oRes.Next()
                values.Add(oRes.GetDataByName("MenuId").ToString(), oRes.GetDataByName("MenuContent").ToString())
            End While
        Catch ex As Exception
            LogFunc.WriteLog(TerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetMenuContentByCategory", ex.ToString)
        Finally
            CacheObject.ReleaseObject(oRes)
            ' Cache Object解放
            CacheObject.DisConnectCache(TerminalId)
            If Not LogFunc Is Nothing Then
                LogFunc = Nothing
            End If
        End Try

        Return values
    End Function

#Region "レイアウト設定"
    ''' <summary>
    ''' レイアウト設定更新処理
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="programId">プログラムID</param>
    ''' <param name="admitClass">ユーザー権限</param>
    ''' <param name="layoutCode">レイアウトコード</param>
    ''' <param name="layoutName">レイアウト名称</param>
    ''' <param name="ctrl">コントロールID</param>
    ''' <param name="topLocation">上座標</param>
    ''' <param name="leftLocation">左座標</param>
    ''' <param name="height">高さ</param>
    ''' <param name="width">幅</param>
    ''' <param name="windowStatus">ウィンドウステータス</param>
    ''' <param name="otherInfo"></param>
    Public Function SetLayout(ByVal terminalId As String,
                              ByVal sessionId As String,
                              ByVal programId As String,
                              ByVal admitClass As String,
                              ByVal layoutCode As String,
                              ByVal layoutName As String,
                              ByVal ctrl As String,
                              ByVal topLocation As Integer,
                              ByVal leftLocation As Integer,
                              ByVal height As Integer,
                              ByVal width As Integer,
                              ByVal windowStatus As Integer,
                              ByVal otherInfo As String) As Integer
        ' 1 means saved, 0 means the connection failed or saving threw.
        Dim ret As Integer = 1

        ' Cache Object取得（セッションID指定）
        Dim cacheObject = New CacheFunction
        If Not cacheObject.ConnectCache(sessionId, terminalId, True) Then       'CacheObject取得（セッションID指定）
            ret = 0
            Return ret     'キャッシュオブジェクトを取得できなかったときは、処理終了
        End If

        ' 返却用データの定義(CPntListを作成する)
        Dim syslist As CacheActiveX.Syslist = New CacheActiveX.Syslist
        Dim obj As Object = New Object
        Dim log As LogFileFunction = New LogFileFunction

        Try
            ' 返却用データの定義(CPntListを作成する)
            cacheObject.ReleaseObject(syslist)
            ' The eleven values are added in a fixed order that Cm.Layout.SetData reads by
            ' position; numbers are sent as text, so a top of 120 becomes "120".
            syslist = New CacheActiveX.Syslist
            syslist.Add(programId)
            syslist.Add(admitClass)
            syslist.Add(layoutCode)
            syslist.Add(layoutName)
            syslist.Add(ctrl)
            syslist.Add(topLocation.ToString)
            syslist.Add(leftLocation.ToString)
            syslist.Add(height.ToString)
            syslist.Add(width.ToString)
            syslist.Add(windowStatus.ToString)
            syslist.Add(otherInfo)

            obj = cacheObject.Factory.Static("Cm.Layout")
            ' Only an exception turns the result into 0; no value returned by SetData is checked.
            obj.SetData(sessionId, syslist)

        Catch ex As Exception
            log.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "SetLayout", ex.ToString)
            ret = 0
        Finally
            cacheObject.ReleaseObject(syslist)
            cacheObject.ReleaseObject(obj)
            cacheObject.DisConnectCache(terminalId)      'CacheObject解放
            If Not log Is Nothing Then
                log = Nothing
            End If
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' レイアウト設定更新処理
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="programId">プログラムID</param>
    ''' <param name="lstLayoutModel">レイアウト設定リスト</param>
    Public Function SetLayoutList(ByVal terminalId As String,
                                  ByVal sessionId As String,
                                  ByVal programId As String,
                                  ByVal lstLayoutModel As List(Of LayOutModel)) As Integer

        ' Returns 1 or 0 on the same terms as SetLayout; an empty list makes no server calls and
        ' returns 1.
        Dim ret As Integer = 1

        ' Cache Object取得（セッションID指定）
        Dim cacheObject = New CacheFunction
        If Not cacheObject.ConnectCache(sessionId, terminalId, True) Then       'CacheObject取得（セッションID指定）
            ret = 0
            Return ret     'キャッシュオブジェクトを取得できなかったときは、処理終了
        End If

        ' 返却用データの定義(CPntListを作成する)
        Dim syslist As CacheActiveX.Syslist = New CacheActiveX.Syslist
        Dim obj As Object = New Object
        Dim log As LogFileFunction = New LogFileFunction

        Try
            ' Each model gets its own Syslist: the previous one is released before a new one is
            ' built, so only the last list is still held when Finally releases it.
            For Each mdl As LayOutModel In lstLayoutModel

                ' 返却用データの定義(CPntListを作成する)
                cacheObject.ReleaseObject(syslist)
                syslist = New CacheActiveX.Syslist
                syslist.Add(mdl.programId)
                syslist.Add(mdl.admitClass)
                syslist.Add(mdl.layoutCode)
                syslist.Add(mdl.layoutName)
                syslist.Add(mdl.ctrl)
                ' Position and size values are added as stored in the model, without the ToString
                ' conversion SetLayout applies.
                syslist.Add(mdl.topLocation)
                syslist.Add(mdl.leftLocation)
                syslist.Add(mdl.height)
                syslist.Add(mdl.width)
                syslist.Add(mdl.windowStatus)
                syslist.Add(mdl.otherInfo)

                ' The Cm.Layout object is also released and fetched again for each row. Rows are
                ' saved one at a time, so if a later row throws, earlier rows remain saved while
                ' the function returns 0.
                cacheObject.ReleaseObject(obj)
                obj = cacheObject.Factory.Static("Cm.Layout")
                obj.SetData(sessionId, syslist)
            Next

        Catch ex As Exception
            log.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "SetLayoutList", ex.ToString)
            ret = 0
        Finally
            cacheObject.ReleaseObject(syslist)
            cacheObject.ReleaseObject(obj)
            cacheObject.DisConnectCache(terminalId)      'CacheObject解放
            If Not log Is Nothing Then
                log = Nothing
            End If
        End Try

        Return ret
    End Function


#End Region
End Class
