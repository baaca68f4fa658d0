''' <summary>A message to show on the client: text, font, icon and buttons.</summary>
Public Class MessageInfo

    Public Enum FontSizeType
        Normal = 0
        Small = 1
    End Enum

    Public Enum FontColorType
        Black = 0
    End Enum

    Public Enum IconType
        None = 0
        Info = 1
        [Error] = 2
    End Enum

    Public Enum MsgType
        Normal = 0
        [Error] = 1
    End Enum

    Public Property SubId() As String = String.Empty
    Public Property MsgId() As String = String.Empty
    Public Property Message() As String = String.Empty
    Public Property FontSize() As Integer
    Public Property FontColor() As Integer
    Public Property Icon() As Integer
    Public Property BottonCount() As Integer
    ''' <summary>The captions of up to three buttons (indexes 0 to 2).</summary>
    Public Property BottonCaption() As String() = New String(2) {}
    Public Property BottonFocus() As Integer
    Public Property MessageType() As Integer
End Class
