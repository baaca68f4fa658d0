' Reads address groups, group members, sent messages with their recipients and processes, and a
' patient's medical data list from the Cache database, and writes address group display order and
' sent-message deletion. Each public method creates its own CacheFunction and connects with the
' session and terminal ids. A failed connect returns 0, or a list holding one entry that carries
' the connection error. Otherwise it runs a class method or result set inside Try, splits each
' row's tab-separated text into model fields, logs any exception, releases the COM objects in
' Finally and then disconnects. Writes run in a transaction that commits only when the server
' returns 1, and SetRevisionInfo turns the comma-separated revision columns of the send list into
' models.
Imports WebFunction
Imports CacheActiveX


Partial Public Class CmMessageModel

    ''' <summary>
    ''' 患者メモダイアログの並び順の更新を行う
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="addressGroupIdList"></param>
    ''' <returns></returns>
    Public Function UpdateAddressGroupDispNo(ByVal terminalId As String, ByVal sessionId As String, ByVal addressGroupIdList As String) As Integer
        ' Each call owns its own CacheFunction, so no connection state is shared between methods
        ' or between calls.
        Dim factory As CacheFunction
        ' Starts as Nothing so the Finally release still gets a value when the Static call is
        ' never reached.
        Dim addressGroupData As Object = Nothing

        Dim errorNumber As Integer
        Dim methodResult As Integer

        ' 1 is the only result that leads to a commit below; the server's return value replaces
        ' this starting value.
        methodResult = 1

        factory = New CacheFunction

        ' A failed connect returns 0 without logging, without starting a transaction and without
        ' calling DisConnectCache.
        If factory.ConnectCache(sessionId, terminalId, True) = False Then
            methodResult = 0

            Return methodResult
        End If

        ' The logger is created only after a successful connect, because the connect-failure path
        ' never logs.
        Dim logWriter As New LogFileFunction

        Try
            ' トランザクションの開始
            factory.Factory.TransactionStart()

            addressGroupData = factory.Factory.Static("Mst.AddressGroup")
            ' The call is late bound on Object. The id list string goes to the server unchanged
            ' and is never parsed here.
            errorNumber = addressGroupData.UpdateDispNo(sessionId, addressGroupIdList)

            ' Any server value other than 1 both rolls the transaction back and is returned to the
            ' caller as is.
            methodResult = errorNumber

            If methodResult = 1 Then
                ' コミット
                factory.Factory.TransactionCommit()
            Else
                ' ロールバック
                factory.Factory.TransactionRollBack()
            End If

        Catch ex As Exception
            ' ロールバック
            factory.Factory.TransactionRollBack()

            ' The full exception text, stack included, goes to the error log under this class and
            ' method name.
            logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "UpdateAddressGroupDispNo", ex.ToString)
            ' An exception gives 0, the same value as a failed connect, so the caller gets no way
            ' to tell the two apart.
            methodResult = 0
        Finally
            ' This runs on every path after connecting. addressGroupData is still Nothing if Static
            ' was never reached.
            factory.ReleaseObject(addressGroupData)
        End Try

        ' This is reached on the normal path and after a caught exception alike, because the Catch
        ' does not rethrow.
        factory.DisConnectCache(terminalId)

        logWriter = Nothing
        factory = Nothing

        Return methodResult
    End Function

    ''' <summary>
    ''' メッセージ送信（宛先設定用）アドレスグループダイアログのデータリストを取得する
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="addressGroupClass"></param>
    ''' <param name="includeDel"></param>
    ''' <returns></returns>
    Public Function GetAddressGroupList(ByVal terminalId As String, ByVal sessionId As String _
                                      , ByVal addressGroupClass As Integer, ByVal includeDel As Integer) As List(Of AddressGroupResultModel)

        Dim logWriter As New LogFileFunction
        ' Starts as Nothing so that ReleaseObject in Finally gets Nothing if creating the result
        ' set fails.
        Dim resultSet As ResultSet = Nothing
        Dim factory As CacheFunction

        Dim addressGroupResultModel As AddressGroupResultModel
        Dim listInstance As List(Of AddressGroupResultModel)
        ' Counts the rows read. Because increment - 1 always equals the current list count, each
        ' Insert below acts as an append.
        Dim increment As Integer = 0
        Dim execData As String
        Dim dataArray() As String

        listInstance = New List(Of AddressGroupResultModel)()


        factory = New CacheFunction

        ' On a failed connect the list holds one model whose only filled part is LoginCheckResult,
        ' so errors travel in the same list type as data.
        If factory.ConnectCache(sessionId, terminalId, True) = False Then
            addressGroupResultModel = New AddressGroupResultModel()
            With addressGroupResultModel.LoginCheckResult
                .ErrorHandle = factory.ErrorHandle
                .ErrMsgInfo = factory.ErrorMessageInfo
            End With
            ' increment is still 0 here, so the error entry lands at index 0.
            listInstance.Insert(increment, addressGroupResultModel)
            Return listInstance
        End If

        Try

            resultSet = factory.Factory.ResultSet("Mst.AddressGroup", "GetData")
            ' Session, group class and includeDel go to the server GetData query positionally, in
            ' this order.
            resultSet.Execute(sessionId, addressGroupClass, includeDel)

            ' Loops while Next returns True and stops at the first False, so an empty result
            ' leaves the list empty.
            Do Until resultSet.Next <> True

                ' Column 1 holds the whole row as tab-separated text. For example,
                ' "G01<tab>Name<tab>0" gives id G01, a name and DelFlg 0. A row with fewer than
                ' three fields throws and ends in the Catch.
                execData = resultSet.GetData(1).ToString()
                dataArray = execData.Split(vbTab)
                increment += 1

                addressGroupResultModel = New AddressGroupResultModel()
                With addressGroupResultModel
                    .AddressGroupId = dataArray(0)
                    .AddressGroupName = dataArray(1)
                    ' A non-numeric DelFlg throws here. The catch then returns the groups read
                    ' before it, after an error entry.
                    .DelFlg = CType(dataArray(2), Integer)
                End With
                ' Appends at the end, so the list keeps the order the server returned.
                listInstance.Insert(increment - 1, addressGroupResultModel)

            Loop
            ' Close runs only on the normal path, while the Finally release runs on every path.
            resultSet.Close()

        Catch ex As Exception
            logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel" _
            , "GetAddressGroupList", ex.ToString())
            ' ExceptionCheckResult builds the LoginCheckResult from the exception for the error
            ' entry.
            listInstance.Insert(0, New AddressGroupResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally
            ' Runs whether or not an exception was caught, before the disconnect below.
            factory.ReleaseObject(resultSet)
        End Try

        factory.DisConnectCache(terminalId)

        logWriter = Nothing
        factory = Nothing

        Return listInstance

    End Function

    ''' <summary>
    ''' メッセージ送信（宛先設定用）アドレスグループ明細ダイアログのデータリストを取得する
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="addressGroupId"></param>
    ''' <returns></returns>
    Public Function GetAddressGroupDetailList(ByVal terminalId As String, ByVal sessionId As String _
                                      , ByVal addressGroupId As String) As List(Of AddressGroupDetailResultModel)

        Dim logWriter As New LogFileFunction
        Dim resultSet As ResultSet = Nothing
        Dim factory As CacheFunction

        Dim addressGroupDetailResultModel As AddressGroupDetailResultModel
        Dim listInstance As List(Of AddressGroupDetailResultModel)
        Dim increment As Integer = 0
        Dim execData As String
        Dim dataArray() As String

        listInstance = New List(Of AddressGroupDetailResultModel)()


        factory = New CacheFunction

        If factory.ConnectCache(sessionId, terminalId, True) = False Then
            addressGroupDetailResultModel = New AddressGroupDetailResultModel()
            With addressGroupDetailResultModel.LoginCheckResult
                .ErrorHandle = factory.ErrorHandle
                .ErrMsgInfo = factory.ErrorMessageInfo
            End With
            listInstance.Insert(increment, addressGroupDetailResultModel)
            Return listInstance
        End If

        Try

            ' Unlike GetData above, GetDetailInfo is executed with the group id alone and no
            ' session id.
            resultSet = factory.Factory.ResultSet("Mst.AddressGroup", "GetDetailInfo")
            resultSet.Execute(addressGroupId)
            Do Until resultSet.Next <> True

                ' Fields are read in the order class, item class, item class name, item code and
                ' item code name. Extra fields are ignored, and fewer than five throws into the
                ' Catch.
                execData = resultSet.GetData(1).ToString()
                dataArray = execData.Split(vbTab)
                increment += 1

                addressGroupDetailResultModel = New AddressGroupDetailResultModel()
                With addressGroupDetailResultModel
                    ' A non-numeric class value ends the loop through the catch, which keeps the
                    ' rows read so far after an error entry.
                    .AddressGroupClass = CType(dataArray(0), Integer)
                    .ItemClass = dataArray(1)
                    .ItemClassName = dataArray(2)
                    .ItemCode = dataArray(3)
                    .ItemCodeName = dataArray(4)

                End With
                ' Appends at the end, since increment - 1 equals the current count.
                listInstance.Insert(increment - 1, addressGroupDetailResultModel)

            Loop
            resultSet.Close()

        Catch ex As Exception
            logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel" _
            , "GetAddressGroupDetailList", ex.ToString())
            ' The error entry goes to index 0, ahead of any detail rows already added.
            listInstance.Insert(0, New AddressGroupDetailResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally
            factory.ReleaseObject(resultSet)
        End Try

        factory.DisConnectCache(terminalId)

        logWriter = Nothing
        factory = Nothing

        Return listInstance

    End Function

    ''' <summary>
    ''' メッセージデータ一覧（送信メッセージ）のデータリストを取得する
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="moduleName"></param>
    ''' <param name="startRow"></param>
    ''' <param name="dispMode"></param>
    ''' <param name="dispExpiration"></param>
    ''' <param name="dispDeleted"></param>
    ''' <param name="dispAddressInfo"></param>
    ''' <param name="dispImportance"></param>
    ''' <param name="sortMode"></param>
    ''' <param name="sortId"></param>
    ''' <param name="sortType"></param>
    ''' <returns></returns>
    Public Function GetMessageSendDetailDataList(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String _
                                    , ByVal startRow As Integer, ByVal dispMode As Integer, ByVal dispExpiration As Integer _
                                    , ByVal dispDeleted As Integer, ByVal dispAddressInfo As String _
                                    , ByVal dispImportance As String _
                                    , ByVal sortMode As Integer, ByVal sortId As String _
                                    , ByVal sortType As Integer) As List(Of MessageSendDetailDataListResultModel)

        ' Both parameter lists are built inside Try and released in Finally, which receives
        ' Nothing for any list that was never created.
        Dim dispModelParam As Syslist = Nothing
        Dim receiveParam As Syslist = Nothing
        Dim logWriter As New LogFileFunction
        Dim resultSet As ResultSet = Nothing
        Dim receiveResultSet As ResultSet = Nothing
        Dim processResultSet As ResultSet = Nothing
        Dim factory As CacheFunction

        Dim messageSendDetailDataListResultModel As MessageSendDetailDataListResultModel
        Dim listInstance As List(Of MessageSendDetailDataListResultModel)
        Dim execData As String
        Dim dataArray() As String
        ' Counts every row of the flat result, parents and recipients alike, so RowCount numbers
        ' them consecutively from 1.
        Dim dataCount As Integer = 0
        Dim messageNo As String
        Dim wkAddressGroupName As String
        Dim wkAddressName As String
        Dim readDate As String
        Dim receiveCount As Integer
        ' Counts parent message rows only, and is the counter the 100-message limit checks.
        Dim messageCount As Integer = 0
        ' The index of the current message's parent row, which gets the recipient summaries once
        ' all recipient rows are read.
        Dim parentIndex As Integer
        Dim messageSendProcess As List(Of MessageProcessDataResultModel)
        Dim processArray() As String
        Dim processExecFlg As Integer = 0
        Dim readFlgSum As Integer = 0
        Dim messageProcessDataResultModel As MessageProcessDataResultModel
        Dim messageRecordNum As Integer
        Dim receiveDataArray() As String
        Dim wkDateTime As String

        listInstance = New List(Of MessageSendDetailDataListResultModel)()


        factory = New CacheFunction

        If factory.ConnectCache(sessionId, terminalId, True) = False Then
            messageSendDetailDataListResultModel = New MessageSendDetailDataListResultModel()
            With messageSendDetailDataListResultModel.LoginCheckResult
                .ErrorHandle = factory.ErrorHandle
                .ErrMsgInfo = factory.ErrorMessageInfo
            End With
            listInstance.Insert(dataCount, messageSendDetailDataListResultModel)
            Return listInstance
        End If

        Try

            ' Each parameter list in this file is a new CacheActiveX.Syslist.
            dispModelParam = New CacheActiveX.Syslist
            ' The nine entries are positional: mode, expiration, deleted, address info,
            ' importance, a fixed Integer 0, sort mode, sort id and sort type.
            dispModelParam.Add(dispMode.ToString())
            dispModelParam.Add(dispExpiration.ToString())
            dispModelParam.Add(dispDeleted.ToString())
            dispModelParam.Add(dispAddressInfo)
            dispModelParam.Add(dispImportance)
            dispModelParam.Add(0)
            dispModelParam.Add(sortMode.ToString())
            dispModelParam.Add(sortId)
            dispModelParam.Add(sortType.ToString())

            receiveParam = New CacheActiveX.Syslist
            ' This list has six entries: mode, expiration, a fixed "1", deleted, address info and
            ' a fixed "0". Importance and the sort settings are not passed to the recipient query.
            receiveParam.Add(dispMode.ToString())
            receiveParam.Add(dispExpiration.ToString())
            receiveParam.Add("1")
            receiveParam.Add(dispDeleted.ToString())
            receiveParam.Add(dispAddressInfo)
            receiveParam.Add("0")

            ' All three result sets are created once and then re-executed for each message. The
            ' inner two are closed after each use and reused for the next message.
            resultSet = factory.Factory.ResultSet("Cm.MessageSendData", "GetSortData")
            'メッセージレコードが100件になるまで繰り返し呼び出し
            receiveResultSet = factory.Factory.ResultSet("Cm.MessageReceiveData", "GetDataByMessageNo")
            processResultSet = factory.Factory.ResultSet("Cm.MessageProcessData", "GetData")
            ' startRow goes to the server query unchanged. This method applies no offset of its
            ' own.
            resultSet.Execute(sessionId, moduleName, startRow, dispModelParam)
            Do Until resultSet.Next <> True

                execData = resultSet.GetData(1).ToString()
                dataArray = execData.Split(vbTab)
                ' Column 0 of a parent row is not read. Columns 15 to 18 are skipped as well, and
                ' column 19 gives LimitStartDate.
                messageNo = dataArray(1)
                parentIndex = 0
                dataCount = dataCount + 1
                messageCount = messageCount + 1

                messageSendDetailDataListResultModel = New MessageSendDetailDataListResultModel()
                With messageSendDetailDataListResultModel
                    .RowCount = dataCount
                    .MessageNo = dataArray(1)
                    .PatientId = dataArray(2)
                    .PatientName = dataArray(3)
                    .Importance = CType(dataArray(4), Integer)
                    .ImportanceName = dataArray(5)
                    .Subject = dataArray(6)
                    .BodyText = dataArray(7)
                    .LimitDate = CType(dataArray(8), Integer)
                    .ReadRequestFlg = CType(dataArray(9), Integer)
                    .DelFlg = CType(dataArray(10), Integer)
                    .CreationInfo = SetRevisionInfo(dataArray(11))
                    .ExistUnread = CType(dataArray(12), Integer)
                    .ProcessCount = CType(dataArray(13), Integer)
                    .ExistUnprocessed = CType(dataArray(14), Integer)
                    .LimitStartDate = CType(dataArray(19), Integer)
                End With

                'プロセスデータを取得
                processResultSet.Execute(messageNo)

                ' Both process counters are reset for each message before its process rows are
                ' read.
                messageRecordNum = 0
                processExecFlg = 0
                Do Until processResultSet.Next <> True

                    execData = processResultSet.GetData(1).ToString()
                    processArray = execData.Split(vbTab)
                    messageProcessDataResultModel = New MessageProcessDataResultModel
                    With messageProcessDataResultModel
                        .MessageNo = processArray(0)
                        .ProcessSeq = CType(processArray(1), Integer)
                        .ActivityType = CType(processArray(2), Integer)
                        .ActivityTypeName = processArray(3)
                        .MedicalDataType = processArray(4)
                        .MedicalDataTypeName = processArray(5)
                        .DerivationClass = CType(processArray(6), Integer)
                        .DerivationKey = processArray(7)
                        .DerivationKeyName = processArray(8)
                        .ProcessFlg = CType(processArray(9), Integer)
                        .ProcessKey = processArray(10)
                        .ProcessKeyName = processArray(11)
                        .RevisionInfo = SetRevisionInfo(processArray(12))
                    End With

                    'メッセージ受信ごとにプロセスリストを生成
                    messageSendDetailDataListResultModel.ProcessList.Insert(messageRecordNum, messageProcessDataResultModel)
                    messageRecordNum = messageRecordNum + 1
                    ' Adds the ProcessFlg text through implicit conversion. For example, three
                    ' processes flagged 1, 0 and 1 give a sum of 2 against a count of 3, so
                    ' processcheckFlg is 1. If the sum ever exceeded the count, no branch would
                    ' match and the flag would keep the model's starting value.
                    processExecFlg = processExecFlg + processArray(9)
                Loop
                processResultSet.Close()

                ' This holds a reference to the parent's ProcessList, which each recipient row is
                ' given below, so all rows of one message share one list instance.
                messageSendProcess = messageSendDetailDataListResultModel.ProcessList

                If processExecFlg = 0 Then
                    messageSendDetailDataListResultModel.processcheckFlg = 0
                ElseIf messageRecordNum > processExecFlg Then
                    messageSendDetailDataListResultModel.processcheckFlg = 1
                ElseIf messageRecordNum = processExecFlg Then
                    messageSendDetailDataListResultModel.processcheckFlg = 2
                End If

                'プロセスデータ取得終わり
                listInstance.Insert(dataCount - 1, messageSendDetailDataListResultModel)

                parentIndex = dataCount - 1

                ' The three summary strings are reset for each message, so one message's
                ' recipients never leak into the next parent.
                wkAddressName = ""
                wkAddressGroupName = ""
                readDate = ""
                ' Recipient rows are fetched by message number with the six-entry receive
                ' parameters.
                receiveResultSet.Execute(messageNo, receiveParam)
                receiveCount = 0
                readFlgSum = 0

                Do Until receiveResultSet.Next <> True

                    execData = receiveResultSet.GetData(1).ToString()
                    receiveDataArray = execData.Split(vbTab)
                    ' dataCount grows for each recipient, so recipients get the RowCount values
                    ' that follow their parent's.
                    dataCount = dataCount + 1
                    receiveCount = receiveCount + 1

                    messageSendDetailDataListResultModel = New MessageSendDetailDataListResultModel()
                    With messageSendDetailDataListResultModel
                        .RowCount = dataCount
                        .MessageNo = receiveDataArray(0)
                        .PatientId = receiveDataArray(1)
                        .PatientName = receiveDataArray(2)
                        .Importance = CType(receiveDataArray(3), Integer)
                        .ImportanceName = receiveDataArray(4)
                        .Subject = receiveDataArray(5)
                        .BodyText = receiveDataArray(6)
                        .LimitDate = CType(receiveDataArray(7), Integer)
                        .ReadRequestFlg = CType(receiveDataArray(8), Integer)
                        .CreationInfo = SetRevisionInfo(receiveDataArray(9))
                        .AddressId = receiveDataArray(10)
                        .AddressName = receiveDataArray(11)
                        .AddressGroupClass = CType(receiveDataArray(12), Integer)
                        .AddressGroupClassName = receiveDataArray(13)
                        .AddressGroupId = receiveDataArray(14)
                        .AddressGroupName = receiveDataArray(15)
                        .ReadFlg = CType(receiveDataArray(16), Integer)
                        .ReadInfo = SetRevisionInfo(receiveDataArray(17))
                        .ArchiveFlg = CType(receiveDataArray(18), Integer)
                        .ArchiveInfo = SetRevisionInfo(receiveDataArray(19))
                        .ReplyFlg = CType(receiveDataArray(20), Integer)
                        .ForwardFlg = CType(receiveDataArray(21), Integer)
                        .ForwardSourceMessageNo = receiveDataArray(22)
                        .ProcessCount = CType(receiveDataArray(23), Integer)
                        .ExistUnprocessed = CType(receiveDataArray(24), Integer)
                        .DelFlg = CType(receiveDataArray(25), Integer)
                        .ProcessList = messageSendProcess
                        ' Recipient columns 26 to 31 are not read, and column 32 gives
                        ' LimitStartDate.
                        .LimitStartDate = CType(receiveDataArray(32), Integer)
                    End With

                    If wkAddressGroupName = "" Then
                        wkAddressGroupName = messageSendDetailDataListResultModel.AddressGroupName
                    Else
                        wkAddressGroupName = wkAddressGroupName + ",　" + messageSendDetailDataListResultModel.AddressGroupName
                    End If

                    If wkAddressName = "" Then
                        wkAddressName = messageSendDetailDataListResultModel.AddressName
                    Else
                        wkAddressName = wkAddressName + ",　" + messageSendDetailDataListResultModel.AddressName
                    End If

                    wkDateTime = String.Empty
                    ' A read date such as "YYYY-MM-DD hh:mm" becomes "YYYY/MM/DD" by swapping the
                    ' dashes and keeping the first ten characters. Text of one to nine characters
                    ' makes Substring throw, which ends in the Catch.
                    If messageSendDetailDataListResultModel.ReadInfo.DateTime.Length > 0 Then
                        wkDateTime = messageSendDetailDataListResultModel.ReadInfo.DateTime.Replace("-", "/").Substring(0, 10)
                    End If
                    ' An unread recipient adds an empty string, which is still joined with the
                    ' separator unless readDate is empty.
                    If readDate = "" Then
                        readDate = wkDateTime
                    Else
                        readDate = readDate + ",　" + wkDateTime
                    End If

                    ' This sums the ReadFlg column per recipient. Against the recipient count in
                    ' receiveCount, the result is 0 when the sum is zero, 1 when it is below the
                    ' count, and 2 when it equals it. For example, 4 recipients with 1 read give
                    ' readcheckFlg 1.
                    readFlgSum = readFlgSum + receiveDataArray(16)
                    ' Appended directly after the parent and any earlier recipients of the same
                    ' message.
                    listInstance.Insert(dataCount - 1, messageSendDetailDataListResultModel)
                Loop
                ' The recipient result set is closed so that the next message can execute it
                ' again.
                receiveResultSet.Close()

                ' The parent row is overwritten with the joined recipient summaries. Its
                ' ReadInfo.DateTime now holds the list of read dates instead of a single date.
                listInstance(parentIndex).AddressGroupName = wkAddressGroupName
                listInstance(parentIndex).AddressName = wkAddressName
                listInstance(parentIndex).ReadInfo.DateTime = readDate

                If readFlgSum = 0 Then
                    listInstance(parentIndex).readcheckFlg = 0
                ElseIf receiveCount > readFlgSum Then
                    listInstance(parentIndex).readcheckFlg = 1
                ElseIf receiveCount = readFlgSum Then
                    listInstance(parentIndex).readcheckFlg = 2
                End If
                ' This reset has no effect on the next message, because parentIndex is set again
                ' before it is read.
                parentIndex = 0

                ' Only parent rows count toward this limit, because messageCount is
                ' incremented once per sent message. The result holds at most 100 messages, each
                ' followed by all of its recipient rows, so the list can be longer than 100
                ' entries.
                If messageCount >= 100 Then
                    Exit Do
                End If
            Loop
            ' Reached both when the rows run out and through the Exit Do at the 100-message limit.
            resultSet.Close()

        Catch ex As Exception
            logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel" _
            , "GetMessageSendDetailDataList", ex.ToString())
            ' The error goes first, where a failed connect puts it, ahead of the rows read so far.
            listInstance.Insert(0, New MessageSendDetailDataListResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally
            ' All five objects are released on every path after connecting. Any that were never
            ' assigned are still Nothing.
            factory.ReleaseObject(dispModelParam)
            factory.ReleaseObject(resultSet)
            factory.ReleaseObject(receiveParam)
            factory.ReleaseObject(receiveResultSet)
            factory.ReleaseObject(processResultSet)
        End Try

        factory.DisConnectCache(terminalId)

        logWriter = Nothing
        factory = Nothing

        Return listInstance

    End Function

    ''' <summary>
    ''' 患者メモ（メッセージ）ダイアログの一覧出力を行う為のデータリストを取得する
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="moduleName"></param>
    ''' <param name="startRow"></param>
    ''' <returns></returns>
    Public Function GetPatientMedicalDataList(ByVal terminalId As String, ByVal sessionId As String _
                                              , ByVal moduleName As String _
                                              , ByVal startRow As Integer _
                                              , ByVal patientId As String _
                                              , ByVal startDate As Integer _
                                              , ByVal endDate As Integer _
                                              , ByVal activityType As Integer) As List(Of PatientMedicalDataListResultModel)

        Dim dispModelParam As Syslist = Nothing
        Dim logWriter As New LogFileFunction
        Dim resultSet As ResultSet = Nothing
        Dim factory As CacheFunction

        Dim patientMedicalDataListResultModel As PatientMedicalDataListResultModel
        Dim listInstance As List(Of PatientMedicalDataListResultModel)
        Dim execData As String
        Dim dataArray() As String
        ' Counts the rows read and is the counter the 100-row limit checks.
        Dim dataCount As Integer = 0
        listInstance = New List(Of PatientMedicalDataListResultModel)()

        factory = New CacheFunction

        If factory.ConnectCache(sessionId, terminalId, True) = False Then
            patientMedicalDataListResultModel = New PatientMedicalDataListResultModel()
            With patientMedicalDataListResultModel.LoginCheckResult
                .ErrorHandle = factory.ErrorHandle
                .ErrMsgInfo = factory.ErrorMessageInfo
            End With
            listInstance.Insert(dataCount, patientMedicalDataListResultModel)
            Return listInstance
        End If

        Try

            '日付系は、検索実行日と患者選択日まで遡れる日数を元に、検索前に算出＞Cache処理へ渡す形
            dispModelParam = New CacheActiveX.Syslist
            ' Patient id, start date, end date and activity type go to the server positionally,
            ' with the dates and the type sent as integer text.
            dispModelParam.Add(patientId)
            dispModelParam.Add(startDate.ToString())
            dispModelParam.Add(endDate.ToString())
            dispModelParam.Add(activityType.ToString())

            resultSet = factory.Factory.ResultSet("Cm.MessageProcessData", "GetPatientMedicalDataList")
            'メッセージレコードが100件になるまで繰り返し呼び出し
            resultSet.Execute(sessionId, moduleName, startRow, dispModelParam)
            Do Until resultSet.Next <> True

                execData = resultSet.GetData(1).ToString()
                dataArray = execData.Split(vbTab)
                dataCount = dataCount + 1

                patientMedicalDataListResultModel = New PatientMedicalDataListResultModel()
                With patientMedicalDataListResultModel
                    ' Unlike the send list, RowCount here comes from column 0 of the server row
                    ' instead of being numbered locally.
                    .RowCount = CType(dataArray(0), Integer)
                    .KeyCode = dataArray(1)
                    .DispDate = dataArray(2)
                    .DataType = dataArray(3)
                    .DataTypeName = dataArray(4)
                    .Title = dataArray(5)
                End With
                ' Appends at the end, since dataCount - 1 equals the current list count.
                listInstance.Insert(dataCount - 1, patientMedicalDataListResultModel)

                ' The loop exits right after the 100th row is added, so any further server rows
                ' are never read and the result set is closed with them pending.
                If dataCount >= 100 Then
                    Exit Do
                End If
            Loop
            resultSet.Close()

        Catch ex As Exception
            logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel" _
            , "GetPatientMedicalDataList", ex.ToString())
            ' The error entry goes to index 0, ahead of any rows already added.
            listInstance.Insert(0, New PatientMedicalDataListResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally
            ' Both objects are released on every path after connecting, including when Nothing was
            ' never replaced.
            factory.ReleaseObject(dispModelParam)
            factory.ReleaseObject(resultSet)
        End Try

        factory.DisConnectCache(terminalId)

        logWriter = Nothing
        factory = Nothing

        Return listInstance

    End Function

    ''' <summary>
    ''' 指定したメッセージをメッセージ受信タブ上での削除フラグを「1:削除済み」とする
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="messageNo"></param>
    ''' <param name="addressId"></param>
    ''' <returns></returns>
    Public Function DeleteSendMessage(ByVal terminalId As String _
    , ByVal sessionId As String _
    , ByVal messageNo As String _
    , ByVal addressId As String) As Integer

        ' Like the display-order update, this write runs in a transaction on its own connection.
        Dim factory As CacheFunction
        Dim cmMessageData As Object = Nothing

        Dim errorNumber As Integer
        Dim methodResult As Integer

        methodResult = 1

        factory = New CacheFunction

        ' A failed connect returns 0 without logging and without starting a transaction.
        If factory.ConnectCache(sessionId, terminalId, True) = False Then
            methodResult = 0

            Return methodResult
        End If

        Dim logWriter As New LogFileFunction

        Try
            ' トランザクションの開始
            factory.Factory.TransactionStart()

            cmMessageData = factory.Factory.Static("Cm.MessageSendData")
            ' The late-bound DeleteSendMessage class method gets the session, message number and
            ' address id in this order.
            errorNumber = cmMessageData.DeleteSendMessage(sessionId, messageNo, addressId)

            ' Only a server result of exactly 1 commits. Any other value rolls back and is
            ' returned unchanged.
            methodResult = errorNumber

            If methodResult = 1 Then
                ' コミット
                factory.Factory.TransactionCommit()
            Else
                ' ロールバック
                factory.Factory.TransactionRollBack()
            End If

        Catch ex As Exception
            ' ロールバック
            factory.Factory.TransactionRollBack()

            logWriter.WriteLog(terminalId, LogFileFunction.LogType.ERR, "CmMessageModel", "DeleteSendMessage", ex.ToString)
            ' An exception is reported as 0, the same value as a failed connect.
            methodResult = 0
        Finally
            ' The class object is released before the disconnect on every path after connecting.
            factory.ReleaseObject(cmMessageData)
        End Try

        factory.DisConnectCache(terminalId)

        logWriter = Nothing
        factory = Nothing

        Return methodResult
    End Function

    ''' <summary>
    ''' Parses a comma-separated revision string of exactly ten fields: date time, user id, user
    ''' name, assign code and name, license code and name, position code and name, and terminal id.
    ''' Any other field count gives a new model with no fields set. For example, a user name
    ''' containing a comma makes eleven fields, and the whole revision is dropped.
    ''' </summary>
    Private Function SetRevisionInfo(ByVal revisionInfo As String) As RevisionInfoModel

        Dim revisionInfoModelResult As New RevisionInfoModel

        Dim isOk As Integer = 0
        ' The input always comes from a Split result in this class, so it is never Nothing here.
        ' An empty string skips parsing.
        If revisionInfo.Length > 0 Then
            If revisionInfo.Split(",").Length = 10 Then
                isOk = 1
            End If
        End If

        If isOk = 1 Then
            With revisionInfoModelResult
                ' The string is split again for each field, and every split yields the same ten
                ' pieces because the count was checked above.
                .DateTime = revisionInfo.Split(",")(0)
                .UserId = revisionInfo.Split(",")(1)
                .UserName = revisionInfo.Split(",")(2)
                .AssignCode = revisionInfo.Split(",")(3)
                .AssignName = revisionInfo.Split(",")(4)
                .LicenseCode = revisionInfo.Split(",")(5)
                .LicenseName = revisionInfo.Split(",")(6)
                .PositionCode = revisionInfo.Split(",")(7)
                .PositionName = revisionInfo.Split(",")(8)
                .TerminalId = revisionInfo.Split(",")(9)
            End With
        End If

        Return revisionInfoModelResult

    End Function

End Class
