' Stand-in server classes of the package Pi (medical images), called members only.
Namespace Server.Pi

    ''' <summary>
    ''' Medical images (table MedicalImage: ImageNo, PatientId, TargetDate, ProcedureClass, DocumentClass,
    ''' FileName, FileSize, Url, UserId).
    ''' </summary>
    Public Class MedicalImageFile
        Inherits ServerObject

        ''' <summary>
        ''' Stores the image of [patientId, targetDate, procedureClass, documentClass, "", fileName, fileSize,
        ''' url, ""]; returns its new image number, or 0 for an unknown patient.
        ''' </summary>
        Public Function SaveMedicalImage(ByVal sessionId As String, ByVal moduleName As String, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            If Store.Find("Patient", item(0)) Is Nothing Then Return 0
            SyncLock Store.Gate
                Dim imageNo As Integer = Store.NextNumber("MedicalImage")
                Insert("MedicalImage", CStr(imageNo), item(0), item(1), item(2), item(3), item(5), item(6), item(7), SessionRow(sessionId)(2))
                Return imageNo
            End SyncLock
        End Function
    End Class
End Namespace
