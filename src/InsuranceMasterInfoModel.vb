''' <summary>
''' 保険者情報モデル
''' </summary>
Public Class InsuranceMasterInfoModel
    ''' <summary>
    ''' 保険者番号
    ''' </summary>
    Public Property InsuranceCode() As String
    ''' <summary>
    ''' 保険者名称
    ''' </summary>
    Public Property InsuranceName() As String

    ''' <summary>
    ''' Insurer number and name start empty, never Nothing.
    ''' </summary>
    Public Sub New()
        With Me
            .InsuranceCode() = String.Empty
            .InsuranceName() = String.Empty
        End With
    End Sub
End Class
