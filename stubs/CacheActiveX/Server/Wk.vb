' Stand-in server classes of the package Wk (work data), called members only.
Namespace Server.Wk

    ''' <summary>
    ''' Message drafts (table WkMessageSendData: MessageNo, UserId, PatientId, Importance, Subject,
    ''' BodyText, LimitDate, ReadRequestFlg, AddressInfo, ProcessInfo, DepartmentCode,
    ''' EnforcedInfoUserId, CreationInfo, RevisionInfo).
    ''' </summary>
    Public Class MessageSendData
        Inherits ServerObject

        ''' <summary>
        ''' Stores a draft from [messageNo, patientId, importance, subject, bodyText, limitDate,
        ''' readRequestFlg, addressInfo, processInfo, departmentCode, enforcedInfoUserId]: a new one
        ''' when the number is blank or unknown. Returns the draft's message number.
        ''' </summary>
        Public Function SetData(ByVal sessionId As String, ByVal data As Syslist) As String
            Dim item As String() = data.ToStrings()
            Dim row As String() = Store.Find("WkMessageSendData", item(0))
            Dim revised As String = Revision(sessionId)
            If row Is Nothing Then
                row = {NextMessageNo(), SessionRow(sessionId)(2), "", "", "", "", "", "", "", "", "", "", revised, ""}
                Insert("WkMessageSendData", row)
            End If
            Dim values As String() = {item(1), Number(item(2)), item(3), item(4), Number(item(5)), Number(item(6)),
                                      item(7), item(8), item(9), item(10), row(12), revised}
            For i As Integer = 0 To values.Length - 1
                SetField(row, i + 2, values(i))
            Next
            Return row(0)
        End Function

        ''' <summary>
        ''' MessageNo, PatientId, PatientName, Importance, ImportanceName, Subject, BodyText,
        ''' LimitDate, ReadRequestFlg, DelFlg (0), CreationInfo, RevisionInfo, and the address group
        ''' (class, id, name) of the first destination; tab-separated, "" for an unknown number.
        ''' </summary>
        Public Function GetTargetData(ByVal messageNo As String) As String
            Dim row As String() = Store.Find("WkMessageSendData", If(messageNo, ""))
            If row Is Nothing Then Return ""
            Dim group As String() = Entries(row(8)).DefaultIfEmpty({"0", "", ""}).First()
            Return String.Join(vbTab, row(0), row(2), MasterName("Patient", row(2)), row(3), MasterName("Importance", row(3)),
                               row(4), row(5), row(6), row(7), "0", row(12), row(13), group(0), group(1), group(2))
        End Function

        ''' <summary>Deletes the draft: 1, or 0 when there is none.</summary>
        Public Function DeleteData(ByVal sessionId As String, ByVal messageNo As String) As Integer
            Dim row As String() = Store.Find("WkMessageSendData", If(messageNo, ""))
            If row Is Nothing Then Return 0
            Delete("WkMessageSendData", row)
            Return 1
        End Function
    End Class
End Namespace
