' Wraps calls to server classes reached through CacheFunction: each method connects with the
' session and terminal IDs, packs its arguments into a CacheActiveX.Syslist or passes them
' directly, gets a server class object from cache.Factory.Static, makes one late-bound call and
' turns the reply into a .NET value. Except for the GetStaffTagValue overload that takes a
' CacheFunction, every method opens its own connection and closes it in Finally, so calls do not
' share state. Failures are logged through LogFileFunction. Some methods also fill in error info
' with handle 99, while others fall back to an empty string, Nothing or a "-1" pair.
' GetUserPassword builds on the connecting GetStaffTagValue overload and CryptoFunction.
Imports WebFunction

Partial Public Class CommonModel

#Region "未受取オーダ件数取得"

    ''' <summary>
    ''' 未受取オーダ件数取得
    ''' </summary>
    ''' <param name="piSessionId">セッションID</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <param name="piBaseDate">対象日付</param>
    ''' <param name="piAdmitClass">入院区分</param>
    ''' <param name="piDepartmentCode">診療科コード</param>
    ''' <returns>未受取オーダ件数</returns>
    Public Function GetCountUnReceived(ByVal piSessionId As String, _
                                       ByVal piTerminalId As String, _
                                       ByVal piPatientId As String, _
                                       ByVal piBaseDate As String, _
                                       ByVal piAdmitClass As String, _
                                       ByVal piDepartmentCode As String) As RetCountUnReceived

        ' CountUnReceived is set only after a successful server call, so when the connection fails
        ' or an exception occurs the result carries error info and the count is left at its
        ' default.
        Dim result As New RetCountUnReceived
        Dim logger As New LogFileFunction
        Dim cache As New CacheFunction

        ' The Syslist is created before the Try, so the Finally block can release it even when the
        ' connection attempt fails.
        Dim oSysList As CacheActiveX.Syslist = _
                New CacheActiveX.Syslist
        Dim oInstructionlist As Object = Nothing
        Dim iCntStatus As Integer = 0

        Try

            ' On a failed connection the method copies the connection error info and leaves the
            ' Try; the Finally block still runs and calls DisConnectCache.
            If cache.ConnectCache(piSessionId, piTerminalId) = False Then
                result.ErrorMessageInfo.ErrMsgInfo = cache.ErrorMessageInfo
                result.ErrorMessageInfo.ErrorHandle = cache.ErrorHandle
                Exit Try
            End If

            ' The server method reads its arguments by position: patient, base date, admission
            ' class, department. Reordering these Add calls changes what the server receives.
            oSysList.Add(piPatientId)
            oSysList.Add(piBaseDate)
            oSysList.Add(piAdmitClass)
            oSysList.Add(piDepartmentCode)

            ' The server class object is held as Object, so its methods are bound at run time. A
            ' wrong method name or argument count only shows up as an exception in the Catch
            ' below.
            oInstructionlist = cache.Factory.Static("Ns.Instructionlist")
            ' The late-bound return value is converted to Integer on assignment. A value that
            ' cannot be converted raises an exception, which is reported like any other server
            ' failure.
            iCntStatus = oInstructionlist.GetCountUnReceived(oSysList)

            result.CountUnReceived = iCntStatus

        Catch ex As Exception
            'ログファイルへの書き込み
            logger.WriteLog(piTerminalId, _
                            LogFileFunction.LogType.ERR, _
                            "CommonModel", _
                            "GetCountUnReceived", _
                            ex.Message + ex.ToString)

            'メッセージ管理クラスのインスタンス生成
            Dim message As New MessageFunction(cache)
            ' The message is looked up while the cache object is still alive, before the Finally
            ' block disconnects it.
            message.GetMessage(piSessionId, _
                               piTerminalId, _
                               "WebFunction", _
                               99, ex.Message + ex.ToString)

            result.ErrorMessageInfo.ErrMsgInfo = message.MessageInfo
            ' Handle 99 marks an unexpected exception. A connection failure instead carries the
            ' handle supplied by CacheFunction.
            result.ErrorMessageInfo.ErrorHandle = 99

        Finally

            ' Runs on every path, including when ConnectCache returned False.
            cache.DisConnectCache(piTerminalId)

            If oSysList Is Nothing = False Then

                cache.ReleaseObject(oSysList)

            End If

            If oInstructionlist Is Nothing = False Then

                cache.ReleaseObject(oInstructionlist)

            End If

            ' Clearing the locals only drops these references; the connection was already closed
            ' above.
            logger = Nothing
            cache = Nothing

        End Try

        Return result

    End Function

#End Region

#Region "職員区分チェック"
    ''' <summary>
    ''' 職員区分チェック
    ''' </summary>
    ''' <param name="piSessionId"></param>
    ''' <param name="piModuleName"></param>
    ''' <param name="piTerminalId"></param>
    ''' <param name="piUserId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckDoctorCategory(ByVal piSessionId As String, _
                                        ByVal piModuleName As String, _
                                        ByVal piTerminalId As String, _
                                        ByVal piUserId As String) As String
        ' The result stays empty on a failed connection or an exception. In both cases the failure
        ' is only logged, so the caller gets no error info.
        Dim rtn As String = String.Empty
        Dim logger As New LogFileFunction
        Dim cache As New CacheFunction
        Dim oStaffClass As Object = Nothing

        ' Unlike GetCountUnReceived, the Syslist is built inside the Try after connecting. It
        ' therefore stays Nothing when the connection fails, and the Finally check skips it.
        Dim oSysList As CacheActiveX.Syslist = Nothing

        Try
            If cache.ConnectCache(piSessionId, piTerminalId) = False Then
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, _
                              "CommonModel", "CheckDoctorCategory", "接続エラー")
                Exit Try
            End If

            oSysList = New CacheActiveX.Syslist
            oSysList.Add(piUserId)

            ' The user ID goes in a Syslist, while the session ID and module name are passed to
            ' the server method as plain arguments.
            oStaffClass = cache.Factory.Static("Sm.Staff")

            '職員区分チェック
            rtn = CStr(oStaffClass.CheckDoctorCategory(piSessionId, _
                                                       piModuleName, _
                                                       oSysList))

        Catch ex As Exception
            logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR,
                            "CommonModel", "CheckDoctorCategory", ex.Message + ex.ToString)
        Finally
            ' Disconnects first, then releases the Syslist and the server object if they were
            ' created.
            cache.DisConnectCache(piTerminalId)
            If oSysList Is Nothing = False Then
                cache.ReleaseObject(oSysList)
            End If
            If oStaffClass Is Nothing = False Then
                cache.ReleaseObject(oStaffClass)
            End If
            logger = Nothing
            cache = Nothing
        End Try

        Return rtn
    End Function
#End Region

#Region "パスワード取得"
    ''' <summary>
    ''' 職員タグ項目チェックする
    ''' </summary>
    ''' <param name="piSessionId">セッションＩＤ</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piUserId">ユーザＩＤ</param>
    ''' <param name="piTagName">タグ名</param>
    ''' <param name="piTargetDate">対象日</param>
    ''' <returns>取得したデータリスト。取得でなかったら「NOTHING」を返る</returns>
    ''' <remarks></remarks>
    Public Function GetStaffTagValue(ByVal piSessionId As String, _
                                     ByVal piTerminalId As String, _
                                     ByVal piUserId As String, _
                                     ByVal piTagName As String, _
                                     ByVal piTargetDate As String) As List(Of String)
        ' Opens and closes its own connection. The other overload reuses a connection that the
        ' caller has already opened.
        Dim logger As New LogFileFunction
        Dim cache As New CacheFunction

        Dim otStaff As Object = Nothing
        Dim slResult As CacheActiveX.Syslist = Nothing
        Dim lstResult As List(Of String)

        Try
            If cache.ConnectCache(piSessionId, piTerminalId) = False Then
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, _
                              "CommonModel", "GetPostName", "接続エラー")
                ' Returning from inside the Try still runs the Finally block, so DisConnectCache
                ' is called on this path as well.
                Return Nothing
            End If
            otStaff = cache.Factory.Static("Sm.Staff")

            ' GetTagValue takes user ID, tag name and date as direct arguments rather than in a
            ' Syslist. The reply is assigned to a Syslist variable.
            slResult = otStaff.GetTagValue(piUserId, piTagName, piTargetDate)

            ' A Nothing reply is returned as Nothing. A non-Nothing reply with Count 0 skips the
            ' loop and yields an empty list, so callers can tell the two cases apart.
            If slResult Is Nothing Then
                Return Nothing
            Else
                lstResult = New List(Of String)
                ' Syslist items are 1-based. A reply with Count 3 copies items 1, 2 and 3 into
                ' list positions 0, 1 and 2.
                For cnt As Integer = 1 To slResult.Count
                    lstResult.Add(slResult.Item(cnt))
                Next
            End If
        Catch ex As Exception
            'ログファイルへの書き込み
            logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, _
                            "CommonModel", "GetPostName", ex.Message + ex.ToString)

            'メッセージ管理クラスのインスタンス生成
            Dim message As New MessageFunction(cache)
            ' The message lookup runs, but its result is not stored. The caller only sees Nothing,
            ' the same value returned when no data is found.
            message.GetMessage(piSessionId, _
                               piTerminalId, _
                               "WebFunction", _
                               99, ex.Message + ex.ToString)
            lstResult = Nothing
        Finally
            cache.DisConnectCache(piTerminalId)
            If slResult Is Nothing = False Then
                cache.ReleaseObject(slResult)
            End If
            If otStaff Is Nothing = False Then
                cache.ReleaseObject(otStaff)
            End If
            logger = Nothing
            cache = Nothing
        End Try

        ' Every path that reaches this line has assigned lstResult: the filled list from the Try
        ' or Nothing from the Catch.
        Return lstResult

    End Function

    ''' <summary>
    ''' 職員タグ項目チェックする
    ''' </summary>
    ''' <param name="piSessionId">セッションＩＤ</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piUserId">ユーザＩＤ</param>
    ''' <param name="piTagName">タグ名</param>
    ''' <param name="piTargetDate">対象日</param>
    ''' <param name="piCacheFunction">キャッシュクラス</param>
    ''' <returns>取得したデータリスト。取得でなかったら「NOTHING」を返る</returns>
    ''' <remarks></remarks>
    Public Function GetStaffTagValue(ByVal piSessionId As String, _
                                     ByVal piTerminalId As String, _
                                     ByVal piUserId As String, _
                                     ByVal piTagName As String, _
                                     ByVal piTargetDate As String, _
                                     ByRef piCacheFunction As CacheFunction) As List(Of String)

        ' This overload never connects or disconnects. The caller must pass a connected
        ' CacheFunction and remains responsible for closing it after this call.
        Dim logger As New LogFileFunction

        Dim otStaff As Object = Nothing
        Dim slResult As CacheActiveX.Syslist = Nothing
        Dim lstResult As List(Of String)

        Try

            ' Uses the caller's connection, so no connection-failure branch exists here. An
            ' unconnected CacheFunction surfaces as an exception in the Catch.
            otStaff = piCacheFunction.Factory.Static("Sm.Staff")

            slResult = otStaff.GetTagValue(piUserId, piTagName, piTargetDate)

            If slResult Is Nothing Then
                Return Nothing
            Else
                lstResult = New List(Of String)
                ' Same 1-based copy as the connecting overload.
                For cnt As Integer = 1 To slResult.Count
                    lstResult.Add(slResult.Item(cnt))
                Next
            End If
        Catch ex As Exception
            'ログファイルへの書き込み
            logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, _
                            "CommonModel", "GetPostName", ex.Message + ex.ToString)

            'メッセージ管理クラスのインスタンス生成
            Dim message As New MessageFunction(piCacheFunction)
            message.GetMessage(piSessionId, _
                               piTerminalId, _
                               "WebFunction", _
                               99, ex.Message + ex.ToString)
            lstResult = Nothing
        Finally
            ' Releases only the objects this call created and leaves the caller's connection open.
            If slResult Is Nothing = False Then
                piCacheFunction.ReleaseObject(slResult)
            End If
            If otStaff Is Nothing = False Then
                piCacheFunction.ReleaseObject(otStaff)
            End If
            logger = Nothing
        End Try

        Return lstResult

    End Function

    ''' <summary>
    ''' パスワード取得
    ''' </summary>
    ''' <param name="piSessionId">セッションＩＤ</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piUserId">ユーザＩＤ</param>
    ''' <returns>パスワード</returns>
    ''' <remarks></remarks>
    Public Function GetUserPassword(ByVal piSessionId As String, _
                                    ByVal piTerminalId As String, _
                                    ByVal piUserId As String) As String
        ' Stays empty when the tag is missing, empty or the lookup fails, so callers cannot tell
        ' "no password" from a failure.
        Dim rtn As String = String.Empty
        Dim logger As New LogFileFunction
        Dim crypt As New CryptoFunction

        Try
            Dim strPassword As String = String.Empty

            Try
                ' Calls the connecting overload, so a separate connection is opened and closed for
                ' this lookup. The empty target date is passed to the server unchanged, and only
                ' the first returned value is used.
                Dim lst As List(Of String) = GetStaffTagValue(piSessionId, piTerminalId, piUserId, "PassWord", String.Empty)
                If lst IsNot Nothing AndAlso lst.Count > 0 Then
                    strPassword = lst(0)
                End If
                ' Decryption is skipped for a missing or empty stored value, which leaves the
                ' result empty.
                If Not strPassword.Length = 0 Then
                    ' If Decrypt throws, the assignment never happens. The inner Catch logs the
                    ' error and the method returns an empty string.
                    rtn = crypt.Decrypt(strPassword)
                End If
            Catch ex As Exception
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, _
                                "CommonModel", "GetUserPassword", ex.Message & ex.ToString)
            End Try
        Finally
            logger = Nothing
            crypt = Nothing
        End Try

        Return rtn
    End Function
#End Region

#Region "最新の状態を反映したキー情報を取得する"

    ''' <summary>
    ''' Returns a two-element list of key fields taken from the server's latest-movement reply. The
    ''' list is "-1","-1" when there is no reply or any exception occurs, and Nothing when the
    ''' connection fails.
    ''' </summary>
    Public Function getRatestMoveKey(ByVal piSessionId As String, _
                                     ByVal piModuleName As String, _
                                     ByVal piTerminalId As String, _
                                     ByVal piUserId As String, _
                                     ByVal piPatientId As String, _
                                     Optional ByVal piTargetDate As String = "", _
                                     Optional ByVal piOrderNo As String = "") As List(Of String)

        Dim logger As New LogFileFunction
        Dim cache As New CacheFunction

        ' Created at declaration, so Finally always has a Syslist to release, even when the
        ' connection fails.
        Dim objSysList As New CacheActiveX.Syslist
        Dim objLibrary As Object = Nothing
        Dim oRetList As CacheActiveX.Syslist = Nothing
        Dim rtKey As List(Of String) = Nothing

        Try
            If cache.ConnectCache(piSessionId, piTerminalId) = False Then
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, _
                              "CommonModel", "getRatestMoveKey", "接続エラー")

                ' This path returns Nothing rather than the "-1" pair, so callers must handle
                ' both.
                Return Nothing
            End If

            ' Positional arguments: patient, target date, a fixed empty third field, order number.
            ' The optional date and order number default to empty strings.
            objSysList.Add(piPatientId)
            objSysList.Add(piTargetDate)
            objSysList.Add("")
            objSysList.Add(piOrderNo)

            objLibrary = cache.Factory.Static("Pp.Library")

            oRetList = objLibrary.GetLatestMoveKeyInfo(piSessionId, _
                                                        piModuleName, _
                                                        objSysList)
            rtKey = New List(Of String)

            ' No reply from the server is reported as the "-1","-1" pair.
            If oRetList Is Nothing = True Then
                rtKey.Add("-1")
                rtKey.Add("-1")
                Exit Try
            End If
            ' Both key fields come from the first reply item split on tabs. For an item
            ' "A<tab>B<tab>C" the list becomes "A","B". An item with no tab makes the second index
            ' fail, and the Catch then replaces the list.
            rtKey.Add(oRetList(1).Split(vbTab)(0))
            rtKey.Add(oRetList(1).Split(vbTab)(1))

        Catch ex As Exception

            ' Any failure, including a bad split, is logged and reported to callers only as the
            ' "-1" pair, the same as "no movement found".
            logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "getRatestMoveKey", ex.ToString)
            ' A fresh list is built so a partly filled list (one key added before a failure) is
            ' never returned.
            rtKey = New List(Of String)
            rtKey.Add("-1")
            rtKey.Add("-1")

        Finally

            cache.DisConnectCache(piTerminalId)

            If oRetList Is Nothing = False Then

                cache.ReleaseObject(oRetList)

            End If

            If objSysList Is Nothing = False Then

                cache.ReleaseObject(objSysList)

            End If

            If objLibrary Is Nothing = False Then

                cache.ReleaseObject(objLibrary)

            End If

            logger = Nothing
            cache = Nothing
            ' The Syslist was already released above; this only clears the local reference.
            objSysList = Nothing

        End Try

        Return rtKey

    End Function

#End Region

#Region "Cm.Authentication"

    ''' <summary>
    ''' 当日データ(認証情報テーブル)を更新する
    ''' </summary>
    ''' <param name="piSessionId">セッションＩＤ</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <param name="piAuthentication">認証情報</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateAuthentication(ByVal piSessionId As String, _
                                         ByVal piModuleName As String, _
                                         ByVal piTerminalId As String, _
                                         ByVal piPatientId As String, _
                                         ByVal piAuthentication As String) As ResultModel

        ' Result holds the server reply as a string. MessageInfo is filled only on connection
        ' failure or an exception.
        Dim ModelResult As New ResultModel
        Dim logger As New LogFileFunction
        Dim cache As New CacheFunction

        ' A failed connection returns before any Try. Unlike the earlier methods, DisConnectCache
        ' is therefore not called on this path.
        If cache.ConnectCache(piSessionId, piTerminalId, True) = False Then
            ModelResult.MessageInfo.ErrorHandle = cache.ErrorHandle
            ModelResult.MessageInfo.ErrMsgInfo = cache.ErrorMessageInfo
            Return ModelResult
        Else

            ' Starting with a plain Object means the variable is never Nothing when the Finally
            ' block passes it to ReleaseObject, even if Static throws.
            Dim objAuthentication As Object = New Object
            Dim sysList As New CacheActiveX.Syslist

            Try
                '引数の設定
                sysList(1) = piTerminalId
                ' Syslist slots 1 to 3 hold terminal ID, patient ID and authentication info, in
                ' the order the server method reads them.
                sysList(2) = piPatientId
                sysList(3) = piAuthentication

                objAuthentication = cache.Factory.Static("Cm.Authentication")

                With ModelResult
                    ' The late-bound return value is stored as a string. A Nothing return would
                    ' throw here and be reported through the Catch.
                    .Result = objAuthentication.UpdateAuthentication(sysList).ToString()
                End With
            Catch ex As Exception
                'ログファイルへの書き込み
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, _
                                "CommonModel", "UpdateAuthentication", ex.ToString)

                'メッセージ管理クラスのインスタンス生成
                With ModelResult
                    ' The handle is set before the lookup because it is passed to GetMessage as
                    ' the message number.
                    .MessageInfo.ErrorHandle = 99
                    Dim message As New MessageFunction(cache)
                    message.GetMessage(piSessionId, _
                                       piTerminalId, _
                                       "WebFunction", _
                                       .MessageInfo.ErrorHandle, "<" & ex.ToString & ">")
                    .MessageInfo.ErrMsgInfo = message.MessageInfo
                End With

            Finally

                ' Both objects are released without Nothing checks, and then the connection is
                ' closed.
                cache.ReleaseObject(sysList)
                cache.ReleaseObject(objAuthentication)
                cache.DisConnectCache(piTerminalId)

                logger = Nothing
                cache = Nothing
            End Try

        End If

        Return ModelResult
    End Function

    ''' <summary>
    ''' 当日データ(認証情報テーブル)を削除する
    ''' </summary>
    ''' <param name="piSessionId">セッションＩＤ</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteAuthentication(ByVal piSessionId As String, _
                                         ByVal piModuleName As String, _
                                         ByVal piTerminalId As String) As ResultModel

        Dim ModelResult As New ResultModel
        Dim logger As New LogFileFunction
        Dim cache As New CacheFunction

        If cache.ConnectCache(piSessionId, piTerminalId, True) = False Then
            ModelResult.MessageInfo.ErrorHandle = cache.ErrorHandle
            ModelResult.MessageInfo.ErrMsgInfo = cache.ErrorMessageInfo
            Return ModelResult
        Else

            ' Never Nothing when it reaches ReleaseObject in Finally, for the same reason as in
            ' UpdateAuthentication.
            Dim objAuthentication As Object = New Object
            Dim sysList As New CacheActiveX.Syslist

            ' Only the terminal ID is sent, so the server call is keyed by terminal alone.
            Try
                '引数の設定
                sysList(1) = piTerminalId

                objAuthentication = cache.Factory.Static("Cm.Authentication")

                With ModelResult
                    ' The server reply is stored as a string. Its meaning is left to the caller.
                    .Result = objAuthentication.DeleteAuthentication(sysList).ToString()
                End With
            Catch ex As Exception
                'ログファイルへの書き込み
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, _
                                "CommonModel", "DeleteAuthentication", ex.ToString)

                'メッセージ管理クラスのインスタンス生成
                With ModelResult
                    ' Error handle 99 is both stored on the result and used to look up the message
                    ' text.
                    .MessageInfo.ErrorHandle = 99
                    Dim message As New MessageFunction(cache)
                    message.GetMessage(piSessionId, _
                                       piTerminalId, _
                                       "WebFunction", _
                                       .MessageInfo.ErrorHandle, "<" & ex.ToString & ">")
                    .MessageInfo.ErrMsgInfo = message.MessageInfo
                End With

            Finally

                ' Same cleanup order as UpdateAuthentication: release the Syslist and the server
                ' object, then disconnect.
                cache.ReleaseObject(sysList)
                cache.ReleaseObject(objAuthentication)
                cache.DisConnectCache(piTerminalId)

                logger = Nothing
                cache = Nothing
            End Try

        End If

        Return ModelResult
    End Function


    ''' Cm.Authentication.GetAuthentication
    ''' <summary>
    ''' 該当データ(認証情報テーブル)を読込む
    ''' </summary>
    ''' <param name="piSessionId">セッションＩＤ</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <param name="piPatientId">患者ID</param>
    ''' <returns>キー履歴情報</returns>
    ''' <remarks></remarks>
    Public Function GetAuthentication(ByVal piSessionId As String, _
                                      ByVal piModuleName As String, _
                                      ByVal piTerminalId As String, _
                                      ByVal piPatientId As String) As ResultModel

        Dim ModelResult As New ResultModel
        Dim logger As New LogFileFunction
        Dim cache As New CacheFunction

        ' A connection failure returns the cache's error info without entering the Try or
        ' disconnecting.
        If cache.ConnectCache(piSessionId, piTerminalId, True) = False Then
            ModelResult.MessageInfo.ErrorHandle = cache.ErrorHandle
            ModelResult.MessageInfo.ErrMsgInfo = cache.ErrorMessageInfo
            Return ModelResult
        Else

            Dim objAuthentication As Object = New Object
            Dim sysList As New CacheActiveX.Syslist

            Try
                '引数の設定
                sysList(1) = piTerminalId
                ' Slot 1 holds the terminal ID and slot 2 the patient ID. These positions must
                ' match what the server method reads.
                sysList(2) = piPatientId

                objAuthentication = cache.Factory.Static("Cm.Authentication")

                With ModelResult
                    ' The reply is converted to a string, so a structured reply reaches the caller
                    ' only in its string form.
                    .Result = objAuthentication.GetAuthentication(sysList).ToString()
                End With
            Catch ex As Exception
                'ログファイルへの書き込み
                logger.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, _
                                "CommonModel", "GetAuthentication", ex.ToString)

                'メッセージ管理クラスのインスタンス生成
                With ModelResult
                    ' Same exception reporting as the other authentication methods: handle 99 plus
                    ' the looked-up message.
                    .MessageInfo.ErrorHandle = 99
                    Dim message As New MessageFunction(cache)
                    message.GetMessage(piSessionId, _
                                       piTerminalId, _
                                       "WebFunction", _
                                       .MessageInfo.ErrorHandle, "<" & ex.ToString & ">")
                    .MessageInfo.ErrMsgInfo = message.MessageInfo
                End With

            Finally

                ' The objects are released before the connection is closed.
                cache.ReleaseObject(sysList)
                cache.ReleaseObject(objAuthentication)
                cache.DisConnectCache(piTerminalId)

                logger = Nothing
                cache = Nothing
            End Try

        End If

        Return ModelResult
    End Function

#End Region

End Class
