' Holds an authentication result string and a patient ID, both empty after construction, together
' with a message model.
Imports WebFunction

''' <summary>
''' 患者認証結果情報モデル
''' </summary>
Public Class PatientAuthenticationInfo

    ''' <summary>
    ''' 認証結果格納項目
    ''' </summary>
    Public Property Authentication As String
    Public Property PatientId As String
    ''' <summary>
    ''' メッセージ情報格納項目
    ''' </summary>
    Public _MessageInfoModel As MessageInfoModel
    ''' <summary>
    ''' The constructor does not set this, so it stays Nothing until assigned. The public
    ''' _MessageInfoModel field can also change it directly.
    ''' </summary>
    Public Property MessageInfoModel As MessageInfoModel
        Get
            Return _MessageInfoModel
        End Get
        Set(value As MessageInfoModel)
            _MessageInfoModel = value
        End Set
    End Property


    Public Sub New()
        Me.Authentication = String.Empty
        Me.PatientId = String.Empty
    End Sub
End Class
