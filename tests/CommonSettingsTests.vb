''' <summary>
''' The common jobs of CommonController that serve the screens: menus, layouts, settings, dates, usage history,
''' patients, patient locks and authentication.
''' </summary>
Public Class CommonSettingsTests

    ''' <summary>The seeded second session S0002 of user U0002 at terminal T0002.</summary>
    Private Const SignedOut As String = "LoginSId=S9999&TerminalId=T0001&UserId=U0001&DeviceType=1"

    ''' <summary>
    ''' Builds the CommonController through Make with the given cookie string, SignedIn by default.
    ''' The refusal tests pass SignedOut or Nothing to see how an unknown or absent session is
    ''' answered.
    ''' </summary>
    Private Shared Function Common(Optional ByVal cookie As String = SignedIn) As CommonController
        Return Make(Of CommonController)(cookie)
    End Function

    ''' <summary>
    ''' The third argument picks the menu set. "0" yields the three seeded items M001, M002 and M101
    ''' in that order. "1" narrows them to M101 alone, whose Parameter carries "mode=1".
    ''' </summary>
    <Fact>
    Public Sub GetMenuInfoGivesTheUserAndTheMenusOfTheDevice()
        ' Per-item display fields come back as read: the first item has FontSize 2 and the second
        ' has MultiFlg 1.
        Dim menu As MenuResultModel = Data(Common().GetMenuInfo("Test", "CmMessageEntry", "0"))
        Assert.Equal("山田 太郎", menu.UserName)
        Assert.Equal({"M001", "M002", "M101"}, menu.MenuInfo.Select(Function(m) m.MenuItem))
        Assert.Equal(2, menu.MenuInfo(0).FontSize)
        Assert.Equal(1, menu.MenuInfo(1).MultiFlg)

        Dim own As MenuResultModel = Data(Common().GetMenuInfo("Test", "CmMessageEntry", "1"))
        Assert.Equal("M101", own.MenuInfo.Single().MenuItem)
        Assert.Equal("mode=1", own.MenuInfo(0).Parameter)
    End Sub

    <Fact>
    Public Sub GetMenuContentByIdGivesTheContent()
        ' The result is a Hashtable keyed by the requested menu id. Its value is the stored JSON
        ' text, returned unparsed.
        Dim menu As Hashtable = Data(Common().GetMenuContentById("S0001", "T0001", "CM11"))
        Assert.Equal("[{""text"":""患者情報"",""action"":""patient""}]", menu("CM11"))
    End Sub

    <Fact>
    Public Sub GetMenuContentByCategoryGivesTheCategorysMenus()
        ' The category "Message" holds exactly two menu ids. The CM02 entry's text must include a
        ' "delete" action.
        Dim menus As Hashtable = Data(Common().GetMenuContentByCategory("S0001", "T0001", "Message"))
        Assert.Equal(2, menus.Count)
        Assert.Contains("delete", CStr(menus("CM02")))
    End Sub

    <Fact>
    Public Sub SaveFormLayoutIsReadBackByGetFormLayout()
        ' The arguments run top, left, height, width, state and then free text, and the read-back
        ' fields come in the same order, so 10, 20, 300, 400, 2 return one for one. A return of 1
        ' means stored.
        Assert.Equal(1, Data(Common().SaveFormLayout("T0001", "S0001", "SettingsForm", 10, 20, 300, 400, 2, "split=1")))
        Dim form As FormLayoutResultModel = Data(Common().GetFormLayout("T0001", "S0001", "SettingsForm"))
        Assert.Equal({10, 20, 300, 400, 2}, {form.TopLocation, form.LeftLocation, form.HeightSize, form.WidthSize, form.FormState})
        Assert.Equal("split=1", form.OtherInfo)
    End Sub

    <Fact>
    Public Sub SaveScreenLayoutIsReadBackByGetScreenLayout()
        ' A screen layout is keyed by program, admit class ("1"), layout code ("Grid") and control
        ' ("grdList"). GetScreenLayout takes those four keys, not the display name, and returns
        ' the name "一覧" with the sizes.
        Assert.Equal(1, Data(Common().SaveScreenLayout("T0001", "S0001", "SettingsScreen", "1", "Grid", "一覧", "grdList", 5, 6, 70, 80, 1, "cols=3")))
        Dim layout As LayoutResultModel = Data(Common().GetScreenLayout("T0001", "S0001", "SettingsScreen", "1", "Grid", "grdList"))
        Assert.Equal("一覧", layout.LayoutName)
        Assert.Equal({5, 6, 70, 80, 1}, {layout.TopLocation, layout.LeftLocation, layout.HeightSize, layout.WidthSize, layout.WindowStatus})
        Assert.Equal("cols=3", layout.OtherInfo)
    End Sub

    <Fact>
    Public Sub SaveScreenLayoutListStoresEachItem()
        ' Every field is a JSON string, numbers included ("50"), yet the read-back LeftLocation is
        ' the integer 50. The two items share program, admit class and layout code and differ only
        ' in ctrl, so both must survive as separate rows.
        Dim items As String = "[{""programId"":""SettingsList"",""admitClass"":""0"",""layoutCode"":""Pane"",""layoutName"":""左"",""ctrl"":""left"",""topLocation"":""1"",""leftLocation"":""2"",""height"":""3"",""width"":""4"",""windowStatus"":""0"",""otherInfo"":""""}," &
                              "{""programId"":""SettingsList"",""admitClass"":""0"",""layoutCode"":""Pane"",""layoutName"":""右"",""ctrl"":""right"",""topLocation"":""1"",""leftLocation"":""50"",""height"":""3"",""width"":""4"",""windowStatus"":""1"",""otherInfo"":""x""}]"
        ' One call stores the whole list and returns 1. Each row is then fetched by its own ctrl
        ' key ("right", then "left").
        Assert.Equal(1, Data(Common().SaveScreenLayoutList("T0001", "S0001", "SettingsList", items)))
        Dim right As LayoutResultModel = Data(Common().GetScreenLayout("T0001", "S0001", "SettingsList", "0", "Pane", "right"))
        Assert.Equal("右", right.LayoutName)
        Assert.Equal(50, right.LeftLocation)
        Assert.Equal("左", Data(Common().GetScreenLayout("T0001", "S0001", "SettingsList", "0", "Pane", "left")).LayoutName)
    End Sub

    <Fact>
    Public Sub GetEnvironmentSetupDataGivesTheValueAsked()
        ' The last argument chooses which value of the item is returned. Here value 2 of
        ' Cm/GeneralSearch/UsageHistoryFrequently/Use is "DIS|STAMP".
        Assert.Equal("DIS|STAMP", Data(Common().GetEnvironmentSetupData("T0001", "S0001", "Cm", "GeneralSearch", "UsageHistoryFrequently", "Use", 2)))
    End Sub

    <Fact>
    Public Sub GetEnvironmentSetupAllDataGivesEveryValue()
        ' Every value of one item comes back in a single string joined by tabs: "1", "0" and "1"
        ' here.
        Assert.Equal("1" & vbTab & "0" & vbTab & "1", Data(Common().GetEnvironmentSetupAllData("T0001", "S0001", "Od", "ElectronicPrescription", "Settings", "Common")))
    End Sub

    <Fact>
    Public Sub GetElecPreEnvironmentSetupDataGivesTheValueAsked()
        ' Value number 3 of the same item is "1", which matches the third tab field of the string
        ' GetEnvironmentSetupAllData returns.
        Assert.Equal("1", Data(Common().GetElecPreEnvironmentSetupData("T0001", "S0001", "Od", "ElectronicPrescription", "Settings", "Common", 3)))
    End Sub

    <Fact>
    Public Sub GetEnvironmentSetupDataListFillsEachItem()
        ' Each item names its own sub, process, section, item and value number, and arrives with
        ' setValue blank for the call to fill.
        Dim items As String = "[{""subId"":""Cm"",""processId"":""GeneralSearch"",""sectionId"":""UsageHistoryFrequently"",""itemId"":""Use"",""valueNumber"":""1"",""setValue"":""""}," &
                              "{""subId"":""Cm"",""processId"":""Package"",""sectionId"":""Version"",""itemId"":""Version"",""valueNumber"":""2"",""setValue"":""""}]"
        ' Results keep the request order. The second item resolves to "2.1.0", the same version
        ' GetApplicationName reports, and ErrorHandle 0 marks success.
        Dim result As EnviromentSetupDataModel = Data(Common().GetEnvironmentSetupDataList("T0001", "S0001", items))
        Assert.Equal({"1", "2.1.0"}, result.EnviromentSetupList.Select(Function(item) item.setValue))
        Assert.Equal(0, result.MessageInfo.ErrorHandle)
    End Sub

    <Fact>
    Public Sub GetApplicationNameGivesNameAndVersion()
        ' The answer is a three-element array: name, version, and an empty third element.
        Assert.Equal({"メッセージ", "2.1.0", ""}, Data(Common().GetApplicationName("S0001", "T0001")))
    End Sub

    <Fact>
    Public Sub GetServerDateTimeGivesWarekiTimeAndWeekday()
        ' The answer is one string of three comma-separated parts: the wareki date, the time and
        ' the weekday.
        Dim parts As String() = CStr(Data(Common().GetServerDateTime())).Split(","c)
        ' The Reiwa year is the calendar year minus 2018, so 2024 gives 令和6年. Month and day are
        ' not zero-padded.
        Assert.Equal(String.Format("令和{0}年{1}月{2}日", Today.Year - 2018, Today.Month, Today.Day), parts(0))
        Assert.Matches("^\d\d:\d\d:\d\d$", parts(1))
        ' DayOfWeek counts Sunday as 0, so it indexes straight into "日月火水木金土". For example,
        ' Wednesday (3) gives 水.
        Assert.Equal("日月火水木金土".Substring(Today.DayOfWeek, 1), parts(2))
    End Sub

    <Fact>
    Public Sub ChangeDateMovesByTheInterval()
        ' Adding a month clamps to the month's end: 20240131 + 1 M gives 20240229, since February
        ' 2024 has 29 days.
        Assert.Equal("20240229", Data(Common().ChangeDate("20240131", "M", "1")))
        ' The interval is a signed string. D "-31" steps back 31 days from 20240131 to 20231231,
        ' across the year boundary.
        Assert.Equal("20231231", Data(Common().ChangeDate("20240131", "D", "-31")))
        ' W counts weeks: "2" adds 14 days, so 20240131 becomes 20240214. Y "-3" keeps month and
        ' day, giving 20210131.
        Assert.Equal("20240214", Data(Common().ChangeDate("20240131", "W", "2")))
        Assert.Equal("20210131", Data(Common().ChangeDate("20240131", "Y", "-3")))
    End Sub

    <Fact>
    Public Sub GetDayMoveDateSkipsClosedDays()
        ' The first argument picks the calendar. For P0002, moving 1 day forward from 20240502
        ' lands on 20240507, so 0503 to 0506 are skipped as closed. Moving 1 back from 20240507
        ' returns to 20240502.
        Assert.Equal("20240507", Data(Common().GetDayMoveDate("P0002", "20240502", "Future", "1")))
        Assert.Equal("20240502", Data(Common().GetDayMoveDate("P0002", "20240507", "Before", "1")))
        ' A count of "0" backwards gives 20240506, the plain previous day, even though the two
        ' cases above treat 20240506 as closed.
        Assert.Equal("20240506", Data(Common().GetDayMoveDate("P0002", "20240507", "Before", "0")))
        ' For P0001, moving 2 days forward from 20240502 reaches 20240510, so that calendar closes
        ' a different set of days.
        Assert.Equal("20240510", Data(Common().GetDayMoveDate("P0001", "20240502", "Future", "2")))
    End Sub

    <Fact>
    Public Sub ConvertWarekiGivesTheEraDate()
        ' Mode "1" gives the kanji era form. Input is accepted both as yyyyMMdd and as yyyy/MM/dd.
        Assert.Equal("令和6年1月31日", Data(Common().ConvertWareki("T0001", "S0001", "Test", "U0001", "20240131", "1")))
        ' 1989/01/07 is the last day of Showa, so it must come out as 昭和64年1月7日, not as a Heisei
        ' date.
        Assert.Equal("昭和64年1月7日", Data(Common().ConvertWareki("T0001", "S0001", "Test", "U0001", "1989/01/07", "1")))
        ' Mode "2" gives a two-digit era year and zero-padded month and day separated by dots:
        ' 2024-01-31 becomes 06.01.31.
        Assert.Equal("06.01.31", Data(Common().ConvertWareki("T0001", "S0001", "Test", "U0001", "20240131", "2")))
    End Sub

    <Fact>
    Public Sub ConvertSeirkeiGivesTheSeirekiDate()
        ' Mode "0" turns a kanji era date into yyyyMMdd.
        Assert.Equal("20240131", Data(Common().ConvertSeirkei("T0001", "S0001", "令和6年1月31日", "0")))
        ' H31.5.1 is 2019-05-01, the first day of Reiwa. Mode "1" therefore re-expresses it as
        ' 令和01.05.01, even though the input named Heisei.
        Assert.Equal("令和01.05.01", Data(Common().ConvertSeirkei("T0001", "S0001", "H31.5.1", "1")))
        ' 元年 is read as year 1. Mode "2" gives yyyyMMdd followed by ten zeros, 18 digits in all.
        Assert.Equal("201905010000000000", Data(Common().ConvertSeirkei("T0001", "S0001", "令和元年5月1日", "2")))
    End Sub

    <Fact>
    Public Sub GetCalendarInfoGivesTheHolidaysOfTheMonths()
        ' Extra days are passed as "date,css,tooltip" strings. 20240520 falls inside the window
        ' and is merged in; 20240720 falls outside it and is dropped.
        Dim three As List(Of ClassCalendarInfo) = Data(Common().GetCalendarInfo("T0001", "S0001", "Test", "U0001", "202405", "1", {"20240520,checkup,健診", "20240720,checkup,健診"}))
        ' With "1" and month 202405, the days run from 20240429 to 20240614, so the neighbouring
        ' months are covered as well. The merged 20240520 sits in date order at index 5.
        Assert.Equal({"20240429", "20240503", "20240504", "20240505", "20240506", "20240520", "20240614"}, three.Select(Function(day) day.CalendarDate))
        Assert.Equal("hospital_holiday", three.Last().CSSName)
        Assert.Equal("健診", three(5).ToolTip)

        ' With "0" and month 202406, only the one seeded day of June comes back. Its tooltip names
        ' the founding anniversary.
        Dim one As List(Of ClassCalendarInfo) = Data(Common().GetCalendarInfo("T0001", "S0001", "Test", "U0001", "202406", "0"))
        Assert.Equal("創立記念日", one.Single().ToolTip)
    End Sub

    <Fact>
    Public Sub GetNowDateGivesTodaysDate()
        Dim now As NowDateTimeModel = Data(Common().GetNowDate())
        ' NowDate is yyyyMMdd, and NowTime has four characters.
        Assert.Equal(Today.ToString("yyyyMMdd"), now.NowDateTime.NowDate)
        Assert.Equal(4, now.NowDateTime.NowTime.Length)
    End Sub

    <Fact>
    Public Sub WriteUsageHistoryIsFoundOnBothSearchPaths()
        ' ORD takes the "frequently" path (most used first, blank: any patient; the uses of an item for
        ' the same patient, department and in/out class count once); DIS, excluded by the settings,
        ' takes the plain one (the last used first, any patient).
        For Each use In {"ORD O001 P0001", "ORD O001 P0001", "ORD O001 P0001", "ORD O002 P0001", "ORD O002 P0002", "DIS D001 P0001", "DIS D002 P0001"}
            ' Each entry is "category item patient". The fixed arguments are "Settings" and
            ' department "010", and every write returns 1.
            Dim part As String() = use.Split(" "c)
            Assert.Equal(1, Data(Common().WriteUsageHistory("T0001", "S0001", "Test", "U0001", part(0), "Settings", part(1), part(2), "010", "1")))
        Next

        ' O001's three uses for P0001 count once, while O002 used for P0001 and P0002 counts
        ' twice. O002 therefore leads O001, and the second row carries RowCount 2.
        Dim frequent As List(Of UsageHistoryResultModel) = Data(Common().SearchUsageHistory("T0001", "S0001", "Test", 1, "U0001", "ORD", "Settings", 0, "", Nothing, ""))
        Assert.Equal({"O002", "O001"}, frequent.Select(Function(item) item.ItemCode))
        Assert.Equal("血液検査", frequent(1).ItemName)
        Assert.Equal(2, frequent(1).RowCount)

        ' DIS goes the plain way. D002, written last, comes first. The patient argument P0002 does
        ' not hide rows written for P0001.
        Dim plain As List(Of UsageHistoryResultModel) = Data(Common().SearchUsageHistory("T0001", "S0001", "Test", 1, "U0001", "DIS", "Settings", 20000101, "", Nothing, "P0002"))
        Assert.Equal({"D002", "D001"}, plain.Select(Function(item) item.ItemCode))
        Assert.Equal("高血圧症", plain(1).ItemName)
    End Sub

    <Fact>
    Public Sub GetPatientBaseInfoGivesThePatientsFields()
        ' The fifth argument is the reference date. Born 1960/04/05 and measured on 2024/05/10,
        ' the age is 64 years and 1 month, shown both as "64歳1ヶ月" and as "64".
        Dim patient As PatientBaseInfoResultModel = Data(Common().GetPatientBaseInfo("S0001", "T0001", "P0001", "", "20240510"))
        Assert.Equal("OK", patient.RetState)
        Assert.Equal({"スズキ イチロウ", "鈴木 一郎", "64歳1ヶ月", "64", "昭和35年4月5日", "1960/04/05", "男"},
                     {patient.PatientKanaName, patient.PatientKanjiName, patient.KaretAge, patient.Age, patient.KarteBirthDay, patient.BirthDay, patient.Sex})
        Assert.Equal("PatientPhoto/P0001.jpg", patient.PatientPhoto)
        Assert.Equal("A型 Rh(+)", patient.KarteBloodType)
        Assert.Equal("1", patient.BloodTypeClass)
        ' With "1" as the fourth argument, the same patient comes back with an empty photo path.
        Assert.Empty(Data(Common().GetPatientBaseInfo("S0001", "T0001", "P0001", "1", "20240510")).PatientPhoto)
    End Sub

    <Fact>
    Public Sub GetPatientClassGivesTheClass()
        Assert.Equal("2", Data(Common().GetPatientClass("T0001", "S0001", "Test", "P0002", "0")))
    End Sub

    <Fact>
    Public Sub GetAdmissiondataGivesTheStayOfTheDate()
        ' The stay that covers 20240410 began on 20240401. Its time is stored as hhmm, so "1030".
        Dim stay As AdmissionDateTime = Data(Common().getAdmissiondata("P0001", "20240410"))
        Assert.Equal({"20240401", "1030"}, {stay.AdmissionDate, stay.AdmissionTime})
    End Sub

    <Fact>
    Public Sub GetInPatientDepartmentGivesTheWardsDepartment()
        ' At 20240502 with time "9999" the ward gives department 020.
        Dim result As GeneralReturnDataModel = Data(Common().GetInPatientDepartment("T0001", "S0001", "Test", "20240502", "9999", "P0002"))
        Assert.Equal({"020", "外科"}, {result.GeneralReturnDataList.Single().MainCode, result.GeneralReturnDataList(0).MainName})
        ' On 20240501 at 0800 the list still has exactly one row, but its MainCode is empty.
        Dim before As GeneralReturnDataModel = Data(Common().GetInPatientDepartment("T0001", "S0001", "Test", "20240501", "0800", "P0002"))
        Assert.Empty(before.GeneralReturnDataList.Single().MainCode)
    End Sub

    <Fact>
    Public Sub CheckCanMakeOrderRefusesAnIrregularId()
        ' 1 allows an order for P0001 and 0 refuses P0002. An unknown patient also gets 0.
        Assert.Equal(1, Data(Common().CheckCanMakeOrder("T0001", "S0001", "Test", "P0001")))
        Assert.Equal(0, Data(Common().CheckCanMakeOrder("T0001", "S0001", "Test", "P0002")))
    End Sub

    <Fact>
    Public Sub AutoOutcomeDiseaseConfirmsTheSuspectedDiseases()
        ' 0 means done. Afterwards, column 3 of the P0001/D002 disease row reads "1". An unknown
        ' patient returns 1 instead.
        Assert.Equal(0, Data(Common().AutoOutcomeDisease("P0001")))
        Assert.Equal("1", CacheActiveX.Store.Find("PatientDisease", "P0001", "D002")(3))
    End Sub

    <Fact>
    Public Sub GetConversionIdGivesTheFacilitysId()
        ' The array order is session, "Test", terminal, "F02", patient.
        Assert.Equal("A-0031", Data(Common().GetConversionId({"S0001", "Test", "T0001", "F02", "P0001"})))
    End Sub

    <Fact>
    Public Sub LockPatientDataRefusesASecondTerminal()
        ' The array order is session, "Test", terminal, "F9", "Settings", patient, and an empty
        ' last field. The two arrays differ only in session and terminal.
        Dim first As String() = {"S0001", "Test", "T0001", "F9", "Settings", "P0001", ""}
        Dim second As String() = {"S0002", "Test", "T0002", "F9", "Settings", "P0001", ""}
        Assert.Equal("1", Data(Common().LockPatientData(first)))
        ' A refusal is tab-separated: "0", then the holder's user id, user name and terminal.
        Dim refused As String() = CStr(Data(Common(SecondTerminal).LockPatientData(second))).Split(ControlChars.Tab)
        Assert.Equal({"0", "U0001", "山田 太郎", "T0001"}, refused.Take(4))
        ' An unlock from a terminal that does not hold the lock also answers "0" plus details and
        ' leaves the lock in place.
        Assert.StartsWith("0" & vbTab, CStr(Data(Common(SecondTerminal).UnLockPatientData(second))))

        ' Only after the holder unlocks can the second terminal take and release the same patient.
        Assert.Equal("1", Data(Common().UnLockPatientData(first)))
        Assert.Equal("1", Data(Common(SecondTerminal).LockPatientData(second)))
        Assert.Equal("1", Data(Common(SecondTerminal).UnLockPatientData(second)))
    End Sub

    <Fact>
    Public Sub LockMultiPatientDataLocksAllOrNone()
        Dim first As String() = {"S0001", "Test", "T0001", "F9", "SettingsMulti"}
        Dim second As String() = {"S0002", "Test", "T0002", "F9", "SettingsMulti"}
        ' The second argument holds the keys. Nothing is stored as an empty key, which is the ""
        ' used in the later Find.
        Assert.Equal("1", Data(Common().LockMultiPatientData(first, Nothing, {"P0002"})))
        ' P0002 is held, so the request for P0001 and P0002 fails as a whole. The Find below
        ' proves P0001 was not locked either.
        Assert.StartsWith("0" & vbTab, CStr(Data(Common(SecondTerminal).LockMultiPatientData(second, Nothing, {"P0001", "P0002"}))))
        Assert.Null(CacheActiveX.Store.Find("PatientLock", "F9", "SettingsMulti", "", "P0001"))

        Assert.Equal("1", Data(Common().UnLockMultiPatientData(first, Nothing, {"P0002"})))
        ' Keys pair with patients by position, so K2 goes with P0002. The row also records session
        ' S0002 and terminal T0002.
        Assert.Equal("1", Data(Common(SecondTerminal).LockMultiPatientData(second, {"K1", "K2"}, {"P0001", "P0002"})))
        Assert.NotNull(CacheActiveX.Store.Find("PatientLock", "F9", "SettingsMulti", "K2", "P0002", "S0002", "T0002"))
        Assert.Equal("1", Data(Common(SecondTerminal).UnLockMultiPatientData(second, {"K1", "K2"}, {"P0001", "P0002"})))
    End Sub

    <Fact>
    Public Sub AuthenticationIsUpdatedReadAndDeleted()
        ' The value is stored per session, terminal and patient, and "1" means saved.
        Assert.Equal("1", Data(Common().UpdateAuthentication("S0001", "Test", "T0001", "P0001", "PIN-1")))
        Assert.Equal("PIN-1", Data(Common().GetAuthentication("S0001", "Test", "T0001", "P0001")))
        ' Another patient of the same session reads back empty.
        Assert.Empty(Data(Common().GetAuthentication("S0001", "Test", "T0001", "P0002")))
        ' The delete takes no patient, and afterwards P0001's value is gone as well.
        Assert.Equal("1", Data(Common().DeleteAuthentication("S0001", "Test", "T0001")))
        Assert.Empty(Data(Common().GetAuthentication("S0001", "Test", "T0001", "P0001")))
    End Sub

    <Fact>
    Public Sub ASessionThatIsNotSignedInIsRefused()
        ' Each method reports refusal in its own shape. Here it is ErrorHandle 2, whether the
        ' cookie names an unknown session or is absent.
        Assert.Equal(2, Data(Common(SignedOut).GetMenuInfo("Test", "CmMessageEntry", "0")).LoginCheckResult.ErrorHandle)
        Assert.Equal(2, Data(Common(Nothing).GetMenuInfo("Test", "CmMessageEntry", "0")).LoginCheckResult.ErrorHandle)
        ' From here on, the cookie is the signed-in one and the session argument S9999 is the
        ' unknown part. The refusal is then a list whose first row carries ErrorHandle 2, a 0,
        ' "ERR", "-1" or an empty string.
        Assert.Equal(2, Data(Common().SearchUsageHistory("T0001", "S9999", "Test", 1, "U0001", "DIS", "Settings", 0, "", Nothing, ""))(0).LoginCheckResult.ErrorHandle)
        Assert.Equal(0, Data(Common().SaveFormLayout("T0001", "S9999", "SettingsForm", 1, 1, 1, 1, 0, "")))
        Assert.Equal("ERR", Data(Common().GetPatientBaseInfo("S9999", "T0001", "P0001")).RetState)
        Assert.Equal("-1", Data(Common(SignedOut).LockPatientData({"S9999", "Test", "T0001", "F9", "Settings", "P0002", ""})))
        Assert.Empty(Data(Common().UpdateAuthentication("S9999", "Test", "T0001", "P0001", "PIN-2")))
    End Sub

    <Fact>
    Public Sub AnUnknownPatientHasNoData()
        ' An unknown patient gives "ERR", an empty class, an empty admission date, 0 (no order
        ' allowed), 1 from AutoOutcomeDisease and an empty id, not an error thrown.
        Assert.Equal("ERR", Data(Common().GetPatientBaseInfo("S0001", "T0001", "P9999")).RetState)
        Assert.Empty(Data(Common().GetPatientClass("T0001", "S0001", "Test", "P9999", "0")))
        Assert.Empty(Data(Common().getAdmissiondata("P9999", "20240410")).AdmissionDate)
        Assert.Equal(0, Data(Common().CheckCanMakeOrder("T0001", "S0001", "Test", "P9999")))
        Assert.Equal(1, Data(Common().AutoOutcomeDisease("P9999")))
        Assert.Empty(Data(Common().GetConversionId({"S0001", "Test", "T0001", "F02", "P9999"})))
    End Sub

    <Fact>
    Public Sub ADateThatDoesNotParseGivesNothing()
        ' Month 13 and an interval of "one" both give empty strings, as do Feb 30, "yesterday",
        ' 令和6年2月30日 and month "2024XX" below.
        Assert.Empty(Data(Common().ChangeDate("20241301", "D", "1")))
        Assert.Empty(Data(Common().ChangeDate("20240101", "D", "one")))
        Assert.Empty(Data(Common().GetDayMoveDate("P0001", "2024/02/30", "Future", "1")))
        Assert.Empty(Data(Common().ConvertWareki("T0001", "S0001", "Test", "U0001", "yesterday", "1")))
        Assert.Empty(Data(Common().ConvertSeirkei("T0001", "S0001", "令和6年2月30日", "0")))
        Assert.Empty(Data(Common().GetCalendarInfo("T0001", "S0001", "Test", "U0001", "2024XX", "1")))
        ' GetPatientBaseInfo marks an unreadable reference date with "ERR" rather than an empty
        ' result.
        Assert.Equal("ERR", Data(Common().GetPatientBaseInfo("S0001", "T0001", "P0001", "", "2024-99-99")).RetState)
    End Sub
End Class
