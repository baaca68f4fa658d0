' Stand-in server classes of the package Mst (masters), called members only.
Namespace Server.Mst

    ''' <summary>
    ''' The message master (table Message: SubId, MsgId, Message, FontSize, FontColor, Icon,
    ''' MessageType, BottonFocus, Caption1, Caption2, Caption3).
    ''' </summary>
    Public Class Message
        Inherits ServerObject

        ''' <summary>The fields after the keys, tab-separated; "" when there is no such message.</summary>
        Public Function GetMessageData(ByVal subId As String, ByVal msgId As String) As String
            Dim row As String() = Store.Find("Message", subId, msgId)
            If row Is Nothing Then Return ""
            Return String.Join(vbTab, row.Skip(2))
        End Function
    End Class

    ''' <summary>Master library functions.</summary>
    Public Class Library
        Inherits ServerObject

        ''' <summary>
        ''' The progress of the session user's master import for the module (table ImportProgress:
        ''' UserId, ModuleName, then the progress fields), tab-separated; "" when none runs.
        ''' </summary>
        Public Function GetImportProgressWork(ByVal sessionId As String, ByVal moduleName As String) As String
            Dim row As String() = Store.Find("ImportProgress", SessionRow(sessionId)(2), moduleName)
            If row Is Nothing Then Return ""
            Return String.Join(vbTab, row.Skip(2))
        End Function
    End Class

    ''' <summary>Environment settings (table EnvironmentSetup: SubId, ProcessId, SectionId, ItemId, Value1, Value2, …).</summary>
    Public Class EnvironmentSetup
        Inherits ServerObject

        ''' <summary>Value n (1-based) of the setting; "" when there is none.</summary>
        Public Function GetEnvironmentSetupData(ByVal subId As String, ByVal processId As String, ByVal sectionId As String,
                                                ByVal itemId As String, ByVal valueNumber As Integer) As String
            Dim row As String() = Store.Find("EnvironmentSetup", subId, processId, sectionId, itemId)
            If row Is Nothing OrElse valueNumber < 1 OrElse 3 + valueNumber >= row.Length Then Return ""
            Return row(3 + valueNumber)
        End Function
    End Class
End Namespace
