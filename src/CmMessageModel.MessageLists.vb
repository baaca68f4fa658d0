Imports System
Imports System.Collections.Generic

Imports WebFunction

Partial Public Class CmMessageModel

#Region "IF0017 メッセージ送信データ一覧"
    ''' <summary>
    ''' Sorted, paged send list. It reads up to 100 rows from startRow. For each message it runs
    ''' two more queries, one for its processing tasks and one for its recipients.
    ''' </summary>
    Public Function GetMessageSendDataListSort(
        ByVal terminalId As String,
        ByVal sessionId As String,
        ByVal moduleName As String,
        ByVal startRow As Integer,
        ByVal dispMode As Integer,
        ByVal dispExpiration As Integer,
        ByVal dispDeleted As Integer,
        ByVal dispAddressInfo As String,
        ByVal dispImportance As String,
        ByVal dispDraft As String,
        ByVal sortMode As Integer,
        ByVal sortId As String,
        ByVal sortType As Integer
        ) As List(Of MessageSendDataListResultModel)

        Dim log As WebFunction.LogFileFunction = New WebFunction.LogFileFunction()

        Dim index As Integer = 0
        Dim resultList As New List(Of MessageSendDataListResultModel)
        Dim functionReturn As Boolean
        ' Each method here makes its own CacheFunction, connects, runs its queries and
        ' disconnects, so no connection is shared between calls in this file.
        Dim cache As New WebFunction.CacheFunction
        ' These COM handles start as Nothing so that the Finally block can hand each one to
        ' ReleaseObject even when the Try fails before creating it.
        Dim segment As CacheActiveX.Syslist = Nothing
        Dim receiveSegment As CacheActiveX.Syslist = Nothing
        Dim resultSet As CacheActiveX.ResultSet = Nothing
        Dim processResultSet As CacheActiveX.ResultSet = Nothing
        Dim receiveResultSet As CacheActiveX.ResultSet = Nothing
        Dim aryData As String()
        Dim aryProcessData As String()
        Dim aryReceiveData As String()
        Dim messageNo As String

        ' If the connection fails, the caller gets a one-element list in which only
        ' LoginCheckResult is filled. Callers must check that before reading any row fields.
        functionReturn = cache.ConnectCache(sessionId, terminalId, True)
        ' This early Return comes before the Try, so neither the Finally releases nor
        ' DisConnectCache run on this path.
        If (functionReturn = False) Then
            Dim resultModel As New MessageSendDataListResultModel

            With resultModel.LoginCheckResult
                .ErrorHandle = cache.ErrorHandle
                .ErrMsgInfo = cache.ErrorMessageInfo
            End With
            'レスポンスデータ設定(1)
            resultList.Insert(index, resultModel)
            Return resultList
        End If

        Try
            'セグメント情報取得
            segment = New CacheActiveX.Syslist
            ' Nine values go to the sort query in a fixed order: three display switches, three
            ' string filters, then sort mode, sort id and sort type. Add takes only a value, so
            ' reordering these calls changes which position each value fills.
            With segment
                .Add(dispMode.ToString)
                .Add(dispExpiration.ToString)
                .Add(dispDeleted.ToString)
                .Add(dispAddressInfo)
                .Add(dispImportance)
                .Add(dispDraft)
                .Add(sortMode.ToString)
                .Add(sortId)
                .Add(sortType.ToString)
                '送信データ絞込条件
            End With
            'メッセージ受信データ取得条件
            receiveSegment = New CacheActiveX.Syslist
            ' The recipient filter reuses dispMode, dispExpiration, dispDeleted and dispDraft. It
            ' holds its third and fifth positions at fixed literals the caller cannot change, and
            ' dispDeleted moves from third place in segment to fourth place here.
            With receiveSegment
                .Add(dispMode.ToString)
                .Add(dispExpiration.ToString)
                .Add("1")
                .Add(dispDeleted.ToString)
                .Add("")
                .Add(dispDraft)
            End With

            'リストセット生成
            resultSet = CType(cache.Factory.ResultSet("Cm.MessageSendData", "GetSortData"), CacheActiveX.ResultSet)
            ' Both inner result sets are created once and re-executed for every message row.
            ' Each must be closed before its next Execute.
            processResultSet = CType(cache.Factory.ResultSet("Cm.MessageProcessData", "GetData"), CacheActiveX.ResultSet)
            receiveResultSet = CType(cache.Factory.ResultSet("Cm.MessageReceiveData", "GetDataByMessageNo"), CacheActiveX.ResultSet)


            'キャッシュ検索
            resultSet.Execute(sessionId, moduleName, startRow, segment)

            ' The outer result set stays open while the two inner queries run for the current row.
            ' A message's tasks and recipients are therefore gathered before the next sorted row
            ' is read.
            While (resultSet.Next())

                'データが取得できた場合
                Dim data As String = resultSet.GetData(1).ToString()
                ' Each row arrives as one tab-separated string, so a tab inside any field
                ' would shift every later column. CInt on an empty or non-numeric field
                ' throws, which ends the whole listing in the Catch below.
                aryData = data.Split(CChar(vbTab))
                ' messageNo is taken before the model is filled and keys both inner queries. A row
                ' with fewer than two fields throws IndexOutOfRangeException here, which also ends
                ' the listing in the Catch.
                messageNo = aryData(1)
                ' index is advanced before the row is stored, so after the first row it is 1. This
                ' lets the cap check below count the row that was just appended.
                index += 1

                'レスポンスデータ設定(1)
                Dim resultModel As New MessageSendDataListResultModel

                With resultModel
                    ' RowCount comes from column 0 of the sorted row, not from the local
                    ' counter, so it carries the server's numbering.
                    .RowCount = CInt(aryData(0))
                    .MessageNo = aryData(1)
                    .PatientId = aryData(2)
                    .PatientName = aryData(3)
                    .Importance = CInt(aryData(4))
                    .ImportanceName = aryData(5)
                    .Subject = aryData(6)
                    .BodyText = aryData(7)
                    .LimitDate = CInt(aryData(8))
                    .ReadRequestFlg = CInt(aryData(9))
                    .DelFlg = CInt(aryData(10))
                    ' SetRevisionInfo turns one raw field into a revision object. The same helper
                    ' fills every creation, read, archive and revision field in this file.
                    .CreationInfo = SetRevisionInfo(aryData(11))
                    .ExistUnread = CInt(aryData(12))
                    .ProcessCount = CInt(aryData(13))
                    .ExistUnprocessed = CInt(aryData(14))
                    ' Columns 15 to 18 of the sorted send row are not mapped. LimitStartDate
                    ' sits at 19.
                    .LimitStartDate = CInt(aryData(19))

                    'キャッシュ検索
                    processResultSet.Execute(messageNo)
                    'レスポンスデータ設定(2)
                    Dim processIndex As Integer = 0
                    ' Task rows are appended in the order the server returns them. A message with
                    ' no tasks leaves ProcessList as the model created it.
                    While (processResultSet.Next())

                        'データが取得できた場合
                        Dim processData As String = processResultSet.GetData(1).ToString()
                        ' A process row needs at least 13 fields, up to RevisionInfo at column 12.
                        ' A shorter row throws and ends the whole listing, not just this message.
                        aryProcessData = processData.Split(CChar(vbTab))

                        Dim processModel As New MessageProcessDataResultModel

                        With processModel
                            .MessageNo = aryProcessData(0)
                            .ProcessSeq = CInt(aryProcessData(1))
                            .ActivityType = CInt(aryProcessData(2))
                            .ActivityTypeName = aryProcessData(3)
                            .MedicalDataType = aryProcessData(4)
                            .MedicalDataTypeName = aryProcessData(5)
                            .DerivationClass = CInt(aryProcessData(6))
                            .DerivationKey = aryProcessData(7)
                            .DerivationKeyName = aryProcessData(8)
                            .ProcessFlg = CInt(aryProcessData(9))
                            .ProcessKey = aryProcessData(10)
                            .ProcessKeyName = aryProcessData(11)
                            .RevisionInfo = SetRevisionInfo(aryProcessData(12))
                        End With

                        'レスポンスデータ設定(2)
                        .ProcessList.Insert(processIndex, processModel)
                        processIndex += 1
                    End While
                    processResultSet.Close()

                    'キャッシュ検索
                    receiveResultSet.Execute(messageNo, receiveSegment)
                    'レスポンスデータ設定(3)
                    Dim receiveIndex As Integer = 0
                    ' A recipient row must have at least 16 fields to reach column 15. One short
                    ' recipient row aborts the entire listing.
                    While (receiveResultSet.Next())

                        'データが取得できた場合
                        Dim receiveData As String = receiveResultSet.GetData(1).ToString()
                        aryReceiveData = receiveData.Split(CChar(vbTab))

                        Dim receiveModel As New MessageReceiveDataResultModel

                        With receiveModel
                            ' Only the address columns 10 to 15 of each recipient row are
                            ' used. They sit at the same positions as in the unsorted receive
                            ' list.
                            .AddressId = aryReceiveData(10)
                            .AddressName = aryReceiveData(11)
                            ' AddressGroupClass is the only numeric recipient field mapped, so it
                            ' is the only recipient column whose content can make CInt throw.
                            .AddressGroupClass = CInt(aryReceiveData(12))
                            .AddressGroupClassName = aryReceiveData(13)
                            .AddressGroupId = aryReceiveData(14)
                            .AddressGroupName = aryReceiveData(15)
                        End With

                        'レスポンスデータ設定(3)
                        .ReceiveList.Insert(receiveIndex, receiveModel)
                        receiveIndex += 1
                    End While
                    receiveResultSet.Close()

                End With

                ' index was incremented before this point, so index - 1 equals the current
                ' list length and this Insert is an append.
                resultList.Insert(index - 1, resultModel)

                '一定件数を超えたら抜ける
                If (index >= 100) Then
                    ' The exit comes after the 100th row has been appended, so the list holds at
                    ' most 100 rows. If the result set would yield 250 rows, the first 100 are
                    ' returned and the rest are never read.
                    Exit While
                End If

            End While

            ' Close is reached only when the loop ends normally or by the cap. An exception skips
            ' it and leaves cleanup to the Finally.
            resultSet.Close()


        Catch ex As Exception
            ' Rows appended before the exception stay in the list. The error entry is placed in
            ' front of them at position 0, so the caller sees the error first, followed by any
            ' partial rows.
            log.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR,
                        "CmMessageModel",
                        "GetMessageSendDataListSort",
                         ex.ToString)
            ' ExceptionCheckResult builds the LoginCheckResult from the exception. This is the
            ' only list method in the file that reports a caught exception to its caller through
            ' the returned list.
            resultList.Insert(0, New MessageSendDataListResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally
            ' Every COM object made above is released here, whether or not the query
            ' succeeded.
            cache.ReleaseObject(segment)
            cache.ReleaseObject(resultSet)
            cache.ReleaseObject(processResultSet)
            cache.ReleaseObject(receiveSegment)
            cache.ReleaseObject(receiveResultSet)
        End Try
        ' This line is outside the Try. It still runs after a caught exception, because the
        ' Catch does not rethrow.
        cache.DisConnectCache(terminalId)

        ' Setting these locals to Nothing only drops the references; it calls neither Dispose nor
        ' any disconnect.
        log = Nothing
        cache = Nothing

        ' The caller gets one of three shapes: the single connection-error entry, up to 100 rows,
        ' or an error entry followed by the rows read before an exception.
        Return resultList
    End Function
#End Region

#Region "IF0012 メッセージ受信データ一覧"
    ''' <summary>
    ''' Unsorted receive list, with no paging and no 100-row cap, so every row the server
    ''' returns is read.
    ''' </summary>
    Public Function GetMessageReceiveDataList(
        ByVal terminalId As String,
        ByVal sessionId As String,
        ByVal moduleName As String,
        ByVal oneselfMode As Integer,
        ByVal dispMode As Integer,
        ByVal dispExpiration As Integer,
        ByVal dispArchived As Integer,
        ByVal dispPatientMode As Integer,
        ByVal dispPatientId As String,
        ByVal dispAdmitClass As Integer,
        ByVal dispImportance As Integer
        ) As List(Of MessageReceiveDataListResultModel)

        Dim log As WebFunction.LogFileFunction = New WebFunction.LogFileFunction()

        ' index counts rows read so far and is also the 1-based RowCount of the current row.
        Dim index As Integer = 0
        Dim resultList As New List(Of MessageReceiveDataListResultModel)
        Dim functionReturn As Boolean
        Dim cache As New WebFunction.CacheFunction
        Dim segment As CacheActiveX.Syslist = Nothing
        Dim resultSet As CacheActiveX.ResultSet = Nothing
        Dim aryData As String()

        functionReturn = cache.ConnectCache(sessionId, terminalId, True)
        ' As in the other list methods, a failed connection returns a single element that carries
        ' only LoginCheckResult. The return comes before the Try, so no disconnect is attempted.
        If (functionReturn = False) Then
            Dim resultModel As New MessageReceiveDataListResultModel

            With resultModel.LoginCheckResult
                .ErrorHandle = cache.ErrorHandle
                .ErrMsgInfo = cache.ErrorMessageInfo
            End With
            'レスポンスデータ設定(1)
            resultList.Insert(index, resultModel)
            Return resultList
        End If

        Try

            'セグメント情報取得
            segment = New CacheActiveX.Syslist
            ' Seven filter values go in a fixed order. dispImportance is an Integer here and is
            ' sent as its decimal text, while the send list takes it as a string.
            With segment
                .Add(dispMode.ToString)
                .Add(dispExpiration.ToString)
                .Add(dispArchived.ToString)
                .Add(dispPatientMode.ToString)
                .Add(dispPatientId)
                .Add(dispAdmitClass.ToString)
                .Add(dispImportance.ToString)
            End With

            'リストセット生成
            If oneselfMode = 1 Then

                ' oneselfMode chooses the server query. Exactly 1 uses GetData, and any other
                ' value, such as 0 or 2, uses GetDataByPatient. Both get the same Execute
                ' arguments, so only the query name differs.
                resultSet = CType(cache.Factory.ResultSet("Cm.MessageReceiveData", "GetData"), CacheActiveX.ResultSet)
                'キャッシュ検索
                resultSet.Execute(sessionId, moduleName, segment)
            Else

                resultSet = CType(cache.Factory.ResultSet("Cm.MessageReceiveData", "GetDataByPatient"), CacheActiveX.ResultSet)
                'キャッシュ検索
                resultSet.Execute(sessionId, moduleName, segment)

            End If

            ' There is no cap and no startRow, so the loop reads until the result set is
            ' exhausted. A large result gives an equally large list.
            While (resultSet.Next())

                'データが取得できた場合
                Dim data As String = resultSet.GetData(1).ToString()
                ' A row needs at least 26 fields, up to LimitStartDate at column 25. A shorter
                ' row, or a non-numeric value in any CInt column, throws and ends the loop.
                aryData = data.Split(CChar(vbTab))
                index += 1


                'レスポンスデータ設定(2)
                Dim resultModel As New MessageReceiveDataListResultModel

                With resultModel
                    ' Unlike the sorted variant, RowCount here is the 1-based local position.
                    ' For example, the third row read gets 3.
                    .RowCount = index
                    .MessageNo = aryData(0)
                    .PatientId = aryData(1)
                    .PatientName = aryData(2)
                    .Importance = CInt(aryData(3))
                    .ImportanceName = aryData(4)
                    .Subject = aryData(5)
                    .BodyText = aryData(6)
                    .LimitDate = CInt(aryData(7))
                    .ReadRequestFlg = CInt(aryData(8))
                    .CreationInfo = SetRevisionInfo(aryData(9))
                    .AddressId = aryData(10)
                    .AddressName = aryData(11)
                    .AddressGroupClass = CInt(aryData(12))
                    .AddressGroupClassName = aryData(13)
                    .AddressGroupId = aryData(14)
                    .AddressGroupName = aryData(15)
                    .ReadFlg = CInt(aryData(16))
                    .ReadInfo = SetRevisionInfo(aryData(17))
                    .ArchiveFlg = CInt(aryData(18))
                    .ArchiveInfo = SetRevisionInfo(aryData(19))
                    .ReplyFlg = CInt(aryData(20))
                    .ForwardFlg = CInt(aryData(21))
                    .ForwardSourceMessageNo = aryData(22)
                    .ProcessCount = CInt(aryData(23))
                    .ExistUnprocessed = CInt(aryData(24))
                    ' Column positions here sit one lower than in
                    ' GetMessageReceiveDataListSort, because the sorted row starts with a row
                    ' count in column 0.
                    .LimitStartDate = CInt(aryData(25))

                End With

                ' Inserting at index - 1 appends, because index was already advanced for this row.
                resultList.Insert(index - 1, resultModel)

            End While

            resultSet.Close()

        Catch ex As Exception

            ' The error is only logged. The caller receives whatever rows were appended before the
            ' failure, with no error entry, so a failure part way through looks like a shorter
            ' result.
            log.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR,
                    "CmMessageModel",
                    "GetMessageReceiveDataList",
                     ex.ToString)

        Finally
            cache.ReleaseObject(segment)
            cache.ReleaseObject(resultSet)
        End Try

        cache.DisConnectCache(terminalId)

        log = Nothing
        cache = Nothing

        Return resultList
    End Function
#End Region

#Region "IF0106 メッセージ受信データ一覧（ソートあり）"
    ''' <summary>
    ''' Sorted, paged receive list. It reads up to 100 rows from startRow and attaches each
    ''' message's processing tasks, but not its recipients.
    ''' </summary>
    Public Function GetMessageReceiveDataListSort(
        ByVal terminalId As String,
        ByVal sessionId As String,
        ByVal moduleName As String,
        ByVal startRow As Integer,
        ByVal oneselfMode As Integer,
        ByVal dispMode As Integer,
        ByVal dispExpiration As Integer,
        ByVal dispArchived As Integer,
        ByVal dispPatientMode As Integer,
        ByVal dispPatientId As String,
        ByVal dispAdmitClass As Integer,
        ByVal dispImportance As Integer,
        ByVal sortMode As Integer,
        ByVal sortId As String,
        ByVal sortType As Integer
        ) As List(Of MessageReceiveDataListResultModel)

        Dim log As WebFunction.LogFileFunction = New WebFunction.LogFileFunction()

        Dim index As Integer = 0
        Dim resultList As New List(Of MessageReceiveDataListResultModel)
        Dim functionReturn As Boolean
        Dim cache As New WebFunction.CacheFunction
        Dim segment As CacheActiveX.Syslist = Nothing
        Dim resultSet As CacheActiveX.ResultSet = Nothing
        Dim processResultSet As CacheActiveX.ResultSet = Nothing
        Dim aryData As String()
        Dim aryProcessData As String()
        Dim messageNo As String

        ' This holds the inverted self flag computed below. It is sent as its own Execute argument
        ' rather than inside segment.
        Dim oneselfMode2 As Integer

        functionReturn = cache.ConnectCache(sessionId, terminalId, True)
        If (functionReturn = False) Then
            Dim resultModel As New MessageReceiveDataListResultModel

            With resultModel.LoginCheckResult
                .ErrorHandle = cache.ErrorHandle
                .ErrMsgInfo = cache.ErrorMessageInfo
            End With
            'レスポンスデータ設定(1)
            resultList.Insert(index, resultModel)
            Return resultList
        End If

        Try
            'セグメント情報取得
            segment = New CacheActiveX.Syslist
            ' The same seven filters as the unsorted receive list come first, followed by the
            ' three sort values, ten positions in all.
            With segment
                .Add(dispMode.ToString)
                .Add(dispExpiration.ToString)
                .Add(dispArchived.ToString)
                .Add(dispPatientMode.ToString)
                .Add(dispPatientId)
                .Add(dispAdmitClass.ToString)
                .Add(dispImportance.ToString)
                .Add(sortMode.ToString)
                .Add(sortId)
                .Add(sortType.ToString)
            End With
            ' The flag passed to the server reverses oneselfMode. A value of 1 becomes 0, and
            ' any other value (0, 2, -1) becomes 1.
            oneselfMode2 = 0
            If oneselfMode <> 1 Then
                oneselfMode2 = 1
            End If
            'リストセット生成
            resultSet = CType(cache.Factory.ResultSet("Cm.MessageReceiveData", "GetSortData"), CacheActiveX.ResultSet)
            ' Only the process-task query is prepared. No per-message recipient query is made,
            ' because the address fields come from the row itself at columns 11 to 16.
            processResultSet = CType(cache.Factory.ResultSet("Cm.MessageProcessData", "GetData"), CacheActiveX.ResultSet)
            'キャッシュ検索
            resultSet.Execute(sessionId, moduleName, startRow, oneselfMode2, segment)

            ' At most 100 rows are read. The outer result set stays open while the process query
            ' runs for each message.
            While (resultSet.Next())

                'データが取得できた場合
                Dim data As String = resultSet.GetData(1).ToString()
                aryData = data.Split(CChar(vbTab))
                ' messageNo comes from column 1, just after the row count at column 0, and keys
                ' the process query for this message.
                messageNo = aryData(1)
                index += 1

                'レスポンスデータ設定(2)
                Dim resultModel As New MessageReceiveDataListResultModel

                With resultModel
                    ' As in the sorted send list, RowCount is read from column 0 of the server
                    ' row, not taken from index.
                    .RowCount = CInt(aryData(0))
                    .MessageNo = aryData(1)
                    .PatientId = aryData(2)
                    .PatientName = aryData(3)
                    .Importance = CInt(aryData(4))
                    .ImportanceName = aryData(5)
                    .Subject = aryData(6)
                    .BodyText = aryData(7)
                    .LimitDate = CInt(aryData(8))
                    .ReadRequestFlg = CInt(aryData(9))
                    .CreationInfo = SetRevisionInfo(aryData(10))
                    .AddressId = aryData(11)
                    .AddressName = aryData(12)
                    .AddressGroupClass = CInt(aryData(13))
                    .AddressGroupClassName = aryData(14)
                    .AddressGroupId = aryData(15)
                    .AddressGroupName = aryData(16)
                    .ReadFlg = CInt(aryData(17))
                    .ReadInfo = SetRevisionInfo(aryData(18))
                    .ArchiveFlg = CInt(aryData(19))
                    .ArchiveInfo = SetRevisionInfo(aryData(20))
                    .ReplyFlg = CInt(aryData(21))
                    .ForwardFlg = CInt(aryData(22))
                    .ForwardSourceMessageNo = aryData(23)
                    .ProcessCount = CInt(aryData(24))
                    .ExistUnprocessed = CInt(aryData(25))
                    ' Columns 26 to 32 of the sorted receive row are not mapped.
                    ' LimitStartDate sits at 33.
                    .LimitStartDate = CInt(aryData(33))

                    'キャッシュ検索
                    processResultSet.Execute(messageNo)
                    'レスポンスデータ設定(2) 
                    Dim processIndex As Integer = 0
                    ' This uses the same process-row layout and 13-field requirement as the other
                    ' process loops. Tasks are appended in server order.
                    While (processResultSet.Next())

                        'データが取得できた場合
                        Dim processData As String = processResultSet.GetData(1).ToString()
                        aryProcessData = processData.Split(CChar(vbTab))

                        Dim processModel As New MessageProcessDataResultModel

                        With processModel
                            .MessageNo = aryProcessData(0)
                            .ProcessSeq = CInt(aryProcessData(1))
                            .ActivityType = CInt(aryProcessData(2))
                            .ActivityTypeName = aryProcessData(3)
                            .MedicalDataType = aryProcessData(4)
                            .MedicalDataTypeName = aryProcessData(5)
                            .DerivationClass = CInt(aryProcessData(6))
                            .DerivationKey = aryProcessData(7)
                            .DerivationKeyName = aryProcessData(8)
                            .ProcessFlg = CInt(aryProcessData(9))
                            .ProcessKey = aryProcessData(10)
                            .ProcessKeyName = aryProcessData(11)
                            .RevisionInfo = SetRevisionInfo(aryProcessData(12))

                        End With

                        'レスポンスデータ設定(2)
                        .ProcessList.Insert(processIndex, processModel)
                        processIndex += 1
                    End While
                    processResultSet.Close()
                End With

                ' The message is appended only after its task list is filled. A failure inside the
                ' process loop therefore drops this message entirely, while the messages appended
                ' earlier are kept.
                resultList.Insert(index - 1, resultModel)

                '一定件数を超えたら抜ける
                If (index >= 100) Then
                    ' As in the send list, the cap is checked after appending, which gives at most
                    ' 100 rows.
                    Exit While
                End If

            End While

            resultSet.Close()

        Catch ex As Exception

            ' Unlike the sorted send list, no error entry is added here. The caller receives the
            ' rows appended before the failure, possibly none.
            log.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR,
                    "CmMessageModel",
                    "GetMessageReceiveDataListSort",
                     ex.ToString)

        Finally
            cache.ReleaseObject(segment)
            cache.ReleaseObject(resultSet)
            cache.ReleaseObject(processResultSet)
        End Try

        cache.DisConnectCache(terminalId)

        log = Nothing
        cache = Nothing

        Return resultList
    End Function
#End Region

#Region "IF0013 プロセス化データ一覧"
    ''' <summary>
    ''' Lists every processing task of one message, with no row cap. A messageNo with no tasks
    ''' yields an empty list.
    ''' </summary>
    Public Function GetMessageProcessDataList(
        ByVal terminalId As String,
        ByVal sessionId As String,
        ByVal messageNo As String
        ) As List(Of MessageProcessDataResultModel)

        Dim log As WebFunction.LogFileFunction = New WebFunction.LogFileFunction()

        ' index counts the tasks read and gives each one its append position.
        Dim index As Integer = 0
        Dim resultList As New List(Of MessageProcessDataResultModel)
        Dim functionReturn As Boolean
        Dim cache As New WebFunction.CacheFunction
        Dim resultSet As CacheActiveX.ResultSet = Nothing
        Dim aryData As String()

        functionReturn = cache.ConnectCache(sessionId, terminalId, True)
        ' On connection failure the lone entry is a MessageProcessDataResultModel whose task
        ' fields keep their defaults. Callers must check LoginCheckResult before treating it as a
        ' task.
        If (functionReturn = False) Then
            Dim resultModel As New MessageProcessDataResultModel

            With resultModel.LoginCheckResult
                .ErrorHandle = cache.ErrorHandle
                .ErrMsgInfo = cache.ErrorMessageInfo
            End With
            'レスポンスデータ設定(1)
            resultList.Insert(index, resultModel)
            Return resultList
        End If

        Try
            'リストセット生成
            resultSet = CType(cache.Factory.ResultSet("Cm.MessageProcessData", "GetData"), CacheActiveX.ResultSet)
            'キャッシュ検索
            resultSet.Execute(messageNo)

            ' All tasks for messageNo are read with no cap. No rows leaves resultList empty, which
            ' is also what an exception before the first row produces.
            While (resultSet.Next())

                'データが取得できた場合
                Dim data As String = resultSet.GetData(1).ToString()
                ' This column mapping matches the inner process-task loops of both sorted
                ' lists. All three must stay in step with the server row layout.
                aryData = data.Split(CChar(vbTab))
                index += 1


                'レスポンスデータ設定(2)
                Dim resultModel As New MessageProcessDataResultModel

                With resultModel
                    .MessageNo = aryData(0)
                    .ProcessSeq = CInt(aryData(1))
                    .ActivityType = CInt(aryData(2))
                    .ActivityTypeName = aryData(3)
                    .MedicalDataType = aryData(4)
                    .MedicalDataTypeName = aryData(5)
                    .DerivationClass = CInt(aryData(6))
                    .DerivationKey = aryData(7)
                    .DerivationKeyName = aryData(8)
                    .ProcessFlg = CInt(aryData(9))
                    .ProcessKey = aryData(10)
                    .ProcessKeyName = aryData(11)
                    .RevisionInfo = SetRevisionInfo(aryData(12))

                End With

                ' Inserting at index - 1 appends, since index already counts this row.
                resultList.Insert(index - 1, resultModel)

            End While

            resultSet.Close()

        Catch ex As Exception

            ' The error is only logged. A failure after some rows returns those rows with no error
            ' marker.
            log.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR,
                    "CmMessageModel",
                    "GetMessageProcessDataList",
                     ex.ToString)

        Finally
            cache.ReleaseObject(resultSet)
        End Try

        cache.DisConnectCache(terminalId)

        log = Nothing
        cache = Nothing

        Return resultList
    End Function
#End Region

#Region "IF1410 メッセージスタンプデータ登録・更新"
    ''' <summary>
    ''' Saves a message template. It returns a non-empty string on success. It returns an empty
    ''' string on connection failure, on rollback and on any exception, so callers can only test
    ''' for emptiness.
    ''' </summary>
    Public Function SetMessageStampData(
        ByVal terminalId As String,
        ByVal sessionId As String,
        ByVal stampId As String,
        ByVal importance As Integer,
        ByVal subject As String,
        ByVal bodyText As String,
        ByVal relativeDateCode As String,
        ByVal relativeDate As Integer,
        ByVal readRequestFlg As Integer,
        ByVal processInfo As String,
        ByVal stampCategory As String,
        ByVal parentId As String,
        ByVal stampManageName As String,
        ByVal detailName As String
        ) As String

        ' cache is created before the connection test, but log is created only after the test
        ' succeeds, because the failure path returns without logging.
        Dim cache As WebFunction.CacheFunction = New WebFunction.CacheFunction()
        Dim log As WebFunction.LogFileFunction
        ' errNo starts empty, so every path that never receives a value from SetData returns the
        ' empty string.
        Dim errNo As String = String.Empty
        Dim segment As CacheActiveX.Syslist = Nothing
        Dim manageSegment As CacheActiveX.Syslist = Nothing
        Dim stampData As Object = Nothing

        Dim functionReturn As Boolean = cache.ConnectCache(sessionId, terminalId, True)
        ' A failed connection returns the empty string without logging or opening a
        ' transaction. The caller cannot tell this apart from a rolled-back save.
        If (functionReturn = False) Then
            'キャッシュに接続出来ない場合は処理を終了する
            Return errNo
        End If

        log = New WebFunction.LogFileFunction

        ' The transaction starts inside the Try, so an exception from any later step reaches the
        ' rollback in the Catch.
        Try
            'トランザクション開始
            cache.Factory.TransactionStart()

            'マスター情報取得
            segment = New CacheActiveX.Syslist
            ' Eight stamp fields go in positional order: id, importance, subject, body, relative
            ' date code, relative date, read-request flag and process info. The Integer values are
            ' sent as their decimal text.
            With segment
                .Add(stampId)
                .Add(importance.ToString)
                .Add(subject)
                .Add(bodyText)
                .Add(relativeDateCode)
                .Add(relativeDate.ToString)
                .Add(readRequestFlg.ToString)
                .Add(processInfo)
            End With
            manageSegment = New CacheActiveX.Syslist
            ' The management values travel in a separate four-value list: category, parent id,
            ' manage name and detail name. SetData receives this list next to segment.
            With manageSegment
                .Add(stampCategory)
                .Add(parentId)
                .Add(stampManageName)
                .Add(detailName)
            End With


            ' stampData is typed Object, so SetData is bound late at run time and its argument
            ' list is not checked at compile time.
            stampData = cache.Factory.Static("St.MessageStampData")

            ' If SetData returns Nothing, errNo.Length below throws a NullReferenceException. That
            ' leads to the Catch, so the result is a rollback, a log entry and an empty return.
            errNo = stampData.SetData(sessionId, segment, manageSegment)


            ' A non-empty result from SetData is treated as success and committed. An empty
            ' one is rolled back.
            If (errNo.Length > 0) Then
                'コミット処理
                cache.Factory.TransactionCommit()
            Else
                ' Commit or rollback ends the transaction on every path that does not throw, so no
                ' transaction is left open when DisConnectCache runs.
                cache.Factory.TransactionRollBack()
            End If

        Catch ex As Exception
            ' The Catch rolls back whichever step threw, including an exception raised by
            ' TransactionCommit itself.
            cache.Factory.TransactionRollBack()

            log.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR,
                        "CmMessageModel",
                        "SetMessageStampData",
                         ex.ToString)
            ' Cleared so that an exception raised after SetData returned a value still reports
            ' failure to the caller.
            errNo = String.Empty
        Finally
            cache.ReleaseObject(segment)
            cache.ReleaseObject(manageSegment)
            ' stampData is released as a plain Object. It is still Nothing if Static threw, and
            ' the two lists are still Nothing if their creation failed.
            cache.ReleaseObject(stampData)
        End Try

        ' The disconnect runs after a commit, a rollback or an exception alike. Only the
        ' connection-failure path skips it.
        cache.DisConnectCache(terminalId)

        log = Nothing
        cache = Nothing

        ' The SetData value is returned only when the commit completed. Every other path returns
        ' the empty string.
        Return errNo
    End Function

#End Region


End Class
