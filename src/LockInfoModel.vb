' Carries the details of whoever holds a lock: user ID and name, terminal ID, processing date and
' time. It also holds an error handle and a message for reporting. The constructor empties every
' string and fills the message with a default informational notice that has a single OK button.
Imports WebFunction

''' <summary>
''' ロック情報モデル
''' </summary>
Public Class LockInfoModel

    ''' <summary>
    ''' ロック時に入力できないユーザーID
    ''' </summary>
    Public Property UserId() As String

    ''' <summary>
    ''' ロック時に入力できないユーザー名
    ''' </summary>
    Public Property UserName() As String

    ''' <summary>
    ''' ロック時に入力できない端末ID
    ''' </summary>
    Public Property TerminalId() As String

    ''' <summary>
    ''' ロック時に入力できない処理日
    ''' </summary>
    Public Property ProcessDate() As String

    ''' <summary>
    ''' ロック時に入力できない処理時刻
    ''' </summary>
    Public Property ProcessTime() As String

    ''' <summary>
    ''' エラーハンドル
    ''' </summary>
    Public Property ErrorHandle() As Integer

    ''' <summary>
    ''' メッセージ情報
    ''' </summary>
    Public Property ErrMsgInfo() As New MessageInfo

    ''' <summary>
    ''' クラス生成時の初期化処理
    ''' </summary>
    Public Sub New()

        ' These defaults match MessageInfoModel, so a change to one set of defaults likely belongs
        ' in the other as well.
        With Me
            .UserId = String.Empty
            .UserName = String.Empty
            .TerminalId = String.Empty
            .ProcessDate = String.Empty
            .ProcessTime = String.Empty
            .ErrorHandle = 0
            ' ErrMsgInfo is created by its initializer before this body runs, so it can be filled
            ' in place here.
            With .ErrMsgInfo
                .MsgId = String.Empty
                .Message = String.Empty
                .FontSize = MessageInfo.FontSizeType.Normal
                .FontColor = MessageInfo.FontColorType.Black
                .Icon = MessageInfo.IconType.Info     ' いまのところOK
                ' BottonCount of 1 matches the single caption set at index 0; indexes 1 and 2 are
                ' left empty.
                .BottonCount = 1
                .BottonCaption(0) = "OK"
                .BottonCaption(1) = String.Empty
                .BottonCaption(2) = String.Empty
                .MessageType = MessageInfo.MsgType.Normal
                ' BottonFocus is 1 while the only caption sits at index 0.
                .BottonFocus = 1
            End With
        End With

    End Sub

End Class
