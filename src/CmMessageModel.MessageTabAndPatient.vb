' Reads patient message data, an admission check and document link data from the Cache server
' through the WebFunction.CacheFunction wrapper, and maps the results into view models. Each
' method connects with ConnectCache, gets a server class through Factory.Static or a query through
' Factory.ResultSet, and splits each returned string on tabs into fixed field positions. It then
' disconnects and releases the COM objects it created. Exceptions raised during the query work are
' caught and logged through LogFileFunction. Except in CheckPatientAdmitClass, they are also
' reported back inside the returned model as an error handle.
Imports WebFunction
Imports WebFunction.MessageFunction.MessageDef

Partial Public Class CmMessageModel

    ''' <summary>
    ''' メッセージ一覧画面の表示対象のメッセージリストを取得します
    ''' </summary>
    ''' <param name="piComParameter">リクエストパラメータ情報</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <param name="useFlg">問い合わせ区分</param>
    ''' <returns>メッセージ一覧画面のタブ情報</returns>
    Public Function GetMessageTabInfo(ByVal piComParameter As ComParameters, ByVal piPatientId As String, ByVal useFlg As String) As ReGetMessageTabInfo
        ' Builds two lists. The first holds up to 100 patient messages from GetSortData for the
        ' tab. The second, built only when useFlg is anything other than "0", holds up to 100
        ' message-board rows from GetMsbSortData, filtered by a destination value read from the
        ' layout settings. The model is always returned, with failures recorded in
        ' ErrorMessageInfo instead of thrown.
        Dim retMessageTab As New ReGetMessageTabInfo
        Dim wFunc As New WebFunction.CacheFunction
        Dim lc As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
        Dim lrsResult As CacheActiveX.ResultSet = Nothing
        'システム設定クラスの宣言
        Dim lsys As New CacheActiveX.Syslist
        ' Created up front so Finally always has an object to release, even when the layout branch
        ' never runs; the branch releases and replaces it before use.
        Dim slayoutSys As New CacheActiveX.Syslist

        ' This variable is reused three times: as the row counter for the message cap, then as the
        ' return code of Layout.GetData, then, after a reset, as the row counter for the board
        ' cap.
        Dim getReturnValues As Integer = 0
        Dim setPatientDestinationValue As String = String.Empty
        Dim lobjLayout As Object = Nothing
        Dim lsysListData As New CacheActiveX.Syslist
        Dim layoutArray() As String

        Try
            'キャッシュに接続
            If wFunc.ConnectCache(piComParameter.SessionId, piComParameter.TerminalId) = False Then
                ' On a failed connection, the wrapper's error details are copied and Exit Try
                ' jumps straight to Finally. The caller gets empty lists plus the error, and
                ' DisConnectCache still runs.
                retMessageTab.ErrorMessageInfo.ErrMsgInfo = wFunc.ErrorMessageInfo
                retMessageTab.ErrorMessageInfo.ErrorHandle = wFunc.ErrorHandle
                Exit Try
            End If

            'リストの件数設定
            lsys.Add("1")
            lsys.Add("0")
            lsys.Add("0")
            lsys.Add("1")
            ' The Syslist is passed positionally, so the patient ID must stay in the fifth slot;
            ' inserting or reordering entries changes what the server query receives.
            lsys.Add(piPatientId)
            lsys.Add("0")
            lsys.Add("0")
            lsys.Add("0")
            lsys.Add("")
            lsys.Add("1")

            '指定されたソート順で患者に対するメッセージの一覧を取得
            lrsResult = CType(wFunc.Factory.ResultSet("Cm.MessageReceiveData", "GetSortData"), CacheActiveX.ResultSet)

            ' Each row arrives as one tab-separated string in column 1, which the loop splits and
            ' reads by index.
            lrsResult.Execute(piComParameter.SessionId, piComParameter.ModuleName, piComParameter.StartRow, 0, lsys)

            While (lrsResult.Next())
                Dim sysList As String = lrsResult.GetData(1).ToString()
                Dim lstrSysListValue() As String = sysList.Split(vbTab)
                getReturnValues = getReturnValues + 1

                'タブ用のリストを取得し、syslist.add
                Dim messageListInfo As New MessageList
                With messageListInfo
                    .Title = lstrSysListValue(6)
                    ' Field 10 is itself comma-separated: part 0 is the date, part 2 the author,
                    ' and part 1 decides AutoFlg. For example, "a,,b" gives CreateDate "a",
                    ' CreateAuthor "b" and AutoFlg 1, because part 1 is empty; a non-empty part 1
                    ' gives 0.
                    .CreateDate = lstrSysListValue(10).Split(CChar(","))(0)
                    .CreateAuthor = lstrSysListValue(10).Split(CChar(","))(2)
                    .Message = lstrSysListValue(7)
                    ' CInt throws on an empty or non-numeric importance field, which sends the
                    ' whole call to the Catch.
                    .Importance = CInt(lstrSysListValue(4))
                    .AutoFlg = IIf(lstrSysListValue(10).Split(CChar(","))(1).Length = 0, 1, 0)
                    ' RelationFlg is 1 when field 24 parses to a number above zero ("3" gives 1,
                    ' "0" gives 0). A non-numeric value makes CDbl throw.
                    .RelationFlg = IIf(CDbl(lstrSysListValue(24)) > 0, 1, 0)
                    .MessageNo = lstrSysListValue(1)
                    retMessageTab.MessageListList.Add(messageListInfo)
                    messageListInfo = Nothing
                End With

                ' Checked after the row is added, so the loop stops once exactly 100 messages are
                ' in the list, however many rows the query holds.
                If getReturnValues >= 100 Then
                    Exit While
                End If
            End While

            ' Ends this result set before the variable is reassigned to the board query below.
            lrsResult.Close()

            ''Entry前の各タブ上部のボタン表示順、表示非表示を取得する
            If Not useFlg.Equals("0") Then

                ' The layout key list is rebuilt from scratch so no entries from the initial
                ' object carry over into the Layout.GetData call.
                wFunc.ReleaseObject(slayoutSys)
                slayoutSys = New CacheActiveX.Syslist
                slayoutSys.Add("CmMessageBoardList")
                slayoutSys.Add(0)
                slayoutSys.Add("DispInfo")
                slayoutSys.Add("Destination")
                lobjLayout = wFunc.Factory.Static("Cm.Layout")
                ' GetData fills lsysListData, and its return value is checked for 1 before any
                ' entry is read.
                getReturnValues = lobjLayout.GetData(piComParameter.SessionId, slayoutSys, lsysListData)

                'システム設定の使用フラグを判定
                If getReturnValues = 1 Then
                    ' Entry 7 is comma-separated, and its second part becomes the destination
                    ' filter; for example, "x,2" yields "2". If GetData does not return 1, the
                    ' filter stays an empty string. An entry without a comma throws and ends in
                    ' the Catch.
                    layoutArray = CStr(lsysListData(7)).Split(","c)
                    setPatientDestinationValue = layoutArray(1)
                End If
                '指定されたソート順で患者に対するメッセージの一覧を取得
                wFunc.ReleaseObject(lsys)
                ' The first query's list is released and replaced, because this query takes a
                ' different, six-entry parameter layout.
                lsys = New CacheActiveX.Syslist
                lsys.Add("1") '名寄せフラグ
                lsys.Add(piPatientId) '患者ID
                lsys.Add(setPatientDestinationValue) '一覧表示区分
                lsys.Add(0)
                lsys.Add("ImportanceFlg")
                lsys.Add("2")
                ' Reset so the board list gets its own cap of 100, independent of the message
                ' count above.
                getReturnValues = 0
                lrsResult = CType(wFunc.Factory.ResultSet("Cm.MessageReceiveData", "GetMsbSortData"), CacheActiveX.ResultSet)
                lrsResult.Execute(piComParameter.SessionId, piComParameter.ModuleName, piComParameter.StartRow, lsys)
                While (lrsResult.Next())
                    ' Board rows are mapped by fixed positions 0 to 18, so a row with fewer than
                    ' 19 fields throws IndexOutOfRangeException and ends in the Catch.
                    Dim lstrArrayMsgBoxList() As String = lrsResult.GetData(1).ToString().Split(vbTab)
                    getReturnValues = getReturnValues + 1
                    Dim boardListInfo As New MessageBoardList()
                    With boardListInfo
                        .RowCount = lstrArrayMsgBoxList(0)
                        .MessageNo = lstrArrayMsgBoxList(1)
                        .BodyText = lstrArrayMsgBoxList(2)
                        .CreationDateTime = lstrArrayMsgBoxList(3)
                        .CreationUserName = lstrArrayMsgBoxList(4)
                        .AddressId = lstrArrayMsgBoxList(5)
                        .AddressName = lstrArrayMsgBoxList(6)
                        .AddressGroupClass = lstrArrayMsgBoxList(7)
                        .AddressGroupClassName = lstrArrayMsgBoxList(8)
                        .AddressGroupId = lstrArrayMsgBoxList(9)
                        .AddressGroupName = lstrArrayMsgBoxList(10)
                        .ReadFlg = lstrArrayMsgBoxList(11)
                        .ReadDateTime = lstrArrayMsgBoxList(12)
                        .ReadUserName = lstrArrayMsgBoxList(13)
                        .RevisionDateTime = lstrArrayMsgBoxList(14)
                        .RevisionUserName = lstrArrayMsgBoxList(15)
                        .BackGroundColorClass = lstrArrayMsgBoxList(16)
                        .iconClass = lstrArrayMsgBoxList(17)
                        .Importance = lstrArrayMsgBoxList(18)
                    End With
                    retMessageTab.MessageBoardListList.Add(boardListInfo)
                    boardListInfo = Nothing
                    If getReturnValues >= 100 Then
                        Exit While
                    End If
                End While

                lrsResult.Close()
            End If
        Catch ex As Exception
            ' The full exception text is logged and also passed to MessageFunction with code 99,
            ' which supplies the message stored in ErrMsgInfo. Any rows added before the failure
            ' stay in the returned lists.
            lc.WriteLog(piComParameter.TerminalId, WebFunction.LogFileFunction.LogType.ERR, _
                                      Me.GetType().Name, "GetMessageTabInfo", ex.Message + ex.ToString)
            Dim wMessageFunction As New WebFunction.MessageFunction(wFunc)
            wMessageFunction.GetMessage(piComParameter.SessionId, piComParameter.TerminalId, "WebFunction", 99, ex.Message + ex.ToString)
            retMessageTab.ErrorMessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo
            retMessageTab.ErrorMessageInfo.ErrorHandle = 99
            wMessageFunction = Nothing
        Finally
            'キャッシュから切断
            wFunc.DisConnectCache(piComParameter.TerminalId)
            ' Each guard skips objects that were never assigned; DisConnectCache has already run
            ' above them.
            If Not lrsResult Is Nothing Then
                wFunc.ReleaseObject(lrsResult)
            End If
            If Not lsys Is Nothing Then
                wFunc.ReleaseObject(lsys)
            End If
            If Not lobjLayout Is Nothing Then
                wFunc.ReleaseObject(lobjLayout)
            End If
            If Not slayoutSys Is Nothing Then
                wFunc.ReleaseObject(slayoutSys)
            End If

            If Not lsysListData Is Nothing Then
                wFunc.ReleaseObject(lsysListData)
            End If

            lc = Nothing
            wFunc = Nothing
        End Try

        Return retMessageTab

    End Function
    ''' <summary>
    ''' 対象のメッセージを取得します
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="messageNo">メッセージ番号</param>
    ''' <returns>MessageSendDataListResultModel</returns>
    Public Function GetTargetMessageData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String) As _
        MessageSendDataListResultModel
        ' Loads one message by number in three steps. The header fields come from
        ' MessageSendData.GetTargetData, the recipient rows from GetDataByMessageNo, and the
        ' processing steps from MessageProcessData.GetData. If the connection fails, the method
        ' returns before any COM object is created, so there is nothing to release.
        Dim messageInfo As New MessageSendDataListResultModel
        Dim wFunc As New WebFunction.CacheFunction
        Dim lc As WebFunction.LogFileFunction = New WebFunction.LogFileFunction

        If wFunc.ConnectCache(sessionId, terminalId, True) = False Then
            With messageInfo.LoginCheckResult
                .ErrorHandle = wFunc.ErrorHandle
                .ErrMsgInfo = wFunc.ErrorMessageInfo
            End With
            Return messageInfo
        End If

        Dim rsProcessResult As CacheActiveX.ResultSet = Nothing
        Dim rsReceiveResult As CacheActiveX.ResultSet = Nothing
        Dim messageSendData As Object = Nothing

        'システム設定クラスの宣言
        Dim lsys As CacheActiveX.Syslist = Nothing
        Dim result As Integer = 0

        Try
            lsys = New CacheActiveX.Syslist
            lsys.Add("0") 'CheckQuery,
            lsys.Add("1") '表示区分値からフラグ,0=新規,1=確認,
            lsys.Add("1") ',アクセス権限
            lsys.Add("1") ',1=自診療科診療区分,
            lsys.Add("") ',科コード
            lsys.Add("") ',診療区分

            ''メッセージ送信情報テーブルを取得
            messageSendData = wFunc.Factory.Static("Cm.MessageSendData")
            ' Returns a single tab-separated string. The With block below splits it again for each
            ' field, and fields 3, 7, 8 and 9 must be integers or CInt throws.
            Dim lstMessageList As String = messageSendData.GetTargetData(messageNo)

            rsProcessResult = _
                CType(wFunc.Factory.ResultSet("Cm.MessageProcessData", "GetData"), CacheActiveX.ResultSet)

            rsReceiveResult = _
                CType(wFunc.Factory.ResultSet("Cm.MessageReceiveData", "GetDataByMessageNo"), CacheActiveX.ResultSet)


            With messageInfo
                '戻り値を作成
                .MessageNo = lstMessageList.Split(CChar(vbTab))(0)
                .PatientId = lstMessageList.Split(CChar(vbTab))(1)
                .PatientName = lstMessageList.Split(CChar(vbTab))(2)
                .Importance = CInt(lstMessageList.Split(CChar(vbTab))(3))
                .ImportanceName = lstMessageList.Split(CChar(vbTab))(4)
                .Subject = lstMessageList.Split(CChar(vbTab))(5)
                .BodyText = lstMessageList.Split(CChar(vbTab))(6)
                .LimitDate = CInt(lstMessageList.Split(CChar(vbTab))(7))
                .ReadRequestFlg = CInt(lstMessageList.Split(CChar(vbTab))(8))
                .DelFlg = CInt(lstMessageList.Split(CChar(vbTab))(9))
                .CreationInfo = SetRevisionInfo(lstMessageList.Split(CChar(vbTab))(10))
                .LimitStartDate = 0
                ' LimitStartDate stays 0 unless the string has at least 14 fields. For example, a
                ' 13-field string (indexes 0 to 12) never reaches index 13.
                If lstMessageList.Split(CChar(vbTab)).Length > 13 Then
                    .LimitStartDate = CInt(lstMessageList.Split(CChar(vbTab))(13))
                End If
            End With

            ' Runs only after the header is mapped, so a malformed header string skips the
            ' recipient and process queries entirely.
            rsReceiveResult.Execute(messageNo, lsys)

            '対象のメッセージ番号が見つかった場合
            result = 0
            While (rsReceiveResult.Next())
                'レコードから情報を取得する
                Dim messageList() As String = rsReceiveResult.GetData(1).ToString().Split(vbTab)

                Dim receiveData As New MessageReceiveDataResultModel()
                With receiveData
                    ' Recipient fields start at index 10, and indexes 23 and 24 are not read; a
                    ' row with fewer than 26 fields throws at DelFlg.
                    .AddressId = messageList(10)
                    .AddressName = messageList(11)
                    .AddressGroupClass = messageList(12)
                    .AddressGroupClassName = messageList(13)
                    .AddressGroupId = messageList(14)
                    .AddressGroupName = messageList(15)
                    .ReadFlg = messageList(16)
                    .ReadInfo = SetRevisionInfo(messageList(17))
                    .ArchiveFlg = messageList(18)
                    .ArchiveInfo = SetRevisionInfo(messageList(19))
                    .ReplyFlg = messageList(20)
                    .ForwardFlg = messageList(21)
                    .ForwardSourceMessageNo = messageList(22)
                    .DelFlg = messageList(25)
                End With
                ' Inserting at a running index keeps rows in query order, the same as appending;
                ' result ends as the recipient count.
                messageInfo.ReceiveList.Insert(result, receiveData)
                result = result + 1
            End While

            rsReceiveResult.Close()

            '対象のメッセージ番号が見つかった場合
            rsProcessResult.Execute(messageNo)
            Dim count As Integer = 0
            While (rsProcessResult.Next())
                'レコードから情報を取得する
                Dim messageList() As String = rsProcessResult.GetData(1).ToString().Split(vbTab)

                Dim processData As New MessageProcessDataResultModel()
                With processData
                    .MessageNo = messageList(0)
                    ' CType and CInt throw on non-numeric fields. The catch then marks the
                    ' partly filled model with ErrorHandle 99.
                    .ProcessSeq = CType(messageList(1), Integer)
                    .ActivityType = CType(messageList(2), Integer)
                    .ActivityTypeName = messageList(3)
                    .MedicalDataType = messageList(4)
                    .MedicalDataTypeName = messageList(5)
                    .DerivationClass = CType(messageList(6), Integer)
                    .DerivationKey = messageList(7)
                    .DerivationKeyName = messageList(8)
                    .ProcessFlg = CInt(messageList(9))
                    .ProcessKey = messageList(10)
                    .ProcessKeyName = messageList(11)
                    .RevisionInfo = SetRevisionInfo(messageList(12))
                End With
                ' Same ordering rule as the recipient list, with count as the running index.
                messageInfo.ProcessList.Insert(count, processData)
                count = count + 1
            End While

            rsProcessResult.Close()

        Catch ex As Exception
            ' Logs under the name GetTargetMessageSendData, so log searches must use that name
            ' rather than the method's own.
            lc.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, _
                                      Me.GetType().Name, "GetTargetMessageSendData", ex.ToString)
            ' The error result replaces LoginCheckResult, and header and list data already mapped
            ' stay in the model.
            messageInfo.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)
        Finally
            ' These calls have no Nothing guards, so ReleaseObject receives Nothing for any object
            ' an earlier failure left unassigned.
            wFunc.ReleaseObject(messageSendData)
            wFunc.ReleaseObject(rsReceiveResult)
            wFunc.ReleaseObject(rsProcessResult)
            wFunc.ReleaseObject(lsys)
        End Try
        ' Runs after the Try block. Exceptions inside it are caught, so disconnection still
        ' happens on failure.
        wFunc.DisConnectCache(terminalId)
        lc = Nothing
        wFunc = Nothing
        Return messageInfo
    End Function

    ''' <summary>
    ''' 前回の入院中の患者かの検索処理
    ''' </summary>
    ''' <param name="piComParameter">パラメータオブジェクト</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <param name="piCheckDate">検索日</param>
    ''' <returns>0：通常、-1：異常</returns>
    Public Function CheckPatientAdmitClass(ByVal piComParameter As ComParameters, ByVal piPatientId As String, _
                                           ByVal piCheckDate As String) As String
        ' Returns whatever string UsageHistory.CheckPatientAdmitClass produces. On a connection
        ' failure or an exception, the problem is only logged and String.Empty is returned, which
        ' is neither of the documented values 0 or -1.
        Dim CFunc As New WebFunction.CacheFunction
        Dim lc As WebFunction.LogFileFunction = New WebFunction.LogFileFunction
        Dim UsageHistory As Object = Nothing
        Dim lstrResultValue As String = String.Empty

        Try
            If CFunc.ConnectCache(piComParameter.SessionId, piComParameter.TerminalId) = False Then
                lc.WriteLog(piComParameter.TerminalId, WebFunction.LogFileFunction.LogType.ERR, _
                            Me.GetType().Name, "CheckPatientAdmitClass", "接続エラー")
                ' Exit Try jumps to Finally, which still calls DisConnectCache even though the
                ' connection failed.
                Exit Try
            End If

            'Cm.UsageHistoryオブジェクト生成
            UsageHistory = CFunc.Factory.Static("Cm.UsageHistory")
            lstrResultValue = UsageHistory.CheckPatientAdmitClass(piComParameter.SessionId, piComParameter.ModuleName, _
                                                                    piPatientId, piCheckDate)
        Catch ex As Exception
            lc.WriteLog(piComParameter.TerminalId, WebFunction.LogFileFunction.LogType.ERR, _
                        Me.GetType().Name, "CheckPatientAdmitClass", ex.ToString())
        Finally
            CFunc.DisConnectCache(piComParameter.TerminalId)

            If Not UsageHistory Is Nothing Then
                CFunc.ReleaseObject(UsageHistory)
            End If
            lc = Nothing
            CFunc = Nothing
        End Try

        '戻値を返す
        Return lstrResultValue
    End Function

    '2014.07.10 電子同意書 START
    ''' <summary>
    ''' 文書管理情報取得(TEAMS連携用)
    ''' </summary>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piDocNo">文書番号</param>
    ''' <returns>戻り値</returns>
    Public Function GetDocInfoExternal(ByVal piTerminalId As String _
                                     , ByVal piSessionId As String _
                                     , ByVal piModuleName As String _
                                     , ByVal piDocNo As String _
                                     ) As DocInfoExternal
        ' Looks up external link data for a document number and keeps the first two tab-separated
        ' fields of the server reply as SystemCode and SystemDocId.
        Dim msRetModel As New DocInfoExternal
        Dim CFunc As New WebFunction.CacheFunction
        Dim lc As WebFunction.LogFileFunction

        '接続確認
        If Not CFunc.ConnectCache(piSessionId, piTerminalId, True) Then
            With msRetModel.MessageInfo
                .ErrorHandle = CFunc.ErrorHandle
                .ErrMsgInfo = CFunc.ErrorMessageInfo
            End With
            Return msRetModel
        End If

        ' Created only after a successful connection, because it is used only in the Catch.
        lc = New WebFunction.LogFileFunction()
        Dim wretVal As String
        Dim wDocCommonLatest As Object = Nothing

        Try
            wDocCommonLatest = CFunc.Factory.Static("Nt.DocCommonLatest")
            wretVal = wDocCommonLatest.GetDocInfoExternal(piDocNo, 1)

            ' データを返す
            With msRetModel
                ' SystemCode is assigned before SystemDocId is read. A reply without a tab throws
                ' on index 1, leaving SystemCode set and ErrorHandle 99.
                .SystemCode = wretVal.Split(CChar(vbTab))(0)
                .SystemDocId = wretVal.Split(CChar(vbTab))(1)
            End With

        Catch ex As Exception
            lc.WriteLog(piTerminalId, WebFunction.LogFileFunction.LogType.ERR, _
                                 Me.GetType().Name, "GetDocInfoExternal", ex.ToString)
            Dim wMessageFunction As New WebFunction.MessageFunction(CFunc)
            wMessageFunction.GetMessage(piSessionId, piTerminalId, "WebFunction", 99, ex.ToString)
            msRetModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo
            msRetModel.MessageInfo.ErrorHandle = 99
            wMessageFunction = Nothing
        Finally
            CFunc.DisConnectCache(piTerminalId)

            ' Released without a Nothing guard, so it receives Nothing if Factory.Static failed.
            CFunc.ReleaseObject(wDocCommonLatest)

            lc = Nothing
            CFunc = Nothing
        End Try
        Return msRetModel

    End Function
    '2014.07.10 電子同意書 END

End Class
