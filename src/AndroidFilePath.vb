''' <summary>
''' Androidのファイル保存パス群
''' </summary>
Public Class AndroidFilePath

    ''' <summary>
    ''' IIS名称
    ''' </summary>
    Public Property IISName() As String

    ''' <summary>
    ''' ファイルパス
    ''' </summary>
    Public Property FilePath() As String

    ''' <summary>
    ''' ファイル名
    ''' </summary>
    Public Property FileName() As String

    ''' <summary>
    ''' Http用ファイルパス
    ''' </summary>
    Public Property HttpFilePath() As String

    ''' <summary>
    ''' Httpヘッダー
    ''' </summary>
    Public Property HttpHeader() As String

    ''' <summary>
    ''' 保存日時
    ''' </summary>
    Public Property SaveDate() As String

    ''' <summary>
    ''' All six path parts start empty. SaveDate is a plain string, so no date format is enforced
    ''' here. HttpFilePath and FilePath are set separately and are not derived from each other.
    ''' </summary>
    Public Sub New()
        Me.IISName = String.Empty
        Me.FilePath = String.Empty
        Me.FileName = String.Empty
        Me.HttpFilePath = String.Empty
        Me.HttpHeader = String.Empty
        Me.SaveDate = String.Empty
    End Sub

End Class
