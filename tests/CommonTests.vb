''' <summary>The session, cipher, message and log jobs of CommonController.</summary>
Public Class CommonTests

    <Fact>
    Public Sub QueryStringCipherGivesBackThePairs()
        ' The SortedDictionary keeps the keys in sorted order. "Note" holds an ampersand, which
        ' must not split the query.
        Dim pairs As New SortedDictionary(Of String, String) From {{"DeviceType", "4"}, {"LoginSId", "S0001"}, {"Note", "a&b"}}
        Dim query As String = Data(Make(Of CommonController).GetEncryptQueryString("S0001", "T0001", pairs))
        ' The query is "k=<number>&q=<cipher>". The number follows the two-character prefix of the
        ' first segment, and the cipher is everything after "&q=".
        Dim k As Integer = CInt(query.Split("&"c)(0).Substring(2))
        Dim q As String = query.Substring(query.IndexOf("&q=") + 3)

        Dim back As Hashtable = Data(Make(Of CommonController).GetDcryptQueryString("S0001", "T0001", k, q))
        Assert.Equal("4", back("DeviceType"))
        Assert.Equal("S0001", back("LoginSId"))
        ' The ampersand comes back as the full-width "＆", so a decoded value can never break a
        ' query string.
        Assert.Equal("a＆b", back("Note"))
        ' A wrong key number or text that is not a cipher gives "ERR" instead of pairs.
        Assert.Equal("ERR", Data(Make(Of CommonController).GetDcryptQueryString("S0001", "T0001", k + 1, q)))
        Assert.Equal("ERR", Data(Make(Of CommonController).GetDcryptQueryString("S0001", "T0001", k, "not-a-cipher")))
    End Sub

    <Fact>
    Public Sub CheckDBConnectAcceptsOnlyASignedInSession()
        ' The session must be signed in at the terminal given: S0001 passes at T0001 but fails at
        ' T0002.
        Assert.Equal(WebFunction.CommonConst.RET_API_NO_ERR, Data(Make(Of CommonController).CheckDBConnect("S0001", "Test", "T0001")))
        Assert.Equal(WebFunction.CommonConst.RET_API_EXEC_ERR, Data(Make(Of CommonController).CheckDBConnect("S9999", "Test", "T0001")))
        Assert.Equal(WebFunction.CommonConst.RET_API_EXEC_ERR, Data(Make(Of CommonController).CheckDBConnect("S0001", "Test", "T0002")))
    End Sub

    <Fact>
    Public Sub GetDBAddressReadsTheServerName()
        Assert.Equal("127.0.0.1", Data(Make(Of CommonController).GetDBAddress("S0001", "Test", "T0001")))
    End Sub

    <Fact>
    Public Sub CheckConnectAnswersTrue()
        ' CheckConnect answers with the plain string "True" rather than a value wrapped for Data.
        Assert.Equal("True", Make(Of CommonController).CheckConnect())
    End Sub

    <Fact>
    Public Sub SetCookieChangesTheLoginSettings()
        Dim controller = Make(Of CommonController)()
        ' 0 means set. The value lands in the response's "LoginSettings" cookie under the given
        ' key.
        Assert.Equal(0, Data(controller.SetCookie("UserFontSize", "3")))
        Assert.Equal("3", controller.Response.Cookies("LoginSettings")("UserFontSize"))
        ' Without any incoming cookie the call still answers 0.
        Assert.Equal(0, Data(Make(Of CommonController)(Nothing).SetCookie("UserFontSize", "3")))
    End Sub

    <Fact>
    Public Sub GetCookieAllGivesTheCookiesValues()
        Dim cookie As HttpCookie = Data(Make(Of CommonController).GetCookieAll())
        Assert.Equal("S0001", cookie("LoginSId"))
        Assert.Equal("T0001", cookie("TerminalId"))
        Assert.Equal("1", cookie("DeviceType"))
        Assert.Equal("U0001", cookie("UserId"))
        Assert.Equal("Yamada", cookie("UserName"))
        Assert.Equal("2", cookie("UserFontSize"))
        Assert.Equal("127.0.0.1", cookie("ApsrvList"))
    End Sub

    <Fact>
    Public Sub ChangeAPServerMovesTheSessionToAKnownServer()
        ' Success gives 0 and writes the new server into column 3 of the session's row.
        Dim done As ProcessingResultModel = Data(Make(Of CommonController).ChangeAPServer("localhost"))
        Assert.Equal(0, done.ErrorHandle)
        Assert.Equal("localhost", CacheActiveX.Store.Find("Session", "S0001")(3))

        ' A form field binds the untyped parameter as an array of strings: the change fails, and says so.
        Dim formPosted As ProcessingResultModel = Data(Make(Of CommonController).ChangeAPServer(New String() {"127.0.0.1"}))
        ' 99 reports the failure, and the stored server stays "localhost".
        Assert.Equal(99, formPosted.ErrorHandle)
        Assert.Equal("localhost", CacheActiveX.Store.Find("Session", "S0001")(3))

        Dim refused As ProcessingResultModel = Data(Make(Of CommonController).ChangeAPServer("10.0.0.99"))
        ' A server outside the known list gives 3 with message id "3" and a message text.
        Assert.Equal(3, refused.ErrorHandle)
        Assert.Equal("3", refused.ErrMsgInfo.MsgId)
        Assert.NotEmpty(refused.ErrMsgInfo.Message)

        ' An unknown session gets the LoginError status instead.
        Dim signedOut As ProcessingResultModel = Data(Make(Of CommonController)("LoginSId=S9999&TerminalId=T0001").ChangeAPServer("localhost"))
        Assert.Equal(WebFunction.CacheFunction.ErrorStatus.LoginError, CType(signedOut.ErrorHandle, WebFunction.CacheFunction.ErrorStatus))
    End Sub

    <Fact>
    Public Sub GetProgressImfoGivesTheImportFields()
        ' For MstMaterialImport the three progress fields are "1", "3" and "10".
        Dim progress As List(Of String) = Data(Make(Of CommonController).GetProgressImfo("S0001", "MstMaterialImport", "T0001"))
        Assert.Equal({"1", "3", "10"}, progress)
        ' An unknown process still returns a list, whose first field is empty.
        Assert.Empty(Data(Make(Of CommonController).GetProgressImfo("S0001", "NoImport", "T0001"))(0))
    End Sub

    <Fact>
    Public Sub GetMessageInfoReadsTheMessageMaster()
        Dim info As WebFunction.MessageInfo = Data(Make(Of CommonController).GetMessageInfo("T0001", "S0001", "Cm", "1", "Memo"))
        ' The last argument is substituted into the master text, so "Memo" appears in the
        ' question.
        Assert.Equal("Memoを保存しますか？", info.Message)
        Assert.Equal(2, info.BottonCount)
        ' BottonCaption always has three slots: two captions for the two buttons, with the third
        ' left empty.
        Assert.Equal({"はい", "いいえ", ""}, info.BottonCaption)

        Dim signedOut As WebFunction.MessageInfo = Data(Make(Of CommonController).GetMessageInfo("T0001", "S9999", "Cm", "1", "Memo"))
        ' An unknown session gets message "2" of sub "WebFunction" in place of the message asked
        ' for.
        Assert.Equal("2", signedOut.MsgId)
        Assert.Equal("WebFunction", signedOut.SubId)
    End Sub

    <Fact>
    Public Sub SaveUserMsgCheckedRecordsTheShownMessage()
        ' 0 means recorded, as a UserNonMessage row keyed by user, sub id and message id. An
        ' unknown session gets 1.
        Assert.Equal(0, Data(Make(Of CommonController).SaveUserMsgChecked("Cm", "7")))
        Assert.NotNull(CacheActiveX.Store.Find("UserNonMessage", "U0001", "Cm", "7"))
        Assert.Equal(1, Data(Make(Of CommonController)("LoginSId=S9999&TerminalId=T0001").SaveUserMsgChecked("Cm", "8")))
    End Sub

    <Fact>
    Public Sub DebugLogsLandInTheLogFile()
        ' The Guid marker makes these lines unique in a day log shared with other tests.
        Dim marker As String = Guid.NewGuid().ToString()
        ' The two calls answer differently: WriteDebugLog gives 0 and DebugLog gives "1".
        Assert.Equal(0, Data(Make(Of CommonController).WriteDebugLog("T0001", "S0001", "Test", "debug " & marker)))
        Assert.Equal("1", Data(Make(Of CommonController).DebugLog("S0001", "T0001", "info " & marker)))
        Dim log As String
        ' Read with the file shared for writing: tests of other classes log meanwhile.
        Using reader As New IO.StreamReader(New IO.FileStream(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "logs", Now.ToString("yyyyMMdd") & ".log"),
                                                              IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
            log = reader.ReadToEnd()
        End Using
        ' Each line is level, terminal, controller, method and text, separated by tabs.
        Assert.Contains("DEBUG" & vbTab & "T0001" & vbTab & "CommonController" & vbTab & "WriteDebugLog" & vbTab & "debug " & marker, log)
        Assert.Contains("INFO" & vbTab & "T0001" & vbTab & "CommonController" & vbTab & "DebugLog" & vbTab & "info " & marker, log)
    End Sub
End Class
