' Wraps calls to back-end classes reached through a WebFunction.CacheFunction connection. Each
' public method follows the same steps: connect with the session and terminal IDs, get a class by
' name from Factory.Static, pass arguments directly or packed in a CacheActiveX.Syslist, turn the
' late-bound result into the caller's model or code, and then disconnect and release in Finally.
' Failures come back as return values rather than exceptions: ErrorHandle codes with looked-up
' messages, negative or fixed codes, False, or empty strings. Details are written through
' LogFileFunction. Each method creates its own CacheFunction, except the private GetDocumentNo,
' which borrows a connection its caller already opened and leaves the disconnect to that caller.
Imports System.Web
Imports CmMessageEntry.Common
Imports CmMessageEntry.Common.FunctionModel

''' <summary>
''' 共通モデル
''' </summary>
Partial Public Class CommonModel

    ''' <summary>
    ''' 新規文書番号取得
    ''' </summary>
    ''' <returns>文書番号</returns>
    Private Function GetDocumentNo(ByVal piSessionId As String, ByVal piTerminalId As String, ByRef piCacheFunction As WebFunction.CacheFunction) As String

        ' The ByRef piCacheFunction must already be connected. This method only uses its Factory
        ' and releases the library object it obtained; it never disconnects.
        Dim wkLogFunction As New WebFunction.LogFileFunction

        Dim wkCmLibraryClass As Object = Nothing
        ' wkDocNo starts empty, so any exception inside the Try is logged and the empty string is
        ' returned. Callers must treat an empty result as failure.
        Dim wkDocNo As String = String.Empty

        Try

            wkLogFunction.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.INFO, "GroupChatModel", "GetDocumentNo", "新規文書番号取得 開始")

            wkCmLibraryClass = piCacheFunction.Factory.Static("Nt.Library")

            ' The late-bound call gets the session ID, a fixed label and the literal 1. Its Object
            ' result is converted to String at run time on assignment.
            wkDocNo = wkCmLibraryClass.GetDocumentNo(piSessionId, "GetDocumentNo", 1)

            wkLogFunction.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.INFO, "GroupChatModel", "GetDocumentNo", "新規文書番号取得 終了")

        Catch ex As Exception

            wkLogFunction.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "GroupChatModel", "GetDocumentNo", ex.ToString)

        Finally

            ' Runs in Finally, so the library object is released on both success and error, while
            ' the caller's connection stays open.
            piCacheFunction.ReleaseObject(wkCmLibraryClass)

        End Try

        Return wkDocNo

    End Function

    ''' <summary>
    ''' ビューコントロールのパラメータを取得
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <param name="piOrderNo">オーダ番号</param>
    ''' <param name="piOrderType">オーダ種別</param>
    ''' <param name="piEnforcedDate">実施日</param>
    ''' <param name="piModality">モダリティ</param>
    ''' <returns>ビューコントロールのパラメータ</returns>
    Public Function GetViewCParameter(ByVal piSessionId As String, _
        ByVal piTerminalId As String, ByVal piPatientId As String, _
        ByVal piOrderNo As String, _
        ByVal piOrderType As String, _
        ByVal piEnforcedDate As String, _
        ByVal piModality As String, _
         ByVal piGoGlobalMode As Integer, _
                      ByVal piNatMode As Integer,
                      Optional piEndFlg As Integer = 0) As ViewCParameterModel

        ' Each call opens and closes its own connection. returnModel is returned on every path:
        ' MessageInfo.ErrorHandle keeps its default on success and is otherwise set to the
        ' connection's handle, 20, 21 or 99.
        Dim wkCacheFunction As New WebFunction.CacheFunction
        Dim wkLogFunction As New WebFunction.LogFileFunction
        Dim wkOdLibraryClass As Object = Nothing
        Dim wkSysList As CacheActiveX.Syslist = Nothing
        Dim returnModel As New ViewCParameterModel

        Dim paramAry As String()
        Dim wkResult As String

        Try

            ' On connection failure, the CacheFunction's own handle and message are copied so the
            ' caller sees the cause. Exit Try then jumps straight to Finally.
            If wkCacheFunction.ConnectCache(piSessionId, piTerminalId) = False Then
                returnModel.MessageInfo.ErrorHandle = wkCacheFunction.ErrorHandle
                returnModel.MessageInfo.ErrMsgInfo = wkCacheFunction.ErrorMessageInfo
                Exit Try
            End If


            ' piNatMode = 1 is refused before any back-end work. Message 20 of the "WebFunction"
            ' group is looked up and returned as the error, and no Syslist or library object is
            ' created, so Finally only disconnects.
            If piNatMode = 1 Then
                Dim wkMessageFunction = New WebFunction.MessageFunction(wkCacheFunction)
                wkMessageFunction.GetMessage(piSessionId, piTerminalId, "WebFunction", 20, "")
                returnModel.MessageInfo.ErrorHandle = 20
                returnModel.MessageInfo.ErrMsgInfo = wkMessageFunction.MessageInfo
                wkMessageFunction = Nothing
                Exit Try
            End If


            ' The argument list is a CacheActiveX.Syslist. The back end reads its entries by position, so the order
            ' of the Add calls is part of the contract.
            wkSysList = New CacheActiveX.Syslist

            wkSysList.Add(piPatientId)
            wkSysList.Add(piOrderNo)
            wkSysList.Add(piOrderType)
            wkSysList.Add(piEnforcedDate)
            wkSysList.Add(piModality)
            ' The two Integer flags go into the same list as the strings. piEndFlg defaults to 0
            ' when omitted, so the list always holds seven entries in this order.
            wkSysList.Add(piGoGlobalMode)
            wkSysList.Add(piEndFlg)

            wkResult = String.Empty

            wkOdLibraryClass = wkCacheFunction.Factory.Static("Od.MethodLibrary")
            wkResult = wkOdLibraryClass.GetBootViewCParameter(piSessionId, wkSysList)
            ' An empty result string means the back end produced no parameters. It is reported as
            ' error 21 with its looked-up message, and ViewURL keeps its default.
            If wkResult.Length = 0 Then
                Dim wkMessageFunction = New WebFunction.MessageFunction(wkCacheFunction)
                wkMessageFunction.GetMessage(piSessionId, piTerminalId, "WebFunction", 21, "")
                returnModel.MessageInfo.ErrorHandle = 21
                returnModel.MessageInfo.ErrMsgInfo = wkMessageFunction.MessageInfo
                wkMessageFunction = Nothing


            Else
                '2016.04.08 会話タイトル要求対応START
                paramAry = wkResult.Split(vbTab)
                ' A tab-separated result such as "url<TAB>args" splits into two elements, giving
                ' ViewURL "url" and ExeParameter "args"; elements after the second are ignored.
                ' With no tab the split yields one element, so the whole string becomes ViewURL
                ' and ExeParameter keeps its default.
                If paramAry.Length > 1 Then
                    returnModel.ViewURL = paramAry(0)
                    returnModel.ExeParameter = paramAry(1)
                Else
                    returnModel.ViewURL = wkResult
                End If
                '2016.04.08 会話タイトル要求対応END
            End If


        Catch ex As Exception

            ' Any exception, including a failing late-bound call, is logged with its message and
            ' full text. It then becomes error 99, whose message is looked up with the exception
            ' text as its extra argument.
            wkLogFunction.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetViewCParameter", ex.Message & ex.ToString)

            Dim wkMessageFunction = New WebFunction.MessageFunction(wkCacheFunction)
            wkMessageFunction.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.ToString)
            returnModel.MessageInfo.ErrorHandle = 99
            returnModel.MessageInfo.ErrMsgInfo = wkMessageFunction.MessageInfo
            wkMessageFunction = Nothing
        Finally
            ' Disconnect runs on every path, including both early exits. The library object and
            ' Syslist are released only if they were created, which the connection and NatMode
            ' exits never reach.
            wkCacheFunction.DisConnectCache(piTerminalId)
            If wkOdLibraryClass IsNot Nothing Then wkCacheFunction.ReleaseObject(wkOdLibraryClass)
            If wkSysList IsNot Nothing Then wkCacheFunction.ReleaseObject(wkSysList)
            wkLogFunction = Nothing
            wkCacheFunction = Nothing
        End Try
        Return returnModel

    End Function


    ''' <summary>
    ''' オーダ入力可否
    ''' </summary>
    ''' <returns>
    ''' 1：オーダ入力可能
    ''' -1：キャッシュ接続エラー
    ''' -2：例外エラー
    ''' その他：エラーメッセージを返す
    ''' </returns>
    ''' <remarks>
    ''' 2012/02/01 初期作成
    ''' </remarks>
    Public Function CheckCanMakeOrder(ByVal terminalId As String, _
                               ByVal sessionId As String, _
                               ByVal moduleName As String, _
                               ByVal patientId As String) As Integer

        ' Return codes are -1 when the connection fails, -2 on exception, and otherwise whatever
        ' the back end returns (1 means orders may be entered). The initial 1 is overwritten on
        ' every path that leaves the Try.
        Dim canMakeOrder As Integer = 1
        Dim cf As New WebFunction.CacheFunction
        Dim sys As CacheActiveX.Syslist = Nothing

        Dim patientInfo As New Object

        Dim wkLogFunction As New WebFunction.LogFileFunction
        Try

            '接続
            If cf.ConnectCache(sessionId, terminalId, True) = False Then
                ' ConnectCache is called with a third argument True here, as in WriteAccessLog;
                ' the other methods use the two-argument form.
                canMakeOrder = -1
                Exit Try
            End If

            '患者IDクラス
            sys = New CacheActiveX.Syslist
            ' The patient ID is the only entry in the Syslist handed to the back end.
            sys.Add(patientId)
            patientInfo = cf.Factory.Static("Pp.IrregularId")

            ' Late-bound call on the "Pp.IrregularId" object. Its Integer result is returned as
            ' is, so any code other than 1 reaches the caller unchanged.
            canMakeOrder = patientInfo.CheckCanMakeOrder(sessionId, moduleName, sys)

            '2019/02/12 WG リプレイスシステム ビルド対応(ActiveX固定バッファオーバーラン対応)START
        Catch ex As Exception

            wkLogFunction.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "CheckCanMakeOrder", ex.ToString)
            'ERROR
            canMakeOrder = -2
            '2019/02/12 WG リプレイスシステム ビルド対応(ActiveX固定バッファオーバーラン対応)END


        Finally
            ' Disconnect runs even when ConnectCache failed and nothing was created.
            cf.DisConnectCache(terminalId)
            If sys IsNot Nothing Then cf.ReleaseObject(sys)
            If patientInfo IsNot Nothing Then cf.ReleaseObject(patientInfo)
            wkLogFunction = Nothing
            cf = Nothing
        End Try

        Return canMakeOrder

    End Function

    ''' <summary>
    ''' アクセスログ書き込み
    ''' </summary>
    ''' <param name="terminalId">webサーバのサーバ名</param>
    ''' <param name="sessionId">ログインセッションID</param>
    ''' <param name="moduleName">モジュール名</param>
    ''' <param name="paraData">アクセスログ情報</param>
    ''' <returns>アクセスログ書き込み可否</returns>
    Public Function WriteAccessLog(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String, _
                                   ByVal paraData As AccessLogParaInfo) As ResultModel

        ' result.Result and MessageInfo.ErrorHandle are kept equal: 0 before the call, 1 on
        ' connection failure or exception, and otherwise derived from the back end's return.
        Dim result As New ResultModel
        Dim cf As New WebFunction.CacheFunction
        Dim sc As CacheActiveX.Syslist = Nothing

        Dim classObj As New Object
        Dim cacheErrNo As Integer = 0

        Dim wkLogFunction As New WebFunction.LogFileFunction
        Try
            result.Result = 0
            result.MessageInfo.ErrorHandle = 0

            'キャッシュDB接続
            If cf.ConnectCache(sessionId, terminalId, True) = False Then
                '接続エラーの場合
                result.Result = 1
                ' Only this path copies the CacheFunction's message into ErrMsgInfo; the exception
                ' path sets the codes alone.
                result.MessageInfo.ErrorHandle = 1
                result.MessageInfo.ErrMsgInfo = cf.ErrorMessageInfo
                Exit Try
            End If

            ' 書式変換したデータを配列に格納する。
            sc = New CacheActiveX.Syslist
            ' The sixteen paraData fields are added in a fixed order that the back end reads by
            ' position. Adding, removing or reordering entries changes which field each value is
            ' stored as.
            sc.Add(paraData.DeviceType)
            sc.Add(paraData.TerminalId)
            sc.Add(paraData.TerminalIp)
            sc.Add(paraData.UserID)
            sc.Add(paraData.UserAssignCode)
            sc.Add(paraData.PatientId)
            sc.Add(paraData.PatientDepartmentCode)
            sc.Add(paraData.FuncCode)
            sc.Add(paraData.InformationType)
            sc.Add(paraData.OperationType)
            sc.Add(paraData.InfoId)
            sc.Add(paraData.InfoSeq)
            sc.Add(paraData.InfoSubId)
            sc.Add(paraData.InfoType)
            sc.Add(paraData.InfoDate)
            sc.Add(paraData.InfoTime)

            'クラス作成
            classObj = cf.Factory.Static("Cm.AccessLog")
            ' The back end's return is mapped through 1 - value on the next step. A back-end 1
            ' becomes 0 (success) and 0 becomes 1 (failure); any other value, such as 2, becomes
            ' -1.
            cacheErrNo = classObj.WriteAccessLog(sessionId, moduleName, sc)
            'キャッシュのエラーを定義に沿ったエラーに変換
            cacheErrNo = 1 - cacheErrNo

            '結果の設定
            result.Result = cacheErrNo
            result.MessageInfo.ErrorHandle = cacheErrNo

            '2019/02/12 WG リプレイスシステム ビルド対応(ActiveX固定バッファオーバーラン対応)START
        Catch ex As Exception
            ' An exception after a successful connection still yields Result and ErrorHandle 1,
            ' but ErrMsgInfo stays unset.
            wkLogFunction.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "WriteAccessLog", ex.ToString)

            'ERROR
            result.Result = 1
            result.MessageInfo.ErrorHandle = 1

            '2019/02/12 WG リプレイスシステム ビルド対応(ActiveX固定バッファオーバーラン対応)END

        Finally
            'キャッシュDB切断
            cf.DisConnectCache(terminalId)

            ' Released only if created, so a connection failure reaches here with sc still
            ' Nothing.
            If sc IsNot Nothing Then cf.ReleaseObject(sc)
            If classObj IsNot Nothing Then cf.ReleaseObject(classObj)

            wkLogFunction = Nothing
            cf = Nothing
        End Try

        Return result

    End Function

    ''' <summary>
    ''' MSAカルテより確定診断登録
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">管理コード</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <returns>処理結果</returns>
    Public Function AutoOutcomeDisease(ByVal piSessionId As String,
                                       ByVal piModuleName As String,
                                       ByVal piTerminalId As String,
                                       ByVal piPatientId As String) As Integer

        Dim wkLogFunction As New WebFunction.LogFileFunction
        Dim cacheFunc As New WebFunction.CacheFunction
        Dim cacheSts As Object = Nothing
        ' wkResult starts at 99, so a connection failure or an exception returns 99. Only a
        ' completed AutoOutcome call replaces it with the back end's value.
        Dim wkResult As Integer = 99
        Try
            '接続
            If cacheFunc.ConnectCache(piSessionId, piTerminalId) = False Then
                ' A connection failure is only logged; callers learn of it through the 99 result.
                wkLogFunction.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "AutoOutcomeDisease", "接続エラー")
                Exit Try
            End If

            'メソッド実行
            'ActiveX関数の実行
            cacheSts = cacheFunc.Factory.Static("Dn.Data")
            ' The patient ID is passed directly rather than in a Syslist, and this call does not
            ' receive the session ID.
            wkResult = cacheSts.AutoOutcome(piPatientId)

        Catch ex As Exception

            wkLogFunction.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "AutoOutcomeDisease", ex.Message & ex.ToString)

        Finally
            '接続断
            cacheFunc.DisConnectCache(piTerminalId)

            If cacheSts IsNot Nothing Then cacheFunc.ReleaseObject(cacheSts)
            wkLogFunction = Nothing
            cacheFunc = Nothing

        End Try

        Return wkResult

    End Function

    ''' <summary>
    ''' ＨＴＴＰアドレス取得
    ''' </summary>
    ''' <param name="piSessionId">ThinCache接続用文字列</param>
    ''' <param name="piTerminalId">管理コード</param>
    ''' <param name="piModuleName">クラス名</param>
    ''' <param name="piNatMode">外部接続利用</param>
    ''' <returns>ＨＴＴＰアドレスとポート番号</returns>
    Public Function GetHttpAddress(ByVal piSessionId As String,
                                   ByVal piTerminalId As String,
                                   ByVal piModuleName As String,
                                   ByVal piNatMode As String) As String
        ' returnStr stays empty unless a server name is found. An empty string therefore covers
        ' connection failure, exception and a back end that returns no name.
        Dim returnStr As String = String.Empty
        Dim TmpServerName As String
        Dim wkServerName As String = String.Empty
        Dim ServerPort As String
        Dim wkServerPort As String = String.Empty
        Dim cacheSts As Object = Nothing

        Dim wkLogFunction As New WebFunction.LogFileFunction
        Dim cf As New WebFunction.CacheFunction
        Try
            If cf.ConnectCache(piSessionId, piTerminalId) = False Then
                Exit Try
            End If

            'サーバ名の取得
            TmpServerName = String.Empty
            cacheSts = cf.Factory.Static("SysEnv.ImageServer")
            ' piNatMode is a String here (an Integer in GetViewCParameter) and is passed unchanged
            ' to both lookups.
            wkServerName = cacheSts.GetServerNameARP(piNatMode)
            If wkServerName <> "" Then
                TmpServerName = wkServerName
            End If
            ' The object is released after the name lookup and obtained again from Factory.Static
            ' before the port lookup.
            cf.ReleaseObject(cacheSts)

            'ポート番号の取得
            ServerPort = String.Empty
            cacheSts = cf.Factory.Static("SysEnv.ImageServer")
            wkServerPort = cacheSts.GetServerPortARP(piNatMode)
            If wkServerPort <> "" Then
                ServerPort = wkServerPort
            End If
            cf.ReleaseObject(cacheSts)

            'HTTPアドレス生成
            If TmpServerName <> String.Empty Then
                returnStr = "http://" + TmpServerName + ":" + ServerPort
            End If


        Catch ex As Exception
            wkLogFunction.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, piModuleName, "GetHttpAddress", ex.ToString)

        Finally
            ' Covers an exception thrown between a Static call and its matching ReleaseObject
            ' above; releasing happens before disconnecting here.
            If cacheSts IsNot Nothing Then cf.ReleaseObject(cacheSts)
            cf.DisConnectCache(piTerminalId)
            wkLogFunction = Nothing
            cf = Nothing

        End Try

        Return returnStr

    End Function

    ''' <summary>
    ''' 進捗情報取得
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">ターミナルID</param>
    ''' <param name="piModuleName">クラス名称</param>
    ''' <returns>処理結果</returns>
    Public Function GetProgressImfo(ByVal piSessionId As String,
                                ByVal piTerminalId As String,
                               ByVal piModuleName As String) As List(Of String)

        ' The list holds the tab-separated fields of the back end's progress string; for example,
        ' "3<TAB>10" gives "3" and "10". On exception a "0" is added, and on connection failure
        ' the list is returned empty.
        Dim WkProgressImfo As New List(Of String)
        Dim method As Object = Nothing
        Dim logFunc As New WebFunction.LogFileFunction
        Dim cf As New WebFunction.CacheFunction
        Dim wkAryData As String()
        Try

            '接続
            If cf.ConnectCache(piSessionId, piTerminalId) = False Then
                logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "MstMaterialImportModel", "GetProgressImfo", "DB接続エラー")
                Exit Try
            End If

            method = cf.Factory.Static("Mst.Library")
            '戻り値の格納
            wkAryData = method.GetImportProgressWork(piSessionId, piModuleName).ToString().Split(vbTab)

            For Cnt As Integer = 0 To wkAryData.Length - 1
                WkProgressImfo.Add(wkAryData(Cnt))
            Next

        Catch ex As Exception
            WkProgressImfo.Add("0")

        Finally

            ' The INFO entry in Finally is written on every path, including after a connection
            ' failure or exception.
            cf.DisConnectCache(piTerminalId)
            logFunc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.INFO, "CommonModel", "ImportStop", "取込中止処理 終了")
            If method IsNot Nothing Then cf.ReleaseObject(method)
            method = Nothing
            logFunc = Nothing
            cf = Nothing

        End Try

        Return WkProgressImfo

    End Function

    ''' <summary>
    ''' 患者入院診療科を取得する
    ''' </summary>
    ''' <param name="piDate">日付</param>
    ''' <param name="piTime">時間</param>
    ''' <param name="piPatientID">患者ID</param>
    Public Function GetInPatientDepartment(piTerminalId As String, piSessionId As String, piModuleName As String, piDate As String, piTime As String, piPatientID As String) As GeneralReturnDataModel
        ' On success the model carries exactly one GeneralReturnData, with empty code and name
        ' when nothing was found. On connection failure or exception the list stays empty and
        ' MessageInfo holds the error.
        Dim cf As New WebFunction.CacheFunction
        Dim lf As New WebFunction.LogFileFunction
        Dim method As Object = Nothing
        Dim list As CacheActiveX.Syslist = Nothing
        Dim result As CacheActiveX.Syslist
        Dim GeneralReturnDataList As New GeneralReturnDataModel
        Dim GeneralReturnDataValue As GeneralReturnData = Nothing

        Try
            lf.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.INFO, "CommonModel", "GetInPatientDepartment", "患者入院診療科取得開始")

            If cf.ConnectCache(piSessionId, piTerminalId) = False Then
                GeneralReturnDataList.MessageInfo.ErrorHandle = cf.ErrorHandle
                GeneralReturnDataList.MessageInfo.ErrMsgInfo = cf.ErrorMessageInfo
                Exit Try
            End If


            '**************************Syslist作成**************************
            ' Order: date, time, patient ID.
            list = New CacheActiveX.Syslist
            list.Add(piDate)
            list.Add(piTime)
            list.Add(piPatientID)
            '***************************************************************

            method = cf.Factory.Static("Od.Library")

            ' The back-end result is read as a Syslist. A non-empty result must hold entries at
            ' indexes 1 and 2, which become MainCode and MainName.
            result = method.GetInPatientDepartment(piSessionId, piModuleName, list)
            GeneralReturnDataValue = New GeneralReturnData
            If result.Count > 0 Then

                GeneralReturnDataValue.MainCode = result(1)
                GeneralReturnDataValue.MainName = result(2)

                GeneralReturnDataList.GeneralReturnDataList.Add(GeneralReturnDataValue)

            Else
                GeneralReturnDataValue.MainCode = ""
                GeneralReturnDataValue.MainName = ""

                GeneralReturnDataList.GeneralReturnDataList.Add(GeneralReturnDataValue)
            End If

            lf.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.INFO, "CommonModel", "GetInPatientDepartment", "患者入院診療科取得終了")

        Catch ex As Exception
            ' The exception is logged and then turned into error 99, the same way as in
            ' GetViewCParameter.
            lf.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetInPatientDepartment", ex.ToString)

            Dim wkMessageFunction = New WebFunction.MessageFunction(cf)
            wkMessageFunction.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.ToString)
            GeneralReturnDataList.MessageInfo.ErrorHandle = 99
            GeneralReturnDataList.MessageInfo.ErrMsgInfo = wkMessageFunction.MessageInfo
            wkMessageFunction = Nothing

        Finally
            ' Disconnect runs on every path. Only list and method are released, each only if it
            ' was created.
            cf.DisConnectCache(piTerminalId)

            If list IsNot Nothing Then cf.ReleaseObject(list)
            If method IsNot Nothing Then cf.ReleaseObject(method)

            lf = Nothing
            cf = Nothing
        End Try
        Return GeneralReturnDataList
    End Function

    ''' <summary>患者属性情報取得処理</summary>
    ''' <param name="terminalId">(in)端末ID</param>
    ''' <param name="sessionId">(in)セッションID</param>
    ''' <param name="moduleName">(in)モジュール名</param>
    ''' <param name="patientId">(in)患者ID</param>
    ''' <param name="convExc">(in)確定区分</param>
    ''' <param name="resultCode">(in/out)実施区分</param>
    ''' <returns>True: 処理完了, False: 処理失敗</returns>
    ''' <history>
    ''' <para>2016/12/28 新規作成</para>
    ''' </history>
    Public Function GetPatientClass(ByVal terminalId As String,
                                    ByVal sessionId As String,
                                    ByVal moduleName As String,
                                    ByVal patientId As String,
                                    ByVal convExc As String,
                                    ByRef resultCode As String) As Boolean


        ' resultCode is cleared first, so a connection failure or exception gives False with an
        ' empty string. True only means the back-end call returned; the code it gave is in
        ' resultCode.
        Dim rtn As Boolean = False
        Dim logger As WebFunction.LogFileFunction = Nothing

        Dim cache As WebFunction.CacheFunction = Nothing

        Dim sys As CacheActiveX.Syslist = Nothing
        Dim libraryClass As Object = Nothing

        Try

            resultCode = String.Empty

            logger = New WebFunction.LogFileFunction
            cache = New WebFunction.CacheFunction

            '接続
            If cache.ConnectCache(sessionId, terminalId) = False Then
                Exit Try
            End If

            'クラス生成
            libraryClass = cache.Factory.Static("Pp.Library")

            '予定患者に変換
            resultCode = libraryClass.CheckReservePatientId(sessionId, moduleName, patientId, convExc)
            ' Set only after the back-end result has been stored, so an exception in that call
            ' leaves rtn False.
            rtn = True

        Catch ex As Exception
            logger.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetPatientClass", "パラメータ:" & patientId & " " & convExc)
            logger.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CommonModel", "GetPatientClass", ex.ToString & " " & ex.Message)

        Finally

            ' cache and logger are created inside the Try, hence the IsNothing checks. The library
            ' object is released before disconnecting, as in GetHttpAddress; the other methods
            ' disconnect first.
            If Not IsNothing(cache) Then
                cache.ReleaseObject(libraryClass)
                cache.DisConnectCache(terminalId)
                cache = Nothing
            End If

            If Not IsNothing(logger) Then
                logger = Nothing
            End If

        End Try

        Return rtn

    End Function


End Class
