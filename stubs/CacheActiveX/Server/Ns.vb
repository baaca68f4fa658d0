' Stand-in server classes of the package Ns (nursing and problem lists), called members only.
Namespace Server.Ns

    ''' <summary>
    ''' The problem lists of patients (table ProblemList: PatientId, ProblemNo, ProblemSeq, ProblemDispNo,
    ''' DispType, CategoryCode, ProblemCode).
    ''' </summary>
    Public Class ProblemListInfo
        Inherits ServerObject

        ''' <summary>
        ''' The problems that a document may refer to, from [sessionId, moduleName, terminalId, facilityId,
        ''' patientId, categoryCode, problemCode] (a blank code matches any): an item each, ProblemDispNo,
        ''' ProblemNo, ProblemSeq and DispType, tab-separated.
        ''' </summary>
        Public Function GetProblemNoListForDocument(ByVal condition As Syslist) As Syslist
            Dim result As New Syslist
            For Each row In Problems(condition)
                result.Add(String.Join(vbTab, row(3), row(1), row(2), row(4)))
            Next
            Return result
        End Function

        ''' <summary>1 when the document has problems to list, else 0.</summary>
        Public Function GetProblemNoListFlgForDocument(ByVal condition As Syslist) As Integer
            Return If(Problems(condition).Any(), 1, 0)
        End Function

        Private Shared Function Problems(ByVal condition As Syslist) As IEnumerable(Of String())
            Dim item As String() = condition.ToStrings()
            Return Store.FindAll("ProblemList", item(4)).Where(
                Function(r) (item(5) = "" OrElse r(5) = item(5)) AndAlso (item(6) = "" OrElse r(6) = item(6)))
        End Function
    End Class
End Namespace
