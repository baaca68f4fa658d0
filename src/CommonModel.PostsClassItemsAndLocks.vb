' Records usage history, reads post class rows, turns an exception text into a display message,
' lists class items, and takes single or all-facility locks, all through the cache server. Most
' methods create their own WebFunction.CacheFunction and connect with the session and terminal
' IDs. They then obtain a cache class through Factory or ImFactory, pass positional Syslist
' arguments or plain values, and parse tab-separated rows read from ResultSet.GetData(1). Cleanup
' runs in Finally, which releases cache objects and disconnects the terminal. The GetClassItemList
' overload that borrows a caller's CacheFunction leaves connecting and disconnecting to that
' caller. Failures come back as values rather than thrown exceptions, mostly as ErrorHandle codes
' with 99 for a caught exception.
Partial Public Class CommonModel

#Region "利用履歴を記録"

    ''' <summary>
    ''' 利用履歴を記録
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="moduleName">モジュール名</param>
    ''' <param name="itemType">区分</param>
    ''' <param name="subItemType">サブ区分</param>
    ''' <param name="itemCode">検索項目</param>
    ''' <param name="usageDateTime">利用日時</param>
    ''' <returns>1=成功 0=失敗</returns>
    ''' <remarks></remarks>
    Public Function WriteUsageHistory(ByVal terminalId As String, _
                                    ByVal sessionId As String, _
                                    ByVal moduleName As String, _
                                    ByVal userId As String, _
                                    ByVal itemType As String, _
                                    ByVal subItemType As String, _
                                    ByVal itemCode As String, _
                                    ByVal usageDateTime As DateTime) As Integer

        'Return値
        Dim result As Integer = 1
        'キャッシュ関数
        Dim CacheFunc As New WebFunction.CacheFunction
        'キャッシュにコネクト
        ' The early return sits before Try, so no disconnect or release runs after a failed
        ' connect.
        If CacheFunc.ConnectCache(sessionId, terminalId, True) = False Then
            '失敗の場合
            result = 0
            ' The caller gets the same 0 as for a failure inside Try, so a connect failure cannot
            ' be told apart from a failed write.
            Return result
        End If

        'Cache関連のオブジェクト
        Dim cacheData As New CacheActiveX.Syslist
        ' Declared As Object, so the WriteUsageHistory and DeleteSearchUsageHistory calls below
        ' are late-bound and resolved at run time. If Factory.Static throws, this placeholder is
        ' what Finally passes to ReleaseObject.
        Dim cacheUsageHistory As New Object

        'ログファイル関数
        Dim logfun As New WebFunction.LogFileFunction

        Try
            '配列設定
            cacheData = New CacheActiveX.Syslist
            ' The Syslist is a positional list, so the order userId, itemType, subItemType,
            ' itemCode, time must be kept when fields are added or moved.
            cacheData.Add(userId)
            cacheData.Add(itemType)
            cacheData.Add(subItemType)
            cacheData.Add(itemCode)
            ' Uses a 24-hour, zero-padded pattern, so a time of 9:05:07 PM is written as 21:05:07.
            cacheData.Add(usageDateTime.ToString("yyyy-MM-dd HH:mm:ss"))

            '利用履歴記録
            '　Cacheオブジェクト取得
            cacheUsageHistory = CacheFunc.Factory.Static("Cm.UsageHistory")
            '　利用履歴を書き込む
            cacheUsageHistory.WriteUsageHistory(sessionId, moduleName, cacheData)
            '　同じ内容を削除し、先頭データとして保存する
            cacheUsageHistory.DeleteSearchUsageHistory(sessionId, moduleName, cacheData)

        Catch ex As Exception
            '例外が発生した時の処理
            logfun.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "WriteUsageHistory", ex.ToString())
            '失敗の場合
            result = 0
        Finally
            'オブジェクト開放(Cache)
            CacheFunc.ReleaseObject(cacheData)
            CacheFunc.ReleaseObject(cacheUsageHistory)

            CacheFunc.DisConnectCache(terminalId)

            If Not logfun Is Nothing Then
                logfun = Nothing
            End If
        End Try

        ' 1 when both cache calls completed, 0 after a failed connect or any exception.
        Return result
    End Function

#End Region

#Region "取得処理"

    ''' <summary>
    ''' Reads the post class rows for a class code and date range, starting at startRow. Rows are
    ''' returned in read order, and problems are reported through LoginCheckResult on the first
    ''' element rather than thrown.
    ''' </summary>
    Public Function GetPost(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String,
                            ByVal startRow As Integer, ByVal postClass As String,
                            ByVal startDate As String, ByVal endDate As String) As List(Of PostClassResultModel)

        'ログファイル関数
        Dim logfun As New WebFunction.LogFileFunction

        'キャッシュオブジェクト取得用
        Dim CacheFunc As WebFunction.CacheFunction
        Dim cacheObj As CacheActiveX.Syslist
        Dim result As New PostClassResultModel
        ' Serves as both the insert position and the count of data rows. It is incremented right
        ' after each insert in the loop, so each Insert(rowCount, ...) there appends at the end.
        Dim rowCount As Integer = 0
        Dim resultList As New List(Of PostClassResultModel)

        Dim rs As CacheActiveX.ResultSet

        Dim strBuf As String
        Dim strArray() As String

        'キャッシュオブジェクト取得用
        cacheObj = New CacheActiveX.Syslist
        rs = New CacheActiveX.ResultSet

        'キャッシュ関数
        CacheFunc = New WebFunction.CacheFunction
        'キャッシュにコネクト
        If CacheFunc.ConnectCache(sessionId, terminalId, True) = False Then
            ' On a failed connect the result is a one-element list whose only content is
            ' LoginCheckResult. rowCount is still 0 here, so the entry lands at index 0.
            result = New PostClassResultModel
            With result.LoginCheckResult
                .ErrorHandle = CacheFunc.ErrorHandle
                .ErrMsgInfo = CacheFunc.ErrorMessageInfo
            End With
            resultList.Insert(rowCount, result)
            Return resultList
        End If

        ' The three search values are positional (class, start date, end date) and reach
        ' GetPostClass together with session, module and startRow.
        Try
            '区分
            cacheObj.Add(postClass)
            '検索開始日
            cacheObj.Add(startDate)
            '検索終了日
            cacheObj.Add(endDate)

            'キャッシュオブジェクト取得
            rs = CacheFunc.Factory.ResultSet("Mst.PostClass", "GetPostClass")

            '検索実行
            rs.Execute(sessionId, moduleName, startRow, cacheObj)

            ' Each row carries a single tab-separated string in column 1.
            While rs.Next()

                '行数分
                'キャッシュからデータを取得
                strBuf = rs.GetData(1).ToString

                'データを分割
                strArray = strBuf.Split(vbTab)

                ' A row whose second field is NextDataExist is skipped and never becomes a list
                ' entry. Every other row needs at least eight fields, or the index access throws
                ' and the catch adds the error entry. For example,
                ' "3<TAB>P01<TAB>Name<TAB>S<TAB>S2<TAB>start<TAB>end<TAB>H1" gives RowCount 3,
                ' PostCode P01 and HospitalNo H1.
                If strArray(1) = "NextDataExist" Then
                Else

                    ' A fresh model per row keeps list entries from sharing one instance.
                    result = New PostClassResultModel
                    With result
                        .RowCount = strArray(0)
                        .PostCode = strArray(1)
                        .PostName = strArray(2)
                        .PostSName = strArray(3)
                        .PostSName2 = strArray(4)
                        .LimitStartDate = strArray(5)
                        .LimitEndDate = strArray(6)
                        .HospitalNo = strArray(7)
                    End With

                    resultList.Insert(rowCount, result)
                    rowCount += 1
                End If
            End While

            ' Close runs only on the success path; after an exception the result set is only
            ' released in Finally.
            rs.Close()

        Catch ex As Exception
            '例外が発生した時の処理
            logfun.WriteLog(terminalId, LogFileFunction.LogType.ERR, "GetPostModel", "GetPost", ex.ToString())
            ' The error goes first, where a failed connect puts it, ahead of the rows read so far.
            resultList.Insert(0, New PostClassResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally

            '後片付け

            'オブジェクト開放(Cache)
            CacheFunc.ReleaseObject(cacheObj)
            ' Released before DisConnectCache, the same order as WriteUsageHistory.
            CacheFunc.ReleaseObject(rs)
            CacheFunc.DisConnectCache(terminalId)

            If Not logfun Is Nothing Then
                logfun = Nothing
            End If
        End Try

        ' After an exception the first element carries ErrorHandle 99 in LoginCheckResult.
        Return resultList

    End Function

#End Region

#Region "エラーメッセージを取得"
    ''' <summary>
    ''' エラーメッセージを取得
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <returns>エラーメッセージ</returns>
    Public Function GetExceptionErrorMessage(ByVal piSessionId As String,
                                               ByVal piTerminalId As String,
                                               ByVal piException As String) As MessageInfoModel

        ' Looks up the display message for handle 99, with the exception text as its detail. The
        ' returned model keeps ErrorHandle 99 unless the connect fails, in which case the
        ' connection's own handle and message replace it.
        Dim logFn As New WebFunction.LogFileFunction

        Dim errMsg As New MessageInfoModel
        errMsg.ErrorHandle = 99


        'キャッシュ関数
        Dim cacheFunc As New WebFunction.CacheFunction

        'キャッシュにコネクト
        If cacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
            errMsg.ErrorHandle = cacheFunc.ErrorHandle
            errMsg.ErrMsgInfo = cacheFunc.ErrorMessageInfo
            Return errMsg
        End If

        Try
            ' The helper is built on the connected cacheFunc, so the lookup runs before Finally
            ' disconnects.
            Dim msg As New WebFunction.MessageFunction(cacheFunc)
            msg.GetMessage(piSessionId, piTerminalId, "WebFunction", errMsg.ErrorHandle, piException)
            errMsg.ErrMsgInfo = msg.MessageInfo

        Catch ex As Exception
            '例外が発生した時の処理
            logFn.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetExceptionErrorMessage", ex.ToString())
            ' Fallback for a failed lookup: a fixed system-error text, an HTML line break, then
            ' the passed exception text, so the caller still has something to show.
            errMsg.ErrMsgInfo.MsgId = 99
            errMsg.ErrMsgInfo.Message = "システムエラーが発生しました。システム管理者へお問い合わせ下さい。<br>" + piException
        Finally
            ' Only disconnects, since this method creates no Syslist or ResultSet to release.
            cacheFunc.DisConnectCache(piTerminalId)

            If Not logFn Is Nothing Then
                logFn = Nothing
            End If
        End Try

        Return errMsg
    End Function

#End Region

#Region "区分項目一覧取得"

#Region "区分項目一覧取得（作成するキャッシュオブジェクトを選択すること）"
    ''' <summary>
    ''' 区分項目一覧取得（作成するキャッシュオブジェクトを選択すること）
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piClassCode">区分コード</param>
    ''' <returns>区分項目リスト結果</returns>
    ''' <remarks></remarks>
    Public Function GetClassItemList(ByVal piSessionId As String,
                                       ByVal piTerminalId As String,
                                       ByVal piClassCode As String) As ClassItemListResultModel

        ' ErrorMessageInfo and ClassItemList are used without being created here, so this code
        ' relies on the model supplying both.
        Dim result As New ClassItemListResultModel
        Dim logFn As New WebFunction.LogFileFunction

        'キャッシュ関数
        Dim cacheFunc As New WebFunction.CacheFunction
        ' Starts as Nothing so Finally can tell whether a result set was ever obtained.
        Dim pResultSet As CacheActiveX.ResultSet = Nothing

        Try
            'キャッシュにコネクト
            ' The connect sits inside Try, so this Return still runs Finally and DisConnectCache
            ' is called on a failed connect; pResultSet is still Nothing there, so Close and
            ' ReleaseObject are skipped.
            If cacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                result.ErrorMessageInfo.ErrorHandle = cacheFunc.ErrorHandle
                result.ErrorMessageInfo.ErrMsgInfo = cacheFunc.ErrorMessageInfo
                Return result
            End If

            pResultSet = cacheFunc.Factory.ResultSet("Mst.ClassificationItem", "GetData")

            ' GetData receives only the class code, unlike GetPostClass, which also receives
            ' session, module and start row.
            pResultSet.Execute(
                                piClassCode
                              )

            ' Each row is "code<TAB>name", so "A1<TAB>Outpatient" gives ItemCode A1 and ItemName
            ' Outpatient, and any extra fields are ignored. A row without a tab throws at index 1,
            ' and the items already added stay in the result next to the error.
            Do While pResultSet.Next()
                Dim classItem As New ClassItem
                Dim strBuf As String = String.Empty
                strBuf = pResultSet.GetData(1).ToString()
                With classItem
                    .ItemCode = strBuf.Split(vbTab)(0)
                    .ItemName = strBuf.Split(vbTab)(1)
                End With
                result.ClassItemList.Add(classItem)
            Loop

        Catch ex As Exception
            '例外が発生した時の処理
            logFn.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetClassItemList", ex.Message + ex.ToString())

            ' Catch runs before Finally, so cacheFunc is still connected for this lookup. The text
            ' joins ex.Message with the full ex.ToString().
            Dim msg As New WebFunction.MessageFunction(cacheFunc)
            msg.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.Message + ex.ToString())

            'メッセージ情報
            result.ErrorMessageInfo.ErrMsgInfo = msg.MessageInfo
            result.ErrorMessageInfo.ErrorHandle = 99
        Finally

            If Not pResultSet Is Nothing Then
                pResultSet.Close()
            End If

            'DisConnect
            cacheFunc.DisConnectCache(piTerminalId)
            ' Released after DisConnectCache, whereas WriteUsageHistory and GetPost release before
            ' disconnecting.
            If Not pResultSet Is Nothing Then
                cacheFunc.ReleaseObject(pResultSet)
            End If

            logFn = Nothing
            cacheFunc = Nothing
        End Try

        Return result
    End Function
#End Region

#Region "区分項目一覧取得（選択したキャッシュオブジェクトからデータを取得する）"

    ''' <summary>
    ''' 区分項目一覧取得（選択したキャッシュオブジェクトからデータを取得する）
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piClassCode">区分コード</param>
    ''' <param name="piCacheFunction">キャッシュオブジェクト</param>
    ''' <returns>区分項目リスト結果</returns>
    ''' <remarks></remarks>
    Public Function GetClassItemList(ByVal piSessionId As String,
                                       ByVal piTerminalId As String,
                                       ByVal piClassCode As String,
                                       ByRef piCacheFunction As WebFunction.CacheFunction) As ClassItemListResultModel

        ' Runs the same query and parsing as the overload above, but on a CacheFunction the caller
        ' has already connected. Nothing here connects or disconnects, so the caller must connect
        ' first and disconnect afterwards.
        Dim result As New ClassItemListResultModel
        Dim logFn As New WebFunction.LogFileFunction
        Dim pResultSet As CacheActiveX.ResultSet = Nothing

        Try
            ' piCacheFunction is ByRef but is never reassigned here; only its Factory and the
            ' message helper built on it are used.
            pResultSet = piCacheFunction.Factory.ResultSet("Mst.ClassificationItem", "GetData")

            pResultSet.Execute(
                                piClassCode
                              )

            Do While pResultSet.Next()
                Dim classItem As New ClassItem
                Dim strBuf As String = String.Empty
                strBuf = pResultSet.GetData(1).ToString()
                With classItem
                    .ItemCode = strBuf.Split(vbTab)(0)
                    .ItemName = strBuf.Split(vbTab)(1)
                End With
                result.ClassItemList.Add(classItem)
            Loop

        Catch ex As Exception
            '例外が発生した時の処理
            logFn.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetClassItemList", ex.Message + ex.ToString())

            ' The message is looked up through the caller's connection, which is still open
            ' because this method never closes it.
            Dim msg As New WebFunction.MessageFunction(piCacheFunction)
            msg.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.Message + ex.ToString())

            'メッセージ情報
            result.ErrorMessageInfo.ErrMsgInfo = msg.MessageInfo
            result.ErrorMessageInfo.ErrorHandle = 99
        Finally

            If Not pResultSet Is Nothing Then
                pResultSet.Close()
                ' Only the result set is closed and released; the connection stays with the
                ' caller.
                piCacheFunction.ReleaseObject(pResultSet)
            End If

            logFn = Nothing

        End Try

        Return result
    End Function

#End Region

#End Region

#Region "ロック処理"

#Region "ロック"
    ''' <summary>
    ''' ロック実行
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piGlobalName">グローバル名</param>
    ''' <param name="piIdKey">排他キー</param>
    ''' <param name="piLockMode">ロックモード</param>
    ''' <param name="piTimeOut">タイムアウト</param>
    ''' <param name="piPatientId">排他キー２</param>
    ''' <returns>MessageInfoModel</returns>
    Public Function Lock(ByVal piSessionId As String,
                      ByVal piTerminalId As String,
                      ByVal piGlobalName As String,
                      ByVal piIdKey As String,
                      ByVal piLockMode As String,
                      ByVal piTimeOut As Integer,
                      Optional ByVal piPatientId As String = "") As MessageInfoModel

        ' Passes the global name, key, session, mode, timeout, an empty Syslist and the optional
        ' second key to Cm.LockData's Lock, then turns its return code into a MessageInfoModel.
        Dim errMsg As New MessageInfoModel
        Dim cacheFunc As New WebFunction.CacheFunction
        Dim logFn As New WebFunction.LogFileFunction
        Dim cacheLock As Object = Nothing
        Dim returnCode As Integer
        Dim msg As WebFunction.MessageFunction
        ' Handed to the cache's Lock call as an empty Syslist and released in Finally on every
        ' path.
        Dim cacheOrder As New CacheActiveX.Syslist

        Try
            If cacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                errMsg.ErrorHandle = cacheFunc.ErrorHandle
                errMsg.ErrMsgInfo = cacheFunc.ErrorMessageInfo
                ' GoTo leaves the Try block, so Finally still runs: the connection is disconnected
                ' and cacheOrder released, while cacheLock is still Nothing and is skipped.
                GoTo exit_procedure
            End If

            'キャッシュオブジェクト
            cacheLock = cacheFunc.Factory.Static("Cm.LockData")

            '戻り値
            returnCode = 0

            'ロックを行う
            returnCode = cacheLock.Lock(piGlobalName, piIdKey, piSessionId, piLockMode, piTimeOut, cacheOrder, piPatientId)

            msg = New WebFunction.MessageFunction(cacheFunc)
            ' Maps the cache return code. 0 gives ErrorHandle 1 with the helper's MessageInfo; any
            ' other code gives ErrorHandle 0 and leaves ErrMsgInfo as created. No GetMessage call
            ' is made on this helper beforehand.
            If returnCode = 0 Then
                errMsg.ErrMsgInfo = msg.MessageInfo
                errMsg.ErrorHandle = 1
            Else
                errMsg.ErrorHandle = 0
            End If

            returnCode = 0

        Catch ex As Exception
            returnCode = 0
            logFn.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "Lock", ex.Message + ex.ToString())
            ' As in GetClassItemList, the catch runs while still connected, so the message for
            ' handle 99 can be looked up.
            Dim msgFn As New WebFunction.MessageFunction(cacheFunc)
            msgFn.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.Message + ex.ToString())
            errMsg.ErrMsgInfo = msgFn.MessageInfo
            errMsg.ErrorHandle = 99
        Finally
            'DisConnect
            cacheFunc.DisConnectCache(piTerminalId)
            logFn = Nothing

            ' Released after DisConnectCache, the same order as GetClassItemList.
            cacheFunc.ReleaseObject(cacheOrder)

            If Not cacheLock Is Nothing Then
                cacheFunc.ReleaseObject(cacheLock)
            End If
        End Try
exit_procedure:
        ' Holds ErrorHandle 1 or 0 from the lock call, 99 after an exception, or the connection's
        ' handle after a failed connect.
        Return errMsg
    End Function
#End Region

#Region "一括ロック"
    ''' <summary>
    ''' 一括ロック実行
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piGlobalName">グローバル名</param>
    ''' <param name="piIdKey">排他キー</param>
    ''' <param name="piLockMode">ロックモード</param>
    ''' <param name="piTimeOut">タイムアウト</param>
    ''' <param name="piPatientId">排他キー２</param>
    ''' <returns>MessageInfoModel</returns>
    Public Function ImLock(ByVal piSessionId As String,
                      ByVal piTerminalId As String,
                      ByVal piGlobalName As String,
                      ByVal piIdKey As String,
                      ByVal piLockMode As String,
                      ByVal piTimeOut As Integer,
                      Optional ByVal piPatientId As String = "") As MessageInfoModel

        ' Follows the same flow as Lock, but over the Im connection (ImConnectCache, ImFactory,
        ' ImDisConnectCache), calling LockAllFacility on Im.CommonLibrary with the same arguments.
        Dim errMsg As New MessageInfoModel
        Dim cacheFunc As New WebFunction.CacheFunction
        Dim logFn As New WebFunction.LogFileFunction
        Dim cacheLock As Object = Nothing
        Dim returnCode As Integer
        Dim cacheOrder As New CacheActiveX.Syslist

        Try
            If cacheFunc.ImConnectCache(piSessionId, piTerminalId) = False Then
                errMsg.ErrorHandle = cacheFunc.ErrorHandle
                errMsg.ErrMsgInfo = cacheFunc.ErrorMessageInfo
                ' As in Lock, jumping out of Try still runs Finally, which here calls
                ' ImDisConnectCache.
                GoTo exit_procedure
            End If

            'キャッシュオブジェクト
            cacheLock = cacheFunc.ImFactory.Static("Im.CommonLibrary")

            '戻り値
            returnCode = 0

            'ロックを行う
            returnCode = cacheLock.LockAllFacility(piGlobalName, piIdKey, piSessionId, piLockMode, piTimeOut, cacheOrder, piPatientId)

            ' Uses the same code mapping as Lock (0 gives 1, anything else gives 0), but sets no
            ' MessageInfo for either outcome.
            If returnCode = 0 Then
                errMsg.ErrorHandle = 1
            Else
                errMsg.ErrorHandle = 0
            End If

            returnCode = 0

        Catch ex As Exception
            returnCode = 0
            logFn.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "ImLock", ex.Message + ex.ToString())
            ' The error message is built in place rather than through MessageFunction, so no cache
            ' lookup is made. It gets message id 99, error type and icon, small black text, a
            ' single OK button, and the exception text as the body.
            errMsg.ErrorHandle = 99
            errMsg.ErrMsgInfo.SubId = "WebFunction"
            errMsg.ErrMsgInfo.MsgId = 99
            errMsg.ErrMsgInfo.Message = ex.Message + ex.ToString()
            errMsg.ErrMsgInfo.MessageType = WebFunction.MessageInfo.MsgType.Error 'エラー
            errMsg.ErrMsgInfo.FontSize = WebFunction.MessageInfo.FontSizeType.Small
            errMsg.ErrMsgInfo.FontColor = WebFunction.MessageInfo.FontColorType.Black '黒
            errMsg.ErrMsgInfo.Icon = WebFunction.MessageInfo.IconType.Error 'エラー
            errMsg.ErrMsgInfo.BottonCount = 1 'ボタン数（OKボタンのみ）
            errMsg.ErrMsgInfo.BottonCaption(0) = "OK"
        Finally
            'DisConnect
            cacheFunc.ImDisConnectCache(piTerminalId)
            logFn = Nothing

            cacheFunc.ReleaseObject(cacheOrder)

            If Not cacheLock Is Nothing Then
                cacheFunc.ReleaseObject(cacheLock)
            End If
        End Try
exit_procedure:
        ' Holds ErrorHandle 1 or 0 from LockAllFacility, 99 after an exception, or the
        ' connection's handle after a failed Im connect.
        Return errMsg
    End Function

#End Region

#End Region

End Class
