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

    ''' <summary>Environment settings.</summary>
    Public Class EnvironmentSetup
        Inherits ServerObject
    End Class
End Namespace
