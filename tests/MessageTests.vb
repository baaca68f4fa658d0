''' <summary>The message jobs: send and read, drafts, recipient state, board, stamps, look-ups, address groups.</summary>
Public Class MessageTests

    Private Const SignedOut As String = "LoginSId=S9999&TerminalId=T0001&UserId=U0001"

    ''' <summary>Sends a message from U0001 about P0001 to U0001 (alone) and U0002 (through a group); its number.</summary>
    Private Shared Function Send(ByVal subject As String, Optional ByVal processInfo As String = "") As String
        ' Recipients are "|"-separated entries of class, group id, group name and user. Class 1
        ' with blank group fields names a user alone, and class 2 names one through a group.
        ' 20240101 is the limit start date.
        Return Data(Make(Of MessageEntryController).SetMessageSendData("", "P0001", "1", subject, "本文", "2", "", "1",
                    "1,,,U0001|2,G1,病棟グループ,U0002", processInfo, "U0001", "0", "20240101"))
    End Function

    <Fact>
    Public Sub SentMessageReadsBack()
        ' The processes use the same "|"-separated layout. They come back as sequences 1 and 2 in
        ' entry order.
        Dim messageNo As String = Send("検査結果", "1,02,1,K0002|2,11,1,K0003")
        Dim tomorrow As Integer = CInt(Today.AddDays(1).ToString("yyyyMMdd"))

        Dim sent As MessageSendDataResultModel = Data(Make(Of MessageEntryController).GetTargetMessageSendData(messageNo))
        Assert.Equal({messageNo, "鈴木 一郎", "重要", "検査結果"}, {sent.MessageNo, sent.PatientName, sent.ImportanceName, sent.Subject})
        ' LimitDate is expected to be tomorrow's yyyyMMdd as an integer, while LimitStartDate
        ' keeps the 20240101 given.
        Assert.Equal(tomorrow, sent.LimitDate)
        Assert.Equal("U0001", sent.CreationInfo.UserId)
        Assert.Equal("検査結果", Data(Make(Of MessageBoardEntryController).GetTargetMessageSendData(messageNo)).Subject)

        Dim whole As MessageSendDataListResultModel = Data(Make(Of MessageEntryController).GetTargetMessageData(messageNo))
        Assert.Equal(20240101, whole.LimitStartDate)
        ' Recipients read back in entry order: the user sent alone first, labelled 個人, then the
        ' group member, labelled マイグループ.
        Assert.Equal({"山田 太郎", "佐藤 花子"}, whole.ReceiveList.Select(Function(r) r.AddressName))
        Assert.Equal({"個人", "マイグループ"}, whole.ReceiveList.Select(Function(r) r.AddressGroupClassName))
        Assert.Equal({"血液検査", "外来経過記録"}, whole.ProcessList.Select(Function(p) p.DerivationKeyName))

        Dim processes As List(Of MessageProcessDataResultModel) = Data(Make(Of MessageEntryController).GetMessageProcessDataList(messageNo))
        Assert.Equal({1, 2}, processes.Select(Function(p) p.ProcessSeq))
        Assert.Equal({"オーダ", "記録"}, processes.Select(Function(p) p.ActivityTypeName))
        Assert.Equal({"検査", "経過記録"}, processes.Select(Function(p) p.MedicalDataTypeName))
    End Sub

    <Fact>
    Public Sub DraftsAreStoredChangedAndDeleted()
        ' An empty number creates the draft and returns its new number.
        Dim messageNo As String = Data(Make(Of MessageEntryController).SetWkMessageSendData("", "P0002", "2", "下書き", "本文", "", "20240301", "0", "2,G1,病棟グループ,U0002", "", "010", ""))
        ' Passing that number back updates the same draft and returns the same number, so the
        ' subject becomes 下書き2.
        Assert.Equal(messageNo, Data(Make(Of MessageEntryController).SetWkMessageSendData(messageNo, "P0002", "2", "下書き2", "本文", "", "20240301", "0", "2,G1,病棟グループ,U0002", "", "010", "")))

        Dim draft As WkMessageSendDataResultModel = Data(Make(Of MessageEntryController).GetTargetWkMessageData(messageNo))
        ' Importance "2" reads back as 至急. The group id and group name come from the single
        ' recipient entry.
        Assert.Equal({"高橋 幸子", "至急", "下書き2", "G1", "病棟グループ"}, {draft.PatientName, draft.ImportanceName, draft.Subject, draft.AddressGroupId, draft.AddressGroupName})
        Assert.Equal(20240301, draft.LimitDate)

        Assert.Equal("1", Data(Make(Of MessageEntryController).DeleteWkMessageSendData(messageNo)))
        ' After deletion the lookup returns an empty model rather than nothing.
        Assert.Equal("", Data(Make(Of MessageEntryController).GetTargetWkMessageData(messageNo)).Subject)
    End Sub

    <Fact>
    Public Sub ReplyAndForwardMarkTheUsersOwnRow()
        Dim messageNo As String = Send("返信")
        ' Both flags touch only the row of the signed-in user U0001. "77" is kept as the forward
        ' source.
        Assert.Equal(1, Data(Make(Of MessageEntryController).UpdateReplyFlg(messageNo, 1)))
        Assert.Equal(1, Data(Make(Of MessageEntryController).UpdateForwardFlg(messageNo, 1, "77")))

        Dim own As MessageReceiveDataResultModel = Data(Make(Of MessageBoardEntryController).GetTargetMessageReceiveData(messageNo, "U0001"))
        Assert.Equal({1, 1}, {own.ReplyFlg, own.ForwardFlg})
        Assert.Equal("77", own.ForwardSourceMessageNo)
        Dim other As MessageReceiveDataResultModel = Data(Make(Of MessageBoardEntryController).GetTargetMessageReceiveData(messageNo, "U0002"))
        Assert.Equal({0, 0}, {other.ReplyFlg, other.ForwardFlg})
    End Sub

    <Fact>
    Public Sub ReadAndDeleteMarkTheAddressedRow()
        Dim messageNo As String = Send("既読")
        ' These calls take the address id, so U0002's row is changed, while ReadInfo records the
        ' signed-in U0001 as the one who read it.
        Assert.Equal(1, Data(Make(Of MessageBoardEntryController).UpdateReadFlgByAddressId(messageNo, "U0002", 1)))
        Assert.Equal(1, Data(Make(Of MessageBoardEntryController).DeleteSendMessage(messageNo, "U0002")))

        Dim read As MessageReceiveDataResultModel = Data(Make(Of MessageBoardEntryController).GetTargetMessageReceiveData(messageNo, "U0002"))
        Assert.Equal({1, 1}, {read.ReadFlg, read.DelFlg})
        Assert.Equal("U0001", read.ReadInfo.UserId)
        Assert.Equal(0, Data(Make(Of MessageBoardEntryController).GetTargetMessageReceiveData(messageNo, "U0001")).ReadFlg)
    End Sub

    <Fact>
    Public Sub GetDestinationNameGivesTheSavedLayoutName()
        ' The name comes from a screen layout saved under the program with layout code "DispInfo"
        ' and control "Destination". Before such a layout exists, the answer is "".
        Assert.Equal("", Data(Make(Of MessageBoardEntryController).GetDestinationName("MsgTestBoard")))
        Assert.Equal(1, Data(Make(Of CommonController).SaveScreenLayout("T0001", "S0001", "MsgTestBoard", "0", "DispInfo", "病棟", "Destination", 0, 0, 0, 0, 0, "1,2")))
        Assert.Equal("病棟", Data(Make(Of MessageBoardEntryController).GetDestinationName("MsgTestBoard")))
    End Sub

    <Fact>
    Public Sub MessageStampReadsBackWithItsProcesses()
        ' Importance 2 reads back as 至急, as for drafts, and relative date code "4" is kept as
        ' given.
        Dim stampId As String = Data(Make(Of MessageEntryController).SetMessageStampData("", 2, "件名", "本文", "4", 0, 1, "1,02,1,K0002", "1", "0", "検査依頼", "詳細"))
        Assert.NotEmpty(stampId)

        Dim stamp As MessageStampDataResultModel = Data(Make(Of MessageEntryController).GetTargetMessageStampData(stampId))
        Assert.Equal({"検査依頼", "至急", "件名", "4"}, {stamp.StampName, stamp.ImportanceName, stamp.Subject, stamp.RelativeDateCode})
        Assert.Equal(1, stamp.ReadRequestFlg)

        Dim processes As List(Of MessageProcessStampDataResultModel) = Data(Make(Of MessageEntryController).GetMessageProcessStampDataList(stampId))
        Assert.Equal({"検査"}, processes.Select(Function(p) p.MedicalDataTypeName))
        Assert.Equal({"血液検査"}, processes.Select(Function(p) p.DerivationKeyName))
    End Sub

    <Fact>
    Public Sub GetRelativeDateListGivesTheMaster()
        Dim dates As List(Of RelativeDateResultModel) = Data(Make(Of MessageEntryController).GetRelativeDateList())
        Assert.Equal({"今日", "明日", "N日後", "1週間後", "1ヶ月後"}, dates.Select(Function(d) d.RelativeDateName))
        ' The fifth entry, 1ヶ月後, has calculated class 3 and add value 1.
        Assert.Equal({3, 1}, {dates(4).CalculatedClass, dates(4).AddValue})
    End Sub

    <Fact>
    Public Sub GetPostGivesThePostsOfTheClass()
        Dim posts As List(Of PostClassResultModel) = Data(Make(Of MessageEntryController).GetPost("Cm", 2, "1"))
        ' Class 2 with "1" lists 020 and 030 with RowCount 2 and 3. 030 comes back even though its
        ' limit ended on 20191231.
        Assert.Equal({"020", "030"}, posts.Select(Function(p) p.PostCode))
        Assert.Equal({2, 3}, posts.Select(Function(p) p.RowCount))
        Assert.Equal(20191231, posts(1).LimitEndDate)
    End Sub

    <Fact>
    Public Sub GetPatientMedicalDataListFiltersByDateAndActivity()
        ' From 20240111 with these activity filters, only K0002 remains. Its date is shown with
        ' slashes.
        Dim found As List(Of PatientMedicalDataListResultModel) = Data(Make(Of MessageEntryController).GetPatientMedicalDataList("Cm", 0, "P0001", 20240111, 0, 1))
        Assert.Equal({"K0002"}, found.Select(Function(d) d.KeyCode))
        Assert.Equal({"2024/01/15", "検査", "血液検査"}, {found(0).DispDate, found(0).DataTypeName, found(0).Title})
    End Sub

    <Fact>
    Public Sub GetDocInfoExternalGivesTheSystemIds()
        Dim doc As DocInfoExternal = Data(Make(Of MessageEntryController).GetDocInfoExternal("T0001", "S0001", "Cm", "D0001"))
        Assert.Equal({"TEAMS", "TD-0001"}, {doc.SystemCode, doc.SystemDocId})
        Dim plain As DocInfoExternal = Data(Make(Of MessageEntryController).GetDocInfoExternal("T0001", "S0001", "Cm", "D9999"))
        ' An unknown document gives empty strings, not Nothing.
        Assert.Equal({"", ""}, {plain.SystemCode, plain.SystemDocId})
    End Sub

    ''' <summary>The names of the address groups of a class, in display order.</summary>
    Private Shared Function Groups(ByVal addressGroupClass As Integer, ByVal includeDel As Integer) As List(Of AddressGroupResultModel)
        ' The list is read with the default cookie. includeDel 1 adds deleted groups to it.
        Return Data(Make(Of MyGroupController).GetAddressGroupList(addressGroupClass, includeDel))
    End Function

    <Fact>
    Public Sub AddressGroupsListInTheirNewOrder()
        ' An empty id creates a group, and 1 means stored. No other test in these files creates a
        ' class-7 group, so the list holds just these two.
        Assert.Equal(1, Data(Make(Of MyGroupController).SetAddressGroup("", "甲", 7, "", "")))
        Assert.Equal(1, Data(Make(Of MyGroupController).SetAddressGroup("", "乙", 7, "", "")))
        Dim ids = Groups(7, 0).Select(Function(g) g.AddressGroupId).ToList()
        Assert.Equal({"甲", "乙"}, Groups(7, 0).Select(Function(g) g.AddressGroupName))

        ' The new order is given as the ids joined by commas, first to last.
        Assert.Equal(1, Data(Make(Of MyGroupController).UpdateAddressGroupDispNo(ids(1) & "," & ids(0))))
        Assert.Equal({"乙", "甲"}, Groups(7, 0).Select(Function(g) g.AddressGroupName))
    End Sub

    <Fact>
    Public Sub DeletedAddressGroupsShowOnlyWithIncludeDel()
        Data(Make(Of MyGroupController).SetAddressGroup("", "丙", 8, "1", ""))
        Data(Make(Of MyGroupController).SetAddressGroup("", "丁", 8, "2", ""))
        ' The first listed group, 丙, is deleted.
        Assert.Equal(1, Data(Make(Of MyGroupController).DeleteAddressGroup(Groups(8, 0)(0).AddressGroupId)))

        Assert.Equal({"丁"}, Groups(8, 0).Select(Function(g) g.AddressGroupName))
        ' With includeDel 1 the deleted group stays in its place, flagged DelFlg 1.
        Assert.Equal({"丙:1", "丁:0"}, Groups(8, 1).Select(Function(g) g.AddressGroupName & ":" & g.DelFlg))
    End Sub

    <Fact>
    Public Sub MyGroupsAreListedToTheirOwnerOnly()
        Data(Make(Of MyGroupController).SetAddressGroup("", "己", 2, "", ""))
        Assert.Contains("己", Groups(2, 0).Select(Function(g) g.AddressGroupName))
        ' Class 2 groups are listed to their creator only. The SecondTerminal session does not see
        ' 己.
        Dim other As List(Of AddressGroupResultModel) = Data(Make(Of MyGroupController)(SecondTerminal).GetAddressGroupList(2, 0))
        Assert.DoesNotContain("己", other.Select(Function(g) g.AddressGroupName))
    End Sub

    <Fact>
    Public Sub AddressGroupDetailsNameTheirItems()
        ' Detail entries are "|"-separated as class, item class and code: item class 1 names a
        ' user and item class 2 a department code.
        Data(Make(Of MyGroupController).SetAddressGroup("", "戊", 9, "", "2,1,U0002|2,2,010"))
        Dim details As List(Of AddressGroupDetailResultModel) = Data(Make(Of MyGroupController).GetAddressGroupDetailList(Groups(9, 0)(0).AddressGroupId))
        Assert.Equal({"職員:佐藤 花子", "部署:内科"}, details.Select(Function(d) d.ItemClassName & ":" & d.ItemCodeName))
        ' Each row's AddressGroupClass is the first field of its entry, 2, not the group's class
        ' 9.
        Assert.Equal({2, 2}, details.Select(Function(d) d.AddressGroupClass))
    End Sub

    <Fact>
    Public Sub SignedOutSessionIsRefused()
        ' Writes refuse with "0" or 0, and GetDestinationName with "". Reads below return a model
        ' or single-row list that carries LoginError.
        Assert.Equal("0", Data(Make(Of MessageEntryController)(SignedOut).SetMessageSendData("", "P0001", "1", "x", "x", "", "", "0", "1,,,U0001", "", "U0001", "0", "0")))
        Assert.Equal("0", Data(Make(Of MessageEntryController)(SignedOut).SetWkMessageSendData("", "P0001", "1", "x", "x", "", "", "0", "", "", "", "")))
        Assert.Equal(0, Data(Make(Of MessageEntryController)(SignedOut).UpdateReplyFlg("1", 1)))
        Assert.Equal(0, Data(Make(Of MyGroupController)(SignedOut).SetAddressGroup("", "x", 6, "", "")))
        Assert.Equal("", Data(Make(Of MessageBoardEntryController)(SignedOut).GetDestinationName("MsgTestBoard")))

        Dim sent As MessageSendDataResultModel = Data(Make(Of MessageEntryController)(SignedOut).GetTargetMessageSendData("1"))
        Assert.Equal(WebFunction.CacheFunction.ErrorStatus.LoginError, CType(sent.LoginCheckResult.ErrorHandle, WebFunction.CacheFunction.ErrorStatus))
        Dim groups As List(Of AddressGroupResultModel) = Data(Make(Of MyGroupController)(SignedOut).GetAddressGroupList(7, 0))
        Assert.Equal(WebFunction.CacheFunction.ErrorStatus.LoginError, CType(groups.Single().LoginCheckResult.ErrorHandle, WebFunction.CacheFunction.ErrorStatus))
    End Sub

    <Fact>
    Public Sub UnknownOrAbsentMessageNumberFindsNothing()
        ' A message is sent first, so the stored data is not empty when the lookups below still
        ' find nothing.
        Send("ほかのメッセージ")
        ' A Nothing number behaves like an unknown one: empty fields, and 0 from updates.
        Assert.Equal("", Data(Make(Of MessageEntryController).GetTargetMessageSendData(Nothing)).PatientId)
        Assert.Equal(0, Data(Make(Of MessageEntryController).UpdateReplyFlg(Nothing, 1)))
        Assert.Equal("", Data(Make(Of MessageEntryController).GetTargetMessageSendData("999999")).PatientId)
        Dim whole As MessageSendDataListResultModel = Data(Make(Of MessageEntryController).GetTargetMessageData("999999"))
        Assert.Equal("", whole.PatientId)
        Assert.Empty(whole.ReceiveList)
        ' For an unknown number, GetTargetMessageData also sets ErrorHandle 99 and leaves its
        ' lists empty.
        Assert.Equal(99, whole.LoginCheckResult.ErrorHandle)
        Assert.Empty(Data(Make(Of MessageEntryController).GetMessageProcessDataList("999999")))
        Assert.Equal("", Data(Make(Of MessageBoardEntryController).GetTargetMessageReceiveData("999999", "U0001")).AddressId)
        Assert.Equal(0, Data(Make(Of MessageEntryController).UpdateReplyFlg("999999", 1)))
        Assert.Equal(0, Data(Make(Of MessageBoardEntryController).UpdateReadFlgByAddressId("999999", "U0001", 1)))
        Assert.Equal(0, Data(Make(Of MessageBoardEntryController).DeleteSendMessage("999999", "U0001")))
    End Sub
End Class
