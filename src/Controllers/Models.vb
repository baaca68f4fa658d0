' Three plain data holders with only public fields and no methods: RetInfo gathers FTP connection
' settings, a result code and server and HTTP path details, while NowDateTimeModel pairs a current
' date and time with a message model.
Imports System.Web

Namespace Controllers

    Public Class RetInfo
        Public FtpServer As String                   'ﾎｽｸﾄｻｰﾊﾞ
        ''' <summary>
        ''' Port, retry count, timeout and wait seconds are held as strings, so any arithmetic or
        ''' comparison needs a conversion first.
        ''' </summary>
        Public FtpPort As String                     'ﾎﾟｰﾄNo
        Public FtpUserId As String                   'ﾕｰｻﾞID
        Public FtpPassword As String                 'ﾊﾟｽﾜｰﾄﾞ
        Public FtpPassive As String                  'ﾊﾟｯｼﾌﾞﾓｰﾄﾞ
        Public FtpRetry As String                    'ﾘﾄﾗｲ回数
        Public FtpTimeout As String                  'ﾀｲﾑｱｳﾄ
        Public FtpWaitTime As String                 'ﾘﾄﾗｲ待機秒数
        ''' <summary>
        ''' Being an Integer, this reads 0 until a result is assigned.
        ''' </summary>
        Public FtpReturnCode As Integer              '実行結果コード
        Public IISName As String                     'IIS名
        Public ServerFilePath As String              'ｻｰﾊﾞ内ﾌｧｲﾙﾊﾟｽ
        Public ServerFileName As String              'ｻｰﾊﾞ内ﾌｧｲﾙ名
        Public HttpFilePath As String                'HTTP用ﾃﾞｨﾚｸﾄﾘﾊﾟｽ
        Public HttpHeader As String                  'HTTPﾍｯﾀﾞｰ名（RECEIVE時で利用するObi用のID)
        Public SaveDate As String                    'パスに埋めるための保存日付（yyyymmdd形式）
    End Class

    Public Class NowDateTimeModel
        ''' <summary>
        ''' Both members are created with the model, so they are not Nothing unless replaced later.
        ''' </summary>
        Public NowDateTime As NowDateTime = New NowDateTime()
        Public MessageInfo As MessageInfoModel = New MessageInfoModel()
    End Class

    Public Class NowDateTime
        Public NowDate As String          '現在日付
        Public NowTime As String          '現在時間
    End Class

End Namespace
