' Stand-in server classes of the package MstC (common masters), called members only.
Namespace Server.MstC

    ''' <summary>
    ''' Relative dates (table RelativeDate: RelativeDateCode, RelativeDateName, CalculatedClass
    ''' (1 days, 2 weeks, 3 months), AddValue).
    ''' </summary>
    Public Class RelativeDate
        Inherits ServerObject

        ''' <summary>
        ''' The date (yyyyMMdd) that lies AddValue plus relativeDate (a count, blank for 0) units of
        ''' the code's class after baseDate (yyyyMMdd, blank for today); an unknown code gives
        ''' relativeDate back.
        ''' </summary>
        Public Function GetCalculationDate(ByVal relativeDateCode As String, ByVal relativeDate As String, ByVal baseDate As String) As String
            Dim row As String() = Store.Find("RelativeDate", relativeDateCode)
            If row Is Nothing Then Return Number(relativeDate)
            Dim count As Integer = CInt(row(3)) + CInt(Val(relativeDate))
            Dim day As Date = If(baseDate = "", Today, Date.ParseExact(baseDate, "yyyyMMdd", Nothing))
            Select Case row(2)
                Case "2" : day = day.AddDays(7 * count)
                Case "3" : day = day.AddMonths(count)
                Case Else : day = day.AddDays(count)
            End Select
            Return day.ToString("yyyyMMdd")
        End Function

        ''' <summary>Every relative date: RelativeDateCode, RelativeDateName, CalculatedClass, AddValue.</summary>
        Public Function GetData() As Rows
            Dim result As New Rows
            result.AddRange(Store.FindAll("RelativeDate"))
            Return result
        End Function
    End Class
End Namespace
