' Stand-in server classes of the package Tp (printing), called members only.
Namespace Server.Tp

    ''' <summary>
    ''' The print journal (table PrintJnl: JnlNo, PrintId, PrintKey, TerminalId, UserId, PrintPara,
    ''' WrittenAt).
    ''' </summary>
    Public Class CommonPrintJnl
        Inherits ServerObject

        ''' <summary>Journals a print: 1, or 0 for a form that has no print settings.</summary>
        Public Function SaveJnlData(ByVal sessionId As String, ByVal printId As String, ByVal printKey As String,
                                    ByVal terminalId As String, ByVal userId As String, ByVal printPara As String) As Integer
            If Store.Find("PrinterSettings", printId) Is Nothing Then Return 0
            SyncLock Store.Gate
                Insert("PrintJnl", CStr(Store.NextNumber("PrintJnl")), printId, printKey, terminalId, userId, printPara,
                       Now.ToString("yyyy-MM-dd HH:mm:ss"))
            End SyncLock
            Return 1
        End Function
    End Class
End Namespace
