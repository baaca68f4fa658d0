''' <summary>
''' Reads a message of the message master (Mst.Message) through an open connection. "{0}" in the
''' text is replaced by the detail. Without a connection or a master row, the message is the
''' detail with an error icon and one OK button.
''' </summary>
Public Class MessageFunction

    ''' <summary>The message numbers of the master.</summary>
    Public NotInheritable Class MessageDef
    End Class

    Private ReadOnly cache As CacheFunction

    Public Property MessageInfo() As New MessageInfo

    Public Sub New(ByVal cacheFunction As CacheFunction)
        cache = cacheFunction
    End Sub

    Public Sub GetMessage(ByVal sessionId As String, ByVal terminalId As String, ByVal subId As String, ByVal msgId As String, ByVal detail As String)
        Dim fields As String() = Nothing
        If cache.Factory IsNot Nothing Then
            Dim text As String = CStr(cache.Factory.Static("Mst.Message").GetMessageData(subId, msgId))
            If text <> "" Then fields = text.Split(ControlChars.Tab)
        End If
        Dim info As New MessageInfo With {.SubId = subId, .MsgId = msgId}
        If fields Is Nothing Then
            info.Message = detail
            info.Icon = MessageInfo.IconType.Error
            info.MessageType = MessageInfo.MsgType.Error
            info.BottonCaption(0) = "OK"
        Else
            ' Message, FontSize, FontColor, Icon, MessageType, BottonFocus, captions 1 to 3
            info.Message = fields(0).Replace("{0}", detail)
            info.FontSize = CInt(fields(1))
            info.FontColor = CInt(fields(2))
            info.Icon = CInt(fields(3))
            info.MessageType = CInt(fields(4))
            info.BottonFocus = CInt(fields(5))
            For i As Integer = 0 To 2
                info.BottonCaption(i) = fields(6 + i)
            Next
        End If
        info.BottonCount = info.BottonCaption.Count(Function(c) Not String.IsNullOrEmpty(c))
        If info.BottonFocus = 0 Then info.BottonFocus = 1
        MessageInfo = info
    End Sub
End Class
