' Stand-in server classes of the package Od (orders), called members only.
Namespace Server.Od

    ''' <summary>Electronic prescription functions.</summary>
    Public Class ElecPreLibrary
        Inherits ServerObject

        ''' <summary>Value n of the setting, as Mst.EnvironmentSetup keeps it; "" when there is none.</summary>
        Public Function GetEnvironmentSetupData(ByVal subId As String, ByVal processId As String, ByVal sectionId As String,
                                                ByVal itemId As String, ByVal valueNumber As Integer) As String
            Return New Mst.EnvironmentSetup().GetEnvironmentSetupData(subId, processId, sectionId, itemId, valueNumber)
        End Function
    End Class

    ''' <summary>
    ''' Admissions and moves (table Admission: PatientId, AdmissionDate yyyyMMdd, AdmissionTime
    ''' HHmm, DischargeDate, DischargeTime (blank while in hospital), DepartmentCode, DepartmentName).
    ''' </summary>
    Public Class MoveLibrary
        Inherits ServerObject

        ''' <summary>"AdmissionDate TAB AdmissionTime" of the stay on targetDate (yyyyMMdd, HHmm may follow); one tab when none.</summary>
        Public Function GetPatientEnforcedInfoDateTime(ByVal patientId As String, ByVal targetDate As String) As String
            Dim stay As String() = StayOf(patientId, Left(targetDate & "", 8), Mid(targetDate & "", 9))
            If stay Is Nothing Then Return vbTab
            Return stay(1) & vbTab & stay(2)
        End Function

        ''' <summary>The patient's stay in hospital on the date (yyyyMMdd) and, when given, the time (HHmm); Nothing when none.</summary>
        Friend Shared Function StayOf(ByVal patientId As String, ByVal day As String, ByVal time As String) As String()
            Dim at As String = day & time
            Return Store.FindAll("Admission", patientId).LastOrDefault(
                Function(row) day.Length = 8 AndAlso If(time = "", row(1) <= day AndAlso (row(3) = "" OrElse day <= row(3)),
                                                       row(1) & row(2) <= at AndAlso (row(3) = "" OrElse at < row(3) & row(4))))
        End Function
    End Class

    ''' <summary>Order functions.</summary>
    Public Class Library
        Inherits ServerObject

        ''' <summary>The department (code, name) of the patient's stay at [date, time ("": the whole day), patientId]; empty when not in hospital.</summary>
        Public Function GetInPatientDepartment(ByVal sessionId As String, ByVal moduleName As String, ByVal condition As Syslist) As Syslist
            Dim item As String() = condition.ToStrings()
            Dim stay As String() = MoveLibrary.StayOf(item(2), item(0), item(1))
            If stay Is Nothing Then Return New Syslist
            Return Syslist.Of(stay(5), stay(6))
        End Function
    End Class
End Namespace
