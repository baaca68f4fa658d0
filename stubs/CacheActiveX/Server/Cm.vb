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
            Dim data As String() = Store.Find("PatientMedicalData", Nothing, keyCode)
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
End Namespace
