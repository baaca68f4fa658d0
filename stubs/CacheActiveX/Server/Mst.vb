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
    End Class

    ''' <summary>
    ''' Posts (table MstPost: PostCode, PostName, PostSName, PostSName2, LimitStartDate, LimitEndDate,
    ''' PostIdClass). A post keeps its PostIdClass when its code changes from one period to the next.
    ''' </summary>
    Public Class Post
        Inherits ServerObject

        ''' <summary>
        ''' Name, short name, second short name, start and end date of the post as it is on the date
        ''' (0: today); Nothing when the code names no post then.
        ''' </summary>
        Public Function GetMstPost(ByVal sessionId As String, ByVal moduleName As String, ByVal postCode As String, ByVal baseDate As Integer) As Syslist
            Dim day As String = OnDay(baseDate)
            Dim row As String() = Store.FindAll("MstPost", postCode).FirstOrDefault(Function(r) Covers(r, 4, day))
            If row Is Nothing Then Return Nothing
            Return Syslist.Of(row(1), row(2), row(3), CInt(row(4)), CInt(row(5)))
        End Function

        ''' <summary>The code that the post of the class has on the date (0: today); "" when it has none.</summary>
        Public Function GetTargetPostCode(ByVal sessionId As String, ByVal moduleName As String, ByVal postIdClass As Integer, ByVal baseDate As Integer) As String
            Dim day As String = OnDay(baseDate)
            Dim row As String() = Store.FindAll("MstPost").FirstOrDefault(Function(r) r(6) = CStr(postIdClass) AndAlso Covers(r, 4, day))
            Return If(row Is Nothing, "", row(0))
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
            Dim rows = Store.FindAll("Hospital", If(String.IsNullOrEmpty(itemId), Nothing, itemId))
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
