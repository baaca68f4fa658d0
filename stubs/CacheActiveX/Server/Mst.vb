' Stand-in server classes of the package Mst (masters), called members only.
Namespace Server.Mst

    ''' <summary>
    ''' The message master (table Message: SubId, MsgId, Message, FontSize, FontColor, Icon,
    ''' MessageType, BottonFocus, Caption1, Caption2, Caption3).
    ''' </summary>
    Public Class Message
        Inherits ServerObject

        ''' <summary>The fields after the keys, tab-separated; "" when there is no such message.</summary>
        Public Function GetMessageData(ByVal subId As String, ByVal msgId As String) As String
            Dim row As String() = Store.Find("Message", subId, msgId)
            If row Is Nothing Then Return ""
            Return String.Join(vbTab, row.Skip(2))
        End Function
    End Class

    ''' <summary>Master library functions.</summary>
    Public Class Library
        Inherits ServerObject

        ''' <summary>
        ''' The progress of the session user's master import for the module (table ImportProgress:
        ''' UserId, ModuleName, then the progress fields), tab-separated; "" when none runs.
        ''' </summary>
        Public Function GetImportProgressWork(ByVal sessionId As String, ByVal moduleName As String) As String
            Dim row As String() = Store.Find("ImportProgress", SessionRow(sessionId)(2), moduleName)
            If row Is Nothing Then Return ""
            Return String.Join(vbTab, row.Skip(2))
        End Function
    End Class

    ''' <summary>Environment settings (table EnvironmentSetup: SubId, ProcessId, SectionId, ItemId, Value1, Value2, …).</summary>
    Public Class EnvironmentSetup
        Inherits ServerObject

        ''' <summary>Value n (1-based) of the setting; "" when there is none.</summary>
        Public Function GetEnvironmentSetupData(ByVal subId As String, ByVal processId As String, ByVal sectionId As String,
                                                ByVal itemId As String, ByVal valueNumber As Integer) As String
            Dim row As String() = Store.Find("EnvironmentSetup", subId, processId, sectionId, itemId)
            If row Is Nothing OrElse valueNumber < 1 OrElse 3 + valueNumber >= row.Length Then Return ""
            Return row(3 + valueNumber)
        End Function

        ''' <summary>All values of the setting [subId, processId, sectionId, itemId], tab-separated; "" when there is none.</summary>
        Public Function GetEnvironmentSetupAllValueData(ByVal key As Syslist) As String
            Dim item As String() = key.ToStrings()
            Dim row As String() = Store.Find("EnvironmentSetup", item(0), item(1), item(2), item(3))
            If row Is Nothing Then Return ""
            Return String.Join(vbTab, row.Skip(4))
        End Function
    End Class

    ''' <summary>
    ''' The menus of each device type (table Menu: DeviceType, ProgramId, MenuItem, MenuName,
    ''' FontSize, IconType, CallType, CallFunction, Parameter, ProgramTitle, MultiFlg); a blank
    ''' ProgramId marks a menu common to the device type.
    ''' </summary>
    Public Class Menu
        Inherits ServerObject

        ''' <summary>
        ''' The menus of [deviceType, sessionId or "", programId] from row startRow on: the program's
        ''' own menus, and the device type's common ones when the second item is blank. Each row is
        ''' the row number, then MenuItem … MultiFlg.
        ''' </summary>
        Public Function GetDispMenuData(ByVal sessionId As String, ByVal moduleName As String, ByVal startRow As Integer, ByVal condition As Syslist) As Rows
            Dim item As String() = condition.ToStrings()
            Dim menus = Store.FindAll("Menu", item(0)).Where(Function(row) row(1) = item(2) OrElse (item(1) = "" AndAlso row(1) = ""))
            Dim result As New Rows
            For Each row In menus.Skip(Math.Max(startRow, 1) - 1)
                result.Add({CStr(result.Count + Math.Max(startRow, 1))}.Concat(row.Skip(2)).ToArray())
            Next
            Return result
        End Function
    End Class

    ''' <summary>Context menus (table ContextMenu: MenuId, MenuCategory, MenuContent).</summary>
    Public Class ContextMenu
        Inherits ServerObject

        ''' <summary>The content of the menu; "" for an unknown id.</summary>
        Public Function GetMenuContentById(ByVal menuId As String) As String
            Dim row As String() = Store.Find("ContextMenu", menuId)
            If row Is Nothing Then Return ""
            Return row(2)
        End Function

        ''' <summary>The menus of the category, as columns MenuId and MenuContent.</summary>
        Public Function GetMenuContentByCategory(ByVal menuCategory As String) As Rows
            Dim result As New Rows("MenuId", "MenuContent")
            For Each row In Store.FindAll("ContextMenu", Store.AnyValue, menuCategory)
                result.Add({row(0), row(2)})
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' The hospital's holidays (table HospitalHoliday: Date yyyyMMdd, Name, CSSName); Saturdays
    ''' and Sundays are closed too.
    ''' </summary>
    Public Class HospitalHoliday
        Inherits ServerObject

        ''' <summary>
        ''' "date TAB CSSName TAB ToolTip" for each holiday of the base month (yyyyMM…), and with
        ''' threeMonthFlg "1" of the months before and after, by date. The caller's own items
        ''' ("yyyyMMdd,CSSName,ToolTip") in those months are added among them.
        ''' </summary>
        Public Function GetCalendarInfo(ByVal sessionId As String, ByVal moduleName As String, ByVal terminalId As String, ByVal userId As String,
                                        ByVal baseMonth As String, ByVal threeMonthFlg As String, ByVal originalInfo As Syslist) As Syslist
            Dim result As New Syslist
            Dim month As Date
            If Not Date.TryParseExact(Left(baseMonth & "", 6), "yyyyMM", Nothing, Globalization.DateTimeStyles.None, month) Then Return result
            Dim span As Integer = If(threeMonthFlg = "1", 1, 0)
            Dim first As String = month.AddMonths(-span).ToString("yyyyMMdd")
            Dim last As String = month.AddMonths(span + 1).ToString("yyyyMMdd")
            Dim days = Store.FindAll("HospitalHoliday").Select(Function(row) {row(0), row(2), row(1)}) _
                .Concat(originalInfo.ToStrings().Select(Function(text) text.Split(","c)).Where(Function(parts) parts.Length = 3))
            For Each entry In days.Where(Function(parts) parts(0) >= first AndAlso parts(0) < last).OrderBy(Function(parts) parts(0))
                result.Add(String.Join(vbTab, entry))
            Next
            Return result
        End Function

        ''' <summary>True when the hospital is open on the day: a weekday that is no holiday.</summary>
        Friend Shared Function IsOpenDay(ByVal day As Date) As Boolean
            If day.DayOfWeek = DayOfWeek.Saturday OrElse day.DayOfWeek = DayOfWeek.Sunday Then Return False
            Return Store.Find("HospitalHoliday", day.ToString("yyyyMMdd")) Is Nothing
        End Function
    End Class

    ''' <summary>
    ''' Address groups, the destinations a message can go to (table AddressGroup: AddressGroupId,
    ''' AddressGroupName, AddressGroupClass, DispNo, DelFlg, RevisionInfo, OwnerUserId (the user who
    ''' made it: a group of class 2, マイグループ, is theirs alone); table AddressGroupDetail:
    ''' AddressGroupId, AddressGroupClass, ItemClass (1 staff, 2 post), ItemCode).
    ''' </summary>
    Public Class AddressGroup
        Inherits ServerObject

        ''' <summary>
        ''' Stores the group of [addressGroupId, addressGroupName, addressGroupClass, dispNo,
        ''' detailInfo] (a blank id or display number takes the next one) and replaces its details by
        ''' those of detailInfo. Returns 1.
        ''' </summary>
        Public Function SetData(ByVal sessionId As String, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            Dim id As String = If(item(0) = "", CStr(Store.NextNumber("AddressGroup")), item(0))
            Dim dispNo As String = If(item(3) = "", CStr(Store.NextNumber("AddressGroup", 3)), item(3))
            Dim old As String() = Store.Find("AddressGroup", id)
            If old IsNot Nothing Then Delete("AddressGroup", old)
            Insert("AddressGroup", id, item(1), Number(item(2)), dispNo, If(old Is Nothing, "0", old(4)), Revision(sessionId), If(old Is Nothing, SessionRow(sessionId)(2), old(6)))
            For Each row As String() In Store.FindAll("AddressGroupDetail", id)
                Delete("AddressGroupDetail", row)
            Next
            For Each detail As String() In Entries(item(4))
                Insert("AddressGroupDetail", id, Number(detail(0)), detail(1), detail(2))
            Next
            Return 1
        End Function

        ''' <summary>Marks the group deleted: 1, or 0 for an unknown group.</summary>
        Public Function DeleteData(ByVal sessionId As String, ByVal addressGroupId As String) As Integer
            Dim row As String() = Store.Find("AddressGroup", If(addressGroupId, ""))
            If row Is Nothing Then Return 0
            SetField(row, 4, "1")
            SetField(row, 5, Revision(sessionId))
            Return 1
        End Function

        ''' <summary>Numbers the groups of the comma-separated id list 1, 2, … in its order: 1, or 0 when one is unknown.</summary>
        Public Function UpdateDispNo(ByVal sessionId As String, ByVal addressGroupIdList As String) As Integer
            Dim ids As String() = If(addressGroupIdList, "").Split(","c)
            For i As Integer = 0 To ids.Length - 1
                Dim row As String() = Store.Find("AddressGroup", ids(i))
                If row Is Nothing Then Return 0
                SetField(row, 3, i + 1)
            Next
            Return 1
        End Function

        ''' <summary>
        ''' The groups of the class in display order (deleted ones when includeDel is 1; of class 2 the
        ''' session user's own only): AddressGroupId, AddressGroupName, DelFlg.
        ''' </summary>
        Public Function GetData(ByVal sessionId As String, ByVal addressGroupClass As Integer, ByVal includeDel As Integer) As Rows
            Dim result As New Rows
            Dim owner As String = SessionRow(sessionId)(2)
            For Each row As String() In Store.FindAll("AddressGroup", Store.AnyValue, Store.AnyValue, CStr(addressGroupClass)).OrderBy(Function(r) Val(r(3)))
                If (includeDel = 1 OrElse row(4) = "0") AndAlso (addressGroupClass <> 2 OrElse row(6) = owner) Then result.Add({row(0), row(1), row(4)})
            Next
            Return result
        End Function

        ''' <summary>The group's details: AddressGroupClass, ItemClass and its name, ItemCode and its name (staff or post).</summary>
        Public Function GetDetailInfo(ByVal addressGroupId As String) As Rows
            Dim result As New Rows
            For Each row As String() In Store.FindAll("AddressGroupDetail", If(addressGroupId, ""))
                Dim post As String() = Store.Find("PostClass", Store.AnyValue, row(3))
                Dim name As String = If(row(2) = "1", MasterName("Staff", row(3)), If(post Is Nothing, "", post(2)))
                result.Add({row(1), row(2), MasterName("AddressItemClass", row(2)), row(3), name})
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Posts by class (table PostClass: PostClass, PostCode, PostName, PostSName, PostSName2,
    ''' LimitStartDate, LimitEndDate, HospitalNo).
    ''' </summary>
    Public Class PostClass
        Inherits ServerObject

        ''' <summary>
        ''' The posts of [postClass, startDate, endDate] (blank: any class, no bound; a post counts when
        ''' its validity overlaps the dates), numbered from 1, from row startRow on: RowCount, PostCode,
        ''' PostName, PostSName, PostSName2, LimitStartDate, LimitEndDate, HospitalNo.
        ''' </summary>
        Public Function GetPostClass(ByVal sessionId As String, ByVal moduleName As String, ByVal startRow As Integer, ByVal conditions As Syslist) As Rows
            Dim item As String() = conditions.ToStrings()
            Dim result As New Rows
            For Each row As String() In Store.FindAll("PostClass", If(item(0) = "", Store.AnyValue, item(0)))
                If (item(1) <> "" AndAlso Val(row(6)) < Val(item(1))) OrElse (item(2) <> "" AndAlso Val(row(5)) > Val(item(2))) Then Continue For
                result.Add({CStr(result.Count + 1)}.Concat(row.Skip(1)).ToArray())
            Next
            result.RemoveAll(Function(row) CInt(row(0)) < startRow)
            Return result
        End Function
    End Class

    ''' <summary>Posts (table PostClass, see Mst.PostClass: PostClass, PostCode, PostName, PostSName, PostSName2, LimitStartDate, LimitEndDate, HospitalNo).</summary>
    Public Class Post
        Inherits ServerObject

        ''' <summary>
        ''' Name, short name, second short name, start and end date of the post valid on the date
        ''' (0: today); Nothing when the code names no post then.
        ''' </summary>
        Public Function GetMstPost(ByVal sessionId As String, ByVal moduleName As String, ByVal postCode As String, ByVal baseDate As Integer) As Syslist
            Dim row As String() = PostOn(postCode, baseDate)
            If row Is Nothing Then Return Nothing
            Return Syslist.Of(row(2), row(3), row(4), CInt(row(5)), CInt(row(6)))
        End Function

        ''' <summary>
        ''' The code of the session user's post (the staff member's assignment) when it is a post of the
        ''' class (1 department, 2 ward) valid on the date (0: today); "" when it is not.
        ''' </summary>
        Public Function GetTargetPostCode(ByVal sessionId As String, ByVal moduleName As String, ByVal postIdClass As Integer, ByVal baseDate As Integer) As String
            Dim staff As String() = SessionUser(sessionId)
            Dim row As String() = If(staff Is Nothing, Nothing, PostOn(staff(2), baseDate))
            Return If(row IsNot Nothing AndAlso row(0) = CStr(postIdClass), row(1), "")
        End Function

        ''' <summary>The PostClass row of the code valid on the date (0: today), or Nothing.</summary>
        Friend Shared Function PostOn(ByVal postCode As String, ByVal baseDate As Object) As String()
            Dim day As String = OnDay(baseDate)
            Return Store.FindAll("PostClass", Store.AnyValue, If(postCode, "")).FirstOrDefault(Function(r) Covers(r, 5, day))
        End Function
    End Class

    ''' <summary>Classification items (table ClassificationItem: ClassCode, ItemCode, ItemName).</summary>
    Public Class ClassificationItem
        Inherits ServerObject

        ''' <summary>Query: the items of the class, a row each: code, name.</summary>
        Public Function GetData(ByVal classCode As String) As Rows
            Dim result As New Rows
            For Each row In Store.FindAll("ClassificationItem", classCode)
                result.Add({row(1), row(2)})
            Next
            Return result
        End Function
    End Class

    ''' <summary>Hospital information (table Hospital: ItemId, StartDate, EndDate, Value).</summary>
    Public Class Hospital
        Inherits ServerObject

        ''' <summary>The values of the item (blank: of every item) valid on the date (blank: today), tab-separated.</summary>
        Public Function GetHospitalInfo(ByVal itemId As String, ByVal targetDate As String) As String
            Dim day As String = OnDay(targetDate)
            Dim rows = Store.FindAll("Hospital", If(String.IsNullOrEmpty(itemId), Store.AnyValue, itemId))
            Return String.Join(vbTab, rows.Where(Function(r) Covers(r, 1, day)).Select(Function(r) r(3)))
        End Function
    End Class

    ''' <summary>Explanatory notes of the screens (table ExplanatoryNote: ViewId, Url).</summary>
    Public Class ExplanatoryNote
        Inherits ServerObject

        ''' <summary>The URL of the screen's note; "" when it has none.</summary>
        Public Function GetExplanatoryNoteURL(ByVal viewId As String) As String
            Dim row As String() = Store.Find("ExplanatoryNote", If(viewId, ""))
            Return If(row Is Nothing, "", row(1))
        End Function
    End Class

    ''' <summary>
    ''' Print settings (table PrinterSettings: PrintId, DeviceType, PrintWay, PrintName) and the print
    ''' marks of orders (table OrderPrint: OrderNo, PrintId, UserId, TerminalId, OtherInfo, PrintedAt).
    ''' </summary>
    Public Class PrinterSettings
        Inherits ServerObject

        ''' <summary>How the form prints on the device type: 1 client-server, 2 client-plugin-server, 0 not set.</summary>
        Public Function GetPrintWay(ByVal deviceType As Integer, ByVal printId As String) As Integer
            Dim row As String() = Store.Find("PrinterSettings", printId, CStr(deviceType))
            Return If(row Is Nothing, 0, CInt(row(2)))
        End Function

        ''' <summary>
        ''' Marks the order as printed from [sessionId, moduleName, terminalId, userId, printId, orderNo,
        ''' otherInfo]: 1, or 0 for an unknown order.
        ''' </summary>
        Public Function UpdateOrderPrintFlg(ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            If Store.Find("OdOrder", item(5)) Is Nothing Then Return 0
            Insert("OrderPrint", item(5), item(4), item(3), item(2), item(6), Now.ToString("yyyy-MM-dd HH:mm:ss"))
            Return 1
        End Function
    End Class

    ''' <summary>Where smartphones store images (table ImageCategory: CameraMode, IISName, Folder, HttpHeader, Extension).</summary>
    Public Class ImageCategory
        Inherits ServerObject

        ''' <summary>
        ''' For [cameraMode, patientId, saveDate (blank: today), docNo]: IISName, FilePath (folder/patient/
        ''' document number, or save date when there is none), a new FileName, HttpFilePath, HttpHeader and
        ''' SaveDate, tab-separated; "" for an unknown camera mode.
        ''' </summary>
        Public Function GetSmartPhoneFolderPath(ByVal sessionId As String, ByVal moduleName As String, ByVal condition As Syslist) As String
            Dim item As String() = condition.ToStrings()
            Dim row As String() = Store.Find("ImageCategory", item(0))
            If row Is Nothing Then Return ""
            Dim saveDate As String = OnDay(item(2))
            Dim filePath As String = row(2) & "/" & item(1) & "/" & If(item(3) = "", saveDate, item(3))
            Dim fileName As String = item(1) & "_" & saveDate & "_" & Now.ToString("HHmmssfff") & "." & row(4)
            Return String.Join(vbTab, row(1), filePath, fileName, "/" & row(1) & "/" & filePath, row(3), saveDate)
        End Function
    End Class
End Namespace
