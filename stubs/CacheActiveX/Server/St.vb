' Stand-in server classes of the package St (stamps), called members only.
Namespace Server.St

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
