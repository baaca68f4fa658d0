' Reads single message records, message counts and the sent-message list from the Cache server
' reached through WebFunction.CacheFunction, and updates a message's process flag. Each method
' opens its own connection for the given session and terminal. It then obtains a server class
' object from the connection's Factory, calls it late bound, maps the result into a model,
' releases the object in Finally and disconnects. Records arrive as tab-separated strings whose
' field positions are fixed, and some fields are passed through SetRevisionInfo instead of being
' stored as raw text. Only UpdateProcessFlg writes, inside a transaction that it commits or rolls
' back itself.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web


Partial Public Class CmMessageModel

    ''' <summary>
    ''' メッセージ処理フラグ更新処理
    ''' </summary>
    Public Function UpdateProcessFlg(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal processSeq As Integer, ByVal processFlg As Integer, ByVal processKey As String) As Integer
        Dim objActiveX As Object = Nothing
        Dim clsCache As WebFunction.CacheFunction
        ' The result is 1 when the server reports success and the change is committed. A refused
        ' connection or an exception gives 0, and any other value from the server is rolled back
        ' and returned as it came.
        Dim ret As Integer = 1
        clsCache = New WebFunction.CacheFunction
        ' The connection error held in clsCache is not passed on here, so the caller only sees 0.
        If (clsCache.ConnectCache(sessionId, terminalId, True) = False) Then
            ret = 0
            Return ret
        End If
        Dim clsLogFile As New WebFunction.LogFileFunction
        Try
            ' The transaction starts inside Try, so a failure while starting it, or in the server
            ' call, still reaches the rollback in Catch.
            clsCache.Factory.TransactionStart()
            objActiveX = clsCache.Factory.Static("Cm.MessageProcessData")
            ' This is a late-bound call, so the argument order (session, message number, sequence,
            ' flag, key) must match the server method and is only checked at run time.
            ret = objActiveX.UpdateProcessFlg(sessionId, messageNo, processSeq, processFlg, processKey)
            ' Only a result of exactly 1 commits. Zero or any other value rolls back, so nothing
            ' written in this transaction stays.
            If (ret = 1) Then
                clsCache.Factory.TransactionCommit()
            Else
                clsCache.Factory.TransactionRollBack()
            End If
        Catch ex As Exception
            clsCache.Factory.TransactionRollBack()
            clsLogFile.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CmMessageModel", "UpdateProcessFlg", ex.ToString)
            ret = 0
        Finally
            ' Releasing in Finally frees the server object whether the call succeeded or threw.
            clsCache.ReleaseObject(objActiveX)
        End Try
        ' This runs after the Try block on both paths, because Catch handles every Exception.
        clsCache.DisConnectCache(terminalId)
        clsLogFile = Nothing
        clsCache = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' 特定メッセージ（送信）取得処理
    ''' </summary>
    ''' <param name="terminalId">クライアント端末コード</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <returns>特定メッセージ（送信）結果モデル</returns>
    Public Function GetTargetMessageSendData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String) As MessageSendDataResultModel
        Dim objActiveX As Object = Nothing
        Dim ret As MessageSendDataResultModel
        Dim retValue As String
        ret = New MessageSendDataResultModel
        Dim clsCache As WebFunction.CacheFunction
        clsCache = New WebFunction.CacheFunction
        ' On a refused connection the model comes back with only the connection error in
        ' LoginCheckResult and every record field left at its default.
        If (clsCache.ConnectCache(sessionId, terminalId, True) = False) Then
            With ret.LoginCheckResult
                .ErrorHandle = clsCache.ErrorHandle
                .ErrMsgInfo = clsCache.ErrorMessageInfo
            End With
            Return ret
        End If
        Dim clsLogFile As New WebFunction.LogFileFunction
        Try
            ' Static returns a plain Object for the server class. Calls on it are late bound, so a
            ' wrong method name or argument count only fails at run time, inside this Try.
            objActiveX = clsCache.Factory.Static("Cm.MessageSendData")
            ' The late-bound result is assigned to a String, and each property below splits that
            ' same string again.
            retValue = objActiveX.GetTargetData(messageNo)
            With ret
                ' Field positions are fixed by the tab-separated record the server returns, with
                ' 12 fields at indexes 0 to 11. Changing the order on either side shifts every
                ' later property. If the record is shorter, the index throws and the error is
                ' logged. The caller then gets a model holding the fields assigned so far, with
                ' ErrorHandle 99 in LoginCheckResult.
                .MessageNo = retValue.Split(ControlChars.Tab)(0)
                .PatientId = retValue.Split(ControlChars.Tab)(1)
                .PatientName = retValue.Split(ControlChars.Tab)(2)
                .Importance = retValue.Split(ControlChars.Tab)(3)
                .ImportanceName = retValue.Split(ControlChars.Tab)(4)
                .Subject = retValue.Split(ControlChars.Tab)(5)
                .BodyText = retValue.Split(ControlChars.Tab)(6)
                .LimitDate = retValue.Split(ControlChars.Tab)(7)
                .ReadRequestFlg = retValue.Split(ControlChars.Tab)(8)
                .DelFlg = retValue.Split(ControlChars.Tab)(9)
                ' Only indexes 10 and 11 go through SetRevisionInfo; the other fields are assigned
                ' from the split text directly.
                .CreationInfo = SetRevisionInfo(retValue.Split(ControlChars.Tab)(10))
                .RevisionInfo = SetRevisionInfo(retValue.Split(ControlChars.Tab)(11))
            End With
        Catch ex As Exception
            clsLogFile.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CmMessageModel", "GetTargetMessageSendData", ex.ToString)
            ' ExceptionCheckResult replaces the whole LoginCheckResult, so callers detect a
            ' failure there rather than by inspecting the record fields.
            ret.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)
        Finally
            clsCache.ReleaseObject(objActiveX)
        End Try
        clsCache.DisConnectCache(terminalId)
        clsLogFile = Nothing
        clsCache = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' メッセージワーク読込
    ''' </summary>
    ''' <param name="terminalId">クライアント端末コード</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <returns>メッセージワーク結果モデル</returns>
    Public Function GetTargetWkMessageData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String) As WkMessageSendDataResultModel
        Dim objActiveX As Object = Nothing
        Dim ret As New WkMessageSendDataResultModel
        Dim retValue() As String
        Dim clsCache As New WebFunction.CacheFunction
        If (clsCache.ConnectCache(sessionId, terminalId, True) = False) Then
            With ret.LoginCheckResult
                .ErrorHandle = clsCache.ErrorHandle
                .ErrMsgInfo = clsCache.ErrorMessageInfo
            End With
            Return ret
        End If
        Dim clsLogFile As New WebFunction.LogFileFunction
        Try
            ' The call has the same shape as GetTargetMessageSendData but uses Wk.MessageSendData
            ' instead of Cm.MessageSendData. The record is split once into an array.
            objActiveX = clsCache.Factory.Static("Wk.MessageSendData")
            ' The record must hold at least 15 fields. With fewer, the first missing index throws,
            ' and the model keeps the fields set so far with the error in LoginCheckResult.
            retValue = objActiveX.GetTargetData(messageNo).ToString.Split(ControlChars.Tab)
            With ret
                ' Fields 0 to 11 are laid out as in GetTargetMessageSendData, then the address
                ' group of the first destination.
                .MessageNo = retValue(0)
                .PatientId = retValue(1)
                .PatientName = retValue(2)
                .Importance = retValue(3)
                .ImportanceName = retValue(4)
                .Subject = retValue(5)
                .BodyText = retValue(6)
                .LimitDate = retValue(7)
                .ReadRequestFlg = retValue(8)
                .DelFlg = retValue(9)
                .CreationInfo = SetRevisionInfo(retValue(10))
                .RevisionInfo = SetRevisionInfo(retValue(11))
                ' Indexes 12 to 14 exist only in this record, so a 12-field record shaped like the
                ' one GetTargetMessageSendData reads would fail at this line.
                .AddressGroupClass = retValue(12)
                .AddressGroupId = retValue(13)
                .AddressGroupName = retValue(14)
            End With
        Catch ex As Exception
            clsLogFile.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CmMessageModel", "GetTargetWkMessageData", ex.ToString)
            ret.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)
        Finally
            clsCache.ReleaseObject(objActiveX)
        End Try
        clsCache.DisConnectCache(terminalId)
        clsLogFile = Nothing
        clsCache = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' 特定メッセージ（受信）取得処理
    ''' </summary>
    ''' <param name="terminalId">クライアント端末コード</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <returns>特定メッセージ（受信）結果モデル</returns>
    Public Function GetTargetMessageReceiveData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal addressId As String) As MessageReceiveDataResultModel
        Dim objActiveX As Object = Nothing
        Dim ret As MessageReceiveDataResultModel
        Dim retValue As String
        ret = New MessageReceiveDataResultModel
        Dim clsCache As WebFunction.CacheFunction
        clsCache = New WebFunction.CacheFunction
        If (clsCache.ConnectCache(sessionId, terminalId, True) = False) Then
            With ret.LoginCheckResult
                .ErrorHandle = clsCache.ErrorHandle
                .ErrMsgInfo = clsCache.ErrorMessageInfo
            End With
            Return ret
        End If
        Dim clsLogFile As New WebFunction.LogFileFunction
        Try
            objActiveX = clsCache.Factory.Static("Cm.MessageReceiveData")
            ' The receive record is selected by the message number and addressId together, so the
            ' same message number can give different records for different addresses.
            retValue = objActiveX.GetTargetData(messageNo, addressId)
            ' The record has 17 fields, at indexes 0 to 16. The flags at 7, 9 and 11 are each
            ' followed by a field converted by SetRevisionInfo at 8, 10 and 12, and index 16 is
            ' the last one read.
            With ret
                .MessageNo = retValue.Split(ControlChars.Tab)(0)
                .AddressId = retValue.Split(ControlChars.Tab)(1)
                .AddressName = retValue.Split(ControlChars.Tab)(2)
                .AddressGroupClass = retValue.Split(ControlChars.Tab)(3)
                .AddressGroupClassName = retValue.Split(ControlChars.Tab)(4)
                .AddressGroupId = retValue.Split(ControlChars.Tab)(5)
                .AddressGroupName = retValue.Split(ControlChars.Tab)(6)
                .ReadFlg = retValue.Split(ControlChars.Tab)(7)
                .ReadInfo = SetRevisionInfo(retValue.Split(ControlChars.Tab)(8))
                .ArchiveFlg = retValue.Split(ControlChars.Tab)(9)
                .ArchiveInfo = SetRevisionInfo(retValue.Split(ControlChars.Tab)(10))
                .DelFlg = retValue.Split(ControlChars.Tab)(11)
                .DelInfo = SetRevisionInfo(retValue.Split(ControlChars.Tab)(12))
                .ReplyFlg = retValue.Split(ControlChars.Tab)(13)
                .ForwardFlg = retValue.Split(ControlChars.Tab)(14)
                .ForwardSourceMessageNo = retValue.Split(ControlChars.Tab)(15)
                .RevisionInfo = SetRevisionInfo(retValue.Split(ControlChars.Tab)(16))
            End With
        Catch ex As Exception
            ' An error here is only logged. LoginCheckResult keeps whatever the new model started
            ' with, and the record fields are filled only up to the index that threw.
            clsLogFile.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CmMessageModel", "GetTargetMessageReceiveData", ex.ToString)
        Finally
            clsCache.ReleaseObject(objActiveX)
        End Try
        clsCache.DisConnectCache(terminalId)
        clsLogFile = Nothing
        clsCache = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' 特定メッセージ処理取得処理
    ''' </summary>
    ''' <param name="terminalId">クライアント端末コード</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <returns>特定メッセージ処理結果モデル</returns>
    Public Function GetTargetMessageProcessData(ByVal terminalId As String, ByVal sessionId As String, ByVal messageNo As String, ByVal processSeq As Integer) As MessageProcessDataResultModel
        Dim objActiveX As Object = Nothing
        Dim ret As MessageProcessDataResultModel
        Dim retValue As String
        ret = New MessageProcessDataResultModel
        Dim clsCache As WebFunction.CacheFunction
        clsCache = New WebFunction.CacheFunction
        If (clsCache.ConnectCache(sessionId, terminalId, True) = False) Then
            With ret.LoginCheckResult
                .ErrorHandle = clsCache.ErrorHandle
                .ErrMsgInfo = clsCache.ErrorMessageInfo
            End With
            Return ret
        End If
        Dim clsLogFile As New WebFunction.LogFileFunction
        Try
            objActiveX = clsCache.Factory.Static("Cm.MessageProcessData")
            ' processSeq selects one process entry of the message, and the record read here has 13
            ' fields at indexes 0 to 12.
            retValue = objActiveX.GetTargetData(messageNo, processSeq)
            With ret
                .MessageNo = retValue.Split(ControlChars.Tab)(0)
                .ProcessSeq = retValue.Split(ControlChars.Tab)(1)
                .ActivityType = retValue.Split(ControlChars.Tab)(2)
                .ActivityTypeName = retValue.Split(ControlChars.Tab)(3)
                .MedicalDataType = retValue.Split(ControlChars.Tab)(4)
                .MedicalDataTypeName = retValue.Split(ControlChars.Tab)(5)
                .DerivationClass = retValue.Split(ControlChars.Tab)(6)
                .DerivationKey = retValue.Split(ControlChars.Tab)(7)
                .DerivationKeyName = retValue.Split(ControlChars.Tab)(8)
                ' Index 9 holds the flag that UpdateProcessFlg writes through the same
                ' Cm.MessageProcessData class, and index 10 holds the key passed with it.
                .ProcessFlg = retValue.Split(ControlChars.Tab)(9)
                .ProcessKey = retValue.Split(ControlChars.Tab)(10)
                .ProcessKeyName = retValue.Split(ControlChars.Tab)(11)
                .RevisionInfo = SetRevisionInfo(retValue.Split(ControlChars.Tab)(12))
            End With
        Catch ex As Exception
            ' As in GetTargetMessageReceiveData, an error is only logged, and the model keeps a
            ' LoginCheckResult unchanged from its initial state.
            clsLogFile.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CmMessageModel", "GetTargetMessageProcessData", ex.ToString)
        Finally
            clsCache.ReleaseObject(objActiveX)
        End Try
        clsCache.DisConnectCache(terminalId)
        clsLogFile = Nothing
        clsCache = Nothing
        Return ret
    End Function


    ''' <summary>
    ''' メッセージ件数取得処理
    ''' </summary>
    ''' <param name="terminalId">クライアント端末コード</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <returns>メッセージ件数結果モデル</returns>
    Public Function GetMessageCount(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String, ByVal patientId As String) As MessageCountModel
        Dim objActiveX As Object = Nothing
        Dim ret As MessageCountModel
        Dim retValue As Integer
        ret = New MessageCountModel
        ' Both counters start at 0. They are passed to the late-bound call and read afterwards, so
        ' they carry values only if the server method writes them back through by-reference
        ' parameters; otherwise they stay 0.
        Dim setUnreadCount As Integer
        Dim setEmergencyCount As Integer
        Dim clsCache As WebFunction.CacheFunction
        clsCache = New WebFunction.CacheFunction
        If (clsCache.ConnectCache(sessionId, terminalId, True) = False) Then
            With ret.LoginCheckResult
                .ErrorHandle = clsCache.ErrorHandle
                .ErrMsgInfo = clsCache.ErrorMessageInfo
            End With
            Return ret
        End If
        Dim clsLogFile As New WebFunction.LogFileFunction
        Try
            objActiveX = clsCache.Factory.Static("Cm.MessageReceiveData")
            ' The return value becomes Count, and the two counters passed in become UnreadCount
            ' and EmergencyCount.
            retValue = objActiveX.GetMessageCount(sessionId, moduleName, patientId, setUnreadCount, setEmergencyCount)
            With ret
                .Count = retValue
                .UnreadCount = setUnreadCount
                .EmergencyCount = setEmergencyCount
            End With
        Catch ex As Exception
            ' After an error the model still holds zero counts and an unchanged LoginCheckResult,
            ' so only the log tells a failure apart from having no messages.
            clsLogFile.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CmMessageModel", "GetMessageCount", ex.ToString)
        Finally
            clsCache.ReleaseObject(objActiveX)
        End Try
        clsCache.DisConnectCache(terminalId)
        clsLogFile = Nothing
        clsCache = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' メッセージ件数取得(新着メッセージ)処理
    ''' </summary>
    ''' <param name="terminalId">クライアント端末コード</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <returns>メッセージ件数結果モデル</returns>
    Public Function GetNewMessageCount(ByVal terminalId As String, ByVal sessionId As String, ByVal moduleName As String, ByVal setLastNewMessageNo As Integer) As MessageCountModel
        Dim objActiveX As Object = Nothing
        Dim ret As MessageCountModel
        Dim retValue As Integer
        ret = New MessageCountModel
        Dim setUnreadCount As Integer
        Dim setEmergencyCount As Integer
        Dim clsCache As WebFunction.CacheFunction
        clsCache = New WebFunction.CacheFunction
        If (clsCache.ConnectCache(sessionId, terminalId, True) = False) Then
            With ret.LoginCheckResult
                .ErrorHandle = clsCache.ErrorHandle
                .ErrMsgInfo = clsCache.ErrorMessageInfo
            End With
            Return ret
        End If
        Dim clsLogFile As New WebFunction.LogFileFunction
        Try
            objActiveX = clsCache.Factory.Static("Cm.MessageReceiveData")
            ' The argument order differs from GetMessageCount: the two counters come before
            ' setLastNewMessageNo, and no patientId is passed.
            retValue = objActiveX.GetNewMessageCount(sessionId, moduleName, setUnreadCount, setEmergencyCount, setLastNewMessageNo)
            With ret
                .Count = retValue
                .UnreadCount = setUnreadCount
                .EmergencyCount = setEmergencyCount
            End With
        Catch ex As Exception
            clsLogFile.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CmMessageModel", "GetNewMessageCount", ex.ToString)
        Finally
            clsCache.ReleaseObject(objActiveX)
        End Try
        clsCache.DisConnectCache(terminalId)
        clsLogFile = Nothing
        clsCache = Nothing
        Return ret
    End Function


    ''' <summary>
    ''' メッセージ一覧データ(送信)取得処理
    ''' </summary>
    ''' <param name="terminalId">クライアント端末コード</param>
    ''' <param name="sessionId">セッションID</param>
    ''' <returns>メッセージ一覧データ結果モデルリスト</returns>
    Public Function GetMessageSendDataList(ByVal terminalId As String, ByVal sessionId As String, ByVal dispMode As Integer, ByVal dispExpiration As Integer, ByVal dispDeleted As Integer, ByVal dispAddressInfo As String, ByVal dispImportance As String) As List(Of MessageSendDataListResultModel)
        ' The Syslist carries the extraction conditions and the ResultSet carries the rows. Both
        ' are released in Finally, even when they were never created.
        Dim objList As CacheActiveX.Syslist = Nothing
        Dim objResultSet As CacheActiveX.ResultSet = Nothing
        Dim clsCache As WebFunction.CacheFunction
        Dim clsLogFile As New WebFunction.LogFileFunction
        Dim retModel As MessageSendDataListResultModel
        ' rowCount stays 0 on a refused connection, so the error element there is inserted at
        ' index 0 as the only entry.
        Dim rowCount As Integer = 0
        Dim retModelList As New List(Of MessageSendDataListResultModel)
        Dim retData() As String
        clsCache = New WebFunction.CacheFunction
        ' Connection failure returns a list with a single element holding the error, and a failure
        ' while reading puts an element holding ErrorHandle 99 first. An empty list means no rows.
        If (clsCache.ConnectCache(sessionId, terminalId, True) = False) Then
            retModel = New MessageSendDataListResultModel
            With retModel.LoginCheckResult
                .ErrorHandle = clsCache.ErrorHandle
                .ErrMsgInfo = clsCache.ErrorMessageInfo
            End With
            retModelList.Insert(rowCount, retModel)
            Return retModelList
        End If
        Try
            'Instance generation
            objList = New CacheActiveX.Syslist
            'Extraction condition
            objList.Add(dispMode.ToString())
            objList.Add(dispExpiration.ToString())
            objList.Add(dispDeleted.ToString())
            objList.Add(dispAddressInfo)
            objList.Add(dispImportance)
            objList.Add(0)

            'Data acquisition
            objResultSet = clsCache.Factory.ResultSet("Cm.MessageSendData", "GetData")
            ' Execute takes the session id alongside the condition list. Rows are then pulled one
            ' at a time until Next returns False.
            objResultSet.Execute(sessionId, objList)
            'Output
            While (objResultSet.Next() = True)
                ' Each row carries its whole record as one tab-separated string in column 1, with
                ' 14 fields at indexes 0 to 13. A shorter row throws at the first missing index.
                retData = objResultSet.GetData(1).ToString().Split(ControlChars.Tab)
                rowCount += 1
                retModel = New MessageSendDataListResultModel()
                With retModel
                    .RowCount = rowCount
                    .MessageNo = retData(0)
                    .PatientId = retData(1)
                    .PatientName = retData(2)
                    .Importance = retData(3)
                    .ImportanceName = retData(4)
                    .Subject = retData(5)
                    .BodyText = retData(6)
                    .LimitDate = retData(7)
                    .ReadRequestFlg = retData(8)
                    .DelFlg = retData(9)
                    ' Only the creation info is converted here. The list row has no revision
                    ' field, and indexes 11 to 13 fill ExistUnread, ProcessCount and
                    ' ExistUnprocessed.
                    .CreationInfo = SetRevisionInfo(retData(10))
                    .ExistUnread = retData(11)
                    .ProcessCount = retData(12)
                    .ExistUnprocessed = retData(13)
                End With
                ' rowCount is both the 1-based RowCount and, minus one, the insert position, so
                ' each row is appended. For example, the third row has rowCount 3 and goes to
                ' index 2, after the rows at 0 and 1.
                retModelList.Insert(rowCount - 1, retModel)
            End While
            'Resource release
            objResultSet.Close()
        Catch ex As Exception
            ' Rows read before an exception stay in the list, after the error.
            clsLogFile.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CmMessageModel", "GetMessageSendDataList", ex.ToString)
            ' Index 0 lets callers find the error by checking only the first element. That
            ' element's RowCount and record fields stay at their defaults.
            retModelList.Insert(0, New MessageSendDataListResultModel With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally
            clsCache.ReleaseObject(objList)
            ' Close is reached only on the normal path. After an exception, the result set is left
            ' to ReleaseObject alone.
            clsCache.ReleaseObject(objResultSet)
        End Try
        clsCache.DisConnectCache(terminalId)
        clsLogFile = Nothing
        clsCache = Nothing
        Return retModelList
    End Function

End Class
