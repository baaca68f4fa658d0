' Stand-in server classes of the package Cm (common), called members only.
Namespace Server.Cm

    ''' <summary>
    ''' Screen and window layouts of each user (table Layout: UserId, ProgramId, AdmitClass,
    ''' LayoutCode, Ctrl, LayoutName, Top, Left, Height, Width, WindowStatus, OtherInfo).
    ''' </summary>
    Public Class Layout
        Inherits ServerObject

        ''' <summary>
        ''' Stores [programId, admitClass, layoutCode, layoutName, ctrl, top, left, height, width,
        ''' windowStatus, otherInfo] for the session's user. Returns 1.
        ''' </summary>
        Public Function SetData(ByVal sessionId As String, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            Dim userId As String = SessionRow(sessionId)(2)
            Dim row As String() = Store.Find("Layout", userId, item(0), item(1), item(2), item(4))
            If row Is Nothing Then
                Insert("Layout", userId, item(0), item(1), item(2), item(4), item(3), item(5), item(6), item(7), item(8), item(9), item(10))
            Else
                Dim values As String() = {item(3), item(5), item(6), item(7), item(8), item(9), item(10)}
                For i As Integer = 0 To values.Length - 1
                    SetField(row, i + 5, values(i))
                Next
            End If
            Return 1
        End Function

        ''' <summary>
        ''' Fills result with LayoutName, Top, Left, Height, Width, WindowStatus and OtherInfo of
        ''' [programId, admitClass, layoutCode, ctrl] and returns 1; 0 when none is stored.
        ''' </summary>
        Public Function GetData(ByVal sessionId As String, ByVal key As Syslist, ByVal result As Syslist) As Integer
            Dim item As String() = key.ToStrings()
            Dim row As String() = Store.Find("Layout", SessionRow(sessionId)(2), item(0), item(1), item(2), item(3))
            If row Is Nothing Then Return 0
            For i As Integer = 5 To 11
                result.Add(row(i))
            Next
            Return 1
        End Function
    End Class

    ''' <summary>Performance log (table PerformanceLog: PerformanceId, Seq, TerminalName, IpAddress, ProgramId, WrittenAt).</summary>
    Public Class PerformanceLog
        Inherits ServerObject

        ''' <summary>Writes [terminalName, ipAddress, programId] as step seq; returns the new performance ID.</summary>
        Public Function WritePerformanceLog(ByVal seq As Integer, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            SyncLock Store.Gate
                Dim id As Integer = Store.NextNumber("PerformanceLog")
                Insert("PerformanceLog", CStr(id), CStr(seq), item(0), item(1), item(2), Now.ToString("yyyy-MM-dd HH:mm:ss.fff"))
                Return id
            End SyncLock
        End Function
    End Class

    ''' <summary>
    ''' Access log (table AccessLog: AccessNo, SessionId, ModuleName, then the 16 fields that the caller
    ''' sends: DeviceType, TerminalId, TerminalIp, UserID, UserAssignCode, PatientId,
    ''' PatientDepartmentCode, FuncCode, InformationType, OperationType, InfoId, InfoSeq, InfoSubId,
    ''' InfoType, InfoDate, InfoTime).
    ''' </summary>
    Public Class AccessLog
        Inherits ServerObject

        ''' <summary>Writes the access: 1, or 0 when the session is not signed in.</summary>
        Public Function WriteAccessLog(ByVal sessionId As String, ByVal moduleName As String, ByVal data As Syslist) As Integer
            If SessionRow(sessionId) Is Nothing Then Return 0
            SyncLock Store.Gate
                Insert("AccessLog", {CStr(Store.NextNumber("AccessLog")), sessionId, moduleName}.Concat(data.ToStrings()).ToArray())
            End SyncLock
            Return 1
        End Function
    End Class
End Namespace
