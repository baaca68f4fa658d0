' Stand-in server classes of the package Sm (staff and sessions), called members only.
Namespace Server.Sm

    ''' <summary>Signed-in sessions (table Session: SessionId, TerminalId, UserId, ApServer).</summary>
    Public Class Session
        Inherits ServerObject

        ''' <summary>1 when the session is signed in at the terminal, else 0.</summary>
        Public Function CheckLogin(ByVal sessionId As String, ByVal terminalId As String) As Integer
            Return If(Store.Find("Session", sessionId, terminalId) Is Nothing, 0, 1)
        End Function

        ''' <summary>Moves the session to a known AP server: 0, else 2 (not signed in) or 3 (unknown server).</summary>
        Public Function ChangeAPServer(ByVal sessionId As String, ByVal terminalId As String, ByVal apServer As String) As Integer
            Dim row As String() = Store.Find("Session", sessionId, terminalId)
            If row Is Nothing Then Return 2
            If Store.Find("ApServer", apServer) Is Nothing Then Return 3
            SetField(row, 3, apServer)
            Return 0
        End Function
    End Class

    ''' <summary>Messages that a user has been shown (table UserNonMessage: UserId, SubId, MsgId).</summary>
    Public Class UserNonMessage
        Inherits ServerObject

        Public Function SaveData(ByVal sessionId As String, ByVal subId As String, ByVal msgId As String) As Integer
            Dim userId As String = SessionRow(sessionId)(2)
            If Store.Find("UserNonMessage", userId, subId, msgId) Is Nothing Then Insert("UserNonMessage", userId, subId, msgId)
            Return 1
        End Function
    End Class

    ''' <summary>Staff (table Staff: UserId, FullName, AssignCode, AssignName, LicenseCode, LicenseName, PositionCode, PositionName, KanaName).</summary>
    Public Class Staff
        Inherits ServerObject

        Private Shared ReadOnly Fields As String() = {"UserId", "FullName", "AssignCode", "AssignName", "LicenseCode", "LicenseName", "PositionCode", "PositionName", "KanaName"}

        ''' <summary>The named field (a Staff column name) of the session user's row; "" when unknown.</summary>
        Public Function GetStaffInfoFromSessionId(ByVal sessionId As String, ByVal fieldName As String) As String
            Dim staff As String() = SessionUser(sessionId)
            Dim at As Integer = Array.IndexOf(Fields, fieldName)
            If staff Is Nothing OrElse at < 0 Then Return ""
            Return staff(at)
        End Function

        ''' <summary>
        ''' The values of the staff member's tag that are valid on the date (blank: today), in order (table
        ''' StaffTag: UserId, TagName, StartDate, EndDate, Value); Nothing for an unknown staff member.
        ''' </summary>
        Public Function GetTagValue(ByVal userId As String, ByVal tagName As String, ByVal targetDate As String) As Syslist
            If Store.Find("Staff", userId) Is Nothing Then Return Nothing
            Dim day As String = OnDay(targetDate)
            Dim result As New Syslist
            For Each row In Store.FindAll("StaffTag", userId, tagName).Where(Function(r) Covers(r, 2, day))
                result.Add(row(4))
            Next
            Return result
        End Function

        ''' <summary>
        ''' 1 when [staffId, programId, detailCode, baseDate (blank: today)] names a right that the staff
        ''' member holds on that day (table FuncRight: StaffId, ProgramId, DetailCode, StartDate, EndDate), else 0.
        ''' </summary>
        Public Function GetFuncRight(ByVal sessionId As String, ByVal moduleName As String, ByVal condition As Syslist) As Integer
            Dim item As String() = condition.ToStrings()
            Dim day As String = OnDay(item(3))
            Return If(Store.FindAll("FuncRight", item(0), item(1), item(2)).Any(Function(r) Covers(r, 3, day)), 1, 0)
        End Function
    End Class
End Namespace
