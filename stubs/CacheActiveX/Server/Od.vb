' Stand-in server classes of the package Od (orders), called members only.
Namespace Server.Od

    ''' <summary>Electronic prescription functions.</summary>
    Public Class ElecPreLibrary
        Inherits ServerObject
    End Class
End Namespace
