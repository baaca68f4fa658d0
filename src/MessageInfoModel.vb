' Pairs an integer error handle with a WebFunction.MessageInfo. The constructor sets the handle to
' 0 and the message to an empty, normal-type notice with one OK button. Every result model that
' creates one therefore starts with a ready default message.
Imports WebFunction

''' <summary>
''' メッセージ情報モデル
''' </summary>
Public Class MessageInfoModel

    ''' <summary>
    ''' エラーハンドル
    ''' </summary>
    Public Property ErrorHandle() As Integer

    ''' <summary>
    ''' メッセージ情報
    ''' </summary>
    Public Property ErrMsgInfo() As New WebFunction.MessageInfo

    ''' <summary>
    ''' クラス生成時の初期化処理
    ''' </summary>
    Public Sub New()

        With Me
            .ErrorHandle = 0
            With .ErrMsgInfo
                .MsgId = String.Empty
                .Message = String.Empty
                .FontSize = MessageInfo.FontSizeType.Normal
                .FontColor = MessageInfo.FontColorType.Black
                .Icon = MessageInfo.IconType.Info     ' いまのところOK
                .BottonCount = 1
                .BottonCaption(0) = "OK"
                .BottonCaption(1) = String.Empty
                .BottonCaption(2) = String.Empty
                .MessageType = MessageInfo.MsgType.Normal
                .BottonFocus = 1
            End With
        End With

    End Sub
End Class
