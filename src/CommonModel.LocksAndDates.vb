' Wraps calls to the cache server for record locks, calendar and post-class lookups, and
' server-side date arithmetic, and returns the results in forms the screens use. Each method
' follows the same order. It opens a connection with CacheFunction, gets a static class object by
' name from the factory, makes one late-bound call and maps the return into a model or a string.
' In Finally it disconnects and releases the COM objects it created. Lock and unlock calls treat a
' return of 0 as refusal and any other value as success. Connection failures and exceptions caught
' inside each Try become error fields, an error list entry, "5" or an empty string, depending on
' the method.
Imports WebFunction


Partial Public Class CommonModel

    ''' <summary>
    ''' [機能]        文書をロックし、ロックしてしまった人を取得する
    ''' [機能説明]    ロック解除時にも使う。新ロック
    ''' [パラメータ］
    '''   piSessionId；セッションＩＤ
    '''   piTerminalId；端末ＩＤ
    '''   piGlobalName；対象キャッシュ（データタイプ名）
    '''   piIdKey；対象ID
    '''   piLockMode；ロックモード
    '''              -1: 解放
    '''               0: 共有用
    '''               1: 排他用
    '''               2: 再帰的排他
    '''   piTimeout；待ち時間（単位:秒 省略='Lock'メソッドのタイムアウト値を使用）
    ''' </summary>
    Public Function LockAndGetLockInfo(ByVal piSessionId As String, ByVal piTerminalId As String, ByVal piGlobalName As String, ByVal piIdKey As String, ByVal piLockMode As String, ByVal piTimeOut As Integer, Optional ByVal piPatientId As String = "") As LockInfoModel
        Dim retObj As New LockInfoModel() ' 0502 画面向けて

        Dim cacheControl As New WebFunction.CacheFunction
        Dim cmpLogFile As New WebFunction.LogFileFunction
        Dim lockInfo As CacheActiveX.Syslist
        Dim cacheLock As Object = Nothing
        Dim result As Integer = 0 '//↓待ち時間は‘LOCK'メソッドのタイムアウト利用

        ' lockInfo is created before the Try so that Finally can release it on every path,
        ' including a failed connection.
        lockInfo = New CacheActiveX.Syslist

        Try
            ' キャッシュ接続準備
            If cacheControl.ConnectCache(piSessionId, piTerminalId) = False Then
                ' 接続エラー
                With retObj
                    .ErrorHandle = cacheControl.ErrorHandle
                    .ErrMsgInfo = cacheControl.ErrorMessageInfo
                End With
                ' Exit Try still runs Finally, so the caller gets back only the connection error
                ' fields, and the connection and lockInfo are still cleaned up.
                Exit Try
            End If

            ' ロックメソッド実行
            cacheLock = cacheControl.Factory.Static("Cm.LockData")
            ' The server fills lockInfo with details of the current holder when the lock is
            ' refused. The timeout and mode are passed through unchanged, and piPatientId defaults
            ' to an empty string.
            result = cacheLock.Lock(piGlobalName, piIdKey, piSessionId, piLockMode, piTimeOut, lockInfo, piPatientId)

            '追加処理
            Dim _msgObj As New WebFunction.MessageFunction(cacheControl)

            ' A return of 0 means the lock was not obtained. Items 1 to 5 of the 1-based Syslist
            ' are copied so the screen can show who holds the record, and Cancel tells the caller
            ' to stop. Any other return value sets only Success and leaves the holder fields
            ' unset.
            If result = 0 Then
                'ロックされた場合
                With retObj
                    .UserId = lockInfo(1)
                    .UserName = lockInfo(2)
                    .TerminalId = lockInfo(3)
                    .ProcessDate = lockInfo(4)
                    .ProcessTime = lockInfo(5)
                    ' The message is read from a MessageFunction bound to the same connection,
                    ' while that connection is still open.
                    .ErrMsgInfo = _msgObj.MessageInfo
                    .ErrorHandle = ActionFlg.Cancel
                End With
            Else
                retObj.ErrorHandle = ActionFlg.Success
            End If

            result = 0

        Catch ex As Exception
            ' The exception is logged with its message and full text, then turned into an
            ' ERROR_FUNCTION message. ErrorHandle receives that message id rather than an
            ' ActionFlg value, so callers have to handle that case too.
            cmpLogFile.WriteLog(piTerminalId, LogFileFunction.LogType.FUNCTION_LOG, "CommonModel", "LockAndGetLockInfo", ex.Message + ex.ToString())
            Dim _msgObj As New WebFunction.MessageFunction(cacheControl)
            _msgObj.GetMessage(piSessionId, piTerminalId, "WebFunction", WebFunction.Constants.MessageId.ERROR_FUNCTION, ex.Message + ex.ToString())
            retObj.ErrMsgInfo = _msgObj.MessageInfo
            retObj.ErrorHandle = WebFunction.Constants.MessageId.ERROR_FUNCTION

        Finally
            ' キャッシュ切断
            cacheControl.DisConnectCache(piTerminalId)
            cmpLogFile = Nothing

            cacheControl.ReleaseObject(lockInfo)

            If cacheLock IsNot Nothing Then
                cacheControl.ReleaseObject(cacheLock)
            End If

        End Try

        Return retObj
    End Function


    ''' <summary>
    ''' Releases a lock through the same Cm.LockData class as LockAndGetLockInfo and maps the result
    ''' the same way: 0 gives Cancel plus the server message, and any other value gives Success. It
    ''' takes no timeout and returns no holder information.
    ''' </summary>
    Public Function UnLock(ByVal piSessionId As String,
                           ByVal piTerminalId As String,
                           ByVal piGlobalName As String,
                           ByVal piIdKey As String,
                           ByVal piLockMode As String) As MessageInfoModel

        Dim clsModel As New MessageInfoModel()

        Dim clsCmLogFile As New LogFileFunction
        Dim clsCacheFunction As New CacheFunction

        Dim cacheLock As Object = Nothing

        Dim result As Integer = 0

        Try

            '接続エラー
            If clsCacheFunction.ConnectCache(piSessionId, piTerminalId) = False Then

                With clsModel
                    .ErrorHandle = clsCacheFunction.ErrorHandle
                    .ErrMsgInfo = clsCacheFunction.ErrorMessageInfo
                End With

                ' Leaving the Try here still runs Finally, so the connection is closed and the
                ' model carries only the connection error.
                Exit Try
            End If

            cacheLock = clsCacheFunction.Factory.Static("Cm.LockData")
            result = cacheLock.UnLock(piGlobalName, piIdKey, piSessionId, piLockMode)

            Dim msgObj As New WebFunction.MessageFunction(clsCacheFunction)

            ' Cancel here means the unlock call returned 0; the message attached comes from the
            ' MessageFunction on the open connection.
            If result = 0 Then
                'ロックされた場合
                With clsModel
                    .ErrMsgInfo = msgObj.MessageInfo
                    .ErrorHandle = ActionFlg.Cancel
                End With

            Else
                clsModel.ErrorHandle = ActionFlg.Success

            End If

        Catch ex As Exception
            clsCmLogFile.WriteLog(piTerminalId, LogFileFunction.LogType.FUNCTION_LOG, "CommonModel", "UnLock", ex.Message + ex.ToString())

            Dim msgObj As New WebFunction.MessageFunction(clsCacheFunction)
            msgObj.GetMessage(piSessionId, piTerminalId, "WebFunction", WebFunction.Constants.MessageId.ERROR_FUNCTION, ex.Message + ex.ToString())

            clsModel.ErrMsgInfo = msgObj.MessageInfo
            clsModel.ErrorHandle = WebFunction.Constants.MessageId.ERROR_FUNCTION

        Finally
            clsCacheFunction.DisConnectCache(piTerminalId)

            If cacheLock IsNot Nothing Then
                clsCacheFunction.ReleaseObject(cacheLock)
            End If

            clsCmLogFile = Nothing
            clsCacheFunction = Nothing

        End Try

        Return clsModel

    End Function
    '******************************************************************
    '[機能] メッセージ入力画面専用 院内情報系のUnLockメソッドを実行。
    ' [引数] piSessionId：セッションID
    '        piTerminalId：端末ID
    '        piGlobalName：対象キャッシュ名
    '        piIdKey：対象ID
    '        piLockMode：ロック解除モード
    Public Function ImUnLock(ByVal piSessionId As String,
                           ByVal piTerminalId As String,
                           ByVal piGlobalName As String,
                           ByVal piIdKey As String,
                           ByVal piLockMode As String) As MessageInfoModel

        Dim clsModel As New MessageInfoModel()

        Dim cmpLogFile As New LogFileFunction
        Dim cacheControl As New CacheFunction

        Dim cacheLock As Object = Nothing

        Dim result As Integer = 0

        Try

            ' キャッシュ接続準備（院内情報系）
            If cacheControl.ImConnectCache(piSessionId, piTerminalId) = False Then
                With clsModel
                    .ErrorHandle = cacheControl.ErrorHandle
                    .ErrMsgInfo = cacheControl.ErrorMessageInfo
                End With
                Exit Try
            End If

            ' ロック解除メソッド実行
            cacheLock = cacheControl.ImFactory.Static("Im.CommonLibrary")
            ' The object comes from ImFactory on the Im connection, and Finally closes that
            ' connection with ImDisConnectCache rather than DisConnectCache.
            result = cacheLock.UnLockAllFacility(piGlobalName, piIdKey, piSessionId, piLockMode)

            ' Unlike UnLock, this sets raw values (1 when UnLockAllFacility returns 0, and 0
            ' otherwise) and fetches no message from the server on either path.
            If result = 0 Then
                clsModel.ErrorHandle = 1
            Else
                clsModel.ErrorHandle = 0
            End If

        Catch ex As Exception

            cmpLogFile.WriteLog(piTerminalId, LogFileFunction.LogType.FUNCTION_LOG, "CommonModel", "ImUnLock", ex.Message + ex.ToString())

            ' The error message is built field by field instead of through MessageFunction: normal
            ' type and font, black text, an error icon and a single OK button at caption index 0.
            clsModel.ErrorHandle = WebFunction.Constants.MessageId.ERROR_FUNCTION
            clsModel.ErrMsgInfo.SubId = "WebFunction"
            clsModel.ErrMsgInfo.MsgId = WebFunction.Constants.MessageId.ERROR_FUNCTION
            clsModel.ErrMsgInfo.Message = ex.Message + ex.ToString()
            clsModel.ErrMsgInfo.MessageType = MessageInfo.MsgType.Normal

            clsModel.ErrMsgInfo.FontSize = MessageInfo.FontSizeType.Normal
            clsModel.ErrMsgInfo.FontColor = MessageInfo.FontColorType.Black
            clsModel.ErrMsgInfo.Icon = MessageInfo.IconType.Error

            clsModel.ErrMsgInfo.BottonCount = 1
            clsModel.ErrMsgInfo.BottonCaption(0) = "OK"

        Finally

            ' キャッシュ切断（院内情報系）
            cacheControl.ImDisConnectCache(piTerminalId)

            If cacheLock IsNot Nothing Then
                cacheControl.ReleaseObject(cacheLock)
            End If

            cmpLogFile = Nothing
            cacheControl = Nothing

        End Try

        Return clsModel

    End Function
    ''' <summary>
    '''カレンダー月のカレントとその前後１ヶ月の情報を一括取得
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="moduleName">モジュール名</param>
    ''' <param name="userId">ユーザーID</param>
    ''' <param name="BaseMonth">抽出基本月</param>
    ''' <param name="piThreeMonthFlg">起動フラグ</param>
    Public Function GetCalendarInfo(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String, ByVal userId As String, ByVal BaseMonth As String, ByVal piThreeMonthFlg As String, Optional ByVal OriginalInfo() As String = Nothing) As List(Of ClassCalendarInfo)
        Dim _logWriter As New WebFunction.LogFileFunction()
        ' _cacheHoliday is never Nothing, and Finally releases it unconditionally, even when the
        ' factory call did not run.
        Dim _cacheHoliday As Object = New Object()
        Dim _syslist As CacheActiveX.Syslist
        Dim i As Integer = 0
        Dim _retList As List(Of ClassCalendarInfo) = New List(Of ClassCalendarInfo)
        Dim _retSys As CacheActiveX.Syslist

        _syslist = New CacheActiveX.Syslist

        Dim _cacheControl As New WebFunction.CacheFunction

        ' The connection is tried outside the Try. On failure the returned list holds one entry
        ' with empty fields whose LoginCheckResult carries the error, and only _syslist needs
        ' releasing, because _retSys and the holiday object do not exist yet.
        If _cacheControl.ConnectCache(sessionId, terminalId, True) = False Then
            ' 接続エラー
            Dim classCalendar As ClassCalendarInfo = New ClassCalendarInfo(String.Empty, String.Empty, String.Empty)
            With classCalendar.LoginCheckResult
                .ErrorHandle = _cacheControl.ErrorHandle
                .ErrMsgInfo = _cacheControl.ErrorMessageInfo
            End With
            _retList.Insert(i, classCalendar)
            _cacheControl.ReleaseObject(_syslist)
            Return _retList
        End If
        _retSys = New CacheActiveX.Syslist

        Try
            ' OriginalInfo items are forwarded to the server in order as extra parameters; when
            ' OriginalInfo is omitted the server gets an empty list.
            If OriginalInfo IsNot Nothing Then
                For parameter = 0 To OriginalInfo.Length - 1
                    _syslist.Add(OriginalInfo(parameter))
                Next
            End If
            _cacheHoliday = _cacheControl.Factory.Static("Mst.HospitalHoliday")
            ' The placeholder Syslist is released before the variable is overwritten with the
            ' server's result, which Finally then releases.
            _cacheControl.ReleaseObject(_retSys)
            _retSys = _cacheHoliday.GetCalendarInfo(sessionId, moduleName, terminalId, userId, BaseMonth, piThreeMonthFlg, _syslist)

            ' The returned Syslist is also 1-based, so the loop runs from 1 to Count. Each row
            ' must hold at least three tab-separated fields. For example, "x<TAB>y<TAB>z"
            ' becomes ClassCalendarInfo("x", "y", "z"). A row with fewer fields throws, and
            ' the exception is caught below, which puts an error entry first.
            For index = 1 To _retSys.Count
                Dim _parts As String() = _retSys(index).ToString.Split(vbTab)
                ' i always equals the current list count, so Insert(i, ...) appends and keeps the
                ' server's row order.
                _retList.Insert(i, New ClassCalendarInfo(_parts(0), _parts(1), _parts(2)))
                i += 1
            Next
        Catch ex As Exception
            _logWriter.WriteLog(terminalId, LogFileFunction.LogType.FUNCTION_LOG, "CommonModel", "GetCalendarInfo", ex.ToString())
            ' Rows added before the failure stay in the list, shifted down behind the error entry
            ' at index 0. For example, if row 3 throws, the list becomes error, row 1, row 2.
            _retList.Insert(0, New ClassCalendarInfo(String.Empty, String.Empty, String.Empty) With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally
            _cacheControl.ReleaseObject(_retSys)

            _cacheControl.ReleaseObject(_syslist)
            _cacheControl.ReleaseObject(_cacheHoliday)
            _cacheControl.DisConnectCache(terminalId)
            _logWriter = Nothing
        End Try

        Return _retList
    End Function

    ''' <summary>
    ''' [機能]        指定日付時点でのポストの医師分類区分を取得する
    ''' [備考]      　なし
    ''' [パラメータ］
    '''   piSessionId：セッションＩＤ
    '''   piModuleName：機能名称（診療メニュー：MF01160）
    '''   piTerminalId；端末ＩＤ
    '''   piPostCode；ポストコード
    '''   piBaseDate；基準年月日
    ''' </summary>
    ''' <returns>1: 専門医
    ''' 　　　　 2: 一般医
    ''' 　　　　 3: 専攻医
    ''' 　　　　 4: 初期臨床研修医
    ''' 　　　　 5: 取得できず
    ''' </returns>
    Public Function GetAssignPostClass(ByVal piSessionId As String, ByVal piModuleName As String, ByVal piTerminalId As String, ByVal piPostCode As String, ByVal piBaseDate As String) As String

        ' "5" is the value the summary gives for "could not be obtained". It is returned when the
        ' connection fails or any exception is caught.
        Dim result As String = "5"

        Dim _LogWriter As New WebFunction.LogFileFunction()
        Dim _cachePostClass As Object = Nothing
        Dim _paramList As CacheActiveX.Syslist = Nothing
        Dim _retInfo As Object = Nothing

        Dim _cacheControl As New WebFunction.CacheFunction

        Try
            If _cacheControl.ConnectCache(piSessionId, piTerminalId) = False Then
                ' A connection failure is only logged, not reported; the caller just sees "5".
                _LogWriter.WriteLog(piTerminalId, LogFileFunction.LogType.FUNCTION_LOG, "CommonModel", "GetAssignPostClass", "接続エラー")
                Exit Try
            End If

            _paramList = New CacheActiveX.Syslist

            ' The server receives the values by position, post code first and base date second.
            _paramList.Add(piPostCode)  ' ポストコード
            _paramList.Add(piBaseDate)  ' 基準日

            _cachePostClass = _cacheControl.Factory.Static("Mst.PostClass")
            _retInfo = _cachePostClass.GetAssignPostClass(piSessionId, piModuleName, _paramList)

            ' Whatever the server returns is passed through as text; nothing checks that it falls
            ' within 1 to 5.
            result = _retInfo.ToString

        Catch ex As Exception
            _LogWriter.WriteLog(piTerminalId, LogFileFunction.LogType.FUNCTION_LOG, "CommonModel", "GetAssignPostClass", ex.Message + ex.ToString())
        Finally
            _cacheControl.DisConnectCache(piTerminalId)

            ' Both objects can still be Nothing if the connection failed or the call threw early,
            ' hence the checks before release.
            If _cachePostClass IsNot Nothing Then
                _cacheControl.ReleaseObject(_cachePostClass)
            End If

            If _paramList IsNot Nothing Then
                _cacheControl.ReleaseObject(_paramList)
            End If

            _LogWriter = Nothing
            _cacheControl = Nothing
        End Try

        Return result

    End Function
    ''' <summary>
    ''' サーバの日時情報(和暦）取得
    ''' </summary>
    ''' <param name="terminalId">端末ＩＤ</param>
    ''' <param name="sessionId">セッションＩＤ</param>
    ''' <remarks>サーバの日付時刻取得(和暦）</remarks>
    Public Function GetServerDateTime(ByVal terminalId As String, ByVal sessionId As String) As String
        Dim result As String = String.Empty
        Dim _cacheControl As New WebFunction.CacheFunction

        ' A connection failure returns an empty string before the Try, so nothing is logged and
        ' nothing needs releasing.
        If _cacheControl.ConnectCache(sessionId, terminalId) = False Then
            Return result
        End If

        Dim _cacheLibrary As Object = New Object
        Dim _logWriter As New WebFunction.LogFileFunction()

        Try
            Dim retDateFormat_nen_tsuki_niti As String = String.Empty
            Dim retTimeFormat_jikan_fun_byou As String = String.Empty
            Dim retYoubi As String = String.Empty


            _cacheLibrary = _cacheControl.Factory.Static("Cm.Library")
            ' The date comes back as the return value, while the time and weekday come back
            ' through the two variables passed to the late-bound call.
            retDateFormat_nen_tsuki_niti = _cacheLibrary.GetServerDateTime(retTimeFormat_jikan_fun_byou, retYoubi)

            ' Joins the three values with commas. For example, date D, time T and weekday W give
            ' "D,T,W". Even when all three are empty the result is ",,", so only an empty string
            ' signals failure.
            result = retDateFormat_nen_tsuki_niti & "," & retTimeFormat_jikan_fun_byou & "," & retYoubi

        Catch ex As Exception
            'エラー時の処理
            _logWriter.WriteLog(terminalId, LogFileFunction.LogType.FUNCTION_LOG, "CommonModel", "GetServerDateTime", ex.ToString())
            result = String.Empty
        Finally
            _cacheControl.ReleaseObject(_cacheLibrary)
            _cacheControl.DisConnectCache(terminalId)
            _logWriter = Nothing
            _cacheControl = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' 日付計算
    ''' </summary>
    ''' <param name="terminalId">端末ＩＤ</param>
    ''' <param name="sessionId">セッションＩＤ</param>
    ''' <param name="baseDate">基本となる日付（YYYYMMDDを想定）</param>
    ''' <param name="interval">間隔を指定（D:日数 W:週数 M:月数 Y:年数）</param>
    ''' <param name="changeValue">基本日付に対する加算した値（マイナスを入れる時は減算される）</param>
    Public Function ChangeDate(ByVal terminalId As String, ByVal sessionId As String, ByVal baseDate As String, ByVal interval As String, ByVal changeValue As String) As String
        Dim result As String = String.Empty
        Dim _cacheControl As New WebFunction.CacheFunction

        If _cacheControl.ConnectCache(sessionId, terminalId) = False Then
            Return result
        End If

        Dim _cacheLibrary As Object = New Object
        Dim _logWriter As New WebFunction.LogFileFunction()

        Try

            _cacheLibrary = _cacheControl.Factory.Static("Cm.Library")
            ' All three arguments go to the server unchanged, and the server does the arithmetic.
            ' Per the summary, interval "M" with changeValue "-1" moves one month back.
            result = _cacheLibrary.DateAdd(baseDate, interval, changeValue)

        Catch ex As Exception
            'エラー時の処理
            _logWriter.WriteLog(terminalId, LogFileFunction.LogType.FUNCTION_LOG, "CommonModel", "ChangeDate", ex.ToString())
            ' An empty string is the only failure signal, the same as for a failed connection
            ' above.
            result = String.Empty
        Finally
            _cacheControl.ReleaseObject(_cacheLibrary)
            _cacheControl.DisConnectCache(terminalId)
            _logWriter = Nothing
            _cacheControl = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' 基準日より前日/翌日の開設日／休診日を参照し、翌日の場合は開設日にあたる日を、前日の場合は休診日にあたる日を返します。（土日含む）
    ''' </summary>
    ''' <param name="terminalId">端末ＩＤ</param>
    ''' <param name="sessionId">セッションＩＤ</param>
    ''' <param name="patientId">患者ＩＤ</param>
    ''' <param name="baseDate">基準となる日付（YYYYMMDDを想定）</param>
    ''' <param name="dayMoveType">（Future:翌日 Before:前日)</param>
    ''' <param name="frontFlg">（1:翌日／前日に関わらず次／前の開設日とする 2:同日開設の予約が存在すればそれを採用する）</param>
    Public Function GetDayMoveDate(ByVal terminalId As String, ByVal sessionId As String, ByVal patientId As String, ByVal baseDate As String, ByVal dayMoveType As String, ByVal frontFlg As String) As String
        Dim result As String = String.Empty
        Dim _cacheControl As New WebFunction.CacheFunction

        If _cacheControl.ConnectCache(sessionId, terminalId) = False Then
            Return result
        End If

        Dim _cacheLibrary As Object = New Object
        Dim _logWriter As New WebFunction.LogFileFunction()

        Try

            _cacheLibrary = _cacheControl.Factory.Static("Cm.Library")
            ' This is a pass-through; the server interprets dayMoveType and frontFlg. An empty
            ' string means the connection failed or the call threw.
            result = _cacheLibrary.GetDayMoveDate(patientId, baseDate, dayMoveType, frontFlg)

        Catch ex As Exception
            'エラー時の処理
            _logWriter.WriteLog(terminalId, LogFileFunction.LogType.FUNCTION_LOG, "CommonModel", "GetDayMoveDate", ex.ToString())
            result = String.Empty
        Finally
            _cacheControl.ReleaseObject(_cacheLibrary)
            _cacheControl.DisConnectCache(terminalId)
            _logWriter = Nothing
            _cacheControl = Nothing
        End Try
        Return result
    End Function
End Class
