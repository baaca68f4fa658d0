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
            For Each row In Store.FindAll("ContextMenu", Nothing, menuCategory)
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
End Namespace
