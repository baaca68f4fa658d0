' Wraps calls to server-side classes reached through a Cache connection and turns their replies
' into models, strings or integer codes for the caller. Every method opens its own connection with
' ConnectCache and gets a class handle from Factory.Static. Where the server needs arguments, they
' go into a CacheActiveX.Syslist, and one late-bound method is called on the handle. Once the Try
' block is entered, the Finally block releases the handles and lists through ReleaseObject and
' calls DisConnectCache, so no connection or handle outlives a call. Failures are written through
' LogFileFunction, and success is signalled differently per method: a filled model, a nonempty
' string, or an integer code whose meaning is inverted relative to the server's reply in the photo
' methods. SaveDocAndroid alone groups two server writes in a transaction that is committed only
' when both return nonzero.
Imports CacheActiveX
Imports WebFunction

Partial Public Class CommonModel

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 選択した患者の患者番号、Authenticationを取得する
    ''' </summary>
    ''' <returns>PatientAuthenticationInfo</returns>
    ''' --------------------------------------------------------------------------------
    Public Function GetSelectPatientInfo(piSessionId As String, piModuleName As String, piTerminalId As String) As PatientAuthenticationInfo

        ' Returned on every path; on failure its MessageInfoModel carries the error handle and
        ' message, and PatientId and Authentication are left untouched by this method.
        Dim objPatientAuthenticationInfo As New PatientAuthenticationInfo
        Dim objLogFileFunction As New LogFileFunction
        Dim objPatientAuthentication As Object
        Dim objSyslistPara As Syslist
        Dim sysResults As New Syslist
        Dim objCacheFunction As New CacheFunction

        ''Cache接続開始
        If Not objCacheFunction.ConnectCache(piSessionId, piTerminalId, True) Then
            ' A failed connection returns before the Try block, so no Finally runs; the error
            ' handle and message are copied straight from CacheFunction instead of being looked up
            ' through MessageFunction.
            objPatientAuthenticationInfo.MessageInfoModel.ErrorHandle = objCacheFunction.ErrorHandle
            objPatientAuthenticationInfo.MessageInfoModel.ErrMsgInfo = objCacheFunction.ErrorMessageInfo
            Return objPatientAuthenticationInfo
        End If

        '実行OBJ生成 
        objPatientAuthentication = New Object
        ' Syslist positions are addressed from 1 here, both for this argument and for the items
        ' read back from sysResults.
        objSyslistPara = New CacheActiveX.Syslist

        Try
            objSyslistPara(1) = piTerminalId

            ' The handle is typed Object, so GetSelectPatientInfo below is bound at run time and
            ' any mismatch in the server method surfaces as an exception caught below.
            objPatientAuthentication = objCacheFunction.Factory.Static("Cm.Authentication")


            sysResults = objPatientAuthentication.GetSelectPatientInfo(objSyslistPara)

            ' Only a nonempty reply fills the model: item 1 becomes PatientId and item 2
            ' Authentication. An empty list leaves both unset and reports no error, so callers
            ' must check the fields as well as the error handle.
            If sysResults.Count <> 0 Then
                objPatientAuthenticationInfo.PatientId = sysResults.Item(1).ToString()           '患者番号
                objPatientAuthenticationInfo.Authentication = sysResults.Item(2).ToString()     '認証項目
            End If

        Catch ex As Exception
            objLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetSelectPatientInfo", ex.ToString())

            ' Code 99 is stored first so the same value is passed to GetMessage, which is given
            ' the exception text wrapped in angle brackets; its MessageInfo becomes ErrMsgInfo.
            objPatientAuthenticationInfo.MessageInfoModel.ErrorHandle = 99
            Dim objMessageFunction As New MessageFunction(objCacheFunction)
            objMessageFunction.GetMessage(piSessionId, piTerminalId, "WebFunction", objPatientAuthenticationInfo.MessageInfoModel.ErrorHandle, "<" + ex.ToString() + ">")
            objPatientAuthenticationInfo.MessageInfoModel.ErrMsgInfo = objMessageFunction.MessageInfo
        Finally
            ' The server handle, result list and parameter list are released before the connection
            ' is closed; the Nothing assignments that follow only drop local references.
            objCacheFunction.ReleaseObject(objPatientAuthentication)
            objCacheFunction.ReleaseObject(sysResults)
            objCacheFunction.ReleaseObject(objSyslistPara)
            'Cacheの接続解除
            objCacheFunction.DisConnectCache(piTerminalId)

            objLogFileFunction = Nothing
            objCacheFunction = Nothing
        End Try

        Return objPatientAuthenticationInfo
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 全ての病院情報を返す
    ''' </summary>
    ''' <param name="piSessionId">SessionID</param>
    ''' <param name="piTerminalId">TerminalID</param>
    ''' <param name="piItemId">ＩＤ</param>
    ''' <returns>全ての病院情報</returns>
    ''' --------------------------------------------------------------------------------
    Public Function GetHospitalInfo(piSessionId As String, piTerminalId As String, piItemId As String, piDate As String) As String
        '--------------------オブジェクト宣言----------------------
        'ログオブジェクト
        Dim objLogFileFunction As New LogFileFunction
        'Cacheオブジェクト
        Dim objCacheFunction As New CacheFunction
        'SSL.サーバ処理オブジェクト
        Dim objPatientSelect As Object = Nothing
        '---------------------------------------------------------

        'オブジェクト、変数の初期化
        Dim strHospitalInfo As String = String.Empty

        ' Exit Try on a failed connection still runs Finally, so DisConnectCache is called even
        ' though ConnectCache returned False, and the caller receives String.Empty.
        Try
            'Cacheの接続開始
            If Not objCacheFunction.ConnectCache(piSessionId, piTerminalId) Then
                'ログの出力
                objLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetHospitalInfo", "接続エラー")
                Exit Try
            Else
                ' The server string for the item ID and date is returned unparsed; any format
                ' inside it is for the caller to interpret.
                objPatientSelect = objCacheFunction.Factory.Static("Mst.Hospital")
                strHospitalInfo = objPatientSelect.GetHospitalInfo(piItemId, piDate)
            End If

        Catch ex As Exception
            ' Exceptions are logged and a message is looked up with code 99, but the looked-up
            ' MessageInfo goes nowhere; the return value stays String.Empty when the call throws
            ' before assignment.
            objLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetHospitalInfo", ex.Message + ex.ToString())
            Dim objMessageFunction As New MessageFunction(objCacheFunction)
            objMessageFunction.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.Message + ex.ToString())
        Finally
            'Cacheの接続解除
            objCacheFunction.DisConnectCache(piTerminalId)

            ' The guard skips ReleaseObject when the handle was never created, which happens on a
            ' failed connection or when Factory.Static throws.
            If objPatientSelect IsNot Nothing Then
                'Classのオブジェクトの解除
                objCacheFunction.ReleaseObject(objPatientSelect)
            End If

            objLogFileFunction = Nothing
            objCacheFunction = Nothing
        End Try

        Return strHospitalInfo
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 任意の「View ID」に対応する説明文のURLを返す
    ''' </summary>
    ''' <param name="piSessionId">SessionID</param>
    ''' <param name="piTerminalId">TerminalID</param>
    ''' <param name="piViewId">View ID</param>
    ''' <returns>任意の「View ID」に対応する説明文のURL</returns>
    ''' --------------------------------------------------------------------------------
    Public Function GetExplanatoryNoteURL(piSessionId As String, piTerminalId As String, piViewId As String) As String
        '--------------------オブジェクト宣言----------------------
        'ログオブジェクト
        Dim objLogFileFunction As New LogFileFunction
        'Cacheオブジェクト
        Dim objCacheFunction As New CacheFunction
        'SSL.サーバ処理オブジェクト
        Dim objPatientSelect As Object = Nothing
        '---------------------------------------------------------

        'オブジェクト、変数の初期化
        Dim strURLInfo As String = String.Empty

        ' Same shape as GetHospitalInfo: a failed connection exits the Try block, Finally still
        ' disconnects, and String.Empty is returned.
        Try
            'Cacheの接続開始
            If Not objCacheFunction.ConnectCache(piSessionId, piTerminalId) Then
                'ログの出力
                objLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetExplanatoryNoteURL", "接続エラー")
                Exit Try
            Else
                ' Looks up the note URL for one view ID on the Mst.ExplanatoryNote class and
                ' returns it as given.
                objPatientSelect = objCacheFunction.Factory.Static("Mst.ExplanatoryNote")
                strURLInfo = objPatientSelect.GetExplanatoryNoteURL(piViewId)
            End If

        Catch ex As Exception
            ' Errors are logged with code 99 passed to GetMessage, and the result is not attached
            ' to the return value; the caller only sees String.Empty.
            objLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetExplanatoryNoteURL", ex.Message + ex.ToString())
            Dim objMessageFunction As New MessageFunction(objCacheFunction)
            objMessageFunction.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.Message + ex.ToString())
        Finally
            ' Here the class handle is released before DisConnectCache; the guard skips release
            ' when Factory.Static never ran.
            If objPatientSelect IsNot Nothing Then
                'Classのオブジェクトの解除
                objCacheFunction.ReleaseObject(objPatientSelect)
            End If

            'Cacheの接続解除
            objCacheFunction.DisConnectCache(piTerminalId)

            objLogFileFunction = Nothing
            objCacheFunction = Nothing
        End Try

        Return strURLInfo
    End Function

    ''' <summary>
    ''' パフォーマンスログ書き込み
    ''' </summary>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="terminalName">コンピュータ名</param>
    ''' <param name="ipAddress">IPアドレス</param>
    ''' <param name="programId">プログラムID</param>
    ''' <returns>パフォーマンスID</returns>
    ''' <remarks>Cm.PerformanceLogへのパフォーマンスログ書き込み処理</remarks>
    Public Function WritePerformanceLog(ByVal sessionId As String, terminalId As String, ByVal terminalName As String, ByVal ipAddress As String, ByVal programId As String, ByVal seq As Integer) As Integer

        ' A failed connection returns -9999 straight away, without logging and without entering
        ' the Try block.
        Dim objCacheFunction As New CacheFunction

        '１．Cache接続開始
        If Not objCacheFunction.ConnectCache(sessionId, terminalId, True) Then
            'システムエラー;
            Return -9999
        End If

        Dim objLogFunction As New LogFileFunction

        Dim objPerformanceObj As CacheActiveX.Syslist
        objPerformanceObj = New CacheActiveX.Syslist
        ' -9999 is the initial value and stays the result when the server call throws, so the
        ' caller gets the same code for a connection failure and for an exception.
        Dim retDataCount As Integer = -9999

        Dim objFacade As Object = New Object

        ' The list sent to the server holds computer name, IP address and program ID in that
        ' order; seq is passed as a separate argument rather than inside the list.
        Try
            'パフォーマンスログオブジェクトTempクリア
            objPerformanceObj = New CacheActiveX.Syslist
            '２．　パフォーマンスログオブジェクトへのデータセット
            objPerformanceObj.Add(terminalName)    'コンピュータ名
            objPerformanceObj.Add(ipAddress)       'IPアドレス
            objPerformanceObj.Add(programId)       'プログラムID

            '３．パフォーマンスログ書き込み
            objFacade = objCacheFunction.Factory.Static("Cm.PerformanceLog")
            ' The server's integer is passed through unchanged as the performance ID.
            retDataCount = objFacade.WritePerformanceLog(seq, objPerformanceObj)

            ' Returning from inside Try still runs Finally first, so the facade and list are
            ' released and the connection closed before the value reaches the caller.
            Return retDataCount
        Catch ex As Exception
            objLogFunction.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "WritePerformanceLog", ex.ToString())
        Finally
            objCacheFunction.ReleaseObject(objFacade)
            objCacheFunction.ReleaseObject(objPerformanceObj)
            objCacheFunction.DisConnectCache(terminalId)

            objLogFunction = Nothing
            objCacheFunction = Nothing
        End Try
        Return retDataCount
    End Function

    ''' <summary>
    ''' スマートフォンの保存先のフォルダパス取得
    ''' </summary>
    ''' <param name="sessionId">セッションId</param>
    ''' <param name="terminalId">端末Id</param>
    ''' <param name="moduleName">モジュールId</param>
    ''' <param name="cameraMode">カメラモード</param>
    ''' <param name="patientId">患者番号</param>
    ''' <param name="saveDate">保存日</param>
    ''' <param name="docNo">文書番号</param>
    ''' <returns>保存先のパス情報</returns>
    ''' <remarks>スマートフォンの保存先のフォルダパス取得</remarks>
    Public Function GetSmartPhoneFolderPath(ByVal sessionId As String, ByVal terminalId As String, ByVal moduleName As String, ByVal cameraMode As String, ByVal patientId As String, ByVal saveDate As String, ByVal docNo As String) As AndroidFilePath

        ' Returned with no fields set by this method when the connection fails or when the lookup
        ' throws before the first assignment.
        Dim androidFilePath As New AndroidFilePath

        Dim objCacheFunction As New CacheFunction
        '１．Cache接続開始
        If Not objCacheFunction.ConnectCache(sessionId, terminalId, True) Then
            Return androidFilePath
        End If

        Dim objLogFunction As New LogFileFunction

        'IMAGEカテゴリーマスタオブジェクト2.「モジュール名」+「保存日付」
        Dim objSystemPara As New CacheActiveX.Syslist

        Dim objFacade As Object = New Object

        Dim imageCategory As String = String.Empty

        Try
            ' Positional list for the server: camera mode, patient number, save date, document
            ' number. Session ID and module name travel as separate arguments.
            objSystemPara = New CacheActiveX.Syslist
            objSystemPara.Add(cameraMode)
            objSystemPara.Add(patientId)
            objSystemPara.Add(saveDate)
            objSystemPara.Add(docNo)

            '３．「IIS物理パス」+「ファイルパス」取得
            objFacade = objCacheFunction.Factory.Static("Mst.ImageCategory")
            ' The reply is one tab-separated string whose first six fields are mapped below in
            ' order.
            imageCategory = objFacade.GetSmartPhoneFolderPath(sessionId, moduleName, objSystemPara)

            ' Each field is taken from a fresh Split on vbTab. Given "a", "b", "c", "d", "e", "f"
            ' joined by tabs, IISName gets a and SaveDate gets f. A reply with only four fields
            ' throws IndexOutOfRangeException at the fifth index; it is caught and logged, and the
            ' four fields already set stay in the returned object.
            androidFilePath.IISName = imageCategory.Split(vbTab)(0)
            androidFilePath.FilePath = imageCategory.Split(vbTab)(1)
            androidFilePath.FileName = imageCategory.Split(vbTab)(2)
            androidFilePath.HttpFilePath = imageCategory.Split(vbTab)(3)
            androidFilePath.HttpHeader = imageCategory.Split(vbTab)(4)
            androidFilePath.SaveDate = imageCategory.Split(vbTab)(5)

        Catch ex As Exception
            objLogFunction.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetSmartPhoneFolderPath", ex.ToString())
        Finally
            objCacheFunction.ReleaseObject(objFacade)
            objCacheFunction.ReleaseObject(objSystemPara)
            objCacheFunction.DisConnectCache(terminalId)

            objLogFunction = Nothing
            objCacheFunction = Nothing
        End Try
        Return androidFilePath
    End Function
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 写真データの更新
    ''' </summary>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="moduleName">モジュール名</param>
    ''' <param name="patientId">患者ID</param>
    ''' <param name="setPhotoURL">写真URL</param>
    ''' <param name="fileName">ファイル名</param>
    ''' <returns>更新結果true：更新成功 false：更新失敗</returns>
    ''' --------------------------------------------------------------------------------
    Public Function SetPatientPhoto(ByVal sessionId As String, ByVal terminalId As String, ByVal moduleName As String, ByVal patientId As String, ByVal setPhotoURL As String, ByVal fileName As String) As Integer


        ' 1 is the result for a failed connection and for an exception; only a nonzero reply from
        ' the server turns it into 0.
        Dim intSetPhoto As Integer = 1
        Dim objCacheFunction As New CacheFunction

        '１．Cache接続開始
        If Not objCacheFunction.ConnectCache(sessionId, terminalId, True) Then
            Return intSetPhoto
        End If

        Dim objLogFunction As New LogFileFunction

        '「ＳＳＬオブジェクト」
        Dim objSSLLibrary As Object
        Dim objSystemPara As CacheActiveX.Syslist

        objSystemPara = New CacheActiveX.Syslist
        objSSLLibrary = New Object

        Dim strPatientPhotoPass As String

        Try
            '３．ＳＳＬオブジェクト実行
            objSSLLibrary = objCacheFunction.Factory.Static("Nt.Library")
            ' Path sent to the server is URL and file name joined by a slash, for example "photos"
            ' and "p1.jpg" give "photos/p1.jpg".
            strPatientPhotoPass = setPhotoURL + "/" + fileName
            intSetPhoto = objSSLLibrary.PutPatientPhote(sessionId, patientId, strPatientPhotoPass)
            ' The server code is inverted: 0 from PutPatientPhote becomes 1 and any other value
            ' becomes 0. A server reply of 1 therefore returns 0.
            If intSetPhoto = 0 Then
                intSetPhoto = 1
            Else
                intSetPhoto = 0
            End If

        Catch ex As Exception
            objLogFunction.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "SetPatientPhoto", ex.ToString())
            ' Resets to 1 because the exception may come after the server reply was already stored
            ' and inverted.
            intSetPhoto = 1
        Finally


            'リソースの解放
            objCacheFunction.ReleaseObject(objSSLLibrary)
            objCacheFunction.ReleaseObject(objSystemPara)
            'Cacheの接続解除
            objCacheFunction.DisConnectCache(terminalId)

            objLogFunction = Nothing
            objCacheFunction = Nothing
        End Try

        Return intSetPhoto
    End Function
    ''' <summary>
    ''' 診察用写真の更新
    ''' </summary>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="moduleName">モジュール名</param>
    ''' <param name="patientId">患者ID</param>
    ''' <param name="targetDate">対象日付</param>
    ''' <param name="setPhotoURL">写真URL</param>
    ''' <param name="fileName">ファイル名</param>
    ''' <param name="fileSize">ファイルサイズ</param>
    ''' <returns>更新結果true：更新成功 false：更新失敗</returns>
    Public Function SetMedicalPhoto(ByVal sessionId As String, ByVal terminalId As String, ByVal moduleName As String, ByVal patientId As String, ByVal targetDate As String, ByVal setPhotoURL As String, ByVal fileName As String, ByVal fileSize As String) As Integer


        ' Same convention as SetPatientPhoto: the method returns 0 only when SaveMedicalImage
        ' returns nonzero, and 1 for a failed connection, a zero reply or an exception.
        Dim intSetPhoto As Integer = 1
        Dim objCacheFunction As New CacheFunction

        '１．Cache接続開始
        If Not objCacheFunction.ConnectCache(sessionId, terminalId, True) Then
            Return intSetPhoto
        End If

        Dim objLogFunction As New LogFileFunction

        'キューサーバークラスオブジェクト
        Dim objFacadeSv As Object
        Dim objSystemPara As CacheActiveX.Syslist

        objSystemPara = New CacheActiveX.Syslist
        objFacadeSv = New Object

        Dim intCheckPhotoInfo As Integer


        Try
            ' Nine positional values: patient ID, target date, procedure kind 1 (image capture),
            ' document kind 0, a blank, file name, file size, photo URL, a blank. The server reads
            ' them by position, so order and count must be kept.
            objSystemPara = New CacheActiveX.Syslist
            objSystemPara.Add(patientId)
            objSystemPara.Add(targetDate)
            objSystemPara.Add(1)       '手技区分(1:画像取込)
            objSystemPara.Add(0)              '文書区分
            objSystemPara.Add("")
            objSystemPara.Add(fileName)
            objSystemPara.Add(fileSize)
            objSystemPara.Add(setPhotoURL)
            objSystemPara.Add("")

            '３．「診察用画像管理テーブル」+「診察用画像格納パステーブル」更新
            objFacadeSv = objCacheFunction.Factory.Static("Pi.MedicalImageFile")
            intCheckPhotoInfo = objFacadeSv.SaveMedicalImage(sessionId, moduleName, objSystemPara)

            '４．画像取込処理
            If intCheckPhotoInfo = 0 Then
                intCheckPhotoInfo = 1
            Else
                intCheckPhotoInfo = 0
                intSetPhoto = 0
            End If

        Catch ex As Exception
            ' Unlike SetPatientPhoto, no reset is needed here because intSetPhoto is only changed
            ' after the server call succeeds.
            objLogFunction.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CommonModel", "SetMedicalPhoto", ex.ToString())
        Finally
            'リソースの解放
            If Not objCacheFunction Is Nothing Then
                objCacheFunction.ReleaseObject(objFacadeSv)
                objCacheFunction.ReleaseObject(objSystemPara)
                'Cacheの接続解除
                objCacheFunction.DisConnectCache(terminalId)
            End If

            objLogFunction = Nothing
            objCacheFunction = Nothing
        End Try

        Return intSetPhoto
    End Function
    ''' <summary>
    ''' 文書保存及び経過履歴作成
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piUserId">ユーザーID</param>
    ''' <param name="piDocumentNameId">文書名ID</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <param name="piPatientName">患者名</param>
    ''' <param name="piTitle">タイトル</param>
    ''' <param name="piDisplayDate">表示日付</param>
    ''' <param name="piDisplayTime">表示時間</param>
    ''' <param name="piMessage">コメント</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piUploadPath">IISパス</param>
    ''' <param name="piDocumentNo">保存フォルダ名</param>
    ''' <param name="piServerFileName">サーバー格納パス</param>
    ''' <returns>画面の値を受け取り、MCPのテーブルへの登録処理を行い、処理結果を返す</returns>
    Public Function SaveDocAndroid(ByVal piSessionId As String, ByVal piTerminalId As String, ByVal piUserId As String, ByVal piDocumentNameId As String, ByVal piPatientId As String, ByVal piPatientName As String, ByVal piTitle As String, ByVal piDisplayDate As Integer, ByVal piDisplayTime As Integer, ByVal piMessage As String, ByVal piModuleName As String, _
                                   ByVal piUploadPath As String, ByVal piDocumentNo As String, ByVal piServerFileName As String, ByVal piDepertmentCode As String) As Integer
        'オブジェクト宣言
        Dim objLogFileFunction As New LogFileFunction, objFacade As Object = Nothing
        Dim objSystemPara As CacheActiveX.Syslist = Nothing, objSystemParaOptional As CacheActiveX.Syslist = Nothing
        Dim objCacheFunction As New CacheFunction
        ' 1 means failure on every exit; it becomes 0 only after TransactionCommit succeeds.
        Dim intResult As Integer = 1
        Dim strPostName As String = String.Empty
        ' A separate CommonModel instance is used to look up the department name before the
        ' transaction starts, so that lookup is not part of the transaction.
        Dim objCommonModel As New CommonModel
        Dim objPostName As New PostClassResultModel

        ' The early return on a failed connection is inside Try, so Finally still releases the
        ' still-Nothing handles and calls DisConnectCache.
        Try
            'ＣacheのConnect
            If Not objCacheFunction.ConnectCache(piSessionId, piTerminalId, True) Then Return intResult


            ' The department name is looked up only for a nonempty code; otherwise strPostName
            ' stays empty and an empty name is written into the header.
            If piDepertmentCode <> "" AndAlso piDepertmentCode IsNot Nothing Then
                objPostName = objCommonModel.GetPostName(piSessionId, piModuleName, piTerminalId, piDepertmentCode, "")
                strPostName = objPostName.PostName
            End If

            '２．Cacheの更新を行うためトランザクションの開始
            objCacheFunction.Factory.TransactionStart()

            ' Combined server path stored in the header's last slot, for example "upload" and
            ' "a.pdf" give "upload/a.pdf".
            Dim strSshPathName As String = piUploadPath + "/" + piServerFileName

            '３．引数のデータを文書共通ヘッダテーブルへ登録するため設定
            objSystemPara = New CacheActiveX.Syslist
            ' Header values are positional: 27 entries with fixed kinds 1, 1 and 1, fixed blanks
            ' and zeros, the fixed "CMEDHIST" tag and the combined path last. Inserting or
            ' removing one shifts every later field on the server.
            With objSystemPara
                .Add(1)                                             'カルテ区分
                .Add(1)                                             '文書区分
                .Add(piDocumentNo)                                  '文書番号(保存フォルダ名)
                .Add("")                                            '親文書番号
                .Add(1)                                             '作成者区分
                .Add(piDepertmentCode)                              '作成者科コード
                .Add(strPostName)                                   '作成者科名
                .Add(piTitle)                                       'タイトル
                .Add(piDisplayDate)                                 '表示日付
                .Add(piDisplayTime)                                 '表示時間
                .Add("")                                            '修正日付
                .Add(piPatientId)                                   '患者ID
                .Add(piPatientName)                                 '患者名
                .Add("")                                            '患者名（カナ）
                .Add(piMessage)                                     'コメント
                .Add("")                                            '終了条件
                .Add(0)                                             '終了日付
                .Add(0)                                             '終了時間
                .Add("")                                            '端末ID
                .Add("")                                            '処理回数
                .Add(piUserId)                                      'ユーザーID
                .Add(piTerminalId)                                  '端末ID
                .Add(piDocumentNameId)                              '文書名ID
                .Add("")                                            '所見手技開始日
                .Add("")                                            '所見手技終了日
                .Add("CMEDHIST")                                    'フリー
                .Add(strSshPathName)                                'フリー３
            End With

            '４．引数のデータを文書共通任意テーブルへ登録するため設定
            objSystemParaOptional = New CacheActiveX.Syslist
            ' The optional-table list carries four blank values only.
            With objSystemParaOptional
                .Add("")                                            '所見手技開始日
                .Add("")                                            '所見手技終了日
                .Add("")                                            '所見手技開始日
                .Add("")                                            '所見手技終了日
            End With

            'MCPテーブルのカラムの各値セット
            Dim retSetDocumentCommonLatestManager As Integer = 0
            Dim strHeaderFileName As String = String.Empty

            objFacade = objCacheFunction.Factory.Static("Nt.DocCommonLatest")

            '文書情報を登録する
            retSetDocumentCommonLatestManager = objFacade.SetDocCommonLatest(piSessionId, "SaveDocAndroid", 1, objSystemPara, objSystemParaOptional, strHeaderFileName)
            ' For these document calls 0 means failure, the opposite of the photo methods. The
            ' transaction is rolled back and 1 returned, and Finally still releases and
            ' disconnects.
            If retSetDocumentCommonLatestManager = 0 Then
                '異常終了
                objCacheFunction.Factory.TransactionRollBack()
                objLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "WinClientFunction", "SaveDocAndroid", "文書情報作成に失敗しました。")
                Return intResult
            End If
            ' The header list is released before the variable is pointed at a new list, so the
            ' server handle is freed instead of being lost when objSystemPara is overwritten.
            If Not objSystemPara Is Nothing Then
                objCacheFunction.ReleaseObject(objSystemPara)
                objSystemPara = New CacheActiveX.Syslist
            End If
            ' History values are positional: chart kind 1, document kind 1, the header file name
            ' from the previous call, and a blank progress code.
            With objSystemPara
                .Add(1)                         'カルテ区分
                .Add(1)                         '文書区分
                .Add(strHeaderFileName)         'ヘッダファイル名
                .Add("")                        'プログレス内部コード
            End With

            '経過履歴作成
            Dim retSetDocumentCommonHistoryManager As Integer = 0

            objFacade = objCacheFunction.Factory.Static("Nt.DocCommonHistory")
            retSetDocumentCommonHistoryManager = objFacade.SetDocCommonHistory(piSessionId, "SaveDocAndroid", 1, objSystemPara)
            ' A zero reply rolls back the header already written in the same transaction, so
            ' neither the header nor the history entry is kept.
            If retSetDocumentCommonHistoryManager = 0 Then
                objCacheFunction.Factory.TransactionRollBack()
                objLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "WinClientFunction", "SaveDocAndroid", "文書情報作成に失敗しました。")
                Return intResult
            End If

            '５．トランザクションのコミット
            objCacheFunction.Factory.TransactionCommit()
            ' Set only after the commit call returns, so an exception from the commit still leaves
            ' 1.
            intResult = 0

        Catch ex As Exception
            '６．トランザクションのロールバック
            objCacheFunction.Factory.TransactionRollBack()
            ' Exceptions are logged under the terminal ID prefixed with "ErrorLog_", while the two
            ' server-failure paths above log under the plain terminal ID.
            objLogFileFunction.WriteLog("ErrorLog_" + piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "SaveDocAndroid", ex.ToString())
        Finally
            ' Only the handle and the lists held at exit are released here; the earlier header
            ' list was already released when it was replaced.
            objCacheFunction.ReleaseObject(objFacade)
            objCacheFunction.ReleaseObject(objSystemPara)
            objCacheFunction.ReleaseObject(objSystemParaOptional)
            'Cacheの接続解除
            objCacheFunction.DisConnectCache(piTerminalId)

            ' These assignments only drop local references to the lookup model and its result.
            If objCommonModel IsNot Nothing Then
                objCommonModel = Nothing
            End If

            If objPostName IsNot Nothing Then
                objPostName = Nothing
            End If

            objLogFileFunction = Nothing
            objCacheFunction = Nothing
        End Try

        Return intResult
    End Function
End Class
