' These wrappers forward work from the web layer to server-side classes reached through
' CacheFunction. Each public method opens its own connection with the session and terminal id and
' gets a class object by name from Factory.Static. It packs the arguments, often into a 1-based
' CacheActiveX.Syslist, and makes one late-bound call. Its Finally block then releases the COM
' objects and disconnects. Failures are logged through LogFileFunction and reported in the return
' value (an empty string, an error handle, 99 or -1) rather than thrown, except for
' parameter-array indexing done before a Try. ConvertSysList and ConvertAry translate between
' 0-based .NET arrays and 1-based Syslists.
Imports System.Data.SqlClient
Imports WebFunction
Imports System.Web

Partial Public Class CommonModel

    ''' <summary>
    ''' メッセージボードカウントを取得します
    ''' </summary>
    ''' <remarks>メッセージボードカウントを取得します</remarks>
    Public Function GetMessageBoardCount(ByVal piSessionId As String,
                                   ByVal piTerminalId As String,
                                   ByVal piModuleName As String,
                                   ByVal piPatientId As String,
                                   ByVal piUseFlg As String) As MessageBoardCount

        ' This result object is returned on every path; on a failure it carries ErrorMessageInfo
        ' and its counts keep their defaults.
        Dim oMsgBoardCount As New MessageBoardCount
        Dim oLogFileFunction As New LogFileFunction
        Dim oCacheFunc As New CacheFunction
        Dim oCacheObject As Object = Nothing

        Dim objSysInfo As New CacheActiveX.Syslist

        ' These three strings are filled by the late-bound server call. If strUnRead comes back
        ' empty, CInt("") throws and the method takes the Catch path with error handle 99.
        Dim strUnRead As String = String.Empty
        Dim strIconClass As String = String.Empty
        Dim strBackGroundColor As String = String.Empty
        Dim intCountAll As Integer = 0

        Try
            '--- キャッシュ関数クラス --------------------------------------
            If oCacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                '--- キャッシュへの接続失敗 --------------------------------------------------
                With oMsgBoardCount
                    ' On a connect failure the cache helper's own message and handle are copied,
                    ' so callers can tell this case from the exception case, which uses 99.
                    .ErrorMessageInfo.ErrMsgInfo = oCacheFunc.ErrorMessageInfo
                    .ErrorMessageInfo.ErrorHandle = oCacheFunc.ErrorHandle
                End With
                ' Exit Try still runs Finally, so the disconnect and releases also happen after a
                ' failed connect, with oCacheObject still Nothing.
                Exit Try
            End If

            ' The counting itself happens on the server in the "Cm.MessageReceiveData" class; this
            ' side only maps the returned values into MessageBoardCount.
            oCacheObject = oCacheFunc.Factory.Static("Cm.MessageReceiveData")

            '件数取得処理処理呼び出し
            intCountAll = oCacheObject.GetMessageBoardCount(piSessionId,
                                                             piModuleName,
                                                             piPatientId,
                                                             piUseFlg,
                                                             strUnRead,
                                                             strIconClass,
                                                             strBackGroundColor)

            '全件数
            oMsgBoardCount.CountAll = intCountAll

            '未読件数を格納
            oMsgBoardCount.UnReadCount = CInt(strUnRead)

            'メッセージ種別に応じたアイコン用のクラス名を格納
            oMsgBoardCount.IconClass = strIconClass

            '未読の場合の背景色を指定
            oMsgBoardCount.BackGroundColor = strBackGroundColor

        Catch ex As Exception
            '--- ログ出力：例外情報 -----------------------------------
            oLogFileFunction.WriteLog(piTerminalId, _
                                      LogFileFunction.LogType.EXCEPTION, _
                                      "CommonModel", _
                                      "GetMessageBoardCount", _
                                      ex.Message & ex.ToString)

            ' The message lookup reuses oCacheFunc while the connection is still open, because
            ' Finally disconnects only after the Catch block finishes.
            Dim oMessageFunc As New MessageFunction(oCacheFunc)
            oMessageFunc.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.Message & ex.ToString)

            'エラーメッセージの対処方法に引渡し
            With oMsgBoardCount
                .ErrorMessageInfo.ErrMsgInfo = oMessageFunc.MessageInfo
                ' Handle 99 matches the code passed to GetMessage above and marks an exception,
                ' including a failed CInt conversion of the unread count.
                .ErrorMessageInfo.ErrorHandle = 99
            End With
        Finally
            '--- キャッシュ切断 -------------------------------------------
            oCacheFunc.DisConnectCache(piTerminalId)
            ' The guard is needed because a failed connect exits the Try before oCacheObject is
            ' assigned.
            If (oCacheObject IsNot Nothing) Then
                oCacheFunc.ReleaseObject(oCacheObject)
            End If
            oCacheFunc.ReleaseObject(objSysInfo)
            '--- ログクラス初期化 -----------------------------------------
            oLogFileFunction = Nothing
            oCacheFunc = Nothing
        End Try

        ' Callers must check ErrorMessageInfo, because the counts alone cannot show whether the
        ' call failed.
        Return oMsgBoardCount

    End Function


    ''' <summary>
    ''' 取得した件数をグローバル変数にセットする
    ''' </summary>
    Public Function LockPatientData(ByVal piParameterList() As String) As String

        ' strResult is assigned only by a successful server call, so an empty string is what
        ' callers get after a connect failure or an exception.
        Dim strResult As String = String.Empty
        Dim strModeName As String
        Dim strPatientInf As String
        Dim strReserve1 As String
        Dim oLogFncClass As New WebFunction.LogFileFunction
        Dim oCacheFncClass As New WebFunction.CacheFunction

        Dim strMethodName As String = "Cm.PatientIdConversionLibrary"
        Dim objSysInfo As New CacheActiveX.Syslist
        Dim oCacheObj As Object = Nothing

        'パラメータセット
        Dim strSessionId As String = piParameterList(0)
        ' Indexes 0 to 6 are read before the Try, so the array needs at least seven elements. A
        ' shorter array throws IndexOutOfRangeException straight to the caller, without logging
        ' and before any connection is opened.
        Dim strModuleName As String = piParameterList(1)
        Dim strTerminalId As String = piParameterList(2)
        Dim strClientId As String = piParameterList(3)
        strModeName = piParameterList(4)
        strPatientInf = piParameterList(5)
        strReserve1 = piParameterList(6)

        Try
            'キャッシュへの接続失敗時終了
            If oCacheFncClass.ConnectCache(strSessionId, strTerminalId) = False Then
                ' Returning inside Try still runs Finally, so ReleaseObject receives a Nothing
                ' oCacheObj and DisConnectCache is called even though the connect failed.
                Return strResult
            End If

            '取得件数数値格納
            objSysInfo.Add(strSessionId)
            ' Add appends in call order, so the Syslist holds session, module, terminal, client,
            ' mode, patient info and reserve at positions 1 to 7. The server method reads them by
            ' position, so this order must not change.
            objSysInfo.Add(strModuleName)
            objSysInfo.Add(strTerminalId)
            objSysInfo.Add(strClientId)
            objSysInfo.Add(strModeName)
            objSysInfo.Add(strPatientInf)
            objSysInfo.Add(strReserve1)


            'キャッシュメソッド呼び出し
            oCacheObj = oCacheFncClass.Factory.Static(strMethodName)
            ' The call is late-bound on Object, so a wrong method name or argument shape only
            ' fails at run time and lands in the Catch block.
            strResult = oCacheObj.LockPatientData(objSysInfo)

        Catch ex As Exception
            '--- ログ出力：例外情報 -----------------------------------
            oLogFncClass.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.EXCEPTION, "CommonModel", "LockPatientData", ex.Message & ex.ToString)
        Finally
            ' Both COM objects are released before the disconnect, which keeps them from outliving
            ' the connection they came from.
            oCacheFncClass.ReleaseObject(oCacheObj)
            oCacheFncClass.ReleaseObject(objSysInfo)

            '--- キャッシュ切断 ---------------------------------------
            oCacheFncClass.DisConnectCache(strTerminalId)

            '--- ログクラス初期化 -------------------------------------
            oLogFncClass = Nothing
            oCacheFncClass = Nothing
        End Try

        Return strResult

    End Function

    ''' <summary>
    ''' This is the multi-patient form of LockPatientData: the first five parameters travel as plain
    ''' strings, and the id keys and patient ids travel as two nested Syslists.
    ''' </summary>
    Public Function LockMultiPatientData(ByVal piParameterList() As String, ByVal piIdKeyList() As String, ByVal piPatientIdList() As String) As String

        Dim strResult As String = String.Empty
        Dim strModeName As String
        Dim oLogFncClass As New WebFunction.LogFileFunction
        Dim oCacheFncClass As New WebFunction.CacheFunction

        Dim strMethodName As String = "Cm.PatientIdConversionLibrary"
        Dim objSysInfo As New CacheActiveX.Syslist
        Dim oCacheObj As Object = Nothing

        'パラメータセット
        Dim strSessionId As String = piParameterList(0)
        ' Only indexes 0 to 4 are read here, so five elements are enough. As in LockPatientData, a
        ' shorter array throws before the Try.
        Dim strModuleName As String = piParameterList(1)
        Dim strTerminalId As String = piParameterList(2)
        Dim strClientId As String = piParameterList(3)
        strModeName = piParameterList(4)

        Try
            'キャッシュへの接続失敗時終了
            If oCacheFncClass.ConnectCache(strSessionId, strTerminalId) = False Then
                Return strResult
            End If

            '取得件数数値格納
            objSysInfo(1) = strSessionId
            ' Positions 1 to 5 are set by the default indexer rather than Add, giving the same
            ' leading layout as the single-patient methods.
            objSysInfo(2) = strModuleName
            objSysInfo(3) = strTerminalId
            objSysInfo(4) = strClientId
            objSysInfo(5) = strModeName
            ' The nested lists go through ItemList rather than the default indexer used for the
            ' strings. For example, keys {"K1","K2"} and ids {"P1","P2"} become position 6 = (K1,
            ' K2) and position 7 = (P1, P2), and a Nothing array becomes an empty Syslist.
            objSysInfo.ItemList(6) = ConvertSysList(piIdKeyList)
            objSysInfo.ItemList(7) = ConvertSysList(piPatientIdList)


            'キャッシュメソッド呼び出し
            oCacheObj = oCacheFncClass.Factory.Static(strMethodName)
            ' The result string is passed back unchanged; on connect failure or an exception it
            ' stays empty.
            strResult = oCacheObj.LockMultiPatientData(objSysInfo)

        Catch ex As Exception
            '--- ログ出力：例外情報 -----------------------------------
            oLogFncClass.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.EXCEPTION, "CommonModel", "LockMultiPatientData", ex.Message & ex.ToString)
        Finally
            ' The nested Syslists built by ConvertSysList are reachable only through objSysInfo,
            ' so this object is the one released here.
            oCacheFncClass.ReleaseObject(oCacheObj)
            oCacheFncClass.ReleaseObject(objSysInfo)

            '--- キャッシュ切断 ---------------------------------------
            oCacheFncClass.DisConnectCache(strTerminalId)

            '--- ログクラス初期化 -------------------------------------
            oLogFncClass = Nothing
            oCacheFncClass = Nothing
        End Try

        Return strResult

    End Function

    ''' <summary>
    ''' 取得した件数をグローバル変数をクリアする
    ''' </summary>
    Public Function UnLockPatientData(ByVal piParameterList() As String) As String

        ' The input layout is the same seven-element array as LockPatientData, so a caller can
        ' pass the same array to lock and later unlock.
        Dim strResult As String = String.Empty
        Dim strModeName As String
        Dim strPatientInf As String
        Dim strReserve1 As String
        Dim oLogFncClass As New WebFunction.LogFileFunction
        Dim oCacheFncClass As New WebFunction.CacheFunction

        Dim strMethodName As String = "Cm.PatientIdConversionLibrary"
        Dim objSysInfo As New CacheActiveX.Syslist
        Dim oCacheObj As Object = Nothing

        'パラメータセット
        Dim strSessionId As String = piParameterList(0)
        Dim strModuleName As String = piParameterList(1)
        Dim strTerminalId As String = piParameterList(2)
        Dim strClientId As String = piParameterList(3)
        strModeName = piParameterList(4)
        strPatientInf = piParameterList(5)
        strReserve1 = piParameterList(6)

        Try
            'キャッシュへの接続失敗時終了
            If oCacheFncClass.ConnectCache(strSessionId, strTerminalId) = False Then
                Return strResult
            End If

            ' 取得件数数値格納
            objSysInfo.Add(strSessionId)
            objSysInfo.Add(strModuleName)
            objSysInfo.Add(strTerminalId)
            objSysInfo.Add(strClientId)
            objSysInfo.Add(strModeName)
            objSysInfo.Add(strPatientInf)
            objSysInfo.Add(strReserve1)

            'キャッシュメソッド呼び出し
            oCacheObj = oCacheFncClass.Factory.Static(strMethodName)
            ' Lock and unlock go to the same server class; only the method name differs.
            strResult = oCacheObj.UnLockPatientData(objSysInfo)

        Catch ex As Exception
            '--- ログ出力：例外情報 -----------------------------------
            oLogFncClass.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.EXCEPTION, "CommonModel", "UnLockPatientData", ex.Message & ex.ToString)
        Finally
            oCacheFncClass.ReleaseObject(oCacheObj)
            oCacheFncClass.ReleaseObject(objSysInfo)

            ' The disconnect runs on every path through the Try, including the early return after
            ' a failed connect.
            oCacheFncClass.DisConnectCache(strTerminalId)
            oLogFncClass = Nothing
            oCacheFncClass = Nothing
        End Try

        Return strResult

    End Function

    ''' <summary>
    ''' This mirrors LockMultiPatientData: the same five leading strings and the same two nested
    ''' lists at positions 6 and 7.
    ''' </summary>
    Public Function UnLockMultiPatientData(ByVal piParameterList() As String, ByVal piIdKeyList() As String, ByVal piPatientIdList() As String) As String

        Dim strResult As String = String.Empty
        Dim strModeName As String
        Dim oLogFncClass As New WebFunction.LogFileFunction
        Dim oCacheFncClass As New WebFunction.CacheFunction

        Dim strMethodName As String = "Cm.PatientIdConversionLibrary"
        Dim objSysInfo As New CacheActiveX.Syslist
        Dim oCacheObj As Object = Nothing

        'パラメータセット
        Dim strSessionId As String = piParameterList(0)
        Dim strModuleName As String = piParameterList(1)
        Dim strTerminalId As String = piParameterList(2)
        Dim strClientId As String = piParameterList(3)
        strModeName = piParameterList(4)

        Try
            'キャッシュへの接続失敗時終了
            If oCacheFncClass.ConnectCache(strSessionId, strTerminalId) = False Then
                Return strResult
            End If

            ' 取得件数数値格納
            objSysInfo(1) = strSessionId
            objSysInfo(2) = strModuleName
            objSysInfo(3) = strTerminalId
            objSysInfo(4) = strClientId
            objSysInfo(5) = strModeName
            ' Both arrays are converted in the same way as for locking, so the element order the
            ' caller passed for the lock is the order the server sees here.
            objSysInfo.ItemList(6) = ConvertSysList(piIdKeyList)
            objSysInfo.ItemList(7) = ConvertSysList(piPatientIdList)

            'キャッシュメソッド呼び出し
            oCacheObj = oCacheFncClass.Factory.Static(strMethodName)
            ' The server's reply is returned as-is, and an empty string signals a failure on this
            ' side.
            strResult = oCacheObj.UnLockMultiPatientData(objSysInfo)

        Catch ex As Exception
            '--- ログ出力：例外情報 -----------------------------------
            oLogFncClass.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.EXCEPTION, "CommonModel", "UnLockMultiPatientData", ex.Message & ex.ToString)
        Finally
            oCacheFncClass.ReleaseObject(oCacheObj)
            oCacheFncClass.ReleaseObject(objSysInfo)

            oCacheFncClass.DisConnectCache(strTerminalId)
            oLogFncClass = Nothing
            oCacheFncClass = Nothing
        End Try

        Return strResult

    End Function

    ''' <summary>
    ''' 変換IDを取得する
    ''' </summary>
    Public Function GetConversionId(ByVal piParameterList() As String) As String

        ' As in the lock methods, an empty result means a connect failure or an exception was
        ' logged.
        Dim strResult As String = String.Empty
        Dim strUserInf As String
        Dim oLogFncClass As New WebFunction.LogFileFunction
        Dim oCacheFncClass As New WebFunction.CacheFunction

        Dim strMethodName As String = "Cm.PatientIdConversionLibrary"
        Dim objSysInfo As New CacheActiveX.Syslist
        Dim oCacheObj As Object = Nothing

        'パラメータセット
        Dim strSessionId As String = piParameterList(0)
        Dim strModuleName As String = piParameterList(1)
        Dim strTerminalId As String = piParameterList(2)
        Dim strClientId As String = piParameterList(3)
        ' The fifth element (index 4) is the user info, so the array needs at least five elements;
        ' indexing happens before the Try.
        strUserInf = piParameterList(4)

        Try
            'キャッシュへの接続失敗時終了
            If oCacheFncClass.ConnectCache(strSessionId, strTerminalId) = False Then
                Return strResult
            End If

            '取得件数数値格納
            objSysInfo.Add(strSessionId)
            objSysInfo.Add(strModuleName)
            objSysInfo.Add(strTerminalId)
            objSysInfo.Add(strClientId)
            ' This Syslist has five positions, with no mode or patient fields, unlike the lock
            ' methods.
            objSysInfo.Add(strUserInf)

            'キャッシュメソッド呼び出し
            oCacheObj = oCacheFncClass.Factory.Static(strMethodName)
            ' The same server class as the lock methods answers this call.
            strResult = oCacheObj.GetConversionId(objSysInfo)

        Catch ex As Exception
            '--- ログ出力：例外情報 -----------------------------------
            oLogFncClass.WriteLog(strTerminalId, WebFunction.LogFileFunction.LogType.EXCEPTION, "CommonModel", "GetConversionId", ex.Message & ex.ToString)
        Finally
            oCacheFncClass.ReleaseObject(oCacheObj)
            oCacheFncClass.ReleaseObject(objSysInfo)

            oCacheFncClass.DisConnectCache(strTerminalId)
            oLogFncClass = Nothing
            oCacheFncClass = Nothing
        End Try

        Return strResult

    End Function

    ''' <summary>
    ''' Syslistに変更する
    ''' </summary>
    Friend Shared Function ConvertSysList(ByVal piStrArrayData() As String) As CacheActiveX.Syslist

        ' A new Syslist is returned even for Nothing input, so callers can always store the result
        ' without a null check.
        Dim objSysInfo As New CacheActiveX.Syslist

        If piStrArrayData IsNot Nothing Then
            ' The loop runs 1 to Length and reads intCnt - 1, mapping the 0-based array onto
            ' 1-based Syslist positions; {"A","B"} gives position 1 = "A" and position 2 = "B". An
            ' empty array adds nothing.
            For intCnt As Integer = 1 To piStrArrayData.Length
                objSysInfo.Add(piStrArrayData(intCnt - 1))
            Next
        End If

        Return objSysInfo

    End Function

    ''' <summary>
    ''' Listに変更する
    ''' </summary>
    Friend Shared Function ConvertAry(ByVal piSysListData As CacheActiveX.Syslist) As List(Of String)

        ' This reverses ConvertSysList; there is no Nothing check, so piSysListData must be an
        ' existing list.
        Dim objAryData As New List(Of String)

        ' Syslist positions start at 1 and run to Count, so a three-item list fills list indexes 0
        ' to 2 in the same order.
        For intCnt As Integer = 1 To piSysListData.Count
            objAryData.Add(piSysListData(intCnt))
        Next

        Return objAryData

    End Function

    ''' <summary>
    ''' 和暦、西暦の変換を行う
    ''' </summary>
    Public Function ConvertWareki(ByVal piTerminalId As String, _
                                  ByVal piSessionId As String, _
                                  ByVal piModuleName As String, _
                                  ByVal piUserId As String, _
                                  ByVal piSeireki As String, _
                                  ByVal piConvertType As String) As String

        Dim oLogFncClass As New WebFunction.LogFileFunction
        Dim oCasObject As Object = Nothing
        Dim strResult As String = String.Empty

        Dim oCacheFncClass As New WebFunction.CacheFunction
        ' The connect check sits before the Try, so this early return skips Finally and neither
        ' releases nor disconnects.
        If oCacheFncClass.ConnectCache(piSessionId, piTerminalId) = False Then
            ' On a connect failure the error handle is returned as text instead of a converted
            ' date; an exception instead leaves the result empty.
            strResult = CType(oCacheFncClass.ErrorHandle, String)
            Return strResult
        End If

        Try
            'キャッシュメソッド呼び出し
            oCasObject = oCacheFncClass.Factory.Static("Cm.Library")

            ' Only the input date and the conversion type reach the server's "Cm.Library"
            ' ConvertWareki; the conversion rules live there.
            strResult = oCasObject.ConvertWareki(piSeireki, piConvertType)

        Catch ex As Exception
            '--- ログ出力：例外情報 -----------------------------------
            oLogFncClass.WriteLog(piTerminalId, LogFileFunction.LogType.EXCEPTION, "CommonModel", "ConvertWareki", ex.ToString)

        Finally

            ' This Finally runs only once the connection has succeeded, since the failed-connect
            ' path returned earlier.
            oCacheFncClass.ReleaseObject(oCasObject)

            '--- キャッシュ切断 ---------------------------------------
            oCacheFncClass.DisConnectCache(piTerminalId)

            '--- ログクラス宣言 ---------------------------------------
            If oLogFncClass IsNot Nothing Then
                oLogFncClass = Nothing
            End If

        End Try

        Return strResult

    End Function

    ''' <summary>
    ''' メドレに画像を紐づけする
    ''' </summary>
    Public Function SetMedicalImageToMedicalRecord(ByVal sessionId As String,
                                                   ByVal terminalId As String,
                                                   ByVal moduleName As String,
                                                   ByVal parameterList As List(Of String)) As String

        Dim objLogFnc As New LogFileFunction
        ' The cache helper is created inside the Try, so Finally must check it for Nothing before
        ' using it.
        Dim objCacheFnc As CacheFunction = Nothing
        Dim sysList As CacheActiveX.Syslist = Nothing
        Dim objCasClassInstance As Object = Nothing
        Dim strResult As String = String.Empty

        Try
            ' If the constructor throws, objCacheFnc stays Nothing and the IsNothing check in
            ' Finally skips the release and disconnect.
            objCacheFnc = New CacheFunction
            'キャッシュに接続
            If objCacheFnc.ConnectCache(sessionId, terminalId, True) = False Then
                '失敗した場合、処理中断
                Exit Try
            End If

            sysList = New CacheActiveX.Syslist
            ' Each element goes through ToString into the Syslist in list order, at positions 1 to
            ' Count. A Nothing list or a Nothing element throws, and the Catch block turns that
            ' into an empty result.
            For i As Integer = 0 To parameterList.Count - 1
                sysList.Add(parameterList(i).ToString)
            Next

            'キャッシュメソッド呼び出し
            objCasClassInstance = objCacheFnc.Factory.Static("Nt.MedicalRecord")
            ' Session and module travel as separate arguments and only the caller's list goes in
            ' the Syslist; the linking is done by the server's "Nt.MedicalRecord" class.
            strResult = objCasClassInstance.SetMedicalImageToMedicalRecord(sessionId, moduleName, sysList)

        Catch ex As Exception
            objLogFnc.WriteLog(terminalId, LogFileFunction.LogType.EXCEPTION, "CommonModel", "SetMedicalImageToMedicalRecord", ex.ToString())
            ' The result is cleared again so a failure always reads as an empty string, however
            ' far the Try got.
            strResult = String.Empty

        Finally
            ' After a failed connect this still runs, releasing Nothing objects and calling
            ' DisConnectCache.
            If (Not IsNothing(objCacheFnc)) Then
                objCacheFnc.ReleaseObject(objCasClassInstance)
                objCacheFnc.ReleaseObject(sysList)
                objCacheFnc.DisConnectCache(terminalId)
            End If
            '--- ログクラス初期化 -------------------------------------
            objLogFnc = Nothing

        End Try
        Return strResult

    End Function

    ''' <summary>
    ''' 西暦和暦の変換を行う
    ''' </summary>
    Public Function ConvertSeirkei(ByVal piTerminalId As String, _
                                   ByVal piSessionId As String, _
                                   ByVal piWareki As String, _
                                   ByVal piConvertType As String) As String

        Dim oLogFncClass As New WebFunction.LogFileFunction
        Dim oCasObject As Object = Nothing
        Dim strResult As String = String.Empty

        Dim oCacheFncClass As New WebFunction.CacheFunction
        ' As in ConvertWareki, a connect failure returns the error handle as text and skips
        ' Finally.
        If oCacheFncClass.ConnectCache(piSessionId, piTerminalId) = False Then
            strResult = CType(oCacheFncClass.ErrorHandle, String)
            Return strResult
        End If

        Try
            'キャッシュメソッド呼び出し
            oCasObject = oCacheFncClass.Factory.Static("Cm.Library")

            ' The conversion itself is done by "Cm.Library" on the server; an exception leaves an
            ' empty result.
            strResult = oCasObject.ConvertSeirkei(piWareki, piConvertType)

        Catch ex As Exception
            '--- ログ出力：例外情報 -----------------------------------
            oLogFncClass.WriteLog(piTerminalId, LogFileFunction.LogType.EXCEPTION, "CommonModel", "ConvertSeirkei", ex.ToString)

        Finally

            oCacheFncClass.ReleaseObject(oCasObject)

            '--- キャッシュ切断 ---------------------------------------
            oCacheFncClass.DisConnectCache(piTerminalId)

            '--- ログクラス宣言 ---------------------------------------
            If oLogFncClass IsNot Nothing Then
                oLogFncClass = Nothing
            End If

        End Try

        Return strResult

    End Function

    ''' <summary>
    '''エラーログ
    ''' </summary>
    Public Function WriteErrorLog(ByVal piSessionId As String,
                                   ByVal piTerminalId As String,
                                   ByVal piModuleName As String,
                                   ByVal piParameterList() As String) As Integer

        Dim oLogFncClass As New WebFunction.LogFileFunction
        Dim oCasObject As Object = Nothing
        ' The result starts at 1, and that value is returned when the connect fails; an exception
        ' gives -1, and otherwise the server's value is used.
        Dim intRet As Integer = 1

        Dim oCacheFncClass As New WebFunction.CacheFunction

        Dim objSysInfo As New CacheActiveX.Syslist

        ' ReDim with upper bound 6 gives seven slots (0 to 6), though only 0 to 5 are sent.
        Const CNT_PARAMETER As Integer = 6   '要素数

        Try
            ' The Return sits inside the Try, so Finally still releases and disconnects after a
            ' failed connect.
            If oCacheFncClass.ConnectCache(piSessionId, piTerminalId) = False Then
                Return intRet
            End If

            'EVALUEの要素数に合わせる
            ReDim Preserve piParameterList(CNT_PARAMETER)

            ' After the resize, indexes 0 to 5 always exist. A three-element array, for example,
            ' sends its three values followed by three Nothing entries, and elements past index 6
            ' are dropped.
            objSysInfo.Add(piParameterList(0))
            objSysInfo.Add(piParameterList(1))
            objSysInfo.Add(piParameterList(2))
            objSysInfo.Add(piParameterList(3))
            objSysInfo.Add(piParameterList(4))
            objSysInfo.Add(piParameterList(5))

            'キャッシュメソッド呼び出し
            oCasObject = oCacheFncClass.Factory.Static("Cm.Library")

            ' The session and module go as separate arguments, and the six padded values go as a
            ' 1-based Syslist at positions 1 to 6.
            intRet = oCasObject.WriteErrorLog(piSessionId, piModuleName, objSysInfo)

        Catch ex As Exception
            '--- ログ出力：例外情報 -----------------------------------
            oLogFncClass.WriteLog(piTerminalId, LogFileFunction.LogType.EXCEPTION, "CommonModel", "WriteErrorLog", ex.Message & ex.ToString)
            ' -1 marks a local exception, so callers can tell it from the connect-failure value of
            ' 1.
            intRet = -1

        Finally

            ' Both objects are released before the disconnect, as in the other wrappers.
            oCacheFncClass.ReleaseObject(oCasObject)
            oCacheFncClass.ReleaseObject(objSysInfo)

            '--- キャッシュ切断 ---------------------------------------
            oCacheFncClass.DisConnectCache(piTerminalId)

            '--- ログクラス宣言 ---------------------------------------
            oLogFncClass = Nothing
            oCacheFncClass = Nothing

        End Try

        Return intRet

    End Function

End Class
