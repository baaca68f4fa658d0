' Wraps calls into server-side cache library classes for several kinds of data: admission date and
' time, profile display data, the facility list, shared Flutter parameters and key-value data, CSS
' class info and environment setup values. Almost every method follows the same sequence. It
' connects a WebFunction.CacheFunction for the session and terminal, gets a library object through
' Factory.Static (or ImFactory.Static for the facility list), and makes one late-bound call on it.
' It then copies the result into .NET types, and in Finally it releases the cache-side objects and
' disconnects. Exceptions are caught, written to the log through LogFileFunction and turned into a
' failure or empty return value rather than rethrown. ElecPreGetEnvironmentSetupData is the
' exception: it borrows a connection the caller has already opened and leaves connecting and
' disconnecting to that caller.
Partial Public Class CommonModel

#Region "IDOGetAdmissiondata"
    ''' <summary>
    ''' 入院日時取得
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="piPatientId">患者Id</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAdmissiondata(terminalId As String, sessionId As String, piPatientId As String, piTargetDate As String) As AdmissionDateTime
        Dim logFunc As New WebFunction.LogFileFunction
        Dim retData As AdmissionDateTime
        'キャッシュ機能
        Dim cache As New WebFunction.CacheFunction
        ' Starts as a plain Object, so it is never Nothing and the Finally block passes it to
        ' ReleaseObject whether or not the library object was fetched.
        Dim wkMoveLibObj As New Object

        ' Created before the Try so the caller gets an AdmissionDateTime, never Nothing, even when
        ' the connection or the library call fails.
        retData = New AdmissionDateTime()

        Try

            ' On connection failure the error is logged and Exit Try jumps straight to Finally,
            ' which still disconnects and releases.
            If Not cache.ConnectCache(sessionId, terminalId, True) Then
                'ログファイルに書き込み
                logFunc.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetAdmissiondata", "接続エラー")
                Exit Try
            End If

            Dim result As String = String.Empty
            wkMoveLibObj = cache.Factory.Static("Od.MoveLibrary")
            ' The library returns the admission date and time together as one tab-separated
            ' string.
            result = wkMoveLibObj.GetPatientEnforcedInfoDateTime(piPatientId, piTargetDate)

            With retData
                ' Field 0 is the date and field 1 the time, so "A<tab>B" gives AdmissionDate "A"
                ' and AdmissionTime "B". A result with no tab makes index 1 throw, which is caught
                ' and logged, leaving the date set but the time unset.
                .AdmissionDate = result.Split(ControlChars.Tab)(0)
                .AdmissionTime = result.Split(ControlChars.Tab)(1)
            End With
        Catch ex As Exception
            'ログファイルに書き込み
            logFunc.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetAdmissiondata", ex.Message & ex.ToString)

        Finally
            ' Runs on every path, including the early exit after a failed connection.
            cache.DisConnectCache(terminalId)
            If wkMoveLibObj IsNot Nothing Then
                cache.ReleaseObject(wkMoveLibObj)
            End If
            logFunc = Nothing
            cache = Nothing
        End Try

        Return retData
    End Function
#End Region

#Region "マイプロファイルデータ作成処理"
    ''' <summary>
    ''' マイプロファイルデータ作成処理
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piModuleName">ページ名</param>
    ''' <param name="piUserId">ユーザーID</param>
    ''' <param name="piUniqueCode">ユニークコード</param>
    ''' <param name="piTargetDate">基準日</param>
    ''' <param name="piProfileClass">表示区分</param>
    ''' <param name="piItemIdList">項目IDリスト</param>
    ''' <returns>結果モデル</returns>
    ''' <remarks>マイプロファイルデータを作成する</remarks>
    Public Function MakeMyProfileDispItem(piSessionId As String,
                               piTerminalId As String,
                               piModuleName As String,
                               piUserId As String,
                               piUniqueCode As String,
                               piTargetDate As String,
                               piProfileClass As String,
                               piItemIdList As String()) As ResultModel

        ' Returned as-is when the connection fails, carrying the cache's ErrorHandle and message
        ' info instead of a result.
        Dim ret As New ResultModel()
        Dim logFunc As New WebFunction.LogFileFunction
        Dim cacheParamList As New CacheActiveX.Syslist

        Dim cache As New WebFunction.CacheFunction

        '-------------------------------------------------------
        'キャッシュ接続
        '-------------------------------------------------------
        If Not cache.ConnectCache(piSessionId, piTerminalId, True) Then
            ret.MessageInfo.ErrorHandle = cache.ErrorHandle
            ret.MessageInfo.ErrMsgInfo = cache.ErrorMessageInfo
            Return ret
        End If

        Dim wkLibObj As New Object
        ' Copies the incoming array into a Syslist so it can be passed to the library as one
        ' nested item; this loop runs outside the Try, so piItemIdList must not be Nothing.
        Dim itemIdList As New CacheActiveX.Syslist
        For i As Integer = 0 To piItemIdList.Length - 1
            itemIdList.Add(piItemIdList(i))
        Next

        Try
            cacheParamList = New CacheActiveX.Syslist

            ' 共通部分をパラメータ設定
            cacheParamList.Add(piUserId)
            cacheParamList.Add(piUniqueCode)
            cacheParamList.Add(piTargetDate)
            cacheParamList.Add(piProfileClass)
            cacheParamList.ItemList(5) = itemIdList

            wkLibObj = cache.Factory.Static("Pp.Library")

            ' プログラムコール
            With ret
                ' The library's return value is converted to a string; "0" means the profile
                ' display data was not created.
                .Result = wkLibObj.MakeMyProfileDispItem(piSessionId, piModuleName, cacheParamList).ToString()
                If .Result = "0" Then
                    ' Failure is reported as ErrorHandle 99, with the message text looked up
                    ' through a MessageFunction built on the same cache connection, which is still
                    ' open at this point.
                    .MessageInfo.ErrorHandle = 99
                    Dim msgFunc As WebFunction.MessageFunction = New WebFunction.MessageFunction(cache)
                    'メッセージファンクションにセット
                    msgFunc.GetMessage(piSessionId, piTerminalId, "WebFunction", CStr(.MessageInfo.ErrorHandle), "プロファイル表示用データ作成失敗(Result=0)")
                    .MessageInfo.ErrMsgInfo = msgFunc.MessageInfo
                End If
            End With

        Catch ex As Exception
            'ログファイルに書き込み
            logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "MakeMyProfileDispItem", ex.ToString())
            With ret
                ' An exception is reported the same way as a "0" result: Result "0" and
                ' ErrorHandle 99, but with the exception message as the message text.
                .Result = "0"
                .MessageInfo.ErrorHandle = 99
                Dim msgFunc As WebFunction.MessageFunction = New WebFunction.MessageFunction(cache)
                'メッセージファンクションにセット
                msgFunc.GetMessage(piSessionId, piTerminalId, "WebFunction", CStr(.MessageInfo.ErrorHandle), ex.Message)
                .MessageInfo.ErrMsgInfo = msgFunc.MessageInfo
            End With
        Finally
            '-------------------------------------------------------
            ' オブジェクト破棄
            '-------------------------------------------------------
            cache.ReleaseObject(wkLibObj)
            ' These releases run on every path once the connection succeeded; the early return on
            ' connection failure comes before the Try and skips them.
            cache.ReleaseObject(itemIdList)
            cache.ReleaseObject(cacheParamList)


            '-------------------------------------------------------
            'キャッシュ切断処理
            '-------------------------------------------------------
            cache.DisConnectCache(piTerminalId)
            logFunc = Nothing
            cache = Nothing
        End Try

        Return ret
    End Function
#End Region

#Region "IMGetAllFacility"
    ''' <summary>
    ''' 施設マスタリスト取得
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ImGetAllFacility(piSessionId As String,
                               piTerminalId As String) As List(Of String)

        Dim logFunc As New WebFunction.LogFileFunction

        'キャッシュ機能
        Dim cache As New WebFunction.CacheFunction
        Dim wkMasterLib As Object
        Dim resSet As CacheActiveX.Syslist = Nothing
        Dim retList As New List(Of String)
        wkMasterLib = Nothing
        ' Given a fresh Syslist so the Finally block has an object to release even if the library
        ' call is never reached.
        resSet = New CacheActiveX.Syslist

        Try

            ' The facility master is read over the separate Im connection, which is obtained here,
            ' used through ImFactory and closed with ImDisConnectCache in Finally.
            If Not cache.ImConnectCache(piSessionId, piTerminalId) Then
                'ログファイルに書き込み
                logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetAllFacility", "接続エラー")
                Exit Try
            End If
            wkMasterLib = cache.ImFactory.Static("Im.CommonLibrary")
            resSet = wkMasterLib.GetAllFacility
            ' Syslist is read with 1-based indexes from 1 to Count; an empty result set gives an
            ' empty list.
            For index As Integer = 1 To resSet.Count
                retList.Add(resSet(index))
            Next

        Catch ex As Exception
            ' Entries copied before the error are discarded, so the caller gets either the full
            ' list or an empty one.
            retList = New List(Of String)
            'ログファイルに書き込み
            logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetAllFacility", ex.Message & ex.ToString)

        Finally
            cache.ImDisConnectCache(piTerminalId)
            If wkMasterLib IsNot Nothing Then
                cache.ReleaseObject(wkMasterLib)
            End If

            If resSet IsNot Nothing Then
                cache.ReleaseObject(resSet)
            End If

            logFunc = Nothing
            cache = Nothing
        End Try

        Return retList
    End Function
#End Region

#Region "Flutter共通パラメータ保存処理"
    ''' <summary>
    ''' Returns 1 when the values reached the library without an exception, and 0 on connection
    ''' failure or any exception.
    ''' </summary>
    Public Function SetFlutterCommonData(sessionId As String, terminalId As String, paraData As List(Of String)) As Integer
        'キャッシュ機能
        Dim cache As New WebFunction.CacheFunction
        Dim resInt As Integer = 1
        '-------------------------------------------------------
        'キャッシュ接続
        '-------------------------------------------------------
        If Not cache.ConnectCache(sessionId, terminalId) Then
            resInt = 0
            Return resInt
        End If

        Dim cacheParamList As New CacheActiveX.Syslist()

        Dim wkParaObj As New Object
        Dim logFunc As New WebFunction.LogFileFunction
        Try
            cacheParamList = New CacheActiveX.Syslist()
            ' Exactly the first five entries of paraData are sent, in order. Fewer than five makes
            ' the indexing throw, which is caught and returns 0, and any further entries are
            ' ignored.
            cacheParamList.Add(paraData(0))
            cacheParamList.Add(paraData(1))
            cacheParamList.Add(paraData(2))
            cacheParamList.Add(paraData(3))
            cacheParamList.Add(paraData(4))

            wkParaObj = cache.Factory.Static("Wk.FlutterWork")
            ' The library's return value is not read; success depends only on the call completing
            ' without an exception.
            wkParaObj.SaveFlutterCommonData(sessionId, cacheParamList)

        Catch ex As Exception
            'エラーログファイルへの書き込み
            logFunc.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "SaveFlutterWorkData", ex.ToString)
            resInt = 0
        Finally
            ' 終了処理
            cache.ReleaseObject(cacheParamList)
            cache.ReleaseObject(wkParaObj)
            ' Release and disconnect also run after a failed call, so the connection is closed on
            ' every path that got past the initial connect.
            cache.DisConnectCache(terminalId)
            If (logFunc IsNot Nothing) Then
                logFunc = Nothing
            End If
        End Try
        Return resInt
    End Function


    ''' <summary>
    ''' Sends every entry of paramList to the library and returns what it gives back as a list of
    ''' strings; any failure yields an empty list.
    ''' </summary>
    Public Function GetFlutterCommonData(piSessionId As String, piTerminalId As String, paramList As List(Of String)) As List(Of String)

        Dim logFunc As New WebFunction.LogFileFunction
        ' Starts as a plain Object, so it is never Nothing and is always handed to ReleaseObject
        ' in Finally.
        Dim wkMasterLib As Object = New Object
        Dim retList As New List(Of String)

        'キャッシュ機能
        Dim resSet As New CacheActiveX.Syslist
        Dim cacheParamList As CacheActiveX.Syslist = Nothing
        Dim cache As New WebFunction.CacheFunction

        Try

            If Not cache.ConnectCache(piSessionId, piTerminalId) Then
                'ログファイルに書き込み
                logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetFlutterWorkData", "接続エラー")
                Exit Try
            End If

            cacheParamList = New CacheActiveX.Syslist
            ' Entries are copied in their original order; an empty paramList sends an empty
            ' Syslist.
            For i As Integer = 0 To paramList.Count - 1
                cacheParamList.Add(paramList(i))
            Next

            wkMasterLib = cache.Factory.Static("Wk.FlutterWork")
            resSet = wkMasterLib.GetFlutterCommonData(piSessionId, cacheParamList)
            ' The returned Syslist is read with 1-based indexes; an empty result gives an empty
            ' list.
            For index As Integer = 1 To resSet.Count
                retList.Add(resSet(index))
            Next

        Catch ex As Exception
            ' Entries already copied are thrown away on error, so a partial list is never
            ' returned.
            retList = New List(Of String)
            'ログファイルに書き込み
            logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetFlutterWorkData", ex.Message & ex.ToString)

        Finally
            cache.DisConnectCache(piTerminalId)
            If wkMasterLib IsNot Nothing Then
                cache.ReleaseObject(wkMasterLib)
            End If

            If resSet IsNot Nothing Then
                cache.ReleaseObject(resSet)
            End If

            If cacheParamList IsNot Nothing Then
                cache.ReleaseObject(cacheParamList)
            End If

            logFunc = Nothing
            cache = Nothing
        End Try

        Return retList
    End Function
#End Region

#Region "FlutterMapデータ保存"
    ''' <summary>
    ''' FlutterMapデータ保存
    ''' </summary>
    ''' <param name="sessionId"></param>
    ''' <param name="terminalId"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function setFlutterMapData(sessionId As String, terminalId As String, key As String, value As String) As Integer
        'キャッシュ機能
        Dim cache As New WebFunction.CacheFunction
        ' resInt is the method's result: it starts at 1 and is set to 0 on connection failure or
        ' exception.
        Dim resInt As Integer = 1
        Dim ret As Integer
        '-------------------------------------------------------
        'キャッシュ接続
        '-------------------------------------------------------
        If Not cache.ConnectCache(sessionId, terminalId) Then
            resInt = 0
            Return resInt
        End If

        Dim cacheParamList As New CacheActiveX.Syslist()

        Dim wkParaObj As New Object
        Dim logFunc As New WebFunction.LogFileFunction
        Try
            wkParaObj = cache.Factory.Static("Wk.FlutterWork")
            ' The library's return value is kept in ret, but the method's result comes only from
            ' resInt.
            ret = wkParaObj.SetFlutterMapData(sessionId, key, value)

        Catch ex As Exception
            'エラーログファイルへの書き込み
            logFunc.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "SaveFlutterWorkData", ex.ToString)
            resInt = 0
        Finally
            ' 終了処理
            cache.ReleaseObject(wkParaObj)
            cache.DisConnectCache(terminalId)
            If (logFunc IsNot Nothing) Then
                logFunc = Nothing
            End If
        End Try
        Return resInt
    End Function
#End Region

#Region "Flutter Map数据获取"
    ''' <summary>
    ''' フラッターキーの値を取得(API)
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="key">キー</param>
    ''' <returns>結果</returns>
    ''' <remarks>API用</remarks>
    Public Function GetFlutterMapData(piSessionId As String, piTerminalId As String, key As String) As String

        Dim logFunc As New WebFunction.LogFileFunction
        Dim wkMasterLib As Object = New Object
        Dim retList As New List(Of String)
        ' Stays String.Empty when the connection fails or the library call throws, so an empty
        ' string is returned on any failure.
        Dim retValidConfig As String = String.Empty

        'キャッシュ機能
        Dim cache As New WebFunction.CacheFunction

        Try

            If Not cache.ConnectCache(piSessionId, piTerminalId) Then
                'ログファイルに書き込み
                logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetFlutterWorkData", "接続エラー")
                Exit Try
            End If

            wkMasterLib = cache.Factory.Static("Wk.FlutterWork")
            ' Reads the value stored under key for this session.
            retValidConfig = wkMasterLib.GetFlutterMapData(piSessionId, key)
        Catch ex As Exception
            retList = New List(Of String)
            'ログファイルに書き込み
            logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetFlutterWorkData", ex.Message & ex.ToString)

        Finally
            ' Disconnect runs on every path, including the early exit after a failed connection.
            cache.DisConnectCache(piTerminalId)
            If wkMasterLib IsNot Nothing Then
                cache.ReleaseObject(wkMasterLib)
            End If


            If retList IsNot Nothing Then
                cache.ReleaseObject(retList)
            End If

            logFunc = Nothing
            cache = Nothing
        End Try

        Return retValidConfig
    End Function

#End Region

#Region "GetMstCSS"
    ''' <summary>
    ''' 支援機能用CSS取得
    ''' </summary>
    ''' <param name="piTerminalId"></param>
    ''' <param name="piSessionId"></param>
    ''' <param name="piSubId"></param>
    ''' <param name="piItemId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMstCSS(piTerminalId As String, piSessionId As String, piSubId As String, piItemId As String) As String
        Dim returnData As String = String.Empty
        Dim logFunc As New WebFunction.LogFileFunction
        Dim objCSSLibrary As Object = Nothing

        'キャッシュ機能
        Dim resSet As CacheActiveX.Syslist = New CacheActiveX.Syslist
        Dim cnt As Integer = 0
        'キャッシュ機能
        Dim cache As New WebFunction.CacheFunction

        '-------------------------------------------------------
        'キャッシュ接続
        '-------------------------------------------------------
        If Not cache.ConnectCache(piSessionId, piTerminalId) Then
            ' On connection failure the numeric error handle is returned as text in place of CSS
            ' data; this happens before the Try, so nothing is released.
            returnData = CStr(cache.ErrorHandle)
            'キャッシュ機能破棄
            Return returnData
        End If

        Try

            objCSSLibrary = cache.Factory.Static("Mst.CSS")
            ' The library returns the class info as a Syslist of strings for the given sub ID and
            ' item ID.
            resSet = objCSSLibrary.GetClassInfo(piSubId, piItemId)

            Dim wkResString As String
            ' Joins the returned strings with "|". Items "a", "b" and "c" give "a|b|c", one item
            ' gives just that item, and an empty set leaves String.Empty. An exception partway
            ' through returns whatever was joined so far.
            For Each wkResString In resSet
                cnt += 1
                If cnt = 1 Then
                    returnData = wkResString
                Else
                    returnData &= "|" & wkResString
                End If
            Next

        Catch ex As Exception
            'ログファイルに書き込み
            logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetMstCSS", ex.ToString)
        Finally
            ' Both objects are released before disconnecting, on success and on error alike.
            cache.ReleaseObject(objCSSLibrary)
            cache.ReleaseObject(resSet)
            'キャッシュ機能破棄
            cache.DisConnectCache(piTerminalId)
            If logFunc IsNot Nothing Then
                logFunc = Nothing
            End If
        End Try

        Return returnData
    End Function

#End Region


#Region "ElecPreGetEnvironmentSetupData"

    ''' <summary>
    ''' 初期表示用データ取得
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ElecPreGetEnvironmentSetupData(terminalId As String, sessionId As String, subId As String, processId As String, sectionId As String, ItemId As String, valueNumber As Integer, ByRef piCacheFunction As WebFunction.CacheFunction) As String
        ' Uses the caller's CacheFunction, which must already be connected. This method neither
        ' connects nor disconnects, so the caller owns the connection before and after the call.
        Dim returnData As String = String.Empty
        Dim logFunc As New WebFunction.LogFileFunction
        Dim objListLibrary As New Object


        Try
            objListLibrary = piCacheFunction.Factory.Static("Od.ElecPreLibrary")
            ' On an exception the error is logged and String.Empty is returned.
            returnData = objListLibrary.GetEnvironmentSetupData(subId, processId, sectionId, ItemId, valueNumber)
        Catch ex As Exception
            'ログファイルに書き込み
            logFunc.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "ElecPreGetEnvironmentSetupData", ex.ToString)
        Finally
            ' Only the library object is released here; the connection stays open for the caller
            ' to keep using or disconnect.
            piCacheFunction.ReleaseObject(objListLibrary)
            If logFunc IsNot Nothing Then
                logFunc = Nothing
            End If
        End Try

        Return returnData
    End Function

#End Region

End Class
