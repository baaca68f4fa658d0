' Stand-in server classes of the package Nt (notes and documents), called members only.
Namespace Server.Nt

    ''' <summary>The latest version of each document.</summary>
    Public Class DocCommonLatest
        Inherits ServerObject

        ''' <summary>
        ''' The external system's code and document id of the document, tab-separated (table
        ''' DocExternal: DocNo, SystemCode, SystemDocId); "" for a document from no other system.
        ''' </summary>
        Public Function GetDocInfoExternal(ByVal docNo As String, ByVal kind As Integer) As String
            Dim row As String() = Store.Find("DocExternal", If(docNo, ""))
            Return If(row Is Nothing, "", row(1) & vbTab & row(2))
        End Function
    End Class
End Namespace
