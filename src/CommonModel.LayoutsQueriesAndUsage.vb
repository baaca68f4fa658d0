' Reads and writes per-program screen layout records and usage-history records held on a cache
' server, and packs a set of query-string pairs into one encrypted value and back. Each
' cache-backed method puts its inputs, by position, into a CacheActiveX.Syslist. It then calls a
' named cache-side class through the CacheFunction factory and copies the returned fields into a
' result model. Its Finally block releases the cache objects, and disconnects when the method
' opened the connection itself. Exceptions are logged and not rethrown, so callers receive default
' or partly filled models. GetFormLayout and SaveFormLayout fix the layout code to "0" and forward
' to GetLayout and SetLayout, while GetEncryptQueryString and GetDcryptQueryString are a matched
' pair tied together by the plain-text length sent as k.
Option Explicit On
Imports System.Web

Partial Public Class CommonModel

    '********************************************************************************
    ' Summary  : レイアウト情報を取得する(公開)
    ' 機能     : レイアウト情報を取得する
    ' 解説     : 共通部品
    ' 備考     :
    ' 引数     : 入力
    '            ：端末コード, ｾｯｼｮﾝID, プログラムID, 診療区分(入院or外来), 
    '            ：レイアウトコード, コントロール名
    ' 戻り値   : 出力: LayoutResultModel
    '********************************************************************************
    Public Function GetLayout(ByVal terminalId As String, ByVal sessionId As String, ByVal programId As String, ByVal admitClass As String, _
                              ByVal layoutCode As String, ByVal ctrl As String) As LayoutResultModel

        ' The model is returned on every path. When the lookup fails or the cache returns anything
        ' but 1, its layout fields keep their default values.
        Dim resultModel As New LayoutResultModel

        'キャッシュへの接続（共通部品呼び出し）
        Dim cacheFunction As New WebFunction.CacheFunction
        ' On a failed connection the method copies the cache error handle and message into the
        ' model's LoginCheckResult, so the caller can show them. The return happens before the
        ' Try, so no release or disconnect runs on this path.
        If cacheFunction.ConnectCache(sessionId, terminalId, True) = False Then

            'キャッシュに接続できない場合は、ユーザにわかりやすいエラーメッセージを返却する
            Dim loginCheckResult As LoginCheckResultModel = resultModel.LoginCheckResult
            loginCheckResult.ErrorHandle = cacheFunction.ErrorHandle
            loginCheckResult.ErrMsgInfo = cacheFunction.ErrorMessageInfo
            Return resultModel
        End If

        Dim logFileFunction = New WebFunction.LogFileFunction

        Dim devSyslist As CacheActiveX.Syslist = New CacheActiveX.Syslist
        Dim resultSyslist As CacheActiveX.Syslist = New CacheActiveX.Syslist
        ' Starts as a plain Object, so if the Static call throws, Finally passes this object to
        ' ReleaseObject rather than Nothing.
        Dim factory As Object = New Object
        Dim cacheReturnValue As Integer = 0

        Try
            '---------------------------------------------------------------------------------------
            ' ■キャッシュ呼出パラメータの設定  '
            '---------------------------------------------------------------------------------------
            devSyslist = New CacheActiveX.Syslist
            ' Syslist values are positional: program ID, admission class, layout code, control
            ' name. GetData receives them in exactly this order.
            devSyslist.Add(programId)
            devSyslist.Add(admitClass)
            devSyslist.Add(layoutCode)
            devSyslist.Add(ctrl)

            resultSyslist = New CacheActiveX.Syslist
            ' The factory is typed Object, so GetData is bound late at run time. A mismatch only
            ' surfaces when it executes, where the Catch logs it.
            factory = cacheFunction.Factory.Static("Cm.Layout")
            cacheReturnValue = factory.GetData(sessionId, devSyslist, resultSyslist)

            ' Only a return code of 1 fills the model; any other code leaves the defaults in place
            ' and writes no log entry.
            If cacheReturnValue = 1 Then
                With resultModel
                    ' Syslist data is read from index 1 through 7 in a fixed order. If, for
                    ' example, Data(2) holds non-numeric text, CType throws, the Catch logs it,
                    ' and LayoutName stays filled while the later fields keep their defaults.
                    .LayoutName = CType(resultSyslist.Data(1), String)
                    .TopLocation = CType(resultSyslist.Data(2), Integer)
                    .LeftLocation = CType(resultSyslist.Data(3), Integer)
                    .HeightSize = CType(resultSyslist.Data(4), Integer)
                    .WidthSize = CType(resultSyslist.Data(5), Integer)
                    .WindowStatus = CType(resultSyslist.Data(6), Integer)
                    .OtherInfo = CType(resultSyslist.Data(7), String)
                End With
            End If

        Catch ex As Exception
            'エラー処理
            logFileFunction.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetLayout", ex.ToString)
        Finally
            '------------------------------------------------------------------------------------
            ' キャッシュオブジェクトの解放 
            '------------------------------------------------------------------------------------
            cacheFunction.ReleaseObject(devSyslist)
            ' Both lists are released whether GetData succeeded or threw.
            cacheFunction.ReleaseObject(resultSyslist)
            ' Release happens before DisConnectCache below, while the connection is still open.
            cacheFunction.ReleaseObject(factory)

            'キャッシュ切断
            cacheFunction.DisConnectCache(terminalId)

            If Not (logFileFunction Is Nothing) Then
                logFileFunction = Nothing
            End If
        End Try

        Return resultModel

    End Function

    '********************************************************************************
    ' Summary  : レイアウト情報を取得する(公開)
    ' 機能     : レイアウト情報を取得する
    ' 解説     : 共通部品（キャッシュセッション有り）
    ' 備考     :
    ' 引数     : 入力
    '            ：端末コード, ｾｯｼｮﾝID, プログラムID, 診療区分(入院or外来), 
    '            ：レイアウトコード, コントロール名
    '            ：キャッシュ関数(日本語)
    ' 戻り値   : 出力: LayoutResultModel
    '********************************************************************************
    Public Function GetLayout(ByVal terminalId As String, ByVal sessionId As String, ByVal programId As String, ByVal admitClass As String, _
                              ByVal layoutCode As String, ByVal ctrl As String, _
                              ByRef piCacheFunction As WebFunction.CacheFunction) As LayoutResultModel

        ' This overload runs on a CacheFunction that the caller has already connected. It never
        ' connects or disconnects, so the caller owns the connection and must close it after this
        ' returns.
        Dim resultModel As New LayoutResultModel
        Dim logFileFunction = New WebFunction.LogFileFunction

        Dim devSyslist As CacheActiveX.Syslist = New CacheActiveX.Syslist
        Dim resultSyslist As CacheActiveX.Syslist = New CacheActiveX.Syslist
        Dim factory As Object = New Object
        Dim cacheReturnValue As Integer = 0

        Try
            '---------------------------------------------------------------------------------------
            ' ■キャッシュ呼出パラメータの設定  '
            '---------------------------------------------------------------------------------------
            devSyslist = New CacheActiveX.Syslist
            devSyslist.Add(programId)
            devSyslist.Add(admitClass)
            devSyslist.Add(layoutCode)
            devSyslist.Add(ctrl)

            resultSyslist = New CacheActiveX.Syslist
            ' The Static object comes from the caller's connection, so this overload can run
            ' several lookups on one connection.
            factory = piCacheFunction.Factory.Static("Cm.Layout")
            cacheReturnValue = factory.GetData(sessionId, devSyslist, resultSyslist)

            ' Same rule as the self-connecting overload: fields are copied only when GetData
            ' returns 1.
            If cacheReturnValue = 1 Then
                With resultModel
                    .LayoutName = CType(resultSyslist.Data(1), String)
                    .TopLocation = CType(resultSyslist.Data(2), Integer)
                    .LeftLocation = CType(resultSyslist.Data(3), Integer)
                    .HeightSize = CType(resultSyslist.Data(4), Integer)
                    .WidthSize = CType(resultSyslist.Data(5), Integer)
                    .WindowStatus = CType(resultSyslist.Data(6), Integer)
                    .OtherInfo = CType(resultSyslist.Data(7), String)
                End With
            End If

        Catch ex As Exception
            'エラー処理
            logFileFunction.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetLayout", ex.ToString)
        Finally
            '------------------------------------------------------------------------------------
            ' キャッシュオブジェクトの解放 
            '------------------------------------------------------------------------------------
            piCacheFunction.ReleaseObject(devSyslist)
            ' Only the objects created here are released; piCacheFunction itself stays connected
            ' for the caller.
            piCacheFunction.ReleaseObject(resultSyslist)
            piCacheFunction.ReleaseObject(factory)

            If Not (logFileFunction Is Nothing) Then
                logFileFunction = Nothing
            End If
        End Try

        Return resultModel

    End Function

    '********************************************************************************
    ' Summary  : フォームレイアウトを更新する(公開)
    ' 機能     : フォームレイアウトを更新する
    ' 解説     : 
    ' 備考     :
    ' 変更履歴 : 
    ' 引数     : 入力
    '            ：端末コード, ｾｯｼｮﾝID、プログラムID、フォームTOP、フォームLeft、
    '            ：フォーム幅、フォームHeight、フォーム状態、その他情報
    '          : 出力 なし
    ' 戻り値   : 処理結果 0：異常終了  1：正常終了
    '********************************************************************************
    Public Function SaveFormLayout(ByVal terminalId As String, ByVal sessionId As String, ByVal prgId As String, _
                                   ByVal formTop As Integer, _
                                   ByVal formLeft As Integer, _
                                   ByVal formHeight As Integer, _
                                   ByVal formWidth As Integer, _
                                   ByVal formState As Integer, _
                                   ByVal otherInfo As String) As Integer

        ' Holds the value from SetLayout. The header defines 1 as success and 0 as failure.
        Dim returnValue As Integer = 0

        ' 新シェーマ画面からの呼出の場合、保存を行わず呼出方で成功を返す
        If "WinSchema".Equals(prgId) Then
            ' The comparison is case-sensitive. For the program ID "WinSchema" the method reports
            ' success without calling SetLayout at all.
            returnValue = 1
            Return returnValue
        End If

        'Parameter
        Dim layoutCode As String = "0"
        ' These fixed identifiers are passed to SetLayout. GetFormLayout reads back with layout
        ' code "0" and the name "FormLayout" for both layout and control.
        Dim layoutName As String = "FormLayout"
        Dim ctrlName As String = "コンテナ表示"
        Dim locationName As String = "FormLayout"
        Dim layoutContents As String = otherInfo
        Dim logFileFunction = New WebFunction.LogFileFunction

        Try
            ' SetLayout's return value is passed straight back to the caller; the form position,
            ' size and state go through unchanged, and otherInfo is passed as the layout contents.
            returnValue = Me.SetLayout(terminalId, sessionId, prgId, _
                                       layoutCode, layoutName, ctrlName, locationName, _
                                       formTop, formLeft, formHeight, formWidth, formState, layoutContents)

        Catch ex As Exception
            'エラー処理
            logFileFunction.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "SaveFormLayout", ex.ToString)
            returnValue = 1

        Finally

            If Not (logFileFunction Is Nothing) Then
                logFileFunction = Nothing
            End If

        End Try

        Return returnValue

    End Function

    '********************************************************************************
    ' Summary  : フォームレイアウトを取得する(公開)
    ' 機能     : フォームレイアウトを取得する
    ' 解説     : 
    ' 備考     :
    ' 変更履歴 : 
    ' 引数     : 入力
    '            ：端末コード, ｾｯｼｮﾝID、プログラムID
    '          : 出力 フォームレイアウト情報
    ' 戻り値   : 処理結果 フォームレイアウト検索結果モデル
    '********************************************************************************
    Public Function GetFormLayout(ByVal terminalId As String, ByVal sessionId As String, ByVal prgId As String) As FormLayoutResultModel

        ' Every field of this model is preset below, so it is complete even when GetLayout throws.
        Dim resultData As New FormLayoutResultModel()
        Dim layoutResultData As New LayoutResultModel()

        'Parameter
        Dim layoutCode As String = "0"
        Dim layoutName As String = "FormLayout"
        Dim ctrlName As String = "FormLayout"
        ' The control name here is "FormLayout", whereas SaveFormLayout passes a different control
        ' name alongside the location name "FormLayout".
        Dim logFileFunction = New WebFunction.LogFileFunction

        ' The defaults are zero position and size, plus a one-button "OK" information message with
        ' an empty ID and text. The caller gets these values whenever the lookup adds nothing.
        With resultData
            .TopLocation = 0
            .LeftLocation = 0
            .HeightSize = 0
            .WidthSize = 0
            .FormState = 0
            .LoginCheckResult = New LoginCheckResultModel
            With .LoginCheckResult
                .ErrorHandle = 0
                .ErrMsgInfo = New WebFunction.MessageInfo
                With .ErrMsgInfo
                    .MsgId = String.Empty
                    .Message = String.Empty
                    'フォントサイズ(指定なし)
                    .FontSize = WebFunction.MessageInfo.FontSizeType.Normal
                    'フォントカラー(黒)
                    .FontColor = WebFunction.MessageInfo.FontColorType.Black
                    'アイコン(情報アイコン)
                    .Icon = WebFunction.MessageInfo.IconType.Info
                    'ボタン数(1個)
                    .BottonCount = 1
                    ReDim .BottonCaption(0)
                    .BottonCaption(0) = "OK"
                    'メッセージタイプ(モーダルタイプ)
                    .MessageType = WebFunction.MessageInfo.MsgType.Normal
                    'フォーカスボタン(1番目のボタン)
                    .BottonFocus = 1
                End With
            End With
        End With

        Try
            ' The self-connecting GetLayout is used. By position, "0" fills its admission-class
            ' argument, and "FormLayout" fills both its layout-code and control arguments.
            layoutResultData = Me.GetLayout(terminalId, sessionId, prgId, layoutCode, layoutName, ctrlName)

            ' GetLayout handles its own errors and always returns a model. After a failed lookup,
            ' zeros and an empty OtherInfo are copied over the presets. Its LoginCheckResult is
            ' not copied, so resultData keeps the preset message even after a connection failure.
            With resultData
                .TopLocation = layoutResultData.TopLocation
                .LeftLocation = layoutResultData.LeftLocation
                .HeightSize = layoutResultData.HeightSize
                .WidthSize = layoutResultData.WidthSize
                .FormState = layoutResultData.WindowStatus
                .OtherInfo = layoutResultData.OtherInfo
            End With

        Catch ex As Exception
            'エラー処理
            logFileFunction.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetFormLayout", ex.ToString)

        Finally

            If Not (logFileFunction Is Nothing) Then
                logFileFunction = Nothing
            End If

            If Not (layoutResultData Is Nothing) Then
                layoutResultData = Nothing
            End If

        End Try

        Return resultData

    End Function

    '*******************************************************************************
    'クエリ文字列暗号化
    'Param     :piObjData   :key/valueのコレクション
    'Return    :escapeData  :暗号化クエリ文字列
    '********************************************************************************
    Public Function GetEncryptQueryString(piObjData As SortedDictionary(Of String, String)) As String

        ' A fresh CryptoFunction is used for each call; GetDcryptQueryString must use a
        ' CryptoFunction whose Decrypt reverses this Encrypt.
        Dim cryptoFunc As New WebFunction.CryptoFunction

        Dim data = String.Empty
        Dim encryptData = String.Empty
        Dim keyData = String.Empty

        ' A SortedDictionary iterates in key order, so the same set of pairs always produces the
        ' same text.
        For Each pair In piObjData

            ' The first pair is written without a leading '&'. For example, {"a":"1","b":"x&y"}
            ' becomes "a=1&b=x＆y", because a half-width '&' inside a key or value is swapped for
            ' the full-width '＆'.
            If encryptData.Length = 0 Then
                If pair.Value IsNot Nothing Then
                    encryptData = pair.Key.Replace("&", "＆") & "=" & pair.Value.Replace("&", "＆")
                Else
                    ' A Nothing value concatenates as an empty string, which yields "key=". The
                    ' Nothing check only avoids calling Replace on it.
                    encryptData = pair.Key.Replace("&", "＆") & "=" & pair.Value
                End If
            Else
                If pair.Value IsNot Nothing Then
                    encryptData = encryptData & "&" & pair.Key.Replace("&", "＆") & "=" & pair.Value.Replace("&", "＆")
                Else
                    encryptData = encryptData & "&" & pair.Key.Replace("&", "＆") & "=" & pair.Value
                End If
            End If
        Next

        ' The plain-text length before encryption is stored as text. For "a=1&b=x＆y" that is 9;
        ' the full-width '＆' counts as one character.
        keyData = encryptData.Length

        ' The joined text is encrypted first, and the cipher text is then escaped, so it can
        ' travel inside a URL.
        encryptData = cryptoFunc.Encrypt(encryptData)

        encryptData = Uri.EscapeDataString(encryptData)

        ' The result has the form "k=9&q=<escaped cipher text>". GetDcryptQueryString expects k as
        ' piVal and q as piData.
        data = "k=" & keyData & "&q=" & encryptData

        If Not (cryptoFunc Is Nothing) Then
            cryptoFunc = Nothing
        End If

        Return data

    End Function


    '********************************************************************************
    ' Summary  : クエリ文字列復号化
    ' piVal    : クエリの文字数でキー
    ' piData   : 暗号化クエリ文字列
    ' Return   : 復号化クエリ文字列
    '********************************************************************************
    Public Function GetDcryptQueryString(piVal As Integer, piData As String) As Hashtable

        ' The returned Hashtable is empty whenever the length check below fails; no error is
        ' logged or raised in that case.
        Dim cryptoFunc As New WebFunction.CryptoFunction
        Dim decryptData = String.Empty
        Dim decryptList As New Hashtable

        ' UrlDecode turns '+' into a space. Every space is then turned back into '+' before
        ' decryption, so a '+' that arrived unescaped is kept.
        decryptData = HttpUtility.UrlDecode(piData).Replace(" ", "+")
        ' This must undo the Encrypt step in GetEncryptQueryString; exceptions from it propagate
        ' to the caller, since there is no Try here.
        decryptData = cryptoFunc.Decrypt(decryptData)

        ' The decrypted length must equal the k value sent alongside. With k=9 and the text
        ' "a=1&b=x＆y", the table gets a→1 and b→x＆y; the full-width '＆' is not turned back.
        If piVal = decryptData.Length Then

            ' Pairs are split on half-width '&', so the values must not contain one;
            ' GetEncryptQueryString turns them into full-width '＆'. The empty text of an empty
            ' dictionary has no pairs.
            Dim parameters = decryptData.Split({"&"c}, StringSplitOptions.RemoveEmptyEntries)

            For index As Integer = 0 To parameters.Length - 1
                ' A Hashtable keeps no order, so callers look values up by key rather than by
                ' position.
                Dim keyData = parameters(index).Split({"="c}, 2)
                ' Each piece needs an '='; the value runs from the first one to the end of the
                ' piece. Hashtable.Add throws on a key that appears twice.
                decryptList.Add(keyData(0), keyData(1))
            Next

        End If


        If Not (cryptoFunc Is Nothing) Then
            cryptoFunc = Nothing
        End If

        ' The returned values are strings, and the full-width '＆' from encoding is left in place.
        Return decryptList

    End Function

    '********************************************************************************
    ' Summary  : 利用履歴ＤＢから検索文字列指定部分一致検索で項目データの取得を行う
    '            応 :検索 SJIS
    '            RS :検索 SJIS
    ' 機能     :利用履歴ＤＢから検索文字列指定部分一致検索で項目データの取得を行う
    '            該当データが無い場合 行数=0を返す
    ' 解説     :
    ' 備考     :
    ' 変更履歴 : 
    ' 引数     : 入力
    '            ：端末コード, キャッシュセッションID
    '          : 出力 検索结果List
    ' 戻り値   : UsageHistoryResultModel
    '********************************************************************************
    Public Function SearchUsageHistory(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String, ByVal startRow As Integer, _
                                       ByVal userId As String, _
                                       ByVal itemType As String, _
                                       ByVal subItemType As String, _
                                       ByVal targetDate As Integer, _
                                       ByVal searchString As String, _
                                       ByVal privateList As List(Of String)) As List(Of UsageHistoryResultModel)


        ' Errors are logged under the terminal ID and method name and then swallowed, so callers
        ' only see a shorter or empty list.
        Dim logFileFunction = New WebFunction.LogFileFunction
        Dim syslistSetting As CacheActiveX.Syslist
        Dim syslistResultSet As CacheActiveX.Syslist
        Dim resultdata As UsageHistoryResultModel

        'Parameter
        Dim rowCount As Integer = 0
        Dim resultDataList As New List(Of UsageHistoryResultModel)

        Dim cacheResult As CacheActiveX.ResultSet
        ' The Syslists and ResultSet are created before connecting, so the connection-failure path
        ' can release them.
        syslistSetting = New CacheActiveX.Syslist
        syslistResultSet = New CacheActiveX.Syslist
        cacheResult = New CacheActiveX.ResultSet

        'キャッシュへの接続（共通部品呼び出し）
        Dim cacheFunction As New WebFunction.CacheFunction
        ' A failed connection still returns a list with one element. That element carries only the
        ' error in LoginCheckResult and no item data, so callers must check it before reading
        ' rows.
        If cacheFunction.ConnectCache(sessionId, terminalId, True) = False Then

            'キャッシュに接続できない場合は、ユーザにわかりやすいエラーメッセージを返却する
            resultdata = New UsageHistoryResultModel()
            With resultdata.LoginCheckResult
                .ErrorHandle = cacheFunction.ErrorHandle
                .ErrMsgInfo = cacheFunction.ErrorMessageInfo
            End With
            ' With rowCount at 0 this is the only element. Nothing is added to rowCount, and no
            ' disconnect is needed because the connection never opened.
            resultDataList.Insert(rowCount, resultdata)
            cacheFunction.ReleaseObject(syslistSetting)
            cacheFunction.ReleaseObject(syslistResultSet)
            cacheFunction.ReleaseObject(cacheResult)

            Return resultDataList

        End If

        Try
            'パラメータセット
            syslistSetting.Add(userId)
            syslistSetting.Add(itemType)
            syslistSetting.Add(subItemType)
            syslistSetting.Add(targetDate)
            syslistSetting.Add(searchString)
            ' The privateList entries are sent as a second list next to the settings. When
            ' privateList is Nothing, this list stays empty.
            syslistResultSet = New CacheActiveX.Syslist
            If privateList IsNot Nothing Then
                For listCnt As Integer = 0 To privateList.Count - 1 '最大数
                    syslistResultSet.Add(privateList(listCnt))
                Next
            End If
            'キャッシュメソッドの実行
            cacheResult = cacheFunction.Factory.ResultSet("Cm.UsageHistory", "SearchUsageHistory")
            cacheResult.Execute(sessionId, moduleName, startRow, syslistSetting, syslistResultSet)
            While cacheResult.Next()
                ' Each row's first column is a single tab-separated string. For example,
                ' "3<TAB>A001<TAB>Name" gives RowCount 3, ItemCode "A001" and ItemName "Name".
                Dim arrResultData() As String = cacheResult.GetData(1).ToString.Split(ControlChars.Tab)
                ' A row whose second field is "NextDataExist" adds nothing to the list. A row with
                ' fewer than two fields throws here, and the list keeps the rows read before it.
                If arrResultData(1) = "NextDataExist" Then
                    Continue While
                End If
                resultdata = New UsageHistoryResultModel()
                With resultdata
                    .RowCount = CInt(arrResultData(0))
                    .ItemCode = arrResultData(1)
                    .ItemName = arrResultData(2)
                End With
                ' rowCount always equals the list's Count, so Insert appends and the list keeps
                ' the order in which rows were read.
                resultDataList.Insert(rowCount, resultdata)
                rowCount += 1
            End While
            ' Close runs only when every row is read without error; on the exception path the
            ' ResultSet is only released in Finally.
            cacheResult.Close()
        Catch ex As Exception
            'エラー処理
            logFileFunction.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "SearchUsageHistory", ex.ToString)
        Finally
            '------------------------------------------------------------------------------------
            ' キャッシュオブジェクトの解放 
            '------------------------------------------------------------------------------------
            cacheFunction.ReleaseObject(syslistSetting)
            cacheFunction.ReleaseObject(syslistResultSet)
            cacheFunction.ReleaseObject(cacheResult)

            'キャッシュ切断
            cacheFunction.DisConnectCache(terminalId)

            If Not (logFileFunction Is Nothing) Then
                logFileFunction = Nothing
            End If
        End Try

        ' When the search finds nothing, the list is empty rather than Nothing.
        Return resultDataList

    End Function

    '********************************************************************************
    ' Summary  : 利用履歴ＤＢから検索文字列指定部分一致検索で項目データの取得を行う
    '            応 :検索 SJIS
    '            RS :検索 SJIS
    ' 機能     :利用履歴ＤＢから検索文字列指定部分一致検索で項目データの取得を行う
    '            該当データが無い場合 行数=0を返す
    ' 解説     :
    ' 備考     :
    ' 変更履歴 : 
    ' 引数     : 入力
    '            ：端末コード, キャッシュセッションID, プログラムID、対象日付、検索文字列、患者ID
    '          : 出力 検索结果List
    ' 戻り値   : UsageHistoryResultModel
    '********************************************************************************
    Public Function SearchUsageHistoryFrequently(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String, ByVal startRow As Integer, _
                                       ByVal userId As String, _
                                       ByVal itemType As String, _
                                       ByVal subItemType As String, _
                                       ByVal targetDate As Integer, _
                                       ByVal searchString As String, _
                                       ByVal privateList As List(Of String), _
                                       ByVal piPatientId As String) As List(Of UsageHistoryResultModel)

        ' Works like SearchUsageHistory but queries Cm.UsageHistoryFrequently and sends the
        ' patient ID as a sixth setting.
        Dim logFileFunction = New WebFunction.LogFileFunction
        Dim syslistSetting As CacheActiveX.Syslist
        Dim syslistResultSet As CacheActiveX.Syslist
        Dim resultdata As UsageHistoryResultModel

        'Parameter
        Dim rowCount As Integer = 0
        Dim resultDataList As New List(Of UsageHistoryResultModel)

        Dim cacheResult As CacheActiveX.ResultSet
        syslistSetting = New CacheActiveX.Syslist
        syslistResultSet = New CacheActiveX.Syslist
        cacheResult = New CacheActiveX.ResultSet

        'キャッシュへの接続（共通部品呼び出し）
        Dim cacheFunction As New WebFunction.CacheFunction
        ' On a failed connection, a single element carrying the error is returned, exactly as in
        ' SearchUsageHistory.
        If cacheFunction.ConnectCache(sessionId, terminalId, True) = False Then

            'キャッシュに接続できない場合は、ユーザにわかりやすいエラーメッセージを返却する
            resultdata = New UsageHistoryResultModel()
            With resultdata.LoginCheckResult
                .ErrorHandle = cacheFunction.ErrorHandle
                .ErrMsgInfo = cacheFunction.ErrorMessageInfo
            End With
            ' Returns at once; the connection never opened, so there is nothing to disconnect.
            resultDataList.Insert(rowCount, resultdata)

            Return resultDataList

        End If

        Try
            'パラメータセット
            syslistSetting.Add(userId)
            syslistSetting.Add(itemType)
            syslistSetting.Add(subItemType)
            syslistSetting.Add(targetDate)
            syslistSetting.Add(searchString)
            ' The patient ID goes last, after the search string, so the first five positions match
            ' SearchUsageHistory.
            syslistSetting.Add(piPatientId)
            syslistResultSet = New CacheActiveX.Syslist
            If privateList IsNot Nothing Then
                For listCnt As Integer = 0 To privateList.Count - 1 '最大数
                    syslistResultSet.Add(privateList(listCnt))
                Next
            End If
            'キャッシュメソッドの実行
            cacheResult = cacheFunction.Factory.ResultSet("Cm.UsageHistoryFrequently", "SearchUsageHistory")
            ' moduleName and startRow are passed unchanged to Execute, in the same order as in
            ' SearchUsageHistory.
            cacheResult.Execute(sessionId, moduleName, startRow, syslistSetting, syslistResultSet)
            While cacheResult.Next()
                Dim arrResultData() As String = cacheResult.GetData(1).ToString.Split(ControlChars.Tab)
                ' Rows marked "NextDataExist" are skipped here too. Other rows are parsed as
                ' tab-separated row count, item code and item name.
                If arrResultData(1) = "NextDataExist" Then
                    Continue While
                End If
                resultdata = New UsageHistoryResultModel()
                With resultdata
                    .RowCount = CInt(arrResultData(0))
                    .ItemCode = arrResultData(1)
                    .ItemName = arrResultData(2)
                End With
                ' Rows are appended in the order read, and rowCount tracks the list length.
                resultDataList.Insert(rowCount, resultdata)
                rowCount += 1
            End While
            ' Close runs only on the success path; in every case Finally releases the ResultSet
            ' and disconnects.
            cacheResult.Close()
        Catch ex As Exception
            'エラー処理
            logFileFunction.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "SearchUsageHistoryFrequently", ex.ToString)
        Finally
            '------------------------------------------------------------------------------------
            ' キャッシュオブジェクトの解放 
            '------------------------------------------------------------------------------------
            cacheFunction.ReleaseObject(syslistSetting)
            cacheFunction.ReleaseObject(syslistResultSet)
            cacheFunction.ReleaseObject(cacheResult)

            'キャッシュ切断
            cacheFunction.DisConnectCache(terminalId)

            If Not (logFileFunction Is Nothing) Then
                logFileFunction = Nothing
            End If
        End Try

        Return resultDataList

    End Function

    '********************************************************************************
    ' Summary  : 利用履歴DB（よく使う履歴）の更新
    ' 機能     : 利用履歴を書き込み、同一条件の古い利用履歴を削除する
    ' 解説     :
    ' 備考     :
    ' 変更履歴 : 
    ' 引数     : 入力
    '            ：端末コード, キャッシュセッションID, プログラムID、ユーザID、アイテム種別
    '            ：サブアイテム種別、アイテムコード、履歴日付時刻、患者ID、診療科コード
    '            ：入外区分
    ' 戻り値   : 処理結果 0：異常終了  1：正常終了
    '********************************************************************************
    Public Function WriteUsageHistoryFrequently(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String, _
                                                ByVal userId As String, _
                                                ByVal itemType As String, _
                                                ByVal subItemType As String, _
                                                ByVal itemCode As String, _
                                                ByVal usageDateTime As DateTime, _
                                                ByVal patientId As String, _
                                                ByVal departmentCode As String, _
                                                ByVal inOutClass As String) As Integer

        'キャッシュへの接続（共通部品呼び出し）
        Dim cacheFunction As New WebFunction.CacheFunction
        ' When the connection fails, the method returns 0 at once, with no log entry and no cache
        ' objects created.
        If cacheFunction.ConnectCache(sessionId, terminalId, True) = False Then

            'キャッシュに接続できない場合は終了
            'ログ収集は実施しない
            Return 0

        End If

        Dim syslistSave As CacheActiveX.Syslist = New CacheActiveX.Syslist
        Dim factory As Object = New Object
        Dim logFileFunction = New WebFunction.LogFileFunction

        ' Starts at 1 and only the Catch sets it to 0. The return values of WriteUsageHistory and
        ' DeleteSearchUsageHistory are not examined.
        Dim cacheReturnValue As Integer = 1

        Try
            syslistSave = New CacheActiveX.Syslist
            syslistSave.Add(userId)
            syslistSave.Add(itemType)
            syslistSave.Add(subItemType)
            syslistSave.Add(itemCode)
            ' The date and time are sent as text in the fixed pattern "yyyy-MM-dd HH:mm:ss", for
            ' example "2000-01-02 03:04:05".
            syslistSave.Add(usageDateTime.ToString("yyyy-MM-dd HH:mm:ss"))
            syslistSave.Add(patientId)
            ' The in/out class is placed before the department code, which is the reverse of the
            ' parameter order.
            syslistSave.Add(inOutClass)
            syslistSave.Add(departmentCode)
            factory = cacheFunction.Factory.Static("Cm.UsageHistoryFrequently")
            ' The same Syslist goes to both the write and the delete. If the write throws, the
            ' delete is skipped and 0 is returned.
            factory.WriteUsageHistory(sessionId, moduleName, syslistSave)

            '同一アイテム、同一患者、同一診療科、同一入外区分の古い利用履歴を削除する
            factory.DeleteSearchUsageHistory(sessionId, moduleName, syslistSave)
        Catch ex As Exception
            'エラー処理
            logFileFunction.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "WriteUsageHistoryFrequently", ex.ToString)
            cacheReturnValue = 0
        Finally
            'キャッシュオブジェクトの解放 
            cacheFunction.ReleaseObject(syslistSave)
            ' The factory object is released before the disconnect that follows, while the
            ' connection is still open.
            cacheFunction.ReleaseObject(factory)

            'キャッシュ切断
            cacheFunction.DisConnectCache(terminalId)

            If Not (logFileFunction Is Nothing) Then
                logFileFunction = Nothing
            End If
        End Try

        ' Returns 1 when both cache calls complete without an exception, and 0 when either throws.
        Return cacheReturnValue

    End Function

End Class
