

' Fetches, over a Cache database connection, the rows of one receipt query and turns each row into
' a MessageReciveInfo holding group, address, read flag and read date time. The strings in
' paraList are copied into a CacheActiveX.Syslist. That list goes with the session and module name
' to the static class Cm.MessageReceiveData. Its returned Syslist is then read by 1-based row and
' item indexes. If an exception is thrown, it is logged and reported as a leading element that
' carries the login check result. The Finally block disconnects and releases the Cache objects on
' every path where the cache object was created.
Partial Public Class CmMessageModel
    ''' <summary>
    ''' 指定ユーザーが受信しているメッセージを取得
    ''' </summary>
    Public Function GetMessageReciveInfo(ByVal sessionId As String, ByVal terminalId As String, _
                                        ByVal moduleName As String, ByVal paraList As List(Of String)) As List(Of MessageReciveInfo)
        ' Stays empty if the connection fails, so callers cannot tell that failure from a
        ' message with no recipients.
        Dim returnList As New List(Of MessageReciveInfo)
        Dim cache As WebFunction.CacheFunction = Nothing
        Dim log As WebFunction.LogFileFunction = Nothing
        Dim factoryClass As Object = Nothing
        Dim cacheSyslist As CacheActiveX.Syslist = Nothing
        Dim wkList As CacheActiveX.Syslist = Nothing
        Dim resultList As CacheActiveX.Syslist = Nothing
        Dim wkInfo As MessageReciveInfo = Nothing

        Try
            log = New WebFunction.LogFileFunction
            cache = New WebFunction.CacheFunction

            'Cache DB接続
            If Not cache.ConnectCache(sessionId, terminalId, True) = True Then Exit Try

            'クラスファクトリオブジェクト生成
            cacheSyslist = New CacheActiveX.Syslist
            ' paraList is read 0-based here, while the returned Syslist below is read from 1; an
            ' empty paraList sends an empty Syslist.
            For i = 0 To paraList.Count - 1
                cacheSyslist.Add(paraList(i))
            Next

            ' factoryClass is declared As Object, so the call below is late-bound and is resolved
            ' only at run time; any failure there lands in the Catch.
            factoryClass = cache.Factory.Static("Cm.MessageReceiveData")
            'Cmメソッド呼び出し－受信情報取得
            resultList = factoryClass.GetMessageReciveInfo(sessionId, moduleName, cacheSyslist)

            ' For a result with Count 3, ItemList(1) to ItemList(3) are read, and items 1 to 5 of
            ' each row map in order to GrpName, AddressId, AddressName, ReadFlg and ReadDateTime.
            For i = 1 To resultList.Count
                wkInfo = New MessageReciveInfo
                wkInfo.GrpName = resultList.ItemList(i).item(1)
                wkInfo.AddressId = resultList.ItemList(i).item(2)
                wkInfo.AddressName = resultList.ItemList(i).item(3)
                wkInfo.ReadFlg = resultList.ItemList(i).item(4)
                wkInfo.ReadDateTime = resultList.ItemList(i).item(5)

                returnList.Add(wkInfo)
                wkInfo = Nothing
            Next
        Catch ex As Exception
            ' The error goes first; rows added before the failure follow it.
            log.WriteLog(terminalId, WebFunction.LogFileFunction.LogType.ERR, "CmMessageModel", "GetMessageReciveInfo", ex.ToString)
            ' Only LoginCheckResult is set on this element; how it is filled depends on
            ' ExceptionCheckResult.
            returnList.Insert(0, New MessageReciveInfo With {.LoginCheckResult = ExceptionCheckResult(sessionId, terminalId, ex)})
        Finally
            ' Runs after success, after the early Exit Try and after an exception, so
            ' DisConnectCache is also called when ConnectCache returned False.
            If Not IsNothing(cache) Then
                cache.DisConnectCache(terminalId)
                'クラスファクトリオブジェクト破棄・後処理
                cache.ReleaseObject(factoryClass)
                cache.ReleaseObject(cacheSyslist)
                cache.ReleaseObject(resultList)
            End If
            log = Nothing
            cache = Nothing
        End Try

        Return returnList
    End Function

End Class
