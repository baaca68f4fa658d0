' This partial class reads and writes message-stamp, process-state, relative-date, layout and
' address-group records held in a cache store reached through CacheFunction. Each public method
' works the same way: it connects with the session and terminal ids, obtains a class object or
' result set from cache.Factory by class name, makes one call, releases the object in Finally,
' then disconnects. Writers run that call inside a transaction that is committed only on
' CommonConst.Result.OK and rolled back otherwise. Readers split tab-separated replies into result
' models by fixed field position. Failures inside the Try blocks are logged at DEBUG level and
' reported through return values or LoginCheckResult instead of being rethrown.
Option Explicit On

Imports WebFunction

Partial Public Class CmMessageModel

    ''' <summary>
    ''' POSTメッセージ処理状態管理マスタ設定
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="stampId"></param>
    ''' <param name="processSeq"></param>
    ''' <param name="activityType"></param>
    ''' <param name="medicalDataType"></param>
    ''' <param name="derivationClass"></param>
    ''' <param name="derivationKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetMessageProcessStampData(ByVal terminalId As String, ByVal sessionId As String, ByVal stampId As String, _
                                     ByVal processSeq As Integer, ByVal activityType As Integer, ByVal medicalDataType As String, _
                                        ByVal derivationClass As Integer, ByVal derivationKey As String) As Integer
        Dim result As Integer = CommonConst.Result.OK
        Dim cache As New CacheFunction

        ' A failed connect returns NG at once, so no transaction is opened and DisConnectCache is
        ' not called on this path.
        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            result = CommonConst.Result.NG
            Return result
        End If

        Dim cacheData As Object
        Dim log As New LogFileFunction
        Dim cacheList As CacheActiveX.Syslist

        Try

            ' The transaction is opened before the list is built, so SetData and the commit or
            ' rollback that follows form one unit.
            cache.Factory.TransactionStart()


            cacheList = New CacheActiveX.Syslist

            ' The list is positional: stampId, processSeq, activityType, medicalDataType,
            ' derivationClass, derivationKey, in that order. The numbers are sent as text, so a
            ' processSeq of 3 is added as "3".
            cacheList.Add(stampId)
            cacheList.Add(processSeq.ToString)
            cacheList.Add(activityType.ToString)
            cacheList.Add(medicalDataType)
            cacheList.Add(derivationClass.ToString)
            cacheList.Add(derivationKey)

            cacheData = cache.Factory.Static("St.MessageProcessStampData")

            ' Whatever code SetData returns becomes the method's result. A non-OK value rolls back
            ' and reaches the caller unchanged, not converted to NG.
            result = cacheData.SetData(sessionId, cacheList)

            If result = CommonConst.Result.OK Then
                cache.Factory.TransactionCommit()
            Else
                cache.Factory.TransactionRollBack()
            End If

        Catch ex As Exception
            ' Any exception raised after connecting, including one from TransactionStart or
            ' SetData, ends here: it rolls back and forces NG.
            cache.Factory.TransactionRollBack()
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "SetMessageProcessStampData", ex.ToString)
            result = CommonConst.Result.NG
        Finally
            ' The Finally block releases both cache objects on the success path and the exception
            ' path alike.
            cache.ReleaseObject(cacheList)
            cache.ReleaseObject(cacheData)
        End Try

        ' Disconnect comes after the Try, so it runs whether the call committed, rolled back or
        ' was caught.
        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return result
    End Function

    ''' <summary>
    ''' 配信スタンプ管理マスタ削除
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="stampId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteMessageStampData(ByVal terminalId As String, ByVal sessionId As String, ByVal stampId As String) As Integer
        Dim result As Integer = CommonConst.Result.OK
        Dim cache As New CacheFunction

        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            result = CommonConst.Result.NG
            Return result
        End If

        Dim cacheData As Object
        Dim log As New LogFileFunction

        Try

            cache.Factory.TransactionStart()

            cacheData = cache.Factory.Static("St.MessageStampData")

            ' The delete is keyed by stampId alone. DeleteAddressGroup, by contrast, also passes
            ' sessionId.
            result = cacheData.DeleteData(stampId)

            If result = CommonConst.Result.OK Then
                cache.Factory.TransactionCommit()
            Else
                cache.Factory.TransactionRollBack()
            End If

        Catch ex As Exception
            cache.Factory.TransactionRollBack()
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "DeleteMessageStampData", ex.ToString)
            result = CommonConst.Result.NG
        Finally
            cache.ReleaseObject(cacheData)
        End Try

        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return result
    End Function

    ''' <summary>
    ''' POSTメッセージ処理状態管理マスタ削除
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="stampId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteMessageProcessStampData(ByVal terminalId As String, ByVal sessionId As String, ByVal stampId As String) As Integer
        Dim result As Integer = CommonConst.Result.OK
        Dim cache As New CacheFunction

        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            result = CommonConst.Result.NG
            Return result
        End If

        Dim cacheData As Object
        Dim log As New LogFileFunction

        Try

            cache.Factory.TransactionStart()

            cacheData = cache.Factory.Static("St.MessageProcessStampData")

            ' This deletes from the same class that SetMessageProcessStampData writes to, but only
            ' stampId is given, with no processSeq.
            result = cacheData.DeleteData(stampId)

            If result = CommonConst.Result.OK Then
                cache.Factory.TransactionCommit()
            Else
                cache.Factory.TransactionRollBack()
            End If

        Catch ex As Exception
            cache.Factory.TransactionRollBack()
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "DeleteMessageProcessStampData", ex.ToString)
            result = CommonConst.Result.NG
        Finally
            cache.ReleaseObject(cacheData)
        End Try

        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return result
    End Function

    ''' <summary>
    ''' 対象データ取得（配信スタンプ管理）
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="stampId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTargetMessageStampData(ByVal terminalId As String, ByVal sessionId As String, ByVal stampId As String) As MessageStampDataResultModel
        Dim result As New MessageStampDataResultModel
        Dim cache As New CacheFunction
        Dim loginCheckResult As LoginCheckResultModel

        ' On connect failure, the cache's error handle and message are written into the result's
        ' LoginCheckResult. Every data field of the model stays at its default.
        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            loginCheckResult = result.LoginCheckResult
            loginCheckResult.ErrorHandle = cache.ErrorHandle
            loginCheckResult.ErrMsgInfo = cache.ErrorMessageInfo
            loginCheckResult = Nothing
            Return result
        End If

        Dim cacheData As Object
        Dim log As New LogFileFunction
        Dim resultSetData As String

        Try

            cacheData = cache.Factory.Static("St.MessageStampData")
            ' The reply is one tab-separated string with fields 0 to 9. With fewer fields, the
            ' first missing index throws, and the catch logs it and sets ErrorHandle 99. Fields
            ' assigned before that point stay set. For example, a 9-field reply fills StampId
            ' through ReadRequestFlg and leaves RevisionInfo at its default.
            resultSetData = cacheData.GetTargetData(stampId)

            With result
                ' Each field splits the reply string again, so one reply is split ten times. Field
                ' 9 is not stored raw but passed through SetRevisionInfo.
                .StampId = resultSetData.Split(vbTab)(0)
                .StampName = resultSetData.Split(vbTab)(1)
                .Importance = resultSetData.Split(vbTab)(2)
                .ImportanceName = resultSetData.Split(vbTab)(3)
                .Subject = resultSetData.Split(vbTab)(4)
                .BodyText = resultSetData.Split(vbTab)(5)
                .RelativeDateCode = resultSetData.Split(vbTab)(6)
                .RelativeDate = resultSetData.Split(vbTab)(7)
                .ReadRequestFlg = resultSetData.Split(vbTab)(8)
                .RevisionInfo = SetRevisionInfo(resultSetData.Split(vbTab)(9))
            End With


        Catch ex As Exception
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "GetTargetMessageStampData", ex.ToString)
            ' ExceptionCheckResult replaces the whole LoginCheckResult, so the caller sees the
            ' error alongside any fields already filled.
            result.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)
        Finally
            cache.ReleaseObject(cacheData)
        End Try

        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return result
    End Function

    ''' <summary>
    ''' 対象データ取得（POSTメッセージ処理状態管理）
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <param name="stampId"></param>
    ''' <param name="processSeq"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTargetMessageProcessStampData(ByVal terminalId As String, ByVal sessionId As String, ByVal stampId As String, ByVal processSeq As Integer) As MessageProcessStampDataResultModel
        Dim result As New MessageProcessStampDataResultModel
        Dim cache As New CacheFunction
        Dim loginCheckResult As LoginCheckResultModel

        ' A connection failure is reported the same way as in GetTargetMessageStampData: only
        ' LoginCheckResult carries the error.
        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            loginCheckResult = result.LoginCheckResult
            loginCheckResult.ErrorHandle = cache.ErrorHandle
            loginCheckResult.ErrMsgInfo = cache.ErrorMessageInfo
            loginCheckResult = Nothing
            Return result
        End If

        Dim cacheData As Object
        Dim log As New LogFileFunction
        Dim resultSetData As String

        Try

            cacheData = cache.Factory.Static("St.MessageProcessStampData")
            ' This record is looked up by both stampId and processSeq. The layout is the ten-field
            ' one used by GetMessageProcessStampDataList.
            resultSetData = cacheData.GetTargetData(stampId, processSeq)

            With result
                .StampId = resultSetData.Split(vbTab)(0)
                .ProcessSeq = resultSetData.Split(vbTab)(1)
                .ActivityType = resultSetData.Split(vbTab)(2)
                .ActivityTypeName = resultSetData.Split(vbTab)(3)
                .MedicalDataType = resultSetData.Split(vbTab)(4)
                .MedicalDataTypeName = resultSetData.Split(vbTab)(5)
                .DerivationClass = resultSetData.Split(vbTab)(6)
                .DerivationKey = resultSetData.Split(vbTab)(7)
                .DerivationKeyName = resultSetData.Split(vbTab)(8)
                .RevisionInfo = SetRevisionInfo(resultSetData.Split(vbTab)(9))
            End With


        Catch ex As Exception
            ' This catch only logs. LoginCheckResult is left untouched, so a short or failed reply
            ' returns a model with whatever fields were set before the failure and no error
            ' marker.
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "GetTargetMessageProcessStampData", ex.ToString)
        Finally
            cache.ReleaseObject(cacheData)
        End Try

        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return result
    End Function

    ''' <summary>
    ''' POSTメッセージ処理状態管理一覧を取得します
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="stampId">配信ID</param>
    ''' <returns>POSTメッセージ処理状態管理の一覧</returns>
    ''' <remarks></remarks>
    Public Function GetMessageProcessStampDataList(ByVal terminalId As String, ByVal sessionId As String, ByVal stampId As String) As List(Of MessageProcessStampDataResultModel)
        Dim log As LogFileFunction = New LogFileFunction
        Dim resultSet As CacheActiveX.ResultSet    '照会クラス
        Dim resultData As MessageProcessStampDataResultModel
        Dim resultList As List(Of MessageProcessStampDataResultModel)
        Dim index As Integer = 0
        resultList = New List(Of MessageProcessStampDataResultModel)

        'キャッシュ接続
        Dim cache As New CacheFunction
        ' Here index is still 0, so the single error model becomes element 0 of an otherwise empty
        ' list.
        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            resultData = New MessageProcessStampDataResultModel
            With resultData.LoginCheckResult
                .ErrorHandle = cache.ErrorHandle
                .ErrMsgInfo = cache.ErrorMessageInfo
            End With
            resultList.Insert(index, resultData)
            Return resultList
        End If

        Try
            '照会クラス生成
            resultSet = cache.Factory.ResultSet("St.MessageProcessStampData", "GetData")
            ' Only rows for the given stampId are returned by this query.
            resultSet.Execute(stampId)

            Dim resultDataSet As String()

            '照会結果取得
            While resultSet.Next = True
                'TABで区切られた結果を配列に詰める
                resultDataSet = resultSet.GetData(1).ToString.Split(vbTab)
                ' Incrementing before the insert makes index - 1 equal the current count, so each
                ' row is appended in read order. The first row goes in at 0, the second at 1, and
                ' so on.
                index += 1
                resultData = New MessageProcessStampDataResultModel
                With resultData
                    .StampId = resultDataSet(0)
                    .ProcessSeq = resultDataSet(1)
                    .ActivityType = resultDataSet(2)
                    .ActivityTypeName = resultDataSet(3)
                    .MedicalDataType = resultDataSet(4)
                    .MedicalDataTypeName = resultDataSet(5)
                    .DerivationClass = resultDataSet(6)
                    .DerivationKey = resultDataSet(7)
                    .DerivationKeyName = resultDataSet(8)
                    ' Each row has the same ten-field layout as GetTargetMessageProcessStampData,
                    ' with field 9 passed through SetRevisionInfo.
                    .RevisionInfo = SetRevisionInfo(resultDataSet(9))
                End With
                resultList.Insert(index - 1, resultData)
            End While
            ' Close is reached only when the loop finishes. After an exception, only the Finally
            ' release runs, and the rows read so far are returned after the error.
            resultSet.Close()

        Catch ex As Exception
            ' A failure partway through returns the rows already added after an error element,
            ' as the connection failure above returns one.
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "GetMessageProcessStampDataList", ex.ToString)
            resultList.Insert(0, New MessageProcessStampDataResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally
            ' The result set is released whether the loop finished or an exception cut it short.
            cache.ReleaseObject(resultSet)
        End Try

        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return resultList
    End Function

    ''' <summary>
    ''' 相対日付一覧を取得します
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <returns>相対日付一覧</returns>
    ''' <remarks></remarks>
    Public Function GetRelativeDateList(ByVal terminalId As String, ByVal sessionId As String) As List(Of RelativeDateResultModel)
        Dim log As LogFileFunction = New LogFileFunction
        Dim resultSet As CacheActiveX.ResultSet    '照会クラス
        Dim resultData As RelativeDateResultModel
        Dim resultList As List(Of RelativeDateResultModel)
        Dim index As Integer = 0
        resultList = New List(Of RelativeDateResultModel)

        'キャッシュ接続
        Dim cache As New CacheFunction
        ' A connection failure yields a one-element list whose only model carries the cache error
        ' in LoginCheckResult.
        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            resultData = New RelativeDateResultModel
            With resultData.LoginCheckResult
                .ErrorHandle = cache.ErrorHandle
                .ErrMsgInfo = cache.ErrorMessageInfo
            End With
            resultList.Insert(index, resultData)
            Return resultList
        End If

        Try
            '照会クラス生成
            resultSet = cache.Factory.ResultSet("MstC.RelativeDate", "GetData")
            ' Execute is called with no argument, so the query covers the whole relative-date
            ' class rather than a filtered subset.
            resultSet.Execute()

            Dim resultDataSet As String()

            '照会結果取得
            While resultSet.Next = True
                'TABで区切られた結果を配列に詰める
                resultDataSet = resultSet.GetData(1).ToString.Split(vbTab)
                ' The same append pattern as GetMessageProcessStampDataList: insert at index - 1
                ' after incrementing keeps rows in read order.
                index += 1
                resultData = New RelativeDateResultModel
                With resultData
                    ' Only fields 0 to 3 are read. Any extra tab-separated fields in a row are
                    ' ignored, and a row with fewer than four throws.
                    .RelativeDateCode = resultDataSet(0)
                    .RelativeDateName = resultDataSet(1)
                    .CalculatedClass = resultDataSet(2)
                    .AddValue = resultDataSet(3)
                End With
                resultList.Insert(index - 1, resultData)
            End While
            resultSet.Close()

        Catch ex As Exception
            ' This catch logs only and adds no error element. A failure returns the rows read so
            ' far, and a failure on the first row returns an empty list, the same as a query with
            ' no rows.
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "GetRelativeDateList", ex.ToString)
        Finally
            cache.ReleaseObject(resultSet)
        End Try

        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return resultList
    End Function

    ''' <summary>
    ''' 相対日付名称を取得します
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="relativeDateCode">相対日付コード</param>
    ''' <param name="relativeDate">相対日付</param>
    ''' <returns>相対日付名称</returns>
    ''' <remarks></remarks>
    Public Function GetRelativeDateName(ByVal terminalId As String, ByVal sessionId As String, ByVal relativeDateCode As String, ByVal relativeDate As Integer) As String
        Dim result As String = String.Empty
        Dim cache As New CacheFunction
        ' A failed connect and a caught exception both return String.Empty, so an empty name does
        ' not tell the caller which happened.
        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            result = String.Empty
            Return result
        End If

        Dim log As New LogFileFunction
        Dim cacheData As Object

        Try
            cacheData = cache.Factory.Static("MstC.RelativeDate")

            ' The name is produced by the cache class from the code and the integer relative date.
            ' This method passes both through without checking them.
            result = cacheData.GetRelativeDateName(relativeDateCode, relativeDate)

        Catch ex As Exception
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "GetRelativeDateName", ex.ToString)
            result = String.Empty
        Finally
            cache.ReleaseObject(cacheData)
        End Try

        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return result
    End Function

    ''' <summary>
    ''' 一覧表示先の名称を取得します（画面レイアウト "DispInfo"/"Destination" の名称）
    ''' </summary>
    ''' <param name="terminalId">端末ID</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <param name="moduleName">モジュール名</param>
    ''' <returns>表示先名称</returns>
    Public Function GetDestinationName(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String) As String
        Dim result As String = String.Empty
        Dim cache As New CacheFunction
        ' A failed connect returns the empty result before the key lists are built.
        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            Return result
        End If

        Dim log As New LogFileFunction
        ' cacheData starts as Nothing so the Finally release has a defined value even if the Try
        ' fails before Static returns.
        Dim cacheData As Object = Nothing
        Dim layoutKey As New CacheActiveX.Syslist
        Dim layoutData As New CacheActiveX.Syslist

        Try
            ' The four-item key is moduleName, the integer 0, "DispInfo" and "Destination", added
            ' in that order. The 0 is added as a number, not as text.
            layoutKey.Add(moduleName)
            layoutKey.Add(0)
            layoutKey.Add("DispInfo")
            layoutKey.Add("Destination")
            cacheData = cache.Factory.Static("Cm.Layout")
            ' A return of 1 fills layoutData; item 1 is the layout name.
            If cacheData.GetData(sessionId, layoutKey, layoutData) = 1 Then
                ' Any GetData return other than 1 skips this line and leaves the result as
                ' String.Empty.
                result = CStr(layoutData(1))
            End If

        Catch ex As Exception
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "GetDestinationName", ex.ToString)
            result = String.Empty
        Finally
            cache.ReleaseObject(cacheData)
        End Try

        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return result
    End Function

#Region "対象者グループ（アドレス帳グループ）"

    ''' <summary>
    ''' 対象者グループ（アドレス帳グループ・配信ID）マスタ設定
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="addressGroupId"></param>
    ''' <param name="addressGroupName"></param>
    ''' <param name="addressGroupClass"></param>
    ''' <param name="detailInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetAddressGroup(ByVal terminalId As String, ByVal sessionId As String, ByVal addressGroupId As String, ByVal addressGroupName As String, _
                                     ByVal addressGroupClass As Integer, ByVal dispNo As String, ByVal detailInfo As String) As Integer
        ' SetAddressGroup follows the same connect, transaction, commit-on-OK pattern as
        ' SetMessageProcessStampData.
        Dim result As Integer = CommonConst.Result.OK
        Dim cache As New CacheFunction

        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            result = CommonConst.Result.NG
            Return result
        End If

        Dim cacheData As Object
        Dim log As New LogFileFunction
        Dim cacheList As CacheActiveX.Syslist

        Try

            cache.Factory.TransactionStart()


            cacheList = New CacheActiveX.Syslist

            ' The order is positional: addressGroupId, addressGroupName, addressGroupClass as
            ' text, dispNo, detailInfo. A class of 2 is sent as "2".
            cacheList.Add(addressGroupId)
            cacheList.Add(addressGroupName)
            cacheList.Add(addressGroupClass.ToString)
            cacheList.Add(dispNo)
            cacheList.Add(detailInfo)

            cacheData = cache.Factory.Static("Mst.AddressGroup")

            ' sessionId is passed with the list here, as in SetMessageProcessStampData. A non-OK
            ' return is handed back unchanged after rollback.
            result = cacheData.SetData(sessionId, cacheList)

            If result = CommonConst.Result.OK Then
                cache.Factory.TransactionCommit()
            Else
                cache.Factory.TransactionRollBack()
            End If

        Catch ex As Exception
            cache.Factory.TransactionRollBack()
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "SetAddressGroup", ex.ToString)
            result = CommonConst.Result.NG
        Finally
            cache.ReleaseObject(cacheList)
            cache.ReleaseObject(cacheData)
        End Try

        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return result
    End Function

    ''' <summary>
    ''' 対象者グループ（アドレス帳グループ・配信ID）マスタ削除
    ''' </summary>
    ''' <param name="terminalId"></param>
    ''' <param name="sessionId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteAddressGroup(ByVal terminalId As String, ByVal sessionId As String, ByVal addressGroupId As String) As Integer
        Dim result As Integer = CommonConst.Result.OK
        Dim cache As New CacheFunction

        If cache.ConnectCache(sessionId, terminalId, True) = False Then
            result = CommonConst.Result.NG
            Return result
        End If

        Dim cacheData As Object
        Dim log As New LogFileFunction

        Try

            cache.Factory.TransactionStart()

            cacheData = cache.Factory.Static("Mst.AddressGroup")

            ' Unlike the stamp deletes, this DeleteData call takes sessionId as well as the key.
            ' Its return code decides commit or rollback.
            result = cacheData.DeleteData(sessionId, addressGroupId)

            If result = CommonConst.Result.OK Then
                cache.Factory.TransactionCommit()
            Else
                cache.Factory.TransactionRollBack()
            End If

        Catch ex As Exception
            ' An exception anywhere after connecting rolls back and turns the result into NG,
            ' regardless of any earlier return code.
            cache.Factory.TransactionRollBack()
            log.WriteLog(terminalId, LogFileFunction.LogType.DEBUG, "CmMessageModel", "DeleteAddressGroup", ex.ToString)
            result = CommonConst.Result.NG
        Finally
            cache.ReleaseObject(cacheData)
        End Try

        ' Disconnect runs after the Finally release on every path that got past the connect check.
        cache.DisConnectCache(terminalId)
        log = Nothing
        cache = Nothing

        Return result
    End Function

#End Region

End Class
