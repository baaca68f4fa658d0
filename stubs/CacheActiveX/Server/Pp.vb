' Stand-in server classes of the package Pp (patients), called members only.
Namespace Server.Pp

    ''' <summary>Patient functions (table Patient: PatientId, KanjiName, KanaName, BirthDay, Sex, …).</summary>
    Public Class Library
        Inherits ServerObject
    End Class
End Namespace
