' Stand-in server classes of the package Nt (notes and documents), called members only.
Namespace Server.Nt

    ''' <summary>The latest version of each document.</summary>
    Public Class DocCommonLatest
        Inherits ServerObject

        ''' <summary>
        ''' The external system's code and document id of the document, tab-separated (table
        ''' DocExternal: DocNo, SystemCode, SystemDocId); both empty for a document from no other system.
        ''' </summary>
        Public Function GetDocInfoExternal(ByVal docNo As String, ByVal kind As Integer) As String
            Dim row As String() = Store.Find("DocExternal", If(docNo, ""))
            Return If(row Is Nothing, vbTab, row(1) & vbTab & row(2))
        End Function

        ''' <summary>
        ''' Stores a document header from the 27 header fields (the caller's order: karte class, document
        ''' class, document number, parent, creator class, department code and name, title, display date and
        ''' time, revision date, patient id, name and kana, comment, end condition, date and time, terminal,
        ''' count, user id, terminal id, document name id, finding start and end, free, file path) in table
        ''' DocCommonHeader (DocSeq, HeaderFileName, DocumentNo, PatientId, DepartmentCode, DepartmentName,
        ''' Title, DisplayDate, DisplayTime, Comment, UserId, TerminalId, DocumentNameId, FilePath). Sets the
        ''' header's new file name and returns 1; 0 for an unknown patient.
        ''' </summary>
        Public Function SetDocCommonLatest(ByVal sessionId As String, ByVal caller As String, ByVal mode As Integer, ByVal header As Syslist,
                                           ByVal options As Syslist, ByRef headerFileName As String) As Integer
            Dim h As String() = header.ToStrings()
            If Store.Find("Patient", h(11)) Is Nothing Then Return 0
            SyncLock Store.Gate
                Dim seq As Integer = Store.NextNumber("DocCommonHeader")
                headerFileName = "DOC" & seq.ToString("D8")
                Insert("DocCommonHeader", CStr(seq), headerFileName, h(2), h(11), h(5), h(6), h(7), h(8), h(9), h(14), h(20), h(21), h(22), h(26))
            End SyncLock
            Return 1
        End Function
    End Class

    ''' <summary>The history of documents (table DocCommonHistory: HeaderFileName, Seq, UserId, WrittenAt, ProgressCode).</summary>
    Public Class DocCommonHistory
        Inherits ServerObject

        ''' <summary>Adds a history entry from [karte class, document class, header file name, progress code]: 1, or 0 for an unknown header.</summary>
        Public Function SetDocCommonHistory(ByVal sessionId As String, ByVal caller As String, ByVal mode As Integer, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            If Store.Find("DocCommonHeader", Store.AnyValue, item(2)) Is Nothing Then Return 0
            Dim seq As Integer = Store.FindAll("DocCommonHistory", item(2)).Count + 1
            Insert("DocCommonHistory", item(2), CStr(seq), SessionRow(sessionId)(2), Now.ToString("yyyy-MM-dd HH:mm:ss"), item(3))
            Return 1
        End Function
    End Class

    ''' <summary>
    ''' Images in the medical record (table MedicalRecordImage: RecordNo, ImageNo, PatientId, DocumentNo,
    ''' Latitude, Longitude, Visit, SystemCode, SystemSubCode).
    ''' </summary>
    Public Class MedicalRecord
        Inherits ServerObject

        ''' <summary>
        ''' Puts the stored image of [patientId, serverDataTime, remoteFilePath, serverFileName, fileSize,
        ''' documentNo, latitude, longitude, visit (, systemCode, systemSubCode)] into the record: "0", or "1"
        ''' when the patient has no such image.
        ''' </summary>
        Public Function SetMedicalImageToMedicalRecord(ByVal sessionId As String, ByVal moduleName As String, ByVal data As Syslist) As String
            Dim item As String() = data.ToStrings().Concat({"", ""}).ToArray()
            Dim image As String() = Store.FindAll("MedicalImage", Store.AnyValue, item(0)).LastOrDefault(Function(r) r(5) = item(3) AndAlso r(7) = item(2))
            If image Is Nothing Then Return "1"
            SyncLock Store.Gate
                Insert("MedicalRecordImage", CStr(Store.NextNumber("MedicalRecordImage")), image(0), item(0), item(5), item(6), item(7), item(8), item(9), item(10))
            End SyncLock
            Return "0"
        End Function
    End Class

    ''' <summary>Note functions.</summary>
    Public Class Library
        Inherits ServerObject

        ''' <summary>Sets the patient's photo (Patient.PhotoFile, see Pp.Library) to the path: 1, or 0 for an unknown patient.</summary>
        Public Function PutPatientPhote(ByVal sessionId As String, ByVal patientId As String, ByVal path As String) As Integer
            Dim row As String() = Store.Find("Patient", patientId)
            If row Is Nothing Then Return 0
            SetField(row, 8, path)
            Return 1
        End Function
    End Class
End Namespace
