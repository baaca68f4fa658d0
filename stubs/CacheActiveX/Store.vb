' The stand-in server's data: in-memory tables shared by the process, seeded once from
' SeedData.tsv (one row a line: the table name, then the fields, all tab-separated).
Public Module Store

    Public ReadOnly Gate As New Object
    ''' <summary>A key that matches any value of its field; Nothing, a value the client did not send, matches only "".</summary>
    Public ReadOnly AnyValue As New Object
    Private tables As Dictionary(Of String, List(Of String()))

    ''' <summary>The rows of a table; a table that has none yet is empty.</summary>
    Public Function Table(ByVal name As String) As List(Of String())
        SyncLock Gate
            If tables Is Nothing Then Seed()
            If Not tables.ContainsKey(name) Then tables(name) = New List(Of String())
            Return tables(name)
        End SyncLock
    End Function

    ''' <summary>The rows whose leading fields equal the keys, in order (AnyValue matches any value).</summary>
    Public Function FindAll(ByVal name As String, ByVal ParamArray keys() As Object) As List(Of String())
        SyncLock Gate
            Return Table(name).Where(Function(row) Matches(row, keys)).ToList()
        End SyncLock
    End Function

    ''' <summary>The first row whose leading fields equal the keys, or Nothing.</summary>
    Public Function Find(ByVal name As String, ByVal ParamArray keys() As Object) As String()
        Return FindAll(name, keys).FirstOrDefault()
    End Function

    Private Function Matches(ByVal row As String(), ByVal keys() As Object) As Boolean
        For i As Integer = 0 To keys.Length - 1
            If keys(i) Is AnyValue Then Continue For
            If i >= row.Length OrElse row(i) <> CStr(If(keys(i), "")) Then Return False
        Next
        Return True
    End Function

    Public Sub Insert(ByVal connection As Factory, ByVal name As String, ByVal row As String())
        SyncLock Gate
            Dim rows = Table(name)
            rows.Add(row)
            connection.Journal(Sub() rows.Remove(row))
        End SyncLock
    End Sub

    Public Sub SetField(ByVal connection As Factory, ByVal row As String(), ByVal index As Integer, ByVal value As Object)
        SyncLock Gate
            Dim old As String = row(index)
            row(index) = If(value Is Nothing, "", value.ToString())
            connection.Journal(Sub() row(index) = old)
        End SyncLock
    End Sub

    Public Sub Delete(ByVal connection As Factory, ByVal name As String, ByVal row As String())
        SyncLock Gate
            Dim rows = Table(name)
            Dim at As Integer = rows.IndexOf(row)
            If at < 0 Then Return
            rows.RemoveAt(at)
            connection.Journal(Sub() rows.Insert(at, row))
        End SyncLock
    End Sub

    ''' <summary>One more than the largest number in the column (1 for an empty table).</summary>
    Public Function NextNumber(ByVal name As String, Optional ByVal column As Integer = 0) As Integer
        SyncLock Gate
            Dim numbers = Table(name).Select(Function(row) Val(row(column)))
            Return CInt(If(numbers.Any(), numbers.Max(), 0)) + 1
        End SyncLock
    End Function

    Private Sub Seed()
        tables = New Dictionary(Of String, List(Of String()))
        Using reader As New IO.StreamReader(GetType(Store).Assembly.GetManifestResourceStream("SeedData.tsv"), Text.Encoding.UTF8)
            Do While reader.Peek() >= 0
                Dim line As String = reader.ReadLine()
                If line.Length = 0 OrElse line.StartsWith("#") Then Continue Do
                Dim fields As String() = line.Split(ControlChars.Tab)
                Table(fields(0)).Add(fields.Skip(1).ToArray())
            Loop
        End Using
    End Sub
End Module

''' <summary>Base of the stand-in server classes: the connection that made the object.</summary>
Public MustInherit Class ServerObject

    Friend Property Connection() As Factory

    Protected Sub Insert(ByVal name As String, ByVal ParamArray row() As String)
        Store.Insert(Connection, name, row)
    End Sub

    Protected Sub SetField(ByVal row As String(), ByVal index As Integer, ByVal value As Object)
        Store.SetField(Connection, row, index, value)
    End Sub

    Protected Sub Delete(ByVal name As String, ByVal row As String())
        Store.Delete(Connection, name, row)
    End Sub

    ''' <summary>The signed-in session's row (SessionId, TerminalId, UserId, ApServer), or Nothing.</summary>
    Protected Function SessionRow(ByVal sessionId As String) As String()
        Return Store.Find("Session", sessionId)
    End Function

    ''' <summary>The staff row (UserId, FullName, …) of the session's user, or Nothing.</summary>
    Protected Function SessionUser(ByVal sessionId As String) As String()
        Dim session As String() = SessionRow(sessionId)
        If session Is Nothing Then Return Nothing
        Return Store.Find("Staff", session(2))
    End Function
    ''' <summary>
    ''' The revision text of a write by the session's user: date and time, user id and name,
    ''' assignment, licence and position (code and name each), terminal id; comma-separated.
    ''' </summary>
    Protected Function Revision(ByVal sessionId As String) As String
        Dim session As String() = SessionRow(sessionId)
        Dim staff As String() = Store.Find("Staff", session(2))
        Return String.Join(",", {Now.ToString("yyyy-MM-dd HH:mm:ss")}.Concat(staff.Take(8)).Concat({session(1)}))
    End Function

    ''' <summary>Field 1 (the name) of the master row whose field 0 is the code, or "".</summary>
    Protected Shared Function MasterName(ByVal table As String, ByVal code As Object) As String
        Dim row As String() = Store.Find(table, If(code, ""))
        Return If(row Is Nothing, "", row(1))
    End Function

    ''' <summary>A number field as text: "0" for Nothing or "".</summary>
    Protected Shared Function Number(ByVal value As Object) As String
        Return If(value Is Nothing OrElse value.ToString() = "", "0", value.ToString())
    End Function

    ''' <summary>A date argument as yyyyMMdd text: today for Nothing, "" or 0.</summary>
    Protected Shared Function OnDay(ByVal value As Object) As String
        Return If(Number(value) = "0", Now.ToString("yyyyMMdd"), value.ToString())
    End Function

    ''' <summary>Whether the row's period (yyyyMMdd start at index i, end at i + 1) covers the day.</summary>
    Protected Shared Function Covers(ByVal row As String(), ByVal i As Integer, ByVal day As String) As Boolean
        Return String.CompareOrdinal(row(i), day) <= 0 AndAlso String.CompareOrdinal(day, row(i + 1)) <= 0
    End Function

    ''' <summary>The entries of a list such as addressInfo: entries split on "|", fields on ",".</summary>
    Protected Shared Function Entries(ByVal text As String) As List(Of String())
        If String.IsNullOrEmpty(text) Then Return New List(Of String())
        Return text.Split("|"c).Select(Function(entry) entry.Split(","c)).ToList()
    End Function

    ''' <summary>A new message number, after those of sent messages and of drafts.</summary>
    Protected Shared Function NextMessageNo() As String
        Return CStr(Math.Max(Store.NextNumber("MessageSendData"), Store.NextNumber("WkMessageSendData")))
    End Function
End Class
