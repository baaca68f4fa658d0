''' <summary>The screens: the ViewData that each action sets from the encrypted k/q query.</summary>
Public Class ScreenTests

    ''' <summary>The k/q query that the client gets from Common/GetEncryptQueryString for the seeded sign-in.</summary>
    Private Function Query(ByVal deviceType As String) As String
        ' The device type is the only value that varies between tests; session and terminal match
        ' the seeded sign-in S0001 at T0001.
        Dim pairs As New SortedDictionary(Of String, String) From {{"DeviceType", deviceType}, {"LoginSId", "S0001"}, {"TerminalId", "T0001"}}
        ' The JSON data of the answer is used as the query string itself, which Opened later
        ' parses for k and q.
        Return Data(Make(Of CommonController).GetEncryptQueryString("S0001", "T0001", pairs))
    End Function

    ''' <summary>Opens a screen with the query and checks that it shows a view with k and q as Qval and Qdata.</summary>
    Private Function Opened(Of T As {Controller, New})(ByVal query As String, ByVal screen As Func(Of T, ActionResult)) As T
        Dim controller = Make(Of T)(query:=query)
        ' Any result other than a view, such as a redirect, fails here before ViewData is checked.
        Assert.IsType(Of ViewResult)(screen(controller))
        ' k and q are read back from the same text the controller got, so the expected values need
        ' no decryption in the test.
        Dim sent = HttpUtility.ParseQueryString(query)
        Assert.Equal(sent("k"), controller.ViewData("Qval"))
        Assert.Equal(sent("q"), controller.ViewData("Qdata"))
        Return controller
    End Function

    <Fact>
    Public Sub MessageEntryScreensTakeTheQueryAndTheSetting()
        ' Device type 4 gives MobileMode 1, while device type 1 a few lines below gives 0.
        Dim entry = Opened(Of MessageEntryController)(Query("4"), Function(c) c.MessageEntry())
        Assert.Equal(1, entry.ViewData("MobileMode"))
        Assert.Equal(0, entry.ViewData("expirationDate"))
        Assert.Equal("1", entry.ViewData("LimitStartDateDispFlg"))
        Assert.Equal(0, Opened(Of MessageEntryController)(Query("1"), Function(c) c.MessageEntry()).ViewData("MobileMode"))

        ' With only the default SignedIn cookie and no query, the screen still sets MobileMode 0
        ' but leaves Qval as Nothing.
        Dim plain = Make(Of MessageEntryController)()
        plain.MessageEntry()
        Assert.Equal(0, plain.ViewData("MobileMode"))
        Assert.Null(plain.ViewData("Qval"))

        Assert.Equal(0, Opened(Of MessageEntryController)(Query("1"), Function(c) c.MessageEntrySettings()).ViewData("expirationDate"))
        ' These screens are checked only for a view and for the k and q copies.
        Opened(Of MessageEntryController)(Query("1"), Function(c) c.MessageDestination())
        Opened(Of MessageEntryController)(Query("1"), Function(c) c.MessageAppend())
        Opened(Of MessageEntryController)(Query("1"), Function(c) c.MessagePatientRelated())
    End Sub

    <Fact>
    Public Sub MessageBoardEntryIsMobileForDeviceType6()
        Assert.Equal(1, Opened(Of MessageBoardEntryController)(Query("6"), Function(c) c.MessageBoardEntry()).ViewData("MobileMode"))
    End Sub

    <Fact>
    Public Sub MyGroupScreensTakeTheQuery()
        Assert.Equal(1, Opened(Of MyGroupController)(Query("4"), Function(c) c.MyGroupEdit()).ViewData("MobileMode"))
        Opened(Of MyGroupController)(Query("4"), Function(c) c.MyGroupSelection())
        ' Register and Sort are opened with no query and checked only for a view.
        Assert.IsType(Of ViewResult)(Make(Of MyGroupController)().MyGroupRegister())
        Assert.IsType(Of ViewResult)(Make(Of MyGroupController)().MyGroupSort())
    End Sub

    <Fact>
    Public Sub MessageStampIsMobileForDeviceType4()
        Assert.Equal(1, Opened(Of MessageStampController)(Query("4"), Function(c) c.MessageStamp()).ViewData("MobileMode"))
    End Sub

    <Fact>
    Public Sub MessageEntryMoblieShowsItsScreen()
        ' No query is passed, so only the view type is checked.
        Assert.IsType(Of ViewResult)(Make(Of MessageEntryMoblieController)().MessageEntryMoblie())
    End Sub
End Class
