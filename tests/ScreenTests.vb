''' <summary>The screens: the ViewData that each action sets from the encrypted k/q query.</summary>
Public Class ScreenTests

    ''' <summary>The k/q query that the client gets from Common/GetEncryptQueryString for the seeded sign-in.</summary>
    Private Function Query(ByVal deviceType As String) As String
        Dim pairs As New SortedDictionary(Of String, String) From {{"DeviceType", deviceType}, {"LoginSId", "S0001"}, {"TerminalId", "T0001"}}
        Return Data(Make(Of CommonController).GetEncryptQueryString("S0001", "T0001", pairs))
    End Function

    ''' <summary>Checks that the view got the query's k and q as Qval and Qdata.</summary>
    Private Sub HasQuery(ByVal query As String, ByVal controller As Controller)
        Dim sent = HttpUtility.ParseQueryString(query)
        Assert.Equal(sent("k"), controller.ViewData("Qval"))
        Assert.Equal(sent("q"), controller.ViewData("Qdata"))
    End Sub

    <Fact>
    Public Sub MessageEntryScreensTakeTheQueryAndTheSetting()
        Dim q As String = Query("4")
        Dim entry = Make(Of MessageEntryController)(query:=q)
        Assert.IsType(Of ViewResult)(entry.MessageEntry())
        HasQuery(q, entry)
        Assert.Equal(1, entry.ViewData("MobileMode"))
        Assert.Equal(0, entry.ViewData("expirationDate"))
        Assert.Equal("1", entry.ViewData("LimitStartDateDispFlg"))

        Dim desk = Make(Of MessageEntryController)(query:=Query("1"))
        desk.MessageEntry()
        Assert.Equal(0, desk.ViewData("MobileMode"))

        Dim plain = Make(Of MessageEntryController)()
        plain.MessageEntry()
        Assert.Equal(0, plain.ViewData("MobileMode"))
        Assert.Null(plain.ViewData("Qval"))

        For Each screen As Func(Of MessageEntryController, ActionResult) In {
                Function(c) c.MessageEntrySettings(), Function(c) c.MessageDestination(),
                Function(c) c.MessageAppend(), Function(c) c.MessagePatientRelated()}
            Dim other = Make(Of MessageEntryController)(query:=q)
            Assert.IsType(Of ViewResult)(screen(other))
            HasQuery(q, other)
        Next
    End Sub

    <Fact>
    Public Sub MessageBoardEntryIsMobileForDeviceType6()
        Dim q As String = Query("6")
        Dim board = Make(Of MessageBoardEntryController)(query:=q)
        Assert.IsType(Of ViewResult)(board.MessageBoardEntry())
        HasQuery(q, board)
        Assert.Equal(1, board.ViewData("MobileMode"))
    End Sub

    <Fact>
    Public Sub MyGroupScreensTakeTheQuery()
        Dim q As String = Query("4")
        Dim edit = Make(Of MyGroupController)(query:=q)
        Assert.IsType(Of ViewResult)(edit.MyGroupEdit())
        HasQuery(q, edit)
        Assert.Equal(0, edit.ViewData("MobileMode"))

        Dim selection = Make(Of MyGroupController)(query:=q)
        Assert.IsType(Of ViewResult)(selection.MyGroupSelection())
        HasQuery(q, selection)
        Assert.IsType(Of ViewResult)(Make(Of MyGroupController)().MyGroupRegister())
        Assert.IsType(Of ViewResult)(Make(Of MyGroupController)().MyGroupSort())
    End Sub

    <Fact>
    Public Sub MessageStampIsMobileForDeviceType4()
        Dim q As String = Query("4")
        Dim stamp = Make(Of MessageStampController)(query:=q)
        Assert.IsType(Of ViewResult)(stamp.MessageStamp())
        HasQuery(q, stamp)
        Assert.Equal(1, stamp.ViewData("MobileMode"))
    End Sub

    <Fact>
    Public Sub MessageEntryMoblieShowsItsScreen()
        Assert.IsType(Of ViewResult)(Make(Of MessageEntryMoblieController)().MessageEntryMoblie())
    End Sub
End Class
