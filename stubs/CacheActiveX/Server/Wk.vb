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

    ''' <summary>
    ''' Work data of the Flutter screens, kept for each session: common data (table FlutterCommonData:
    ''' SessionId, Key, Value1, Value2, Value3, Value4) and a key-value map (table FlutterMap: SessionId,
    ''' Key, Value).
    ''' </summary>
    Public Class FlutterWork
        Inherits ServerObject

        ''' <summary>Stores [key, value1, value2, value3, value4] for the session, in place of the key's earlier values. Returns 1.</summary>
        Public Function SaveFlutterCommonData(ByVal sessionId As String, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            Dim row As String() = Store.Find("FlutterCommonData", sessionId, item(0))
            If row IsNot Nothing Then Delete("FlutterCommonData", row)
            Insert("FlutterCommonData", sessionId, item(0), item(1), item(2), item(3), item(4))
            Return 1
        End Function

        ''' <summary>The four values stored for the session under the key (list item 1); none when there are none.</summary>
        Public Function GetFlutterCommonData(ByVal sessionId As String, ByVal condition As Syslist) As Syslist
            Dim result As New Syslist
            Dim row As String() = If(condition.Count = 0, Nothing, Store.Find("FlutterCommonData", sessionId, condition(1)))
            If row IsNot Nothing Then
                For i As Integer = 2 To 5
                    result.Add(row(i))
                Next
            End If
            Return result
        End Function

        ''' <summary>Sets the session's value of the key. Returns 1.</summary>
        Public Function SetFlutterMapData(ByVal sessionId As String, ByVal key As String, ByVal value As String) As Integer
            Dim row As String() = Store.Find("FlutterMap", sessionId, key)
            If row Is Nothing Then
                Insert("FlutterMap", sessionId, key, value)
            Else
                SetField(row, 2, value)
            End If
            Return 1
        End Function

        ''' <summary>The session's value of the key; "" when it has none.</summary>
        Public Function GetFlutterMapData(ByVal sessionId As String, ByVal key As String) As String
            Dim row As String() = Store.Find("FlutterMap", sessionId, key)
            Return If(row Is Nothing, "", row(2))
        End Function
    End Class
End Namespace
