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

        ''' <summary>1 when the order (list item 1) is an electronic prescription that prints, else 0.</summary>
        Public Function isTargetPrintElecPrescription(ByVal sessionId As String, ByVal moduleName As String, ByVal condition As Syslist) As Integer
            Dim order As String() = Store.Find("OdOrder", condition(1))
            Return If(order IsNot Nothing AndAlso order(6) = "1", 1, 0)
        End Function

        ''' <summary>
        ''' The print parameter of the order (list item 1): order number, patient, order date, department
        ''' and doctor, comma-separated; "" for an unknown order.
        ''' </summary>
        Public Function GetElecPrescriptionPrintParameter(ByVal sessionId As String, ByVal moduleName As String, ByVal condition As Syslist) As String
            Dim order As String() = Store.Find("OdOrder", condition(1))
            If order Is Nothing Then Return ""
            Return String.Join(",", order(0), order(1), order(3), order(4), order(5))
        End Function

        ''' <summary>The order number that the summary of the order (list item 1) prints under: its summary order, or itself.</summary>
        Public Function GetSummaryPrintOrderNo(ByVal sessionId As String, ByVal moduleName As String, ByVal condition As Syslist) As String
            Dim order As String() = Store.Find("OdOrder", condition(1))
            If order Is Nothing Then Return ""
            Return If(order(7) = "", order(0), order(7))
        End Function

        ''' <summary>
        ''' What the issue form shows for the order: OrderNo, PatientId, KanjiName, KanaName, BirthDay, Sex,
        ''' OrderDate, DepartmentCode, DepartmentName, DoctorId, DoctorName, tab-separated; "" for an unknown order.
        ''' </summary>
        Public Function GetElecPreIssueFormData(ByVal orderNo As String) As String
            Dim order As String() = Store.Find("OdOrder", If(orderNo, ""))
            If order Is Nothing Then Return ""
            Dim patient As String() = Store.Find("Patient", order(1))
            Return String.Join(vbTab, order(0), order(1), patient(1), patient(2), patient(3), patient(4), order(3),
                               order(4), Mst.Post.PostOn(order(4), order(3))(2), order(5), MasterName("Staff", order(5)))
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

    ''' <summary>Order functions.</summary>
    Public Class MethodLibrary
        Inherits ServerObject

        ''' <summary>
        ''' How the image viewer opens the order, from [patientId, orderNo, orderType, enforcedDate, modality,
        ''' goGlobalMode, endFlg]: the viewer URL on the image server (NAT mode 0), a tab, then the start
        ''' parameter; "" when the order is not one of the patient's.
        ''' </summary>
        Public Function GetBootViewCParameter(ByVal sessionId As String, ByVal condition As Syslist) As String
            Dim item As String() = condition.ToStrings()
            Dim server As String() = Store.Find("ImageServer", "0")
            If Store.Find("OdOrder", item(1), item(0)) Is Nothing OrElse server Is Nothing Then Return ""
            Return "http://" & server(1) & ":" & server(2) & "/viewer" & vbTab &
                String.Format("patient={0}&order={1}&type={2}&date={3}&modality={4}&goglobal={5}&end={6}", CType(item, Object()))
        End Function
    End Class
End Namespace
