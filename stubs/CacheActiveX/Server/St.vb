' Stand-in server classes of the package St (stamps), called members only.
Namespace Server.St

    ''' <summary>
    ''' Each user's stamp lists, one per pathFlg (0 master basic, 1 master detail, 2 portable/PAC basic,
    ''' 3 portable/PAC detail): table StampData (UserId, PathFlg, Seq, StampCode, StampName) and table
    ''' StampDataDetail (UserId, PathFlg, StampCode, Seq, ItemCode, ItemName).
    ''' </summary>
    Public Class StampData
        Inherits ServerObject

        ''' <summary>
        ''' Replaces the session user's list of the pathFlg with the stamps ("StampCode,StampName" each,
        ''' in display order) and their details ("StampCode,ItemCode,ItemName" each). Returns the number of
        ''' stamps saved as text; "" for an unknown pathFlg or a detail whose stamp is not in the list.
        ''' </summary>
        Public Function SaveStamp(ByVal sessionId As String, ByVal moduleName As String, ByVal pathFlg As Integer,
                                  ByVal stamps As Syslist, ByVal details As Syslist) As String
            If pathFlg < 0 OrElse pathFlg > 3 Then Return ""
            Dim stampRows = stamps.ToStrings().Select(Function(entry) entry.Split(","c)).ToList()
            Dim detailRows = details.ToStrings().Select(Function(entry) entry.Split(","c)).ToList()
            If stampRows.Any(Function(s) s.Length < 2) OrElse
               detailRows.Any(Function(d) d.Length < 3 OrElse Not stampRows.Any(Function(s) s(0) = d(0))) Then Return ""

            Dim userId As String = SessionRow(sessionId)(2)
            Dim flag As String = CStr(pathFlg)
            For Each row In Store.FindAll("StampData", userId, flag)
                Delete("StampData", row)
            Next
            For Each row In Store.FindAll("StampDataDetail", userId, flag)
                Delete("StampDataDetail", row)
            Next
            For i As Integer = 0 To stampRows.Count - 1
                Insert("StampData", userId, flag, CStr(i + 1), stampRows(i)(0), stampRows(i)(1))
                Dim code As String = stampRows(i)(0)
                Dim seq As Integer = 0
                For Each d In detailRows.Where(Function(x) x(0) = code)
                    seq += 1
                    Insert("StampDataDetail", userId, flag, code, CStr(seq), d(1), d(2))
                Next
            Next
            Return CStr(stampRows.Count)
        End Function
    End Class
End Namespace
