''' <summary>
''' The staff, master, printing, upload, stamp, viewer, log and Flutter jobs of CommonController.
''' Writes use rows of this class's own (orders O0001 to O0004, patient P0001's photos and P0002's photo, stamps of
''' user U0001, Flutter keys "services-…").
''' </summary>
Public Class CommonServicesTests

    ''' <summary>
    ''' Session S9999 is expected to have no Session row. Tests pass this text to Make for
    ''' controller calls that take no session argument, so those calls are refused as not signed in.
    ''' </summary>
    Private Const NotSignedIn As String = "LoginSId=S9999&TerminalId=T0001&UserId=U0001"

    ''' <summary>
    ''' Reads the shared in-memory Store directly, not through the controller. Keys match the
    ''' leading fields in order, AnyValue skips a field, and a Nothing key matches only "". The
    ''' returned arrays are the stored rows themselves. The tables live for the whole process, so
    ''' rows written by earlier tests are still there.
    ''' </summary>
    Private Shared Function Rows(ByVal table As String, ByVal ParamArray keys() As Object) As List(Of String())
        Return CacheActiveX.Store.FindAll(table, keys)
    End Function

    <Fact>
    Public Sub GetStaffTagValueGivesTheValuesOfTheDay()
        ' The same user and tag give two specialties on 20240101 but one on 20150101, so the
        ' result depends on the day argument. An unknown user gives the text "ERR" rather than an
        ' empty list.
        Assert.Equal({"総合内科", "循環器内科"}, Data(Make(Of CommonController).GetStaffTagValue("U0001", "Specialty", "20240101")))
        Assert.Equal({"総合内科"}, Data(Make(Of CommonController).GetStaffTagValue("U0001", "Specialty", "20150101")))
        Assert.Equal("ERR", Data(Make(Of CommonController).GetStaffTagValue("U9999", "Specialty", "")))
    End Sub

    <Fact>
    Public Sub GetFuncRightAllowsAHeldRight()
        Dim allowed As ResultModel = Data(Make(Of CommonController).GetFuncRight("S0001", "Test", "T0001", "U0001", "CmMessageEntry", "Print", "20240101"))
        Assert.Equal("1", allowed.Result)
        Assert.Equal(0, allowed.MessageInfo.ErrorHandle)
    End Sub

    <Fact>
    Public Sub GetPostListsThePostsOfTheClass()
        Dim posts As List(Of PostClassResultModel) = Data(Make(Of CommonController).GetPost("T0001", "S0001", "Test", 1, "1", "20240101", "20240101"))
        Assert.Equal({"010", "020"}, posts.Select(Function(p) p.PostCode))
        Assert.Equal("内科", posts(0).PostName)
    End Sub

    <Fact>
    Public Sub GetTargetPostCodeGivesTheUsersPostOfTheClass()
        ' For S0002, class 1 gives post "020" and class 2 gives "". A class with no post for the
        ' user is an empty value, not an error.
        Assert.Equal("020", Data(Make(Of CommonController).GetTargetPostCode("S0002", "Test", "T0002", 1, 20240101)))
        Assert.Equal("", Data(Make(Of CommonController).GetTargetPostCode("S0002", "Test", "T0002", 2, 20240101)))
    End Sub

    <Fact>
    Public Sub GetClassItemListListsTheClassItems()
        Dim items As ClassItemListResultModel = Data(Make(Of CommonController).GetClassItemList("S0001", "T0001", "Blood"))
        Assert.Equal({"A", "B", "O", "AB"}, items.ClassItemList.Select(Function(i) i.ItemCode))
        Assert.Equal("AB型", items.ClassItemList(3).ItemName)
    End Sub

    <Fact>
    Public Sub GetHospitalInfoGivesTheValueOfTheDay()
        Assert.Equal("350", Data(Make(Of CommonController).GetHospitalInfo("Beds", "20240101")))
    End Sub

    <Fact>
    Public Sub GetExplanatoryNoteURLGivesTheScreensNote()
        Assert.Equal("/Help/CmMessageEntry.html", Data(Make(Of CommonController).GetExplanatoryNoteURL("CmMessageEntry")))
    End Sub

    <Fact>
    Public Sub ImGetAllFacilityListsTheFacilities()
        Assert.Equal({"01" & vbTab & "中央病院", "02" & vbTab & "東クリニック"}, Data(Make(Of CommonController).ImGetAllFacility("S0001", "Test", "T0001")))
    End Sub

    <Fact>
    Public Sub GetProblemNoListForDocumentListsThePatientsProblems()
        Dim list As ProblemDispNoListModel = Data(Make(Of CommonController).GetProblemNoListForDocument({"S0001", "Test", "T0001", "01", "P0001", "C01", ""}))
        Assert.Equal({"#1", "#1-2"}, list.ProblemDispNoList.Select(Function(p) p.ProblemDispNo))
        Assert.Equal("12,2", list.ProblemDispNoList(1).ProblemDispNoKey)
        Assert.Equal("2", list.ProblemDispNoList(1).DispType)
        Assert.Equal(1, list.ProblemDispNoListDispFlg)
    End Sub

    <Fact>
    Public Sub MakeMyProfileDispItemMakesTheItems()
        Dim made As ResultModel = Data(Make(Of CommonController).MakeMyProfileDispItem("S0001", "T0001", "Test", "U0001", "services", "20240101", "1", {"Name", "Post"}))
        ' Result "2" matches the two item codes given. The rows are keyed by user, function code
        ' "services" and "1", and field 6 holds each item's display name in the order sent. One
        ' unknown code makes the whole call return "0" with ErrorHandle 99.
        Assert.Equal("2", made.Result)
        Assert.Equal({"氏名", "所属"}, Rows("MyProfileDispItem", "U0001", "services", "1").Select(Function(r) r(6)))

        Dim refused As ResultModel = Data(Make(Of CommonController).MakeMyProfileDispItem("S0001", "T0001", "Test", "U0001", "services", "20240101", "1", {"NoSuchItem"}))
        Assert.Equal("0", refused.Result)
        Assert.Equal(99, refused.MessageInfo.ErrorHandle)
    End Sub

    <Fact>
    Public Sub GetPrintWayGivesTheDevicesWay()
        ' Only the third argument differs: "4" gives print way 2 and "1" gives 1 for form 140.
        Assert.Equal(2, Data(Make(Of CommonController).GetPrintWay("S0001", "T0001", "4", "U0001", "", "140")))
        Assert.Equal(1, Data(Make(Of CommonController).GetPrintWay("S0001", "T0001", "1", "U0001", "", "140")))
    End Sub

    <Fact>
    Public Sub SaveTpPrintCommonJnlJournalsThePrint()
        ' CommonPrintJnl.SaveJnlData returns 0 when PrinterSettings has no row for the print id,
        ' so 1 also shows that form 141 has settings. The journal number is generated, so AnyValue
        ' skips field 0. The row is then found by print id and key, and field 5 is PrintPara.
        Assert.Equal(1, Data(Make(Of CommonController).SaveTpPrintCommonJnl("S0001", "T0001", "1", "U0001", "", "141", "services-key", "p=1")))
        Assert.Equal("p=1", Rows("PrintJnl", CacheActiveX.Store.AnyValue, "141", "services-key").Single()(5))
    End Sub

    <Fact>
    Public Sub PrintElecPrescriptionStartsThePrintOfATarget()
        ' For form 141 the print parameter joins order, patient, date, post and user with commas.
        ' The form 140 call for O0002 reports O0001 as SummaryOrderNo. P0002's order O0003 gives
        ' Result "0" and an empty parameter.
        Dim print141 As SendPrescriptionResultModel = Data(Make(Of CommonController).PrintElecPrescription("S0001", "Test", "P0001", "O0001", "", "", "", "T0001", "U0001", "", "141"))
        Assert.Equal("StartApp", print141.Result)
        Assert.Equal("O0001,P0001,20240401,010,U0001", print141.PrintParameter)

        Dim print140 As SendPrescriptionResultModel = Data(Make(Of CommonController).PrintElecPrescription("S0001", "Test", "P0001", "O0002", "", "", "", "T0001", "U0001", "", "140"))
        Assert.Equal("StartApp", print140.Result)
        Assert.Equal("O0001", print140.SummaryOrderNo)

        Dim paper As SendPrescriptionResultModel = Data(Make(Of CommonController).PrintElecPrescription("S0001", "Test", "P0002", "O0003", "", "", "", "T0001", "U0001", "", "141"))
        Assert.Equal("0", paper.Result)
        Assert.Equal("", paper.PrintParameter)
    End Sub

    <Fact>
    Public Sub UpdateOrderPrintFlgMarksTheOrder()
        Assert.Equal(1, Data(Make(Of CommonController).UpdateOrderPrintFlg("S0001", "T0001", "Test", "U0001", "O0001", "141", "services")))
        ' OrderPrint rows are keyed by order and form, and field 4 holds the last argument.
        ' Contains is used because repeated calls may leave more than one row.
        Assert.Contains(Rows("OrderPrint", "O0001", "141"), Function(r) r(4) = "services")
    End Sub

    <Fact>
    Public Sub GetElecPreIssueFormDataGivesTheOrdersForm()
        ' The form is one tab-separated line: order, patient, name, kana, birth date, a code,
        ' order date, post code and name, user id and name.
        Dim form As String() = CStr(Data(Make(Of CommonController).GetElecPreIssueFormData("S0001", "T0001", "1", "U0001", "O0003"))).Split(ControlChars.Tab)
        Assert.Equal({"O0003", "P0002", "高橋 幸子", "タカハシ サチコ", "19851122", "2", "20240402", "020", "外科", "U0002", "佐藤 花子"}, form)
    End Sub

    <Fact>
    Public Sub GetFtpDataAllGivesTheFtpSettingsAndTheFolder()
        ' The HTTP path is "/" + IISName + "/" + ServerFilePath, giving "/MedicalImage" +
        ' "/medical/P0001/20240105". Only the "patient_date_" prefix of the file name is fixed, so
        ' StartsWith is used.
        Dim info As RetInfo = Data(Make(Of CommonController).GetFtpDataAll("T0001", "S0001", "Test", "0", "P0001", "20240105", ""))
        Assert.Equal({"127.0.0.1", "21", "cmftp", "cmftp", "1", "3", "30", "1"},
                     {info.FtpServer, info.FtpPort, info.FtpUserId, info.FtpPassword, info.FtpPassive, info.FtpRetry, info.FtpTimeout, info.FtpWaitTime})
        Assert.Equal(0, info.FtpReturnCode)
        Assert.Equal("MedicalImage", info.IISName)
        Assert.Equal("medical/P0001/20240105", info.ServerFilePath)
        Assert.StartsWith("P0001_20240105_", info.ServerFileName)
        Assert.Equal("/MedicalImage/medical/P0001/20240105", info.HttpFilePath)
        Assert.Equal("20240105", info.SaveDate)
    End Sub

    <Fact>
    Public Sub PhotoDataUploadStoresEachCameraMode()
        ' The same mode checks run for both upload calls. Only the Ext variant passes system code
        ' "SYS", which is expected in the record image row; the plain call expects "".
        UploadsEachCameraMode(Function(mode, patientId, file) Make(Of CommonController).PhotoDataUpload(
            "Test", mode, "photos", patientId, "20240105120000", file, "2048", "D100", "DN1", "35.68", "139.76", "1", "memo", "鈴木 一郎", file, "010"), "")
    End Sub

    <Fact>
    Public Sub PhotoDataUploadExtStoresEachCameraMode()
        UploadsEachCameraMode(Function(mode, patientId, file) Make(Of CommonController).PhotoDataUploadExt(
            "Test", mode, "photos", patientId, "20240105120000", file, "2048", "D100", "DN1", "35.68", "139.76", "1", "memo", "鈴木 一郎", file, "010", "SYS", "SUB"), "SYS")
    End Sub

    ''' <summary>Camera modes 1 (patient photo), 0 (medical photo), 2 (into the record) and 3 (document).</summary>
    Private Sub UploadsEachCameraMode(ByVal upload As Func(Of String, String, String, ActionResult), ByVal systemCode As String)
        ' A GUID in "N" format is 32 hex digits without hyphens. Together with the p, m, r, d and
        ' x prefixes, it gives each run and each mode a file name that no other row has, so Single
        ' finds just this run's row in the process-wide tables.
        Dim file As String = Guid.NewGuid().ToString("N")

        ' Mode 1 sets the patient's photo to folder + "/" + file, here "photos/p…".
        Assert.Equal("0", Data(upload("1", "P0002", "p" & file)))
        Assert.Equal("photos/p" & file, Data(Make(Of CommonController).GetPatientBaseInfo("S0001", "T0001", "P0002")).PatientPhoto)

        ' Mode 0 adds a MedicalImage row with the patient in field 1, the file name in field 5 and
        ' the folder in field 7.
        Assert.Equal("0", Data(upload("0", "P0001", "m" & file)))
        Assert.Equal("photos", Rows("MedicalImage", CacheActiveX.Store.AnyValue, "P0001").Single(Function(r) r(5) = "m" & file)(7))

        ' Mode 2 also adds a MedicalImage row. Its id in field 0 is field 1 of the linked
        ' MedicalRecordImage row, whose fields 3 to 7 hold device, latitude, longitude, flag and
        ' system code.
        Assert.Equal("0", Data(upload("2", "P0001", "r" & file)))
        Dim image As String = Rows("MedicalImage", CacheActiveX.Store.AnyValue, "P0001").Single(Function(r) r(5) = "r" & file)(0)
        Assert.Equal({"D100", "35.68", "139.76", "1", systemCode}, Rows("MedicalRecordImage", CacheActiveX.Store.AnyValue, image).Single().Skip(3).Take(5))

        ' Mode 3 writes a document header whose field 13 is the folder and file path, plus exactly
        ' one history row keyed by the header's field 1.
        Assert.Equal("0", Data(upload("3", "P0001", "d" & file)))
        Dim header As String() = Rows("DocCommonHeader").Single(Function(r) r(13) = "photos/d" & file)
        Assert.Equal({"D100", "P0001", "010", "内科", "d" & file}, header.Skip(2).Take(5))
        Assert.Single(Rows("DocCommonHistory", header(1)))

        ' An unknown patient makes mode 3 return "1" and write no header.
        Assert.Equal("1", Data(upload("3", "P9999", "x" & file)))
        Assert.DoesNotContain(Rows("DocCommonHeader"), Function(r) r(13) = "photos/x" & file)
    End Sub

    <Fact>
    Public Sub SaveStampReplacesTheUsersStamps()
        ' Two headers and three details: Result "2" counts the headers. ST01's details come back
        ' in the order sent, BT then BP.
        Dim saved As ResultModel = Data(Make(Of CommonController).SaveStamp("Test", 2,
            New List(Of String) From {"ST01,バイタル", "ST02,処置"}, New List(Of String) From {"ST01,BT,体温", "ST01,BP,血圧", "ST02,GZ,ガーゼ交換"}))
        Assert.Equal("2", saved.Result)
        Assert.Equal({"BT", "BP"}, Rows("StampDataDetail", "U0001", "2", "ST01").Select(Function(r) r(4)))

        ' A detail for ST09, which has no header in the call, is refused with Result "" and
        ' ErrorHandle 99. Afterwards the count of 2 rows still matches the first save's two
        ' headers, so the refused call replaced nothing, even though its own header list has only
        ' ST01.
        Dim refused As ResultModel = Data(Make(Of CommonController).SaveStamp("Test", 2, New List(Of String) From {"ST01,バイタル"}, New List(Of String) From {"ST09,BT,体温"}))
        Assert.Equal("", refused.Result)
        Assert.Equal(99, refused.MessageInfo.ErrorHandle)
        Assert.Equal(2, Rows("StampData", "U0001", "2").Count)
    End Sub

    <Fact>
    Public Sub GetViewCParameterGivesTheViewerStart()
        ' The ExeParameter echoes each argument as a named pair. Only the last argument changes,
        ' and value 1 makes the call fail with ErrorHandle 20.
        Dim view As ViewCParameterModel = Data(Make(Of CommonController).GetViewCParameter("S0001", "T0001", "P0001", "O0004", "RAD", "20240403", "CT", 0, 0))
        Assert.Equal("http://imgsv01:8081/viewer", view.ViewURL)
        Assert.Equal("patient=P0001&order=O0004&type=RAD&date=20240403&modality=CT&goglobal=0&end=0", view.ExeParameter)
        Dim nat As ViewCParameterModel = Data(Make(Of CommonController).GetViewCParameter("S0001", "T0001", "P0001", "O0004", "RAD", "20240403", "CT", 0, 1))
        Assert.Equal(20, nat.MessageInfo.ErrorHandle)
    End Sub

    <Fact>
    Public Sub GetHttpAddressGivesTheImageServer()
        Assert.Equal("http://imgsv01:8081", Data(Make(Of CommonController).GetHttpAddress("S0001", "T0001", "Test", "0")))
        Assert.Equal("http://203.0.113.10:80", Data(Make(Of CommonController).GetHttpAddress("S0001", "T0001", "Test", "1")))
    End Sub

    <Fact>
    Public Sub WritePerformanceLogGivesTheNewId()
        ' The returned id is field 0 of the new PerformanceLog row, and fields 1 to 4 are the
        ' arguments in a different order.
        Dim id As Integer = Data(Make(Of CommonController).WritePerformanceLog("PC-services", "10.0.0.2", "CmMessageEntry", "3"))
        Assert.Equal({"3", "PC-services", "10.0.0.2", "CmMessageEntry"}, Rows("PerformanceLog", CStr(id)).Single().Skip(1).Take(4))
    End Sub

    <Fact>
    Public Sub WriteAccessLogStoresTheAccess()
        ' The JSON names the device, terminal, user, patient and function. The row is found by
        ' FuncCode in field 10, and with this input fields 5 and 7 stay empty.
        Dim para As String = "{""DeviceType"":""1"",""TerminalId"":""T0001"",""UserID"":""U0001"",""PatientId"":""P0001"",""FuncCode"":""services""}"
        Dim written As ResultModel = Data(Make(Of CommonController).WriteAccessLog("S0001", "T0001", "Test", para))
        Assert.Equal("0", written.Result)
        Dim row As String() = Rows("AccessLog").Single(Function(r) r(10) = "services")
        Assert.Equal({"S0001", "Test", "1", "T0001", "", "U0001", "", "P0001"}, row.Skip(1).Take(8))
    End Sub

    <Fact>
    Public Sub FlutterCommonDataIsReadBack()
        ' FlutterWork.SaveFlutterCommonData deletes the session's earlier row for the key before
        ' inserting, so reruns keep one row. The read takes the key as Syslist item 1 and returns
        ' fields 2 to 5.
        Assert.Equal(1, Data(Make(Of CommonController).SetFlutterCommonData("S0001", "T0001", New List(Of String) From {"services-common", "a", "b", "c", "d"})))
        Assert.Equal({"a", "b", "c", "d"}, Data(Make(Of CommonController).GetFlutterCommonData("S0001", "T0001", New List(Of String) From {"services-common"})))
    End Sub

    <Fact>
    Public Sub FlutterMapDataIsReadBack()
        ' The lower-case method name is used as it stands. SetFlutterMapData overwrites an
        ' existing value in place, so a rerun still reads "v1".
        Assert.Equal(1, Data(Make(Of CommonController).setFlutterMapData("S0001", "T0001", "services-map", "v1")))
        Assert.Equal("v1", Data(Make(Of CommonController).GetFlutterMapData("S0001", "T0001", "services-map")))
    End Sub

    <Fact>
    Public Sub ASessionThatIsNotSignedInIsRefused()
        ' Each call signals a missing session in its own way: ErrorHandle and MsgId 2, -9999 from
        ' the performance log, 0 print way, or "1" from the upload.
        Dim print As SendPrescriptionResultModel = Data(Make(Of CommonController).PrintElecPrescription("S9999", "Test", "P0001", "O0001", "", "", "", "T0001", "U0001", "", "141"))
        Assert.Equal(2, print.MessageInfo.ErrorHandle)
        Assert.Equal("2", print.MessageInfo.ErrMsgInfo.MsgId)
        Dim stamp As ResultModel = Data(Make(Of CommonController)(NotSignedIn).SaveStamp("Test", 2, New List(Of String), New List(Of String)))
        Assert.Equal(2, stamp.MessageInfo.ErrorHandle)
        Assert.Equal(-9999, Data(Make(Of CommonController)(NotSignedIn).WritePerformanceLog("PC", "10.0.0.2", "Test", "1")))
        Assert.Equal(0, Data(Make(Of CommonController).GetPrintWay("S9999", "T0001", "1", "U0001", "", "140")))
        Assert.Equal("1", Data(Make(Of CommonController)(NotSignedIn).PhotoDataUpload("Test", "1", "photos", "P0001", "", "x.jpg", "1", "", "", "", "", "", "", "", "", "")))
    End Sub

    <Fact>
    Public Sub ARefusedRightAndAnUnknownOrderAreReported()
        ' U0002 lacks the right, and the date is left empty. The call returns "0" with ErrorHandle
        ' and MsgId 16.
        Dim refused As ResultModel = Data(Make(Of CommonController).GetFuncRight("S0001", "Test", "T0001", "U0002", "CmMessageEntry", "Print", ""))
        Assert.Equal("0", refused.Result)
        Assert.Equal(16, refused.MessageInfo.ErrorHandle)
        Assert.Equal("16", refused.MessageInfo.ErrMsgInfo.MsgId)

        ' Unknown order O9999 gives Result "0", 0 rows marked, an empty form and ErrorHandle 21
        ' from the viewer call.
        Dim print As SendPrescriptionResultModel = Data(Make(Of CommonController).PrintElecPrescription("S0001", "Test", "P0001", "O9999", "", "", "", "T0001", "U0001", "", "141"))
        Assert.Equal("0", print.Result)
        Assert.Equal(0, Data(Make(Of CommonController).UpdateOrderPrintFlg("S0001", "T0001", "Test", "U0001", "O9999", "141", "")))
        Assert.Equal("", Data(Make(Of CommonController).GetElecPreIssueFormData("S0001", "T0001", "1", "U0001", "O9999")))
        Dim view As ViewCParameterModel = Data(Make(Of CommonController).GetViewCParameter("S0001", "T0001", "P0001", "O9999", "RAD", "20240403", "CT", 0, 0))
        Assert.Equal(21, view.MessageInfo.ErrorHandle)
    End Sub
End Class
