' Each public function here opens a session-bound connection to the cache server through
' CacheFunction and asks its Factory for a server class, using Static for direct method calls or
' ResultSet for row-by-row queries. It then calls that class and turns the returned Syslist, rows
' or string into a result model or a plain string. ConnectCache must succeed before Factory is
' used. Every function releases the COM objects it obtained and disconnects in a Finally block, so
' cleanup runs on success, early exit and exception alike. Model-returning functions report
' failures as ErrorHandle 99 with text looked up through MessageFunction, while the two
' string-returning functions only write a log entry and return an empty string.
Imports CacheActiveX
Imports System

Imports WebFunction

Partial Public Class CommonModel

    ''' <summary>
    ''' ｽﾀﾝﾌﾟ一覧保存処理
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="moduleName">モジュール名</param>
    ''' <param name="pathFlg">パスフラグ<br/>
    '''                       0'=マスタ基本<br/>
    '''                       1'=マスタ詳細<br/>
    '''                       2'=ポータブル/PAC基本<br/>
    '''                       3'=ポータブル/PAC詳細（非表示）<br/>
    ''' </param>
    ''' <param name="stampList">ｽﾀﾝﾌﾟマスタ情報（基本）</param>
    ''' <param name="detailList">ｽﾀﾝﾌﾟマスタ情報（詳細）</param>
    ''' <returns>ｽﾀﾝﾌﾟ保存結果</returns>
    ''' <remarks>ｽﾀﾝﾌﾟ一覧を基本ｽﾀﾝﾌﾟリストに反映する。</remarks>
    ''' <history version="4.7.0">新規作成</history>
    Public Function SaveStamp(
                              ByVal terminalId As String,
                              ByVal sessionId As String,
                              ByVal moduleName As String,
                              ByVal pathFlg As Integer,
                              ByVal stampList As List(Of String),
                              ByVal detailList As List(Of String)) As ResultModel

        ' The same ResultModel is returned on every path: Result holds the server's text on
        ' success, and MessageInfo holds either the connection error or handle 99.
        Dim result As New ResultModel
        Dim logFunc As New LogFileFunction
        Dim cache As New CacheFunction

        ' The connection is checked before the Try and before any Syslist exists, so returning
        ' here leaves nothing to release and issues no DisConnectCache.
        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            ' 接続エラーならば
            result.MessageInfo.ErrorHandle = cache.ErrorHandle
            result.MessageInfo.ErrMsgInfo = cache.ErrorMessageInfo
            Return result
        End If

        Dim objStampData As Object
        ' Starting objStampData as a plain object keeps it non-Nothing in the Finally block when an
        ' exception comes before the Static call.
        objStampData = New Object
        ' Both lists are created before the Try so that the Finally block always passes a real
        ' object to ReleaseObject, even when an exception comes before the copy loops.
        Dim stampSysList As Syslist
        Dim detailSysList As Syslist
        stampSysList = New CacheActiveX.Syslist
        detailSysList = New CacheActiveX.Syslist
        Try
            '----------------------------'
            ' 入力データ一段目（基本）のリスト検索用ｵﾌﾞｼﾞｪｸﾄ作成
            '----------------------------'
            cache.ReleaseObject(stampSysList)
            ' The list created before the Try has just been released and is replaced here. Items
            ' are copied in input order, so the server sees stampList(0) first, and an empty
            ' stampList yields an empty Syslist. A Nothing stampList makes Count throw, and the
            ' Catch reports it as error 99.
            stampSysList = New CacheActiveX.Syslist
            For stampCnt As Integer = 0 To stampList.Count - 1
                stampSysList.Add(stampList(stampCnt))
            Next

            '----------------------------'
            ' 入力データ二段目（詳細）のリスト検索用ｵﾌﾞｼﾞｪｸﾄ作成
            '----------------------------'
            cache.ReleaseObject(detailSysList)
            ' This is the same release-and-recreate step as for the basic list, applied to the
            ' detail rows. The two lists are sent as separate arguments, so their lengths need not
            ' match.
            detailSysList = New CacheActiveX.Syslist
            For detailCnt As Integer = 0 To detailList.Count - 1
                detailSysList.Add(detailList(detailCnt))
            Next

            '----------------------------'
            ' ｽﾀﾝﾌﾟ情報の保存処理(Stamp/StampData)　'[DataModify]'
            '----------------------------'
            objStampData = cache.Factory.[Static]("St.StampData")
            ' objStampData is late-bound, so this call is resolved at run time. If the server returns
            ' Nothing, ToString throws and the Catch reports error 99.
            result.Result = objStampData.SaveStamp(sessionId, moduleName, pathFlg, stampSysList, detailSysList).ToString()

            ' 取得エラーならば
            If result.Result.Length = 0 Then
                ' An empty string from the server is treated as a failed save, even though no
                ' exception occurred. The handle is set to 99 and the message is fetched with the
                ' fixed detail text.
                result.MessageInfo.ErrorHandle = 99

                ' エラーコードに応じたエラーメッセージを取得する
                Dim errMsg As New MessageFunction(cache)
                ' MessageFunction reuses the open cache connection to look up the message for
                ' handle 99 in the WebFunction category. That is why this must happen before the
                ' Finally block disconnects.
                errMsg.GetMessage(sessionId, terminalId, "WebFunction", result.MessageInfo.ErrorHandle, "<更新失敗>")

                result.MessageInfo.ErrMsgInfo = errMsg.MessageInfo
            End If
        Catch ex As Exception
            ' エラーログ出力
            logFunc.WriteLog(terminalId, LogFileFunction.LogType.ERR, "StampModel", "SaveStamp", ex.ToString)

            ' 例外エラーならば
            With result
                ' Any exception in the Try ends here, including one from the list copies, the
                ' late-bound SaveStamp or the ToString on its result. The full exception text is
                ' logged and also passed as the message detail wrapped in angle brackets.
                .MessageInfo.ErrorHandle = 99

                ' エラーコードに応じたエラーメッセージを取得する
                Dim errMsg As New MessageFunction(cache)
                errMsg.GetMessage(sessionId, terminalId, "WebFunction", .MessageInfo.ErrorHandle, "<" & ex.ToString() & ">")

                .MessageInfo.ErrMsgInfo = errMsg.MessageInfo
            End With
        Finally
            ' The stamp object is released first, then both lists, and the connection is closed
            ' last. This order keeps the releases on a live connection.
            cache.ReleaseObject(objStampData)
            cache.ReleaseObject(stampSysList)
            cache.ReleaseObject(detailSysList)
            cache.DisConnectCache(terminalId)

            logFunc = Nothing
            cache = Nothing
        End Try

        ' When the server returned a non-empty string, Result holds that text and MessageInfo is
        ' untouched.
        Return result

    End Function
    ''' <summary>
    ''' 単項目名称取得処理
    ''' </summary>
    ''' <param name="piSessionId">セッションＩＤ</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ＩＤ</param>
    ''' <param name="piPostCode">職種コード</param>
    ''' <param name="piBaseDate">基準日</param>
    ''' <returns>職種情報クラス</returns>
    ''' <remarks></remarks>
    ''' <history version="4.7.0">
    '''  新規作成　2014/10/09
    ''' </history>
    Public Function GetPostName(ByVal piSessionId As String, _
                                ByVal piModuleName As String, _
                                ByVal piTerminalId As String, _
                                ByVal piPostCode As String, _
                                ByVal piBaseDate As String) As PostClassResultModel
        ' The model is returned on every path. Errors go into LoginCheckResult rather than a
        ' MessageInfo property, so callers must check it there.
        Dim oResultModel As PostClassResultModel = New PostClassResultModel
        Dim oLogFunc As New LogFileFunction

        Dim oCacheFunc As New CacheFunction
        ' Both start as Nothing so the Finally block can tell whether each was ever obtained
        ' before releasing it.
        Dim oObject As Object = Nothing
        Dim oResultSet As Syslist = Nothing

        ' Zero is what reaches the server when the base date is empty or not numeric.
        Dim iBaseDateInt As Integer = 0

        Try
            '接続
            If oCacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                ' 接続エラーならば
                oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetPostName", "接続エラー")

                ' The cache's own error handle and message are copied. Exit Try still runs the
                ' Finally block, so DisConnectCache is called even though the connection failed.
                With oResultModel.LoginCheckResult
                    .ErrorHandle = oCacheFunc.ErrorHandle
                    .ErrMsgInfo = oCacheFunc.ErrorMessageInfo
                End With
                Exit Try
            End If

            ' An empty string skips conversion and leaves 0. If piBaseDate is Nothing, Length
            ' throws and the outer Catch reports error 99.
            If piBaseDate.Length <> 0 Then
                Try
                    ' CInt accepts numeric text, so "20141009" becomes 20141009. Text such as
                    ' "abc" throws and the inner Catch falls back to 0, so a bad date never aborts
                    ' the lookup.
                    iBaseDateInt = CInt(piBaseDate)
                Catch exInt As Exception
                    iBaseDateInt = 0
                End Try
            End If
            'メソッドの呼び出し
            oObject = oCacheFunc.Factory.Static("Mst.Post")
            ' The late-bound GetMstPost result is converted to Syslist on assignment, so a
            ' different return type fails at run time and is reported as error 99.
            oResultSet = oObject.GetMstPost( _
                                             piSessionId, _
                                             piModuleName, _
                                             piPostCode, _
                                             iBaseDateInt)

            '値が取得できなかったら
            If oResultSet Is Nothing Then
                ' Both Nothing and an empty list mean the code was not found. Neither sets an
                ' error: the model keeps only its defaults and PostCode is not assigned, which is
                ' how a caller sees "no data".
                Exit Try

            ElseIf oResultSet.Count = 0 Then
                '該当データなし
                Exit Try

            Else
                ' The fields are positional and the Syslist is read from index 1 here. Items 1 to
                ' 5 map to the name, the short name, the second short name, and the start and end
                ' of the validity period.
                With oResultModel
                    .PostCode = piPostCode
                    .PostName = oResultSet.Item(1)
                    .PostSName = oResultSet.Item(2)
                    .PostSName2 = oResultSet.Item(3)
                    .LimitStartDate = oResultSet.Item(4)
                    .LimitEndDate = oResultSet.Item(5)

                End With 'oPostClassResultModel
            End If

        Catch ex As Exception
            ' The message text and the full exception text are concatenated, for both the log and
            ' the looked-up message detail.
            oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetPostName", ex.Message & ex.ToString())
            'エラーメッセージの取得
            Dim oMsg As New MessageFunction(oCacheFunc)
            oMsg.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.Message & ex.ToString())
            'エラーメッセージクラスへの設定
            With oResultModel.LoginCheckResult
                .ErrorHandle = 99
                .ErrMsgInfo = oMsg.MessageInfo
            End With
        Finally
            ' Here the connection is closed before the objects are released, the reverse of the
            ' order used in SaveStamp.
            oCacheFunc.DisConnectCache(piTerminalId)
            If oObject IsNot Nothing Then
                oCacheFunc.ReleaseObject(oObject)
            End If

            If oResultSet IsNot Nothing Then
                oCacheFunc.ReleaseObject(oResultSet)
            End If

            oLogFunc = Nothing
            oCacheFunc = Nothing
        End Try

        Return oResultModel
    End Function

    ''' <summary>
    ''' 基準日による職種コード取得
    ''' </summary>
    ''' <param name="piSessionId">セッションＩＤ</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ＩＤ</param>
    ''' <param name="piPostIdClass">職種区分</param>
    ''' <param name="piBaseDate">基準日</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history version="4.7.0">
    '''  新規作成　2014/11/12
    ''' </history>
    Public Function GetTargetPostCode(ByVal piSessionId As String, _
                                ByVal piModuleName As String, _
                                ByVal piTerminalId As String, _
                                ByVal piPostIdClass As Integer, _
                                ByVal piBaseDate As Integer) As String
        Dim oLogFunc As New LogFileFunction

        ' An empty string is returned after a connection failure or any exception. No error handle
        ' reaches the caller; only the log records it.
        Dim rtnVal As String = String.Empty
        Dim oCacheFunc As New CacheFunction
        Dim oObject As Object = Nothing
        Try
            '接続
            If oCacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                ' 接続エラーならば
                oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetTargetPostCode", "接続エラー")
                ' Exit Try still passes through the Finally block, which disconnects even though
                ' the connection failed.
                Exit Try
            End If

            'メソッドの呼び出し
            oObject = oCacheFunc.Factory.[Static]("Mst.Post")
            ' The late-bound call's result is held as Object. If the server returns Nothing, the
            ' ToString below throws, and the Catch leaves rtnVal empty.
            Dim result As Object = oObject.GetTargetPostCode( _
                                     piSessionId, _
                                     piModuleName, _
                                     piPostIdClass, _
                                     piBaseDate)
            rtnVal = result.ToString()

        Catch ex As Exception
            oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetTargetPostCode", ex.Message & ex.ToString())

        Finally
            ' oObject is released only when Static succeeded. This check prevents ReleaseObject
            ' from receiving Nothing after a connection failure.
            oCacheFunc.DisConnectCache(piTerminalId)
            If oObject IsNot Nothing Then
                oCacheFunc.ReleaseObject(oObject)
            End If

            oLogFunc = Nothing
            oCacheFunc = Nothing
        End Try

        Return rtnVal
    End Function

    ''' <summary>
    ''' 保険組合せパターン情報の取得
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <param name="piBaseDate">基準日</param>
    ''' <param name="piAdmitClass">入外区分</param>
    ''' <param name="piDepartmentCode">診療科コード</param>
    ''' <param name="piNameMergeFlg">名称重複ありフラグ</param>
    ''' <returns>保険組合せパターン情報クラス</returns>
    ''' <remarks></remarks>
    ''' <history version="4.7.0">
    '''  新規作成　2015/01/16
    ''' </history>
    Public Function GetInsurancePattern(ByVal piSessionId As String, _
                                        ByVal piModuleName As String, _
                                        ByVal piTerminalId As String, _
                                        ByVal piPatientId As String, _
                                        ByVal piBaseDate As String, _
                                        ByVal piAdmitClass As String, _
                                        ByVal piDepartmentCode As String, _
                                        Optional ByVal piNameMergeFlg As String = "0") As InsurancePatternListModel
        ' The list model collects one record per returned row. On an exception partway through,
        ' the records already added stay in the returned list alongside handle 99.
        Dim oMasterList As New InsurancePatternListModel
        Dim oLogFunc As New LogFileFunction
        Dim oCacheFunc As New CacheFunction
        'キャッシュデータ入力パラメータ
        Dim oInData As Syslist = Nothing
        ' A ResultSet is a server-side row cursor that Next advances. It is released in Finally,
        ' separately from the input list.
        Dim oResultSet As ResultSet = Nothing
        Dim oResultSplits As String()
        Dim oRecord As InsurancePatternInfoModel

        Try
            '接続
            If oCacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                ' 接続エラーならば
                oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetInsurancePattern", "接続エラー")

                With oMasterList.MessageInfo
                    .ErrorHandle = oCacheFunc.ErrorHandle
                    .ErrMsgInfo = oCacheFunc.ErrorMessageInfo
                End With

                ' Exit Try leaves InsurancePatternInfo empty and carries the connection error in
                ' MessageInfo.
                Exit Try
            End If

            'パラメータのSyslistオブジェクトの生成
            oInData = New CacheActiveX.Syslist
            ' The server reads its parameters by position: patient ID, base date,
            ' inpatient/outpatient class, department code, then the name-merge flag, which
            ' defaults to "0" when the caller omits it.
            oInData.Add(piPatientId)
            oInData.Add(piBaseDate)
            oInData.Add(piAdmitClass)
            oInData.Add(piDepartmentCode)
            oInData.Add(piNameMergeFlg)

            'ResultSetオブジェクトの生成
            oResultSet = oCacheFunc.Factory.ResultSet("Pp.Insurance", "GetInsurancePattern")
            oResultSet.Execute(piSessionId, piModuleName, oInData)
            ' Each row carries one tab-delimited string in column 1. For example, "01<tab>Name"
            ' gives pattern number "01" and name "Name". A row without a tab makes index 1 out of
            ' range, which the Catch reports as error 99.
            While oResultSet.Next = True
                oResultSplits = oResultSet.GetData(1).ToString().Split(vbTab)
                oRecord = New InsurancePatternInfoModel
                With oRecord
                    .InsurancePatternNo = oResultSplits(0)
                    .InsurancePatternName = oResultSplits(1)
                End With
                oMasterList.InsurancePatternInfo.Add(oRecord)
            End While
            ' Close is reached only when every row has been read. After an exception the cursor is
            ' released in Finally without being closed.
            oResultSet.Close()

        Catch ex As Exception
            ' The model's MessageInfo receives handle 99 and the looked-up text. The records added
            ' before the failure are not removed.
            oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetInsurancePattern", ex.Message & ex.ToString())
            'エラーメッセージの取得
            Dim oMsg As New MessageFunction(oCacheFunc)
            oMsg.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.Message & ex.ToString())
            'エラーメッセージクラスへの設定
            With oMasterList.MessageInfo
                .ErrorHandle = 99
                .ErrMsgInfo = oMsg.MessageInfo
            End With
        Finally
            ' Releases happen only for objects actually created, since a connection failure exits
            ' before either exists.
            oCacheFunc.DisConnectCache(piTerminalId)
            If oResultSet IsNot Nothing Then
                oCacheFunc.ReleaseObject(oResultSet)
            End If
            If oInData IsNot Nothing Then
                oCacheFunc.ReleaseObject(oInData)
            End If

            oLogFunc = Nothing
            oCacheFunc = Nothing
        End Try

        Return oMasterList

    End Function

    ''' <summary>
    ''' 保険者マスタを取得する。
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piStampFlg">ｽﾀﾝﾌﾟフラグ</param>
    ''' <returns>保険者マスタ情報クラス</returns>
    ''' <remarks></remarks>
    ''' <history version="4.7.0">
    '''  新規作成　2015/01/16
    ''' </history>
    Public Function GetInsuranceMaster(ByVal piSessionId As String, _
                                        ByVal piModuleName As String, _
                                        ByVal piTerminalId As String, _
                                        ByVal piStampFlg As Integer) As InsuranceMasterListModel
        ' ItemCount and InsuranceMasterInfo are filled together, so after a normal run ItemCount
        ' has grown by the number of records added.
        Dim oMasterList As New InsuranceMasterListModel
        Dim oLogFunc As New LogFileFunction
        Dim oCacheFunc As New CacheFunction
        'キャッシュデータ入力パラメータ
        Dim oInData As Syslist = Nothing
        Dim oResultSet As ResultSet = Nothing
        Dim oResultSplits As String()
        Dim oRecord As InsuranceMasterInfoModel

        Try
            '接続
            If oCacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                ' 接続エラーならば
                oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetInsuranceMaster", "接続エラー")

                With oMasterList.MessageInfo
                    .ErrorHandle = oCacheFunc.ErrorHandle
                    .ErrMsgInfo = oCacheFunc.ErrorMessageInfo
                End With

                Exit Try
            End If

            'パラメータのSyslistオブジェクトの生成
            oInData = New CacheActiveX.Syslist
            ' The stamp flag is sent as text, for example 1 becomes "1", because the parameter
            ' list carries strings.
            oInData.Add(piStampFlg.ToString())

            'ResultSetオブジェクトの生成
            oResultSet = oCacheFunc.Factory.ResultSet("Mst.Insurance", "GetMstInsurance")
            ' Unlike GetInsurancePattern, this Execute passes an extra literal 1 between the
            ' module name and the parameter list.
            oResultSet.Execute(piSessionId, piModuleName, 1, oInData)
            While oResultSet.Next = True
                ' Field 0 of each tab-delimited row is not used. Field 1 is the insurer code and
                ' field 2 is the name.
                oResultSplits = oResultSet.GetData(1).ToString().Split(vbTab)
                ' Rows whose code field equals "NextDataExist" are skipped and not counted. For
                ' example, rows "a<tab>01<tab>X" and "a<tab>NextDataExist" yield one record and an
                ' ItemCount increase of 1.
                If Not oResultSplits(1) = "NextDataExist" Then
                    oRecord = New InsuranceMasterInfoModel
                    With oRecord
                        .InsuranceCode = oResultSplits(1)
                        .InsuranceName = oResultSplits(2)
                    End With
                    oMasterList.ItemCount += 1
                    oMasterList.InsuranceMasterInfo.Add(oRecord)
                End If
            End While
            ' As in GetInsurancePattern, Close runs only when the loop finishes without an
            ' exception.
            oResultSet.Close()

        Catch ex As Exception
            ' Any failure while reading, including a row with fewer than three tab fields, is
            ' logged and reported as handle 99.
            oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetInsuranceMaster", ex.Message & ex.ToString())
            'エラーメッセージの取得
            Dim oMsg As New MessageFunction(oCacheFunc)
            oMsg.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.Message & ex.ToString())
            'エラーメッセージクラスへの設定
            With oMasterList.MessageInfo
                .ErrorHandle = 99
                .ErrMsgInfo = oMsg.MessageInfo
            End With
        Finally
            oCacheFunc.DisConnectCache(piTerminalId)
            If oResultSet IsNot Nothing Then
                oCacheFunc.ReleaseObject(oResultSet)
            End If
            If oInData IsNot Nothing Then
                oCacheFunc.ReleaseObject(oInData)
            End If

            oLogFunc = Nothing
            oCacheFunc = Nothing
        End Try

        Return oMasterList

    End Function

    ''' <summary>
    ''' 文書に記録された問題番号一覧を取得
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piUserId">利用者ID</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <param name="piDocumentNo">文書管理番号</param>
    ''' <param name="piDocumentNameId">文書名ID</param>
    ''' <returns>問題番号一覧クラス</returns>
    ''' <remarks></remarks>
    ''' <history version="4.7.0">
    '''  新規作成　2015/06/16
    ''' </history>
    Public Function GetProblemNoListForDocument(ByVal piSessionId As String, _
                                                ByVal piModuleName As String, _
                                                ByVal piTerminalId As String, _
                                                ByVal piUserId As String, _
                                                ByVal piPatientId As String, _
                                                ByVal piDocumentNo As String, _
                                                ByVal piDocumentNameId As String) As ProblemDispNoListModel
        ' The model holds both the problem-number list and the display flag fetched by a second
        ' server call.
        Dim oMasterList As New ProblemDispNoListModel    ' 問題一覧クラス
        Dim oLogFunc As New LogFileFunction              ' ロクファンクション
        Dim oCacheFunc As New CacheFunction              ' キャッシュファンクション
        Dim oInData As Syslist = Nothing                 ' キャッシュメソッドの入力データ
        Dim oReturnData As Syslist = Nothing

        Dim oStringSplits() As String
        Dim oRecord As ProblemDispNoModel
        ' The Syslist returned by the server is read from index 1 up to Count inclusive.
        Dim iStartIndex As Integer = 1
        Dim iRecordIndex As Integer = iStartIndex
        Dim sRecord As String

        Dim oObject As Object = Nothing

        Try
            '接続
            If oCacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                ' 接続エラーならば
                With oMasterList.MessageInfo
                    .ErrorHandle = oCacheFunc.ErrorHandle
                    .ErrMsgInfo = oCacheFunc.ErrorMessageInfo
                End With
                Exit Try
            End If

            '入力データの作成
            oInData = New CacheActiveX.Syslist
            ' Session, module and terminal travel inside the single input list instead of as
            ' separate arguments. The server reads all seven values by position.
            oInData.Add(piSessionId)
            oInData.Add(piModuleName)
            oInData.Add(piTerminalId)
            oInData.Add(piUserId)
            oInData.Add(piPatientId)
            oInData.Add(piDocumentNo)
            oInData.Add(piDocumentNameId)
            'キャッシュ呼出
            oObject = oCacheFunc.Factory.[Static]("Ns.ProblemListInfo")
            ' The same oInData is reused unchanged for the later GetProblemNoListFlgForDocument
            ' call, so both server calls see identical input.
            oReturnData = oObject.GetProblemNoListForDocument(oInData)

            ' 出力データの取得
            For iRecordIndex = iStartIndex To oReturnData.Count
                sRecord = CType(oReturnData.Item(iRecordIndex), String)
                ' Each item holds four tab-delimited fields. For example, "3<tab>A<tab>B<tab>1"
                ' gives display number "3", key "A,B" and display type "1".
                oStringSplits = sRecord.Split(vbTab)

                oRecord = New ProblemDispNoModel
                oRecord.ProblemDispNo = oStringSplits(0)
                ' The key joins the second and third fields with a comma, so callers split it on
                ' "," to recover both parts.
                oRecord.ProblemDispNoKey = oStringSplits(1) & "," & oStringSplits(2)
                oRecord.DispType = oStringSplits(3)

                oMasterList.ProblemDispNoList.Add(oRecord)
                oRecord = Nothing
            Next

            ' 問題一覧登録フラグの取得
            oMasterList.ProblemDispNoListDispFlg = oObject.GetProblemNoListFlgForDocument(oInData)

        Catch ex As Exception
            ' Errors are looked up in the Common message category here, not WebFunction, with the
            ' full exception text as detail.
            oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetProblemNoListForDocument", ex.ToString)
            'エラーメッセージの取得
            Dim oMsg As New MessageFunction(oCacheFunc)
            oMsg.GetMessage(piSessionId, piTerminalId, "Common", 99, ex.ToString())
            'エラーメッセージクラスへの設定
            oMasterList.MessageInfo.ErrorHandle = 99
            oMasterList.MessageInfo.ErrMsgInfo = oMsg.MessageInfo
            oMsg = Nothing

        Finally
            ' The input list and the return list are both COM objects and are released separately
            ' from the server class object.
            oCacheFunc.DisConnectCache(piTerminalId)
            If oObject IsNot Nothing Then
                oCacheFunc.ReleaseObject(oObject)
            End If
            If oInData IsNot Nothing Then
                oCacheFunc.ReleaseObject(oInData)
            End If
            If oReturnData IsNot Nothing Then
                oCacheFunc.ReleaseObject(oReturnData)
            End If

            oLogFunc = Nothing
            oCacheFunc = Nothing
        End Try

        Return oMasterList

    End Function
    ''' <summary>
    ''' 単項目名称取得処理
    ''' </summary>
    ''' <param name="piSessionId">セッションＩＤ</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ＩＤ</param>
    ''' <param name="piLicenseCode">免許区分</param>
    ''' <param name="piBaseDate">基準日</param>
    ''' <returns>免許名称</returns>
    ''' <remarks></remarks>
    ''' <history version="4.7.0">
    '''  新規作成　2015/07/16
    ''' </history>
    Public Function GetSmCreatorLicenseName(ByVal piSessionId As String, _
                                ByVal piModuleName As String, _
                                ByVal piTerminalId As String, _
                                ByVal piLicenseCode As String, _
                                ByVal piBaseDate As String) As String
        Dim oLogFunc As New LogFileFunction

        ' The license name or an empty string is returned. Failures are only logged and never
        ' reported to the caller.
        Dim responseObj As String = String.Empty
        Dim oCacheFunc As New CacheFunction
        Dim oObject As Object = Nothing
        Dim oResultSet As Syslist = Nothing

        Dim iBaseDateInt As Integer = 0

        Try
            '接続
            If oCacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                ' 接続エラーならば
                oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetPostName", "接続エラー")

                Exit Try
            End If

            ' The same base-date rule as GetPostName applies: empty or non-numeric text becomes 0.
            If piBaseDate.Length <> 0 Then
                Try
                    iBaseDateInt = CInt(piBaseDate)
                Catch exInt As Exception
                    iBaseDateInt = 0
                End Try
            End If

            ' An empty Syslist is passed as the last argument to GetItemName. Its contents are
            ' never read afterwards, and it is released in Finally.
            oResultSet = New CacheActiveX.Syslist
            'メソッドの呼び出し
            oObject = oCacheFunc.Factory.Static("Mst.SmCreatorLicense")
            ' The late-bound return value is converted to String on assignment. An exception
            ' leaves responseObj as the empty string set at declaration.
            responseObj = oObject.GetItemName( _
                                                  piSessionId, _
                                                  piModuleName, _
                                                  piLicenseCode, _
                                                  iBaseDateInt, _
                                                  oResultSet)
        Catch ex As Exception
            oLogFunc.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetPostName", ex.Message & ex.ToString())
        Finally
            ' Disconnecting runs even when ConnectCache failed, because Exit Try passes through
            ' this block.
            oCacheFunc.DisConnectCache(piTerminalId)
            If oObject IsNot Nothing Then
                oCacheFunc.ReleaseObject(oObject)
            End If

            If oResultSet IsNot Nothing Then
                oCacheFunc.ReleaseObject(oResultSet)
            End If

            oLogFunc = Nothing
            oCacheFunc = Nothing
        End Try

        ' Callers cannot tell a missing license from an error, because both give the same empty
        ' result.
        Return responseObj
    End Function

End Class
