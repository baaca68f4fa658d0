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
        ''' The next (dayMoveType "Future") or previous ("Before") open day from baseDate (yyyyMMdd).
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
            Loop Until Mst.HospitalHoliday.IsOpenDay(day)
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
                Case "1" : Return era(0) & EraYear(day).ToString("00") & day.ToString(".MM.dd")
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

        ''' <summary>Uses kept for each user, item type and sub type.</summary>
        Private Const Kept As Integer = 100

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

        ''' <summary>Deletes the uses of the user, item type and sub type past the newest Kept. Returns 1.</summary>
        Public Function DeleteSearchUsageHistory(ByVal sessionId As String, ByVal moduleName As String, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            For Each row In Enumerable.Reverse(Store.FindAll("UsageHistory", item(0), item(1), item(2))).OrderByDescending(Function(r) r(4)).Skip(Kept).ToList()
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
End Namespace
