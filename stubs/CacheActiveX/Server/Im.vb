' Stand-in server classes of the package Im (in-hospital information), called members only.
Namespace Server.Im

    ''' <summary>Common functions of the in-hospital server (table Facility: FacilityCode, FacilityName).</summary>
    Public Class CommonLibrary
        Inherits ServerObject

        ''' <summary>Every facility, an item each: code and name, tab-separated.</summary>
        Public Function GetAllFacility() As Syslist
            Dim result As New Syslist
            For Each row In Store.FindAll("Facility")
                result.Add(row(0) & vbTab & row(1))
            Next
            Return result
        End Function
    End Class
End Namespace
