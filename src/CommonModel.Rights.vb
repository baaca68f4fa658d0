' Looks up staff rights and a right-group name by calling server-side classes over a cache
' connection. Each method follows the same pattern: it connects with the session and terminal IDs,
' builds a CacheActiveX.Syslist of positional arguments, calls a late-bound class method, and then
' disconnects and releases the COM objects in Finally. Before the call, base dates are normalised:
' an eight-character string passes through and anything else becomes an empty string, except in
' GetRightGroupName, which converts to an integer with 0 as the fallback. A return other than 1
' sets ErrorHandle 16 and an exception sets 99, each with text fetched through MessageFunction;
' GetRightGroupName returns a bare string and GetFuncRightAll a RightFuncList instead. One
' GetFuncRight overload borrows the caller's CacheFunction and leaves connecting and disconnecting
' to that caller.
Imports WebFunction
Imports CacheActiveX
Imports System.Activator
Imports System.Runtime.InteropServices.Marshal

Partial Public Class CommonModel

    ''' <summary>
    ''' 職位名を取得します。
    ''' </summary>
    Public Function GetRightGroupName(ByVal piSessionId As String _
                             , ByVal piModuleName As String _
                             , ByVal piTerminalId As String _
                             , ByVal piRightGroupCode As String _
                             , ByVal piBaseDate As String) As String

        ' Each call creates its own CacheFunction and LogFileFunction, so no connection state is
        ' shared between methods or between calls.
        Dim wCacheFunction As WebFunction.CacheFunction
        Dim wLogFileFunction As WebFunction.LogFileFunction
        ' Declared as Object, so GetItemName is bound at run time; a wrong member name or argument
        ' count fails only when that line runs, and ends in the Catch below.
        Dim wModule As Object = Nothing
        Dim wSyslist As Syslist = Nothing
        ' Stays empty when the connection fails or any exception is thrown, so the caller cannot
        ' tell a failure from an item whose name is empty.
        Dim wResult As String = String.Empty

        wLogFileFunction = New WebFunction.LogFileFunction
        wCacheFunction = New WebFunction.CacheFunction

        Try
            '内部プログラム共通、前処理()
            If Not wCacheFunction.ConnectCache(piSessionId, piTerminalId) Then '接続失敗
                ' Exit Try leaves the block, but Finally still runs, so DisConnectCache is called
                ' even though no connection was made, and the empty wResult is returned.
                wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetPostName", "接続エラー")
                Exit Try
            End If

            '日付がブランクの場合、システム日付にする
            Dim wBaseDate As Integer = 0

            ' A Nothing piBaseDate throws here on .Length; the outer Catch logs it and the method
            ' returns an empty string. An empty string skips conversion and leaves 0.
            If piBaseDate.Length <> 0 Then
                Try
                    ' CInt rounds fractional text to even, so "12.5" gives 12. Non-numeric text
                    ' such as "abc", or a value beyond the Integer range, throws; the inner Catch
                    ' turns that into 0 rather than failing the lookup.
                    wBaseDate = CInt(piBaseDate)
                Catch ex As Exception
                    wBaseDate = 0
                End Try
            End If

            ' Created empty and passed as the last argument to GetItemName; Finally releases it
            ' whatever the call did with it.
            wSyslist = New CacheActiveX.Syslist

            ' Static names the server class to call; the returned proxy stays in wModule until
            ' Finally releases it.
            wModule = wCacheFunction.Factory.Static("Mst.RightGroup")
            ' The return value is taken as the name directly; no status code is checked, unlike
            ' the ResultModel methods below.
            wResult = wModule.GetItemName(piSessionId,
                                             piModuleName,
                                             piRightGroupCode,
                                             wBaseDate,
                                             wSyslist)
        Catch ex As Exception
            ' Both the message and the full exception text go to the log; the caller gets only the
            ' empty string, with no error code.
            wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel", "GetPostName", ex.Message & ex.ToString)
        Finally
            '内部プログラム共通、後処理()
            wCacheFunction.DisConnectCache(piTerminalId)

            ' Each release is guarded because an early Exit Try or an exception can leave either
            ' object unassigned.
            If Not wModule Is Nothing Then
                wCacheFunction.ReleaseObject(wModule)
            End If
            If Not wSyslist Is Nothing Then
                wCacheFunction.ReleaseObject(wSyslist)
            End If

            wLogFileFunction = Nothing
            wCacheFunction = Nothing
        End Try

        Return wResult

    End Function

    ''' <summary>
    '''  職位権限を取得する
    ''' </summary>
    ''' <param name="piSessionId">セッション番号</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <returns>GetDepartmentRightの結果</returns>
    Public Function GetDepartmentRight(ByVal piSessionId As String _
                               , ByVal piModuleName As String _
                               , ByVal piTerminalId As String _
                               , ByVal piStaffId As String _
                               , ByVal piDepartmentCode As String _
                               , ByVal piBaseDate As String) As ResultModel

        ' 初期処理
        Dim wResultModel As New ResultModel
        Dim wLogFileFunction As New WebFunction.LogFileFunction
        Dim wCacheFunction As New WebFunction.CacheFunction
        ' Late-bound as in GetRightGroupName; a member missing on Sm.Staff fails only at run time
        ' and becomes ErrorHandle 99.
        Dim wModule As Object = Nothing
        Dim wSyslist As Syslist = Nothing

        Try

            ' キャッシュ接続
            If Not wCacheFunction.ConnectCache(piSessionId, piTerminalId) Then
                'エラーログ出力
                wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                          "GetDepartmentRight", "接続エラー")
                ' On this path the method assigns neither Result nor ErrorHandle, so the
                ' ResultModel goes back as constructed and the log entry is the only trace.
                Exit Try
            End If

            '日付がブランクの場合、システム日付にする
            Dim wBaseDate As String = ""
            ' Only the length is checked: any eight-character value, digits or not, passes
            ' unchanged, while a seven- or nine-character value becomes an empty string. A Nothing
            ' value throws on .Length and ends as ErrorHandle 99.
            If piBaseDate.Length = 8 Then
                wBaseDate = piBaseDate
            Else
                wBaseDate = ""
            End If

            ' インスタンス作成
            wSyslist = New CacheActiveX.Syslist
            ' The Syslist carries order, not names: staff ID, department code, base date.
            ' Reordering these Add calls changes which value lands in which slot.
            wSyslist.Add(piStaffId)
            wSyslist.Add(piDepartmentCode)
            wSyslist.Add(wBaseDate)

            ' モジュール呼出し
            wModule = wCacheFunction.Factory.Static("Sm.Staff")
            ' The late-bound return goes straight into Result, and 1 is the only value treated as
            ' success below.
            wResultModel.Result =
                wModule.GetDepartmentRight(piSessionId,
                                piModuleName,
                                wSyslist)

            ' 戻り値が1以外の場合、エラーメッセージを取得
            If wResultModel.Result <> 1 Then
                ' Any other result, for example 0 or 2, fetches message 16 from the WebFunction
                ' set over the same connection and records 16 as ErrorHandle.
                Dim wMessageFunction As New WebFunction.MessageFunction(wCacheFunction)
                wMessageFunction.GetMessage(piSessionId, piTerminalId,
                                            "WebFunction", 16, "")
                wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo
                wResultModel.MessageInfo.ErrorHandle = 16
            End If

        Catch ex As Exception
            'エラーログ出力
            wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                      "GetDepartmentRight", ex.Message + ex.ToString)
            ' 99 marks an exception, distinct from 16 for a non-1 result; the exception text is
            ' passed to GetMessage where the other path passes an empty string.
            wResultModel.MessageInfo.ErrorHandle = 99
            Dim wMessageFunction As New WebFunction.MessageFunction(wCacheFunction)
            ' If GetMessage throws here, nothing catches it: Finally still disconnects and
            ' releases, but the exception reaches the caller instead of a ResultModel.
            wMessageFunction.GetMessage(piSessionId, piTerminalId,
                    "WebFunction", 99, ex.Message + ex.ToString)
            wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo

        Finally
            '内部プログラム共通、後処理()
            wCacheFunction.DisConnectCache(piTerminalId)

            ' Guarded because the connection-failure exit happens before the Syslist is created.
            If Not wSyslist Is Nothing Then
                wCacheFunction.ReleaseObject(wSyslist)
            End If

            If Not wModule Is Nothing Then
                wCacheFunction.ReleaseObject(wModule)
            End If

            wLogFileFunction = Nothing
            wCacheFunction = Nothing

        End Try

        ' Returned on every path that does not throw from the Catch, including connection failure.
        Return wResultModel

    End Function

    ''' <summary>
    '''  業務権限を取得する
    ''' </summary>
    ''' <param name="piSessionId">セッション番号</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <returns>GetTransRightの結果</returns>
    Public Function GetTransRight(ByVal piSessionId As String _
                               , ByVal piModuleName As String _
                               , ByVal piTerminalId As String _
                               , ByVal piStaffId As String _
                               , ByVal piProgramId As String _
                               , ByVal piBaseDate As String) As ResultModel

        ' 初期処理
        Dim wResultModel As New ResultModel
        Dim wLogFileFunction As New WebFunction.LogFileFunction
        Dim wCacheFunction As New WebFunction.CacheFunction
        Dim wModule As Object = Nothing
        Dim wSyslist As Syslist = Nothing

        Try

            ' キャッシュ接続
            If Not wCacheFunction.ConnectCache(piSessionId, piTerminalId) Then
                'エラーログ出力
                wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                          "GetTransRight", "接続エラー")
                ' Same as GetDepartmentRight: nothing is assigned to Result or ErrorHandle before
                ' Finally runs.
                Exit Try
            End If

            '日付がブランクの場合、システム日付にする
            Dim wBaseDate As String = ""
            ' Same eight-character rule as GetDepartmentRight; any other length sends an empty
            ' string.
            If piBaseDate.Length = 8 Then
                wBaseDate = piBaseDate
            Else
                wBaseDate = ""
            End If

            ' インスタンス作成
            wSyslist = New CacheActiveX.Syslist
            ' Order is staff ID, program ID, base date; the program ID takes the slot the
            ' department code holds in GetDepartmentRight.
            wSyslist.Add(piStaffId)
            wSyslist.Add(piProgramId)
            wSyslist.Add(wBaseDate)

            ' モジュール呼出し
            wModule = wCacheFunction.Factory.Static("Sm.Staff")
            ' Calls GetTransRight on the same Sm.Staff class; 1 again is the only success value.
            wResultModel.Result =
                wModule.GetTransRight(piSessionId,
                                piModuleName,
                                wSyslist)

            ' 戻り値が1以外の場合、エラーメッセージを取得
            If wResultModel.Result <> 1 Then
                Dim wMessageFunction As New WebFunction.MessageFunction(wCacheFunction)
                ' The fourth argument here is a single space, where the sibling methods pass an
                ' empty string.
                wMessageFunction.GetMessage(piSessionId, piTerminalId,
                                            "WebFunction", 16, " ")
                wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo
                wResultModel.MessageInfo.ErrorHandle = 16
            End If

        Catch ex As Exception
            'エラーログ出力
            wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                      "GetTransRight", ex.Message + ex.ToString)
            ' An exception sets 99 and puts the exception text into the message lookup, as in the
            ' other methods.
            wResultModel.MessageInfo.ErrorHandle = 99
            Dim wMessageFunction As New WebFunction.MessageFunction(wCacheFunction)
            wMessageFunction.GetMessage(piSessionId, piTerminalId,
                    "WebFunction", 99, ex.Message + ex.ToString)
            wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo
        Finally
            '内部プログラム共通、後処理()
            wCacheFunction.DisConnectCache(piTerminalId)

            ' Both releases are guarded for the early exit and for exceptions raised before
            ' assignment.
            If Not wSyslist Is Nothing Then
                wCacheFunction.ReleaseObject(wSyslist)
            End If

            If Not wModule Is Nothing Then
                wCacheFunction.ReleaseObject(wModule)
            End If

            wLogFileFunction = Nothing
            wCacheFunction = Nothing

        End Try

        Return wResultModel

    End Function                'トランザクション権限制御

    ''' <summary>
    '''  機能権限を取得する
    ''' </summary>
    ''' <param name="piSessionId">セッション番号</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <returns>GetFuncRightの結果</returns>
    Public Function GetFuncRight(ByVal piSessionId As String _
                               , ByVal piModuleName As String _
                               , ByVal piTerminalId As String _
                               , ByVal piStaffId As String _
                               , ByVal piProgramId As String _
                               , ByVal piDetailCode As String _
                               , ByVal piBaseDate As String) As ResultModel

        ' 初期処理
        Dim wResultModel As New ResultModel
        Dim wLogFileFunction As New WebFunction.LogFileFunction
        Dim wCacheFunction As New WebFunction.CacheFunction
        Dim wModule As Object = Nothing
        Dim wSyslist As Syslist = Nothing

        Try

            ' キャッシュ接続
            If Not wCacheFunction.ConnectCache(piSessionId, piTerminalId) Then
                'エラーログ出力
                wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                          "GetFuncRight", "接続エラー")
                ' Connection failure leaves Result and ErrorHandle unassigned, as in the methods
                ' above.
                Exit Try
            End If

            '日付がブランクの場合、システム日付にする
            Dim wBaseDate As String = ""
            If piBaseDate.Length = 8 Then
                wBaseDate = piBaseDate
            Else
                wBaseDate = ""
            End If

            ' インスタンス作成
            wSyslist = New CacheActiveX.Syslist
            ' Four positional items: staff ID, program ID, detail code, base date, in the same
            ' order as the overload that takes a CacheFunction, which calls the same Sm.Staff
            ' method.
            wSyslist.Add(piStaffId)
            wSyslist.Add(piProgramId)
            wSyslist.Add(piDetailCode)
            wSyslist.Add(wBaseDate)

            ' モジュール呼出し
            wModule = wCacheFunction.Factory.Static("Sm.Staff")
            ' Returns 1 for success; anything else leads to message 16 below.
            wResultModel.Result =
                wModule.GetFuncRight(piSessionId,
                                piModuleName,
                                wSyslist)

            ' 戻り値が1以外の場合、エラーメッセージを取得
            If wResultModel.Result <> 1 Then
                Dim wMessageFunction As New WebFunction.MessageFunction(wCacheFunction)
                wMessageFunction.GetMessage(piSessionId, piTerminalId,
                                            "WebFunction", 16, "")
                wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo
                wResultModel.MessageInfo.ErrorHandle = 16
            End If

        Catch ex As Exception
            'エラーログ出力
            wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                      "GetFuncRight", ex.Message + ex.ToString)
            ' An exception during the call or while building the Syslist lands here with 99.
            wResultModel.MessageInfo.ErrorHandle = 99
            Dim wMessageFunction As New WebFunction.MessageFunction(wCacheFunction)
            wMessageFunction.GetMessage(piSessionId, piTerminalId,
                    "WebFunction", 99, ex.Message + ex.ToString)
            wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo

        Finally
            '内部プログラム共通、後処理()
            wCacheFunction.DisConnectCache(piTerminalId)

            If Not wSyslist Is Nothing Then
                wCacheFunction.ReleaseObject(wSyslist)
            End If

            If Not wModule Is Nothing Then
                wCacheFunction.ReleaseObject(wModule)
            End If

            wLogFileFunction = Nothing
            wCacheFunction = Nothing

        End Try

        Return wResultModel

    End Function

    ''' <summary>
    '''  機能権限を取得する
    ''' </summary>
    ''' <param name="piSessionId">セッション番号</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <returns>GetFuncRightの結果</returns>
    Public Function GetFuncRight(ByVal piSessionId As String _
                                 , ByVal piModuleName As String _
                                 , ByVal piTerminalId As String _
                                 , ByVal piStaffId As String _
                                 , ByVal piProgramId As String _
                                 , ByVal piDetailCode As String _
                                 , ByVal piBaseDate As String _
                               , ByRef piCacheFunction As WebFunction.CacheFunction) As ResultModel

        ' 初期処理
        Dim wResultModel As New ResultModel
        ' No CacheFunction is created: all cache work goes through piCacheFunction. This overload
        ' never connects or disconnects, so the caller's connection must already be open.
        Dim wLogFileFunction As New WebFunction.LogFileFunction
        Dim wModule As Object = Nothing
        Dim wSyslist As Syslist = Nothing

        Try

            '日付がブランクの場合、システム日付にする
            Dim wBaseDate As String = ""
            ' Same eight-character base-date rule as the other overload, so both send identical
            ' arguments.
            If piBaseDate.Length = 8 Then
                wBaseDate = piBaseDate
            Else
                wBaseDate = ""
            End If

            ' インスタンス作成
            wSyslist = New CacheActiveX.Syslist
            wSyslist.Add(piStaffId)
            wSyslist.Add(piProgramId)
            wSyslist.Add(piDetailCode)
            wSyslist.Add(wBaseDate)

            ' モジュール呼出し
            wModule = piCacheFunction.Factory.Static("Sm.Staff")
            wResultModel.Result =
                wModule.GetFuncRight(piSessionId,
                                piModuleName,
                                wSyslist)

            ' 戻り値が1以外の場合、エラーメッセージを取得
            If wResultModel.Result <> 1 Then
                ' The message lookup also runs on the caller's connection.
                Dim wMessageFunction As New WebFunction.MessageFunction(piCacheFunction)
                wMessageFunction.GetMessage(piSessionId, piTerminalId,
                                            "WebFunction", 16, "")
                wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo
                wResultModel.MessageInfo.ErrorHandle = 16
            End If

        Catch ex As Exception
            'エラーログ出力
            wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                      "GetFuncRight", ex.Message + ex.ToString)
            ' As in the other overload, 99 marks an exception and 16 a non-1 result.
            wResultModel.MessageInfo.ErrorHandle = 99
            Dim wMessageFunction As New WebFunction.MessageFunction(piCacheFunction)
            wMessageFunction.GetMessage(piSessionId, piTerminalId,
                    "WebFunction", 99, ex.Message + ex.ToString)
            wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo

        Finally
            '内部プログラム共通、後処理()
            If Not wSyslist Is Nothing Then
                ' Only the objects this call created are released; piCacheFunction is neither
                ' disconnected nor set to Nothing, even though it is passed ByRef.
                piCacheFunction.ReleaseObject(wSyslist)
            End If

            If Not wModule Is Nothing Then
                piCacheFunction.ReleaseObject(wModule)
            End If

            wLogFileFunction = Nothing

        End Try

        ' The caller's CacheFunction stays as it was, so the caller remains responsible for
        ' disconnecting it.
        Return wResultModel

    End Function

    ''' <summary>
    '''  機能権限を取得する
    ''' </summary>
    ''' <param name="piSessionId">セッション番号</param>
    ''' <param name="piModuleName">モジュール名</param>
    ''' <param name="piTerminalId">端末ID</param>
    ''' <returns>GetFuncRightWithDepの結果</returns>
    Public Function GetFuncRightWithDep(ByVal piSessionId As String _
                               , ByVal piModuleName As String _
                               , ByVal piTerminalId As String _
                               , ByVal piStaffId As String _
                               , ByVal piProgramId As String _
                               , ByVal piDetailCode As String _
                               , ByVal piBaseDate As String _
                               , ByVal piDepertmentCode As String) As ResultModel

        ' 初期処理
        Dim wResultModel As New ResultModel
        Dim wLogFileFunction As New WebFunction.LogFileFunction
        Dim wCacheFunction As New WebFunction.CacheFunction
        Dim wModule As Object = Nothing
        Dim wSyslist As Syslist = Nothing

        Try

            ' キャッシュ接続
            If Not wCacheFunction.ConnectCache(piSessionId, piTerminalId) Then
                'エラーログ出力
                wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                          "GetFuncRightWithDep", "接続エラー")
                ' Connection failure leaves Result and ErrorHandle unassigned.
                Exit Try
            End If

            '日付がブランクの場合、システム日付にする
            Dim wBaseDate As String = ""
            ' Eight-character values pass through; any other length is sent as an empty string.
            If piBaseDate.Length = 8 Then
                wBaseDate = piBaseDate
            Else
                wBaseDate = ""
            End If

            ' インスタンス作成
            wSyslist = New CacheActiveX.Syslist
            wSyslist.Add(piStaffId)
            wSyslist.Add(piProgramId)
            wSyslist.Add(piDetailCode)
            wSyslist.Add(wBaseDate)
            ' The department code goes fifth, after the base date, so the first four slots match
            ' GetFuncRight and the department is the only addition.
            wSyslist.Add(piDepertmentCode)

            ' モジュール呼出し
            wModule = wCacheFunction.Factory.Static("Sm.Staff")
            ' Calls the WithDep variant on Sm.Staff; 1 again is the only success value.
            wResultModel.Result =
                wModule.GetFuncRightWithDep(piSessionId,
                                piModuleName,
                                wSyslist)

            ' 戻り値が1以外の場合、エラーメッセージを取得
            If wResultModel.Result <> 1 Then
                Dim wMessageFunction As New WebFunction.MessageFunction(wCacheFunction)
                wMessageFunction.GetMessage(piSessionId, piTerminalId,
                                            "WebFunction", 16, "")
                wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo
                wResultModel.MessageInfo.ErrorHandle = 16
            End If

        Catch ex As Exception
            'エラーログ出力
            wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                      "GetFuncRightWithDep", ex.Message + ex.ToString)
            ' An exception sets 99 and passes the exception text to the message lookup.
            wResultModel.MessageInfo.ErrorHandle = 99
            Dim wMessageFunction As New WebFunction.MessageFunction(wCacheFunction)
            wMessageFunction.GetMessage(piSessionId, piTerminalId,
                    "WebFunction", 99, ex.Message + ex.ToString)
            wResultModel.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo

        Finally
            '内部プログラム共通、後処理()
            wCacheFunction.DisConnectCache(piTerminalId)

            If Not wSyslist Is Nothing Then
                wCacheFunction.ReleaseObject(wSyslist)
            End If

            If Not wModule Is Nothing Then
                wCacheFunction.ReleaseObject(wModule)
            End If

            wLogFileFunction = Nothing
            wCacheFunction = Nothing

        End Try

        Return wResultModel

    End Function


    ''' <summary>
    ''' Unlike the single-right checks there is no return code to test, so failure shows only as
    ''' ErrorHandle 99 from an exception or as a connection failure that leaves the list empty.
    ''' </summary>
    Public Function GetFuncRightAll(ByVal piSessionId As String _
                               , ByVal piModuleName As String _
                               , ByVal piTerminalId As String _
                               , ByVal piStaffId As String _
                               , ByVal piProgramId As String _
                               , ByVal piBaseDate As String) As RightFuncList
        'スタッフ権限一覧の取得

        ' 初期処理
        Dim wResultList As New RightFuncList
        ' Lists every function permission for one staff member and program. An empty result set
        ' gives an empty RightFuncList with no error handle set.
        Dim wLogFileFunction As New WebFunction.LogFileFunction
        Dim wCacheFunction As New WebFunction.CacheFunction
        Dim wModule As Object = Nothing
        Dim wSyslist As Syslist = Nothing
        ' The ResultSet is both the query and the row cursor, and Finally releases it along with
        ' the Syslist.
        Dim wResultSet As CacheActiveX.ResultSet = Nothing

        Try

            ' キャッシュ接続
            If Not wCacheFunction.ConnectCache(piSessionId, piTerminalId) Then
                'エラーログ出力
                wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                          "GetFuncRight", "接続エラー")
                ' On connection failure the list is returned empty and nothing is assigned to
                ' ErrorHandle.
                Exit Try
            End If

            '日付がブランクの場合、システム日付にする
            Dim wBaseDate As String = ""
            If piBaseDate.Length = 8 Then
                wBaseDate = piBaseDate
            Else
                wBaseDate = ""
            End If

            ' インスタンス作成
            wSyslist = New CacheActiveX.Syslist
            wSyslist.Add(piStaffId)
            wSyslist.Add(piProgramId)
            ' Three items: staff ID, program ID, base date; no detail code is sent.
            wSyslist.Add(wBaseDate)

            ' リストセット作成
            wResultSet = wCacheFunction.Factory.ResultSet("Sm.Staff", "GetFuncRightAll")

            ' リストセット実行
            wResultSet.Execute(piSessionId,
                                piModuleName, wSyslist)

            ' データセットの反映
            Dim wRightFunc As RightFunc
            Dim wLine As String
            ' The loop runs while Next reports another row, and each row gets a fresh RightFunc,
            ' so every list entry is a separate object.
            While wResultSet.Next  '1行ずつデータ取得
                wRightFunc = New RightFunc
                wLine = String.Empty
                ' Only column 1 is read, and it holds tab-separated fields of which index 0 is
                ' skipped. For a line X<tab>F01<tab>Print, RightCode is F01 and RightName is
                ' Print. If GetData returns Nothing, ToString throws and the Catch sets 99.
                wLine = wResultSet.GetData(1).ToString
                ' A line with fewer than three tab-separated fields throws here. Rows added before
                ' it stay in RightFuncList, and ErrorHandle becomes 99.
                wRightFunc.RightCode = wLine.Split(vbTab)(1)
                ' Split runs again for each field; fields after the third are ignored.
                wRightFunc.RightName = wLine.Split(vbTab)(2)
                ' 取得データをモデルのリストへセット
                wResultList.RightFuncList.Add(wRightFunc)
            End While


        Catch ex As Exception
            'エラーログ出力
            wLogFileFunction.WriteLog(piTerminalId, LogFileFunction.LogType.ERR, "CommonModel",
                                      "GetFuncRightAll", ex.Message + ex.ToString)
            ' RightFuncList may already be partly filled at this point, so callers should check
            ' ErrorHandle rather than the list's count.
            wResultList.MessageInfo.ErrorHandle = 99
            ' If this lookup throws, the exception leaves the method after Finally, and the partly
            ' filled list is not returned.
            Dim wMessageFunction As New WebFunction.MessageFunction(wCacheFunction)
            wMessageFunction.GetMessage(piSessionId, piTerminalId,
                    "WebFunction", 99, ex.Message + ex.ToString)
            wResultList.MessageInfo.ErrMsgInfo = wMessageFunction.MessageInfo

        Finally
            '内部プログラム共通、後処理()
            wCacheFunction.DisConnectCache(piTerminalId)

            If Not wSyslist Is Nothing Then
                wCacheFunction.ReleaseObject(wSyslist)
            End If

            If Not wModule Is Nothing Then
                wCacheFunction.ReleaseObject(wModule)
            End If

            ' Guarded because a connection failure or an exception from ResultSet can leave
            ' wResultSet unassigned.
            If Not wResultSet Is Nothing Then
                wCacheFunction.ReleaseObject(wResultSet)
            End If

            wLogFileFunction = Nothing
            wCacheFunction = Nothing

        End Try

        ' Returned on connection failure (empty), on success (every row read) and on a caught
        ' exception (the rows read so far, with ErrorHandle 99).
        Return wResultList

    End Function

End Class
