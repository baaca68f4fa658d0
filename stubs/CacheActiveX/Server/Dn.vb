' Stand-in server classes of the package Dn (diseases), called members only.
Namespace Server.Dn

    ''' <summary>The patients' diseases (table PatientDisease: PatientId, DiseaseCode, DiseaseName, Status 0 suspected, 1 confirmed).</summary>
    Public Class Data
        Inherits ServerObject

        ''' <summary>Registers the patient's suspected diseases as confirmed: 0, or 1 for an unknown patient.</summary>
        Public Function AutoOutcome(ByVal patientId As String) As Integer
            If Store.Find("Patient", patientId) Is Nothing Then Return 1
            For Each row In Store.FindAll("PatientDisease", patientId).Where(Function(r) r(3) = "0")
                SetField(row, 3, "1")
            Next
            Return 0
        End Function
    End Class
End Namespace
