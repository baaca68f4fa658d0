' Reads and writes session-scoped data on a cache server: it records that a user message was
' acknowledged, fetches message display info, builds the menu list for a screen, and reads
' environment-setup values. Most methods follow one pattern: connect a CacheFunction with the
' session and terminal IDs, get a static class or result set from its Factory, call it late-bound,
' log any exception through LogFileFunction, then release the obtained objects and disconnect in
' Finally. The overloads that take piCacheFunction reuse a connection the caller already opened
' and release only their own objects, so the caller must connect before calling them and
' disconnect afterwards. Failures inside the Try blocks are logged rather than rethrown, and show
' up in the return value instead.
Imports WebFunction
Partial Public Class CommonModel

    ''' <summary>
    '''User案内済チェック
    ''' </summary>
    ''' <param name="terminalId">ターミナルID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="subId">業務ID</param>
    ''' <param name="msgId">メッセージID</param>
    ''' <remarks>Userメッセージ案内チェックを行う</remarks>
    Public Function SaveUserMsgChecked(ByVal terminalId As String, _
                                       ByVal sessionId As String, _
                                       ByVal subId As String, _
                                       ByVal msgId As String _
                                       ) As Integer

        '--------------------------------------------------------------------------
        '   初期処理
        '--------------------------------------------------------------------------
        SaveUserMsgChecked = 0
        ' The function-name assignment above makes 0 the result whenever the Try block finishes
        ' without hitting a Return, so 0 means the SaveData call completed and 1 means connection
        ' or call failure.
        Dim lcCache As New CacheFunction

        '--------------------------------------------------------------------------
        '   キャッシュサーバーに接続
        '--------------------------------------------------------------------------
        If Not lcCache.ConnectCache(sessionId, terminalId) Then
            ' This Return comes before the Try, so no Finally runs and no disconnect is attempted
            ' for a connection that never opened.
            Return 1
        End If

        ' wEnv starts as a plain Object rather than Nothing, so the Finally always hands
        ' ReleaseObject a non-Nothing reference even if Factory.Static throws before assigning it.
        Dim wEnv As New Object
        Dim lcLogFile As LogFileFunction = New LogFileFunction

        Try

            ' wEnv is typed Object, so SaveData is bound at run time; a missing method or
            ' mismatched arguments surfaces as an exception here and is caught below.
            wEnv = lcCache.Factory.Static("Sm.UserNonMessage")
            wEnv.SaveData(sessionId, subId, msgId)

        Catch ex As Exception
            '例外が発生した時の処理
            lcLogFile.WriteLog(terminalId, LogFileFunction.LogType.ERR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)
            ' Returning from the Catch still runs the Finally, so the object is released and the
            ' connection closed on the failure path as well.
            Return 1

        Finally
            '--------------------------------------------------------------------------
            '   キャッシュオブジェクトを解放／キャッシュサーバーから切断する
            '--------------------------------------------------------------------------
            lcCache.ReleaseObject(wEnv)
            ' The object is released before disconnecting, while the connection it came from is
            ' still open.
            lcCache.DisConnectCache(terminalId)

            '--------------------------------------------------------------------------
            '   後始末
            '--------------------------------------------------------------------------
            If Not lcLogFile Is Nothing Then
                lcLogFile = Nothing
            End If

        End Try


    End Function

    ''' <summary>
    ''' 画面上に表示すべきボタン、メッセージ、アイコンを取得する
    ''' </summary>
    ''' <param name="terminalId">ターミナルID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="subId">呼び出し元サブシステムID</param>
    ''' <param name="msgId">メッセージID</param>
    ''' <param name="changeString">メッセージID</param>
    ''' <returns>メッセージ情報</returns>
    ''' <remarks></remarks>
    Public Function GetMessageInfo(ByVal terminalId As String, _
                                   ByVal sessionId As String, _
                                   ByVal subId As String, _
                                   ByVal msgId As String, _
                                   ByVal changeString As String) As WebFunction.MessageInfo

        '--------------------------------------------------------------------------
        '   初期処理
        '--------------------------------------------------------------------------
        ' 返却情報にエラーを設定しておく
        Dim returnMessageInfo As New MessageInfo
        ' These defaults are what the caller gets if GetMessage throws: empty IDs and text, normal
        ' black font, no icon, and a single OK caption at index 0 with a focus value of 1.
        With returnMessageInfo
            .SubId = String.Empty
            .MsgId = String.Empty
            .Message = String.Empty
            .FontSize = MessageInfo.FontSizeType.Normal
            .FontColor = MessageInfo.FontColorType.Black
            .Icon = MessageInfo.IconType.None
            .BottonCount = 1
            ReDim .BottonCaption(0)
            .BottonCaption(0) = "OK"
            .BottonFocus = 1
            .MessageType = MessageInfo.MsgType.Normal
        End With

        '   キャッシュオブジェクト
        Dim iCacheFunction As New CacheFunction

        ' Unlike SaveUserMsgChecked, the connect call sits inside the Try, so the Finally calls
        ' DisConnectCache even when ConnectCache returns False.
        Try
            '--------------------------------------------------------------------------
            '   キャッシュサーバーに接続
            '--------------------------------------------------------------------------
            If Not iCacheFunction.ConnectCache(sessionId, terminalId, True) Then
                ' On connection failure the cache object's own ErrorMessageInfo is returned rather
                ' than the OK-button default built above.
                Return iCacheFunction.ErrorMessageInfo
            End If

            ' MessageFunction is given the already connected cache object, so it works over this
            ' method's connection, which the Finally closes.
            Dim iMessageFunction As New MessageFunction(iCacheFunction)

            ' If GetMessage throws, the Catch logs the exception and the default result from
            ' above is returned.
            iMessageFunction.GetMessage(sessionId, terminalId, subId, msgId, changeString)
            ' The default built above is replaced by whatever MessageInfo the MessageFunction
            ' holds once GetMessage returns.
            returnMessageInfo = iMessageFunction.MessageInfo

        Catch ex As Exception
            ' The class and method names are passed as fixed strings here, while the other methods
            ' take them by reflection.
            Dim logFunction As New LogFileFunction
            logFunction.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetMessageInfo", ex.ToString)
        Finally

            '--------------------------------------------------------------------------
            '   キャッシュサーバーから切断する
            '--------------------------------------------------------------------------
            iCacheFunction.DisConnectCache(terminalId)
        End Try

        Return returnMessageInfo
    End Function

    ''' <summary>
    ''' メニュー情報を取得します
    ''' </summary>
    ''' <param name="terminalId">ターミナルID
    ''' <param name="sessionId">セッションID
    ''' <param name="moduleName">業務モジュール
    ''' <param name="deviceType">(1:HT 2:DT 3:AP)
    ''' <param name="programId">(メニュープログラムID)
    ''' <param name="allFlag">(0:コアシステムからアクセス 1:サブシステムからアクセス)
    ''' <returns>メニュー情報返却FromClass</returns>
    ''' <remarks></remarks>
    Public Function GetMenuInfo(ByVal terminalId As String, _
                                ByVal sessionId As String, _
                                ByVal moduleName As String, _
                                ByVal deviceType As String, _
                                ByVal programId As String, _
                                ByVal allFlag As String) As MenuResultModel

        '--------------------------------------------------------------------------
        '　戻り値の宣言
        '--------------------------------------------------------------------------
        Dim returnData As New MenuResultModel
        ' MenuInfo is created with upper bound 100, that is 101 empty slots; MenuItemCount, not
        ' the array length, tracks how many are filled until the trim at the end.
        With returnData
            .UserName = String.Empty                        'ユーザー名称
            .MenuItemCount = 0                              'メニューアイテム数
            ReDim .MenuInfo(100)
            .LoginCheckResult = New LoginCheckResultModel
            With .LoginCheckResult                          'ログインチェック結果
                ' The error fields start at 0 and an empty single-OK message, and are only
                ' overwritten on connection failure or in the Catch.
                .ErrorHandle = 0                            'エラーステータス
                .ErrMsgInfo = New WebFunction.MessageInfo   'エラー時のエラーメッセージ情報
                With .ErrMsgInfo
                    .MsgId = String.Empty                   'メッセージID
                    .Message = String.Empty                 '1行目のメッセージ
                    .FontSize = MessageInfo.FontSizeType.Normal   'フォントサイズ
                    .FontColor = MessageInfo.FontColorType.Black   'フォントカラー
                    .Icon = MessageInfo.IconType.None             'アイコン指定
                    .BottonCount = 1                        'ボタン（ボタンキャプション）数

                    ReDim .BottonCaption(0)                 'ボタンキャプション

                    .BottonCaption(0) = "OK"                '0 index目のボタンキャプション

                    .BottonFocus = 1                        'デフォルトフォーカス位置
                    .MessageType = MessageInfo.MsgType.Normal    'メッセージ区分
                End With
            End With
        End With

        '   キャッシュオブジェクト
        Dim lcCache As New CacheFunction

        '--------------------------------------------------------------------------
        '   キャッシュサーバーに接続
        '--------------------------------------------------------------------------
        If Not lcCache.ConnectCache(sessionId, terminalId, True) Then
            ' On connection failure the cache's error status and message replace the defaults; the
            ' early Return skips the Try, so no disconnect is attempted.
            With returnData.LoginCheckResult
                .ErrorHandle = lcCache.ErrorHandle        'エラーステータス
                .ErrMsgInfo = lcCache.ErrorMessageInfo    'エラーメッセージを返却
            End With
            Return returnData
        End If

        Dim lcLogFile As LogFileFunction = New LogFileFunction
        Dim wEnv As Object = New Object

        ' syslist and result are created before the Try so the Finally has objects to release even
        ' when the Try fails before reassigning them.
        Dim syslist As CacheActiveX.Syslist = New CacheActiveX.Syslist
        Dim result As CacheActiveX.ResultSet = New CacheActiveX.ResultSet
        Dim data() As String


        ' An exception in here is logged, and the partly filled returnData is returned with
        ' ErrorHandle 99.
        Try
            '--------------------------------------------------------------------------
            '　マスタスタティックファンクションインスタンス取得
            '--------------------------------------------------------------------------
            wEnv = lcCache.Factory.Static("Sm.Staff")

            With returnData
                ' The user name is the "FullName" field of the staff record looked up by session
                ' ID.
                .UserName = wEnv.GetStaffInfoFromSessionId(sessionId, "FullName")
            End With
            ' The staff object is released as soon as its single call is done, before the menu
            ' query begins.
            lcCache.ReleaseObject(wEnv)

            ' The argument list sent to the menu query holds, in order, the device type, either
            ' the session ID or an empty string, and the program ID.
            syslist = New CacheActiveX.Syslist

            syslist.Add(deviceType)
            ' Only the exact string "1" puts the session ID in the second slot; "0", any other
            ' value or Nothing all send an empty string.
            If allFlag = "1" Then                       '(0:コアシステムからアクセス 1:サブシステムからアクセス)
                syslist.Add(sessionId)                  '　デバイス区分毎の共通メニューは抽出しない
            Else
                syslist.Add(String.Empty)               '　デバイス区分毎の共通メニューも抽出する
            End If
            syslist.Add(programId)

            '--------------------------------------------------------------------------
            '   メニュー取得
            '--------------------------------------------------------------------------
            result = lcCache.Factory.ResultSet("Mst.Menu", "GetDispMenuData")

            ' The query is run for this session and module; its third argument is always 1 here
            ' and the list built above is passed last.
            result.Execute(sessionId, moduleName, 1, syslist)

            ' Each row's first column holds one tab-separated record; for example, a record with
            ' ten fields splits into data(0) to data(9). data(0) is never read, and a record with
            ' fewer than ten fields raises an index exception that the Catch logs.
            Do Until Not result.Next
                data = result.GetData(1).ToString.Split(vbTab)
                ' Rows whose second field is "NextDataExist" are skipped without being counted or
                ' stored.
                If data(1) = "NextDataExist" Then
                    Continue Do
                End If

                returnData.MenuItemCount += 1
                ' The array grows only when the count passes its upper bound. Starting from upper
                ' bound 100, the 101st item makes the count 101, which is greater than 100, so the
                ' array is resized to upper bound 201; the next growth happens at item 202.
                If UBound(returnData.MenuInfo) < returnData.MenuItemCount Then
                    ReDim Preserve returnData.MenuInfo(returnData.MenuItemCount + 100)
                End If

                ' Item n is stored at index n - 1, so filled slots are always 0 to MenuItemCount -
                ' 1 with no gaps.
                returnData.MenuInfo(returnData.MenuItemCount - 1) = New MenuInfoModel
                With returnData.MenuInfo(returnData.MenuItemCount - 1)
                    .MenuItem = data(1)             'メニューアイテム
                    .MenuName = data(2)             'メニュー名称
                    .FontSize = data(3)             'フォントサイズ
                    .IconType = data(4)             'アイコンタイプ
                    .CallType = data(5)             '呼び出し種別
                    .CallFunction = data(6)         '呼び出し機能
                    .Parameter = data(7)            'パラメタ
                    .ProgramTitle = data(8)         'プログラムタイトル
                    .MultiFlg = data(9)             '複数起動フラグ（0:不許可 1:許可）
                End With
            Loop

            result.Close()

            ' This trims the array to exactly MenuItemCount elements; with no items, ReDim
            ' Preserve to upper bound -1 leaves a zero-length array.
            ReDim Preserve returnData.MenuInfo(returnData.MenuItemCount - 1)

        Catch ex As Exception
            '例外が発生した時の処理
            lcLogFile.WriteLog(terminalId, LogFileFunction.LogType.ERR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)
            ' If an exception arrives before the trim, MenuInfo keeps its spare slots, so callers
            ' must rely on MenuItemCount rather than the array length.
            returnData.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)

        Finally
            '--------------------------------------------------------------------------
            '   後始末
            '--------------------------------------------------------------------------
            lcCache.ReleaseObject(wEnv)
            ' The Syslist and ResultSet are released before DisConnectCache, while the connection
            ' they belong to is still open.
            lcCache.ReleaseObject(syslist)
            lcCache.ReleaseObject(result)
            '--------------------------------------------------------------------------
            '   キャッシュオブジェクトを解放／キャッシュサーバーから切断する
            '--------------------------------------------------------------------------
            lcCache.DisConnectCache(terminalId)
            If Not lcLogFile Is Nothing Then
                lcLogFile = Nothing
            End If

        End Try

        ' Every path that reaches the Try returns here: either the filled menu, or the partial
        ' data with the LoginCheckResult taken from ExceptionCheckResult.
        Return returnData

    End Function

    ''' <summary>
    ''' 環境設定情報（値１）を返却
    ''' </summary>
    ''' <param name="terminalId">ターミナルID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="subId">（サブシステムID）</param>
    ''' <param name="processId">（処理区分）</param>
    ''' <param name="sectionId">（顧客コード）</param>
    ''' <param name="ItemId">（項目記号）</param>
    ''' <param name="valueNumber">（値No）</param>
    ''' <returns>項目記号+"," + 値１</returns>
    ''' <remarks>登録区分が顧客、処理区分は共通）</remarks>
    Public Function GetEnvironmentSetupData(ByVal terminalId As String, _
                                            ByVal sessionId As String, _
                                            ByVal subId As String, _
                                            ByVal processId As String, _
                                            ByVal sectionId As String, _
                                            ByVal ItemId As String, _
                                            ByVal valueNumber As Integer) As String


        ' A caller can get three kinds of result: the string from the server method, the
        ' connection error handle converted to text, or an empty string if the call threw.
        Dim returnValue As String = String.Empty

        Dim lcLogFile As LogFileFunction = New LogFileFunction
        Dim wEnv As Object = New Object
        Dim lcCache As New CacheFunction

        '--------------------------------------------------------------------------
        '   キャッシュサーバーに接続
        '--------------------------------------------------------------------------
        If Not lcCache.ConnectCache(sessionId, terminalId) Then
            ' ErrorHandle is converted to a string so the connection-failure status fits this
            ' function's String return type.
            returnValue = CType(lcCache.ErrorHandle, String)
            Return returnValue
        End If

        Try

            wEnv = lcCache.Factory.Static("Mst.EnvironmentSetup")
            ' The call is late-bound through Object and passes valueNumber through unchanged; its
            ' string result becomes the return value directly.
            returnValue = wEnv.GetEnvironmentSetupData(subId, processId, sectionId, ItemId, valueNumber)

        Catch ex As Exception
            '例外が発生した時の処理
            lcLogFile.WriteLog(terminalId, LogFileFunction.LogType.ERR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)

        Finally
            '--------------------------------------------------------------------------
            '   キャッシュオブジェクトを解放／キャッシュサーバーから切断する
            '--------------------------------------------------------------------------
            lcCache.ReleaseObject(wEnv)
            lcCache.DisConnectCache(terminalId)

            '--------------------------------------------------------------------------
            '   後始末
            '--------------------------------------------------------------------------
            If Not lcLogFile Is Nothing Then
                lcLogFile = Nothing
            End If

        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' 環境設定情報（値１）を返却
    ''' </summary>
    ''' <param name="terminalId">ターミナルID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="subId">（サブシステムID）</param>
    ''' <param name="processId">（処理区分）</param>
    ''' <param name="sectionId">（顧客コード）</param>
    ''' <param name="ItemId">（項目記号）</param>
    ''' <param name="valueNumber">（値No）</param>
    ''' <param name="piCacheFunction">キャッシュオブジェクト</param>
    ''' <returns>項目記号+"," + 値１</returns>
    ''' <remarks>登録区分が顧客、処理区分は共通）</remarks>
    Public Function GetEnvironmentSetupData(ByVal terminalId As String, _
                                            ByVal sessionId As String, _
                                            ByVal subId As String, _
                                            ByVal processId As String, _
                                            ByVal sectionId As String, _
                                            ByVal ItemId As String, _
                                            ByVal valueNumber As Integer, _
                                            ByRef piCacheFunction As CacheFunction) As String

        ' This overload neither connects nor disconnects: piCacheFunction must already be
        ' connected, and it stays open for the caller's next calls. It is passed ByRef but never
        ' reassigned here.
        Dim returnValue As String = String.Empty

        Dim lcLogFile As LogFileFunction = New LogFileFunction
        Dim wEnv As Object = New Object

        Try
            ' The static class comes from the caller's connection, so several lookups can share
            ' one connect and disconnect.
            wEnv = piCacheFunction.Factory.Static("Mst.EnvironmentSetup")
            returnValue = wEnv.GetEnvironmentSetupData(subId, processId, sectionId, ItemId, valueNumber)

        Catch ex As Exception
            '例外が発生した時の処理
            lcLogFile.WriteLog(terminalId, LogFileFunction.LogType.ERR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)

        Finally
            '--------------------------------------------------------------------------
            '   キャッシュオブジェクトの解放しない 
            '--------------------------------------------------------------------------
            piCacheFunction.ReleaseObject(wEnv)
            '--------------------------------------------------------------------------
            '   后始末
            '--------------------------------------------------------------------------
            If Not lcLogFile Is Nothing Then
                lcLogFile = Nothing
            End If

        End Try

        ' Only the static object obtained here is released in the Finally; the caller still owns
        ' piCacheFunction and must disconnect it.
        Return returnValue

    End Function

    ''' <summary>
    ''' 環境設定情報（値１）を返却
    ''' </summary>
    ''' <param name="terminalId">ターミナルID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="subId">（サブシステムID）</param>
    ''' <param name="processId">（処理区分）</param>
    ''' <param name="sectionId">（顧客コード）</param>
    ''' <param name="ItemId">（項目記号）</param>
    ''' <param name="valueNumber">（値No）</param>
    ''' <returns>項目記号+"," + 値１</returns>
    ''' <remarks>登録区分が顧客、処理区分は共通）</remarks>
    Public Function GetElecPreEnvironmentSetupData(ByVal terminalId As String, _
                                                   ByVal sessionId As String, _
                                                   ByVal subId As String, _
                                                   ByVal processId As String, _
                                                   ByVal sectionId As String, _
                                                   ByVal ItemId As String, _
                                                   ByVal valueNumber As Integer) As String


        ' This has the same flow and results as GetEnvironmentSetupData, but calls the method of
        ' the same name on the "Od.ElecPreLibrary" static class, with the same five arguments.
        Dim returnValue As String = String.Empty

        Dim lcLogFile As LogFileFunction = New LogFileFunction
        Dim wEnv As Object = New Object
        Dim lcCache As New CacheFunction

        '--------------------------------------------------------------------------
        '   キャッシュサーバーに接続
        '--------------------------------------------------------------------------
        If Not lcCache.ConnectCache(sessionId, terminalId) Then
            ' As in the other methods, a connection failure returns the error handle as text
            ' instead of data.
            returnValue = CType(lcCache.ErrorHandle, String)
            Return returnValue
        End If

        Try

            wEnv = lcCache.Factory.Static("Od.ElecPreLibrary")
            ' The value comes back as one string from the library call; an exception leaves the
            ' empty-string default in place.
            returnValue = wEnv.GetEnvironmentSetupData(subId, processId, sectionId, ItemId, valueNumber)

        Catch ex As Exception
            '例外が発生した時の処理
            lcLogFile.WriteLog(terminalId, LogFileFunction.LogType.ERR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)

        Finally
            '--------------------------------------------------------------------------
            '   キャッシュオブジェクトを解放／キャッシュサーバーから切断する
            '--------------------------------------------------------------------------
            lcCache.ReleaseObject(wEnv)
            lcCache.DisConnectCache(terminalId)

            '--------------------------------------------------------------------------
            '   後始末
            '--------------------------------------------------------------------------
            If Not lcLogFile Is Nothing Then
                lcLogFile = Nothing
            End If

        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' 環境設定情報（値１）を返却
    ''' </summary>
    ''' <param name="terminalId">ターミナルID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="subId">（サブシステムID）</param>
    ''' <param name="processId">（処理区分）</param>
    ''' <param name="sectionId">（顧客コード）</param>
    ''' <param name="ItemId">（項目記号）</param>
    ''' <param name="valueNumber">（値No）</param>
    ''' <param name="piCacheFunction">キャッシュオブジェクト</param>
    ''' <returns>項目記号+"," + 値１</returns>
    ''' <remarks>登録区分が顧客、処理区分は共通）</remarks>
    Public Function GetElecPreEnvironmentSetupData(ByVal terminalId As String, _
                                                    ByVal sessionId As String, _
                                                    ByVal subId As String, _
                                                    ByVal processId As String, _
                                                    ByVal sectionId As String, _
                                                    ByVal ItemId As String, _
                                                    ByVal valueNumber As Integer, _
                                                    ByRef piCacheFunction As CacheFunction) As String

        ' This overload reuses the caller's open connection in the same way as the
        ' GetEnvironmentSetupData overload that takes piCacheFunction; the caller connects and
        ' disconnects.
        Dim returnValue As String = String.Empty

        Dim lcLogFile As LogFileFunction = New LogFileFunction
        Dim wEnv As Object = New Object

        Try
            ' Only wEnv is obtained from the shared connection, so it is the only object released
            ' afterwards.
            wEnv = piCacheFunction.Factory.Static("Od.ElecPreLibrary")
            returnValue = wEnv.GetEnvironmentSetupData(subId, processId, sectionId, ItemId, valueNumber)

        Catch ex As Exception
            '例外が発生した時の処理
            lcLogFile.WriteLog(terminalId, LogFileFunction.LogType.ERR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)

        Finally
            '--------------------------------------------------------------------------
            '   キャッシュオブジェクトの解放しない 
            '--------------------------------------------------------------------------
            piCacheFunction.ReleaseObject(wEnv)
            '--------------------------------------------------------------------------
            '   后始末
            '--------------------------------------------------------------------------
            If Not lcLogFile Is Nothing Then
                lcLogFile = Nothing
            End If

        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' 環境設定情報（値１～値３）を返却
    ''' </summary>
    ''' <param name="terminalId">ターミナルID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="subId">（サブシステムID）</param>
    ''' <param name="processId">（処理区分）</param>
    ''' <param name="sectionId">（顧客コード）</param>
    ''' <param name="ItemId">（項目記号）</param>
    ''' <returns>項目記号+"," + 値１+"," + 値２+"," + 値３</returns>
    ''' <remarks>登録区分が顧客、処理区分は共通）</remarks>
    Public Function GetEnvironmentSetupAllData(ByVal terminalId As String, _
                                                ByVal sessionId As String, _
                                                ByVal subId As String, _
                                                ByVal processId As String, _
                                                ByVal sectionId As String, _
                                                ByVal ItemId As String) As String

        ' Unlike the single-value lookup, no value number is passed; the four keys go into a
        ' Syslist and the server method returns all values in one string.
        Dim returnValue As String = String.Empty
        Dim lcLogFile As LogFileFunction = New LogFileFunction
        Dim wEnv As Object = New Object

        Dim syslist As CacheActiveX.Syslist = New CacheActiveX.Syslist

        ' The connection is opened after the Syslist is created, so a connection failure returns
        ' the error handle as text before the Try.
        Dim lcCache As New CacheFunction
        '--------------------------------------------------------------------------
        '   キャッシュサーバーに接続
        '--------------------------------------------------------------------------
        If Not lcCache.ConnectCache(sessionId, terminalId) Then
            returnValue = CType(lcCache.ErrorHandle, String)
            Return returnValue
        End If

        Try

            wEnv = lcCache.Factory.Static("Mst.EnvironmentSetup")

            ' The server method reads its keys from the list by position, so the order subId,
            ' processId, sectionId, ItemId must be kept.
            syslist.Add(subId)
            syslist.Add(processId)
            syslist.Add(sectionId)
            syslist.Add(ItemId)

            returnValue = wEnv.GetEnvironmentSetupAllValueData(syslist)

        Catch ex As Exception
            '例外が発生した時の処理
            lcLogFile.WriteLog(terminalId, LogFileFunction.LogType.ERR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)

        Finally
            '--------------------------------------------------------------------------
            '   キャッシュオブジェクトを解放／キャッシュサーバーから切断する
            '--------------------------------------------------------------------------
            lcCache.ReleaseObject(syslist)
            ' Both cache objects are released before the connection is closed, and the local
            ' references are then set to Nothing.
            lcCache.ReleaseObject(wEnv)
            If Not wEnv Is Nothing Then
                wEnv = Nothing
            End If
            If Not syslist Is Nothing Then
                syslist = Nothing
            End If

            ' Disconnecting comes last in the Finally, after every object obtained through this
            ' connection has been released.
            lcCache.DisConnectCache(terminalId)

            '--------------------------------------------------------------------------
            '   後始末
            '--------------------------------------------------------------------------
            If Not lcLogFile Is Nothing Then
                lcLogFile = Nothing
            End If

        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' 環境設定情報（値１～値３）を返却
    ''' </summary>
    ''' <param name="terminalId">ターミナルID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="subId">（サブシステムID）</param>
    ''' <param name="processId">（処理区分）</param>
    ''' <param name="sectionId">（顧客コード）</param>
    ''' <param name="ItemId">（項目記号）</param>
    ''' <returns>項目記号+"," + 値１+"," + 値２+"," + 値３</returns>
    ''' <remarks>登録区分が顧客、処理区分は共通）</remarks>
    Public Function GetEnvironmentSetupAllData(ByVal terminalId As String, _
                                                ByVal sessionId As String, _
                                                ByVal subId As String, _
                                                ByVal processId As String, _
                                                ByVal sectionId As String, _
                                                ByVal ItemId As String, _
                                               ByRef piCacheFunction As CacheFunction) As String

        ' This overload builds the same four-key list but runs on the caller's already connected
        ' piCacheFunction, which it never disconnects.
        Dim returnValue As String = String.Empty
        Dim lcLogFile As LogFileFunction = New LogFileFunction
        Dim wEnv As Object = New Object
        Dim syslist As CacheActiveX.Syslist = New CacheActiveX.Syslist

        Try


            ' If the Factory call throws, the empty-string default is returned after logging, just
            ' as in the connecting overload.
            wEnv = piCacheFunction.Factory.Static("Mst.EnvironmentSetup")
            syslist.Add(subId)
            syslist.Add(processId)
            syslist.Add(sectionId)
            syslist.Add(ItemId)

            returnValue = wEnv.GetEnvironmentSetupAllValueData(syslist)

        Catch ex As Exception
            '例外が発生した時の処理
            lcLogFile.WriteLog(terminalId, LogFileFunction.LogType.ERR, Me.GetType.Name, System.Reflection.MethodBase.GetCurrentMethod.Name, ex.ToString)

        Finally
            '--------------------------------------------------------------------------
            '   キャッシュオブジェクトを解放しない
            '--------------------------------------------------------------------------
            piCacheFunction.ReleaseObject(syslist)
            ' Only the Syslist and static object made here are released; the connection stays open
            ' for the caller.
            piCacheFunction.ReleaseObject(wEnv)
            If Not wEnv Is Nothing Then
                wEnv = Nothing
            End If
            If Not syslist Is Nothing Then
                syslist = Nothing
            End If
            '--------------------------------------------------------------------------
            '   後始末
            '--------------------------------------------------------------------------
            If Not lcLogFile Is Nothing Then
                lcLogFile = Nothing
            End If

        End Try

        ' Results match the connecting overload, except that a connection error cannot occur here
        ' because no connection is made.
        Return returnValue

    End Function

End Class
