' Stand-in server classes of the package Nt (notes and documents), called members only.
Namespace Server.Nt

    ''' <summary>The latest version of each document.</summary>
    Public Class DocCommonLatest
        Inherits ServerObject
    End Class
End Namespace
