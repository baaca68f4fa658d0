' Stand-in server classes of the package St (stamps), called members only.
Namespace Server.St

    ''' <summary>
    ''' Each user's stamp lists, one per pathFlg (0 master basic, 1 master detail, 2 portable/PAC basic,
    ''' 3 portable/PAC detail): table StampData (UserId, PathFlg, Seq, StampCode, StampName) and table
    ''' StampDataDetail (UserId, PathFlg, StampCode, Seq, ItemCode, ItemName).
    ''' </summary>
    Public Class StampData
        Inherits ServerObject

        ''' <summary>
        ''' Replaces the session user's list of the pathFlg with the stamps ("StampCode,StampName" each,
        ''' in display order) and their details ("StampCode,ItemCode,ItemName" each). Returns the number of
        ''' stamps saved as text; "" for an unknown pathFlg or a detail whose stamp is not in the list.
        ''' </summary>
        Public Function SaveStamp(ByVal sessionId As String, ByVal moduleName As String, ByVal pathFlg As Integer,
                                  ByVal stamps As Syslist, ByVal details As Syslist) As String
            If pathFlg < 0 OrElse pathFlg > 3 Then Return ""
            Dim stampRows = stamps.ToStrings().Select(Function(entry) entry.Split(","c)).ToList()
            Dim detailRows = details.ToStrings().Select(Function(entry) entry.Split(","c)).ToList()
            If stampRows.Any(Function(s) s.Length < 2) OrElse
               detailRows.Any(Function(d) d.Length < 3 OrElse Not stampRows.Any(Function(s) s(0) = d(0))) Then Return ""

            Dim userId As String = SessionRow(sessionId)(2)
            Dim flag As String = CStr(pathFlg)
            For Each row In Store.FindAll("StampData", userId, flag)
                Delete("StampData", row)
            Next
            For Each row In Store.FindAll("StampDataDetail", userId, flag)
                Delete("StampDataDetail", row)
            Next
            For i As Integer = 0 To stampRows.Count - 1
                Insert("StampData", userId, flag, CStr(i + 1), stampRows(i)(0), stampRows(i)(1))
                Dim code As String = stampRows(i)(0)
                Dim seq As Integer = 0
                For Each d In detailRows.Where(Function(x) x(0) = code)
                    seq += 1
                    Insert("StampDataDetail", userId, flag, code, CStr(seq), d(1), d(2))
                Next
            Next
            Return CStr(stampRows.Count)
        End Function
    End Class

    ''' <summary>
    ''' Message stamps, the templates of messages (table MessageStampData: StampId, StampName,
    ''' Importance, Subject, BodyText, RelativeDateCode, RelativeDate, ReadRequestFlg, StampCategory,
    ''' ParentId, DetailName, RevisionInfo), with their processes (see MessageProcessStampData).
    ''' </summary>
    Public Class MessageStampData
        Inherits Cm.MessageObject

        ''' <summary>
        ''' Stores the stamp of [stampId, importance, subject, bodyText, relativeDateCode, relativeDate,
        ''' readRequestFlg, processInfo] and [stampCategory, parentId, stampManageName (its name),
        ''' detailName]: a blank id takes a new one. Returns the stamp id.
        ''' </summary>
        Public Function SetData(ByVal sessionId As String, ByVal stamp As Syslist, ByVal manage As Syslist) As String
            Dim item As String() = stamp.ToStrings()
            Dim place As String() = manage.ToStrings()
            Dim stampId As String = If(item(0) = "", CStr(Store.NextNumber("MessageStampData")), item(0))
            Dim old As String() = Store.Find("MessageStampData", stampId)
            If old IsNot Nothing Then Delete("MessageStampData", old)
            Dim revised As String = Revision(sessionId)
            Insert("MessageStampData", stampId, place(2), Number(item(1)), item(2), item(3), item(4), Number(item(5)), Number(item(6)),
                   place(0), place(1), place(3), revised)
            SaveProcesses("MessageProcessStampData", stampId, item(7), revised)
            Return stampId
        End Function

        ''' <summary>
        ''' StampId, StampName, Importance, ImportanceName, Subject, BodyText, RelativeDateCode,
        ''' RelativeDate, ReadRequestFlg, RevisionInfo, tab-separated; "" for an unknown stamp.
        ''' </summary>
        Public Function GetTargetData(ByVal stampId As String) As String
            Dim row As String() = Store.Find("MessageStampData", If(stampId, ""))
            If row Is Nothing Then Return ""
            Return String.Join(vbTab, row(0), row(1), row(2), MasterName("Importance", row(2)), row(3), row(4), row(5), row(6), row(7), row(11))
        End Function
    End Class

    ''' <summary>
    ''' The processes of message stamps (table MessageProcessStampData: StampId, ProcessSeq,
    ''' ActivityType, MedicalDataType, DerivationClass, DerivationKey, RevisionInfo).
    ''' </summary>
    Public Class MessageProcessStampData
        Inherits Cm.MessageObject

        ''' <summary>The stamp's processes: MessageObject.ProcessFields, RevisionInfo.</summary>
        Public Function GetData(ByVal stampId As String) As Rows
            Dim result As New Rows
            For Each row As String() In Store.FindAll("MessageProcessStampData", If(stampId, ""))
                result.Add(ProcessFields(row).Concat({row(6)}).ToArray())
            Next
            Return result
        End Function
    End Class
End Namespace
