' Stand-in server classes of the package Cm (common), called members only.
Namespace Server.Cm

    ''' <summary>
    ''' Screen and window layouts of each user (table Layout: UserId, ProgramId, AdmitClass,
    ''' LayoutCode, Ctrl, LayoutName, Top, Left, Height, Width, WindowStatus, OtherInfo).
    ''' </summary>
    Public Class Layout
        Inherits ServerObject

        ''' <summary>
        ''' Stores [programId, admitClass, layoutCode, layoutName, ctrl, top, left, height, width,
        ''' windowStatus, otherInfo] for the session's user. Returns 1.
        ''' </summary>
        Public Function SetData(ByVal sessionId As String, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            Dim userId As String = SessionRow(sessionId)(2)
            Dim row As String() = Store.Find("Layout", userId, item(0), item(1), item(2), item(4))
            If row Is Nothing Then
                Insert("Layout", userId, item(0), item(1), item(2), item(4), item(3), item(5), item(6), item(7), item(8), item(9), item(10))
            Else
                Dim values As String() = {item(3), item(5), item(6), item(7), item(8), item(9), item(10)}
                For i As Integer = 0 To values.Length - 1
                    SetField(row, i + 5, values(i))
                Next
            End If
            Return 1
        End Function

        ''' <summary>
        ''' Fills result with LayoutName, Top, Left, Height, Width, WindowStatus and OtherInfo of
        ''' [programId, admitClass, layoutCode, ctrl] and returns 1; 0 when none is stored.
        ''' </summary>
        Public Function GetData(ByVal sessionId As String, ByVal key As Syslist, ByVal result As Syslist) As Integer
            Dim item As String() = key.ToStrings()
            Dim row As String() = Store.Find("Layout", SessionRow(sessionId)(2), item(0), item(1), item(2), item(3))
            If row Is Nothing Then Return 0
            For i As Integer = 5 To 11
                result.Add(row(i))
            Next
            Return 1
        End Function
    End Class

    ''' <summary>
    ''' Base of the message and stamp classes: the records they share. Tables MessageSendData
    ''' (MessageNo, PatientId, Importance, Subject, BodyText, LimitDate, ReadRequestFlg, AddressInfo,
    ''' ProcessInfo, ForwardSource, ReplySource, InputUserId, DraftFlg, DelFlg, LimitStartDate,
    ''' CreationInfo, RevisionInfo) and MessageReceiveData (MessageNo, AddressId, AddressGroupClass,
    ''' AddressGroupId, AddressGroupName, ReadFlg, ReadInfo, ArchiveFlg, ArchiveInfo, DelFlg, DelInfo,
    ''' ReplyFlg, ForwardFlg, ForwardSourceMessageNo, RevisionInfo); process rows (Id, ProcessSeq,
    ''' ActivityType, MedicalDataType, DerivationClass, DerivationKey, then the table's own fields).
    ''' </summary>
    Public MustInherit Class MessageObject
        Inherits ServerObject

        ''' <summary>
        ''' A sent message as GetTargetData answers it: MessageNo, PatientId, PatientName, Importance,
        ''' ImportanceName, Subject, BodyText, LimitDate, ReadRequestFlg, DelFlg, CreationInfo,
        ''' RevisionInfo, DraftFlg, LimitStartDate.
        ''' </summary>
        Protected Shared Function SentFields(ByVal row As String()) As String()
            Return {row(0), row(1), MasterName("Patient", row(1)), row(2), MasterName("Importance", row(2)), row(3), row(4),
                    row(5), row(6), row(13), row(15), row(16), row(12), row(14)}
        End Function

        ''' <summary>
        ''' A recipient: MessageNo, AddressId, AddressName, AddressGroupClass, AddressGroupClassName,
        ''' AddressGroupId, AddressGroupName, ReadFlg, ReadInfo, ArchiveFlg, ArchiveInfo, DelFlg,
        ''' DelInfo, ReplyFlg, ForwardFlg, ForwardSourceMessageNo, RevisionInfo.
        ''' </summary>
        Protected Shared Function ReceiverFields(ByVal row As String()) As String()
            Return {row(0), row(1), MasterName("Staff", row(1)), row(2), MasterName("AddressGroupClass", row(2))}.Concat(row.Skip(3)).ToArray()
        End Function

        ''' <summary>Replaces the process rows of the id by those of processInfo, numbered from 1.</summary>
        Protected Sub SaveProcesses(ByVal table As String, ByVal id As String, ByVal processInfo As String, ByVal ParamArray tail() As String)
            For Each row As String() In Store.FindAll(table, id)
                Delete(table, row)
            Next
            Dim seq As Integer = 0
            For Each entry As String() In Entries(processInfo)
                seq += 1
                Insert(table, {id, CStr(seq), Number(entry(0)), entry(1), Number(entry(2)), entry(3)}.Concat(tail).ToArray())
            Next
        End Sub

        ''' <summary>
        ''' Id, ProcessSeq, ActivityType and its name, MedicalDataType and its name, DerivationClass,
        ''' DerivationKey and its name (the title of the patient's medical data of that key).
        ''' </summary>
        Protected Shared Function ProcessFields(ByVal row As String()) As String()
            Return {row(0), row(1), row(2), MasterName("ActivityType", row(2)), row(3), MasterName("MedicalDataType", row(3)),
                    row(4), row(5), MedicalDataTitle(row(5))}
        End Function

        ''' <summary>Sets the values from the field on, and the revision, in the recipient's rows: 1, or 0 when there are none.</summary>
        Protected Function Mark(ByVal sessionId As String, ByVal messageNo As String, ByVal addressId As String,
                                ByVal field As Integer, ByVal ParamArray values() As Object) As Integer
            Dim rows As List(Of String()) = Store.FindAll("MessageReceiveData", If(messageNo, ""), If(addressId, ""))
            For Each row As String() In rows
                For i As Integer = 0 To values.Length - 1
                    SetField(row, field + i, values(i))
                Next
                SetField(row, 14, Revision(sessionId))
            Next
            Return If(rows.Count = 0, 0, 1)
        End Function

        Protected Shared Function MedicalDataTitle(ByVal keyCode As String) As String
            Dim data As String() = Store.Find("PatientMedicalData", Store.AnyValue, keyCode)
            Return If(data Is Nothing OrElse keyCode = "", "", data(4))
        End Function
    End Class

    ''' <summary>Sent messages (table MessageSendData, see MessageObject).</summary>
    Public Class MessageSendData
        Inherits MessageObject

        ''' <summary>
        ''' Sends the message of the 18 items (messageNo, patientId, importance, subject, bodyText,
        ''' limitDate, readRequestFlg, addressInfo, processInfo, forward source, reply source,
        ''' inputUserId, draftFlg, 14–16 unused, delFlg, limitStartDate): a blank number takes a new
        ''' one, a given one is kept (resending replaces the message). Makes a recipient row per
        ''' addressInfo entry and a process row per processInfo entry. Returns the message number.
        ''' </summary>
        Public Function SetData(ByVal sessionId As String, ByVal data As Syslist) As String
            Dim item As String() = data.ToStrings()
            Dim messageNo As String = If(item(0) = "", NextMessageNo(), item(0))
            Dim revised As String = Revision(sessionId)
            Dim creation As String = revised
            Dim old As String() = Store.Find("MessageSendData", messageNo)
            If old IsNot Nothing Then
                creation = old(15)
                Delete("MessageSendData", old)
            End If
            Insert("MessageSendData", messageNo, item(1), Number(item(2)), item(3), item(4), Number(item(5)), Number(item(6)), item(7), item(8),
                   item(9), item(10), item(11), Number(item(12)), Number(item(16)), Number(item(17)), creation, revised)
            For Each row As String() In Store.FindAll("MessageReceiveData", messageNo)
                Delete("MessageReceiveData", row)
            Next
            For Each address As String() In Entries(item(7))
                Insert("MessageReceiveData", messageNo, address(3), Number(address(0)), address(1), address(2), "0", "", "0", "", "0", "", "0", "0", "", revised)
            Next
            SaveProcesses("MessageProcessData", messageNo, item(8), "0", "", revised)
            Return messageNo
        End Function

        ''' <summary>The message's fields (MessageObject.SentFields), tab-separated; "" for an unknown number.</summary>
        Public Function GetTargetData(ByVal messageNo As String) As String
            Dim row As String() = Store.Find("MessageSendData", If(messageNo, ""))
            Return If(row Is Nothing, "", String.Join(vbTab, SentFields(row)))
        End Function

        ''' <summary>Marks the recipient's rows of the message deleted: 1, or 0 when there is none.</summary>
        Public Function DeleteSendMessage(ByVal sessionId As String, ByVal messageNo As String, ByVal addressId As String) As Integer
            Return Mark(sessionId, messageNo, addressId, 9, "1", Revision(sessionId))
        End Function
    End Class

    ''' <summary>The recipients of sent messages (table MessageReceiveData, see MessageObject).</summary>
    Public Class MessageReceiveData
        Inherits MessageObject

        ''' <summary>The recipient's fields (MessageObject.ReceiverFields), tab-separated; "" when there is none.</summary>
        Public Function GetTargetData(ByVal messageNo As String, ByVal addressId As String) As String
            Dim row As String() = Store.Find("MessageReceiveData", If(messageNo, ""), If(addressId, ""))
            Return If(row Is Nothing, "", String.Join(vbTab, ReceiverFields(row)))
        End Function

        ''' <summary>
        ''' One row per recipient: the message's fields 0–8, CreationInfo, the recipient's fields 1–10,
        ''' ReplyFlg, ForwardFlg, ForwardSourceMessageNo, ProcessCount, ExistUnprocessed, DelFlg, six
        ''' unused fields and LimitStartDate. The display conditions are not applied.
        ''' </summary>
        Public Function GetDataByMessageNo(ByVal messageNo As String, ByVal conditions As Syslist) As Rows
            Dim result As New Rows
            Dim sent As String() = Store.Find("MessageSendData", If(messageNo, ""))
            If sent Is Nothing Then Return result
            Dim message As String() = SentFields(sent)
            Dim processes As List(Of String()) = Store.FindAll("MessageProcessData", messageNo)
            Dim unprocessed As String = If(processes.Any(Function(p) p(6) = "0"), "1", "0")
            For Each row As String() In Store.FindAll("MessageReceiveData", messageNo)
                Dim receiver As String() = ReceiverFields(row)
                result.Add(message.Take(9).Concat({message(10)}).Concat(receiver.Skip(1).Take(10)) _
                           .Concat({receiver(13), receiver(14), receiver(15), CStr(processes.Count), unprocessed, receiver(11)}) _
                           .Concat(Enumerable.Repeat("", 6)).Concat({message(13)}).ToArray())
            Next
            Return result
        End Function

        ''' <summary>Sets the reply flag of the session user's own rows of the message: 1, or 0 when there is none.</summary>
        Public Function UpdateReplyFlg(ByVal sessionId As String, ByVal messageNo As String, ByVal replyFlg As Integer) As Integer
            Return Mark(sessionId, messageNo, SessionRow(sessionId)(2), 11, replyFlg)
        End Function

        ''' <summary>Sets the forward flag and the forwarding message of the session user's own rows: 1, or 0.</summary>
        Public Function UpdateForwardFlg(ByVal sessionId As String, ByVal messageNo As String, ByVal forwardFlg As Integer, ByVal forwardSrcNo As String) As Integer
            Return Mark(sessionId, messageNo, SessionRow(sessionId)(2), 12, forwardFlg, forwardSrcNo)
        End Function

        ''' <summary>Sets the read flag (and who read it when) of the recipient's rows: 1, or 0 when there is none.</summary>
        Public Function UpdateReadFlgByAddressId(ByVal sessionId As String, ByVal messageNo As String, ByVal addressId As String, ByVal readFlg As Integer) As Integer
            Return Mark(sessionId, messageNo, addressId, 5, readFlg, If(readFlg = 0, "", Revision(sessionId)))
        End Function
    End Class

    ''' <summary>
    ''' The processes of sent messages (table MessageProcessData: MessageNo, ProcessSeq, ActivityType,
    ''' MedicalDataType, DerivationClass, DerivationKey, ProcessFlg, ProcessKey, RevisionInfo) and
    ''' the patients' medical data they point to (table PatientMedicalData: PatientId, KeyCode, Date,
    ''' DataType, Title).
    ''' </summary>
    Public Class MessageProcessData
        Inherits MessageObject

        ''' <summary>The message's processes: MessageObject.ProcessFields, ProcessFlg, ProcessKey and its name, RevisionInfo.</summary>
        Public Function GetData(ByVal messageNo As String) As Rows
            Dim result As New Rows
            For Each row As String() In Store.FindAll("MessageProcessData", If(messageNo, ""))
                result.Add(ProcessFields(row).Concat({row(6), row(7), MedicalDataTitle(row(7)), row(8)}).ToArray())
            Next
            Return result
        End Function

        ''' <summary>
        ''' The patient's medical data of [patientId, startDate, endDate, activityType] (0: no bound,
        ''' any type), numbered from 1, from row startRow on: RowCount, KeyCode, DispDate (yyyy/MM/dd),
        ''' DataType, DataTypeName, Title.
        ''' </summary>
        Public Function GetPatientMedicalDataList(ByVal sessionId As String, ByVal moduleName As String, ByVal startRow As Integer, ByVal conditions As Syslist) As Rows
            Dim item As String() = conditions.ToStrings()
            Dim startDate As Double = Val(item(1)), endDate As Double = Val(item(2)), activityType As String = Number(item(3))
            Dim result As New Rows
            For Each row As String() In Store.FindAll("PatientMedicalData", item(0))
                Dim dataType As String() = Store.Find("MedicalDataType", row(3))
                If (startDate > 0 AndAlso Val(row(2)) < startDate) OrElse (endDate > 0 AndAlso Val(row(2)) > endDate) Then Continue For
                If activityType <> "0" AndAlso (dataType Is Nothing OrElse dataType(2) <> activityType) Then Continue For
                result.Add({CStr(result.Count + 1), row(1), row(2).Insert(6, "/").Insert(4, "/"), row(3), MasterName("MedicalDataType", row(3)), row(4)})
            Next
            result.RemoveAll(Function(row) CInt(row(0)) < startRow)
            Return result
        End Function
    End Class

    ''' <summary>Common library functions: the server's clock, date arithmetic and the Japanese eras.</summary>
    Public Class Library
        Inherits ServerObject

        ''' <summary>Era name, its letter, its digit and its first day, newest first.</summary>
        Private Shared ReadOnly Eras As String()() = {
            New String() {"令和", "R", "5", "20190501"}, New String() {"平成", "H", "4", "19890108"}, New String() {"昭和", "S", "3", "19261225"},
            New String() {"大正", "T", "2", "19120730"}, New String() {"明治", "M", "1", "18680908"}}

        ''' <summary>The server's date as wareki (e.g. 令和6年5月7日); time (HH:mm:ss) and weekday (月…日) are outputs.</summary>
        Public Function GetServerDateTime(ByRef time As String, ByRef weekday As String) As String
            Dim current As Date = Now
            time = current.ToString("HH:mm:ss")
            weekday = "日月火水木金土".Substring(current.DayOfWeek, 1)
            Return Wareki(current)
        End Function

        ''' <summary>baseDate (yyyyMMdd) moved by changeValue days (D), weeks (W), months (M) or years (Y); "" for a bad argument.</summary>
        Public Function DateAdd(ByVal baseDate As String, ByVal interval As String, ByVal changeValue As String) As String
            Dim day As Date
            Dim count As Integer
            If Not ParseDate(baseDate, day) OrElse Not Integer.TryParse(changeValue, count) Then Return ""
            Select Case UCase(interval)
                Case "D" : day = day.AddDays(count)
                Case "W" : day = day.AddDays(7 * count)
                Case "M" : day = day.AddMonths(count)
                Case "Y" : day = day.AddYears(count)
                Case Else : Return ""
            End Select
            Return day.ToString("yyyyMMdd")
        End Function

        ''' <summary>
        ''' The next open day (dayMoveType "Future") or the previous closed day ("Before", weekends
        ''' included) from baseDate (yyyyMMdd); with frontFlg "1" the next or previous open day both ways.
        ''' With frontFlg "2" the patient's nearest reservation that way comes first (table
        ''' PatientReserve: PatientId, ReserveDate). "" for a bad argument.
        ''' </summary>
        Public Function GetDayMoveDate(ByVal patientId As String, ByVal baseDate As String, ByVal dayMoveType As String, ByVal frontFlg As String) As String
            Dim day As Date
            If Not ParseDate(baseDate, day) OrElse (dayMoveType <> "Future" AndAlso dayMoveType <> "Before") Then Return ""
            Dim forward As Boolean = dayMoveType = "Future"
            If frontFlg = "2" Then
                Dim base As String = day.ToString("yyyyMMdd")
                Dim reserved = Store.FindAll("PatientReserve", patientId).Select(Function(row) row(1)).Where(Function(d) If(forward, d > base, d < base)).OrderBy(Function(d) d)
                If reserved.Any() Then Return If(forward, reserved.First(), reserved.Last())
            End If
            Do
                day = day.AddDays(If(forward, 1, -1))
            Loop Until Mst.HospitalHoliday.IsOpenDay(day) = (forward OrElse frontFlg = "1")
            Return day.ToString("yyyyMMdd")
        End Function

        ''' <summary>
        ''' A seireki date (yyyyMMdd, yyyy/M/d or yyyy-M-d, a time may follow) as wareki: type "1"
        ''' 令和6年1月31日, type "2" without the era name, 06.01.31. "" for a bad argument.
        ''' </summary>
        Public Function ConvertWareki(ByVal seireki As String, ByVal convertType As String) As String
            Dim day As Date
            If Not ParseDate(seireki, day) OrElse EraOf(day) Is Nothing Then Return ""
            Select Case convertType
                Case "1" : Return Wareki(day)
                Case "2" : Return EraYear(day).ToString("00") & day.ToString(".MM.dd")
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' A wareki date (era name, letter or digit, year, month, day: 令和6年1月31日, R6.1.31,
        ''' 5060131) as type "0" yyyyMMdd, type "1" 令和06.01.31 or type "2" the 18-digit
        ''' timestamp yyyyMMddHHmmssffff. "" for a bad argument.
        ''' </summary>
        Public Function ConvertSeirkei(ByVal wareki As String, ByVal convertType As String) As String
            Dim parts As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(If(wareki, "").Trim(), "^(\D+|\d)(元|\d{1,2})[年./-]?(\d{1,2})[月./-]?(\d{1,2})日?$")
            If Not parts.Success Then Return ""
            Dim era As String() = Eras.FirstOrDefault(Function(e) e.Take(3).Contains(parts.Groups(1).Value.ToUpper()))
            Dim year As Integer = If(parts.Groups(2).Value = "元", 1, CInt(parts.Groups(2).Value))
            Dim day As Date
            If era Is Nothing OrElse year < 1 OrElse Not Date.TryParseExact(String.Format("{0:0000}{1:00}{2:00}", CInt(era(3).Substring(0, 4)) + year - 1,
                    CInt(parts.Groups(3).Value), CInt(parts.Groups(4).Value)), "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, day) Then Return ""
            If day.ToString("yyyyMMdd") < era(3) Then Return ""
            Select Case convertType
                Case "0" : Return day.ToString("yyyyMMdd")
                Case "1" : Return EraOf(day)(0) & EraYear(day).ToString("00") & day.ToString(".MM.dd")
                Case "2" : Return day.ToString("yyyyMMddHHmmssffff")
            End Select
            Return ""
        End Function

        ''' <summary>Reads a seireki date written as yyyyMMdd, yyyy/M/d or yyyy-M-d, a time may follow.</summary>
        Friend Shared Function ParseDate(ByVal text As String, ByRef day As Date) As Boolean
            Dim formats As String() = {"yyyyMMdd", "yyyy/M/d", "yyyy-M-d", "yyyyMMddHHmm", "yyyyMMddHHmmss", "yyyy/M/d H:m", "yyyy/M/d H:m:s", "yyyy-M-d H:m:s"}
            Return Date.TryParseExact(If(text, "").Trim(), formats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, day)
        End Function

        ''' <summary>The day as wareki with the era name, e.g. 令和6年1月31日.</summary>
        Friend Shared Function Wareki(ByVal day As Date) As String
            Dim era As String() = EraOf(day)
            If era Is Nothing Then Return ""
            Return String.Format("{0}{1}年{2}月{3}日", era(0), EraYear(day), day.Month, day.Day)
        End Function

        Private Shared Function EraOf(ByVal day As Date) As String()
            Return Eras.FirstOrDefault(Function(e) day.ToString("yyyyMMdd") >= e(3))
        End Function

        Private Shared Function EraYear(ByVal day As Date) As Integer
            Return day.Year - CInt(EraOf(day)(3).Substring(0, 4)) + 1
        End Function
    End Class

    ''' <summary>
    ''' Usage history: the items each user used, newest first (table UsageHistory: UserId,
    ''' ItemType, SubItemType, ItemCode, UsedAt yyyy-MM-dd HH:mm:ss, PatientId, InOutClass,
    ''' DepartmentCode; the names come from table UsageItem: ItemType, ItemCode, ItemName).
    ''' </summary>
    Public Class UsageHistory
        Inherits ServerObject

        ''' <summary>Rows a search answers at once; a last row "next start, NextDataExist" tells of more.</summary>
        Private Const PageSize As Integer = 20

        ''' <summary>The items of the search, the last used first (see Search).</summary>
        Public Function SearchUsageHistory(ByVal sessionId As String, ByVal moduleName As String, ByVal startRow As Integer,
                                           ByVal condition As Syslist, ByVal privateList As Syslist) As Rows
            Return Search(startRow, condition, privateList, False)
        End Function

        ''' <summary>
        ''' The items of [userId, itemType, subItemType, targetDate (yyyyMMdd, 0 = all), searchString
        ''' (, patientId: blank = all)] used on or after the date whose code or name holds the search
        ''' string (and that the private list holds, unless it is empty), the most used first when
        ''' byCount, else the last used first; from row startRow on, at most PageSize rows: row
        ''' number, ItemCode, ItemName.
        ''' </summary>
        Friend Shared Function Search(ByVal startRow As Integer, ByVal condition As Syslist, ByVal privateList As Syslist, ByVal byCount As Boolean) As Rows
            Dim item As String() = condition.ToStrings()
            Dim since As String = If(Val(item(3)) > 0, CStr(Val(item(3))), "")
            Dim codes As String() = privateList.ToStrings()
            Dim uses = Enumerable.Reverse(Store.FindAll("UsageHistory", item(0), item(1), item(2))).Where(
                Function(row) row(4).Replace("-", "") >= since AndAlso (item.Length < 6 OrElse item(5) = "" OrElse row(5) = item(5)) AndAlso
                    (codes.Length = 0 OrElse codes.Contains(row(3))) AndAlso
                    (row(3).Contains(item(4)) OrElse ItemName(item(1), row(3)).Contains(item(4))))
            Dim ranked As List(Of String) = uses.GroupBy(Function(row) row(3)).OrderByDescending(Function(g) If(byCount, g.Count(), 0)) _
                .ThenByDescending(Function(g) g.Max(Function(row) row(4))).Select(Function(g) g.Key).ToList()
            Dim first As Integer = Math.Max(startRow, 1)
            Dim result As New Rows
            For Each code In ranked.Skip(first - 1).Take(PageSize)
                result.Add({CStr(first + result.Count), code, ItemName(item(1), code)})
            Next
            If ranked.Count >= first + PageSize Then result.Add({CStr(first + PageSize), "NextDataExist", ""})
            Return result
        End Function

        Private Shared Function ItemName(ByVal itemType As String, ByVal itemCode As String) As String
            Dim row As String() = Store.Find("UsageItem", itemType, itemCode)
            Return If(row Is Nothing, "", row(2))
        End Function
    End Class

    ''' <summary>The usage history by frequency (the same table UsageHistory).</summary>
    Public Class UsageHistoryFrequently
        Inherits ServerObject

        ''' <summary>The items of the search, the most used first (see UsageHistory.Search).</summary>
        Public Function SearchUsageHistory(ByVal sessionId As String, ByVal moduleName As String, ByVal startRow As Integer,
                                           ByVal condition As Syslist, ByVal privateList As Syslist) As Rows
            Return UsageHistory.Search(startRow, condition, privateList, True)
        End Function

        ''' <summary>Records [userId, itemType, subItemType, itemCode, usedAt, patientId, inOutClass, departmentCode]. Returns 1.</summary>
        Public Function WriteUsageHistory(ByVal sessionId As String, ByVal moduleName As String, ByVal data As Syslist) As Integer
            Insert("UsageHistory", data.ToStrings().Take(8).ToArray())
            Return 1
        End Function

        ''' <summary>Deletes all but the newest use of the same user, item, patient, in/out class and department (the fields of WriteUsageHistory). Returns 1.</summary>
        Public Function DeleteSearchUsageHistory(ByVal sessionId As String, ByVal moduleName As String, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            Dim same = Store.FindAll("UsageHistory", item(0), item(1), item(2), item(3), Store.AnyValue, item(5), item(6), item(7))
            For Each row In Enumerable.Reverse(same).OrderByDescending(Function(r) r(4)).Skip(1).ToList()
                Delete("UsageHistory", row)
            Next
            Return 1
        End Function
    End Class

    ''' <summary>
    ''' Patient ids of the client facilities (table PatientIdConversion: ClientId, PatientId,
    ''' ConversionId) and the patient locks of each terminal (table PatientLock: ClientId, Mode,
    ''' IdKey, PatientId, SessionId, TerminalId, UserId, LockedAt).
    ''' </summary>
    Public Class PatientIdConversionLibrary
        Inherits ServerObject

        ''' <summary>
        ''' Locks the patient [sid, module, tid, client, mode, patientInf, reserve1] for the terminal:
        ''' "1"; "0 TAB UserId TAB UserName TAB TerminalId TAB LockedAt" of the holder when another
        ''' terminal holds it; "-1" when the session is not signed in at the terminal.
        ''' </summary>
        Public Function LockPatientData(ByVal data As Syslist) As String
            Return Locks(data, {New String() {"", CStr(data(6))}}, True)
        End Function

        ''' <summary>Releases the terminal's lock of the patient: "1", or as LockPatientData when another terminal holds it.</summary>
        Public Function UnLockPatientData(ByVal data As Syslist) As String
            Return Locks(data, {New String() {"", CStr(data(6))}}, False)
        End Function

        ''' <summary>Locks every patient of ItemList(7), each under the id key at the same place of ItemList(6), or none.</summary>
        Public Function LockMultiPatientData(ByVal data As Syslist) As String
            Return Locks(data, Pairs(data), True)
        End Function

        ''' <summary>Releases the terminal's locks of every patient of ItemList(7), or none.</summary>
        Public Function UnLockMultiPatientData(ByVal data As Syslist) As String
            Return Locks(data, Pairs(data), False)
        End Function

        ''' <summary>The id of the patient [sid, module, tid, client, patientId] at the client facility; "" when none.</summary>
        Public Function GetConversionId(ByVal data As Syslist) As String
            Dim row As String() = Store.Find("PatientIdConversion", data(4), data(5))
            Return If(row Is Nothing, "", row(2))
        End Function

        Private Shared Function Pairs(ByVal data As Syslist) As String()()
            Dim keys As String() = data.ItemList(6).ToStrings()
            Return data.ItemList(7).ToStrings().Select(Function(patient, i) New String() {If(i < keys.Length, keys(i), ""), patient}).ToArray()
        End Function

        Private Function Locks(ByVal data As Syslist, ByVal targets As String()(), ByVal lock As Boolean) As String
            Dim item As String() = {CStr(data(1)), CStr(data(3)), CStr(data(4)), CStr(data(5))}
            Dim session As String() = Store.Find("Session", item(0), item(1))
            If session Is Nothing Then Return "-1"
            SyncLock Store.Gate
                Dim held = targets.Select(Function(t) Store.Find("PatientLock", item(2), item(3), t(0), t(1))).Where(Function(row) row IsNot Nothing).ToList()
                Dim other As String() = held.FirstOrDefault(Function(row) row(5) <> item(1))
                If other IsNot Nothing Then Return String.Join(vbTab, "0", other(6), MasterName("Staff", other(6)), other(5), other(7))
                For Each target In targets
                    Dim row As String() = Store.Find("PatientLock", item(2), item(3), target(0), target(1))
                    If lock AndAlso row Is Nothing Then
                        Insert("PatientLock", item(2), item(3), target(0), target(1), item(0), item(1), session(2), Now.ToString("yyyy-MM-dd HH:mm:ss"))
                    ElseIf Not lock AndAlso row IsNot Nothing Then
                        Delete("PatientLock", row)
                    End If
                Next
            End SyncLock
            Return "1"
        End Function
    End Class

    ''' <summary>The patient authenticated at each terminal (table Authentication: TerminalId, PatientId, Authentication).</summary>
    Public Class Authentication
        Inherits ServerObject

        ''' <summary>Stores [terminalId, patientId, authentication] as the terminal's. Returns 1.</summary>
        Public Function UpdateAuthentication(ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            Dim row As String() = Store.Find("Authentication", item(0))
            If row Is Nothing Then
                Insert("Authentication", item(0), item(1), item(2))
            Else
                SetField(row, 1, item(1))
                SetField(row, 2, item(2))
            End If
            Return 1
        End Function

        ''' <summary>The authentication of [terminalId, patientId]; "" when the terminal holds none for the patient.</summary>
        Public Function GetAuthentication(ByVal data As Syslist) As String
            Dim row As String() = Store.Find("Authentication", data(1), data(2))
            Return If(row Is Nothing, "", row(2))
        End Function

        ''' <summary>Deletes the terminal's authentication: 1, or 0 when it holds none.</summary>
        Public Function DeleteAuthentication(ByVal data As Syslist) As Integer
            Dim row As String() = Store.Find("Authentication", data(1))
            If row Is Nothing Then Return 0
            Delete("Authentication", row)
            Return 1
        End Function
    End Class

    ''' <summary>Performance log (table PerformanceLog: PerformanceId, Seq, TerminalName, IpAddress, ProgramId, WrittenAt).</summary>
    Public Class PerformanceLog
        Inherits ServerObject

        ''' <summary>Writes [terminalName, ipAddress, programId] as step seq; returns the new performance ID.</summary>
        Public Function WritePerformanceLog(ByVal seq As Integer, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            SyncLock Store.Gate
                Dim id As Integer = Store.NextNumber("PerformanceLog")
                Insert("PerformanceLog", CStr(id), CStr(seq), item(0), item(1), item(2), Now.ToString("yyyy-MM-dd HH:mm:ss.fff"))
                Return id
            End SyncLock
        End Function
    End Class

    ''' <summary>
    ''' Access log (table AccessLog: AccessNo, SessionId, ModuleName, then the 16 fields that the caller
    ''' sends: DeviceType, TerminalId, TerminalIp, UserID, UserAssignCode, PatientId,
    ''' PatientDepartmentCode, FuncCode, InformationType, OperationType, InfoId, InfoSeq, InfoSubId,
    ''' InfoType, InfoDate, InfoTime).
    ''' </summary>
    Public Class AccessLog
        Inherits ServerObject

        ''' <summary>Writes the access: 1, or 0 when the session is not signed in.</summary>
        Public Function WriteAccessLog(ByVal sessionId As String, ByVal moduleName As String, ByVal data As Syslist) As Integer
            If SessionRow(sessionId) Is Nothing Then Return 0
            SyncLock Store.Gate
                Insert("AccessLog", {CStr(Store.NextNumber("AccessLog")), sessionId, moduleName}.Concat(data.ToStrings()).ToArray())
            End SyncLock
            Return 1
        End Function
    End Class
End Namespace
