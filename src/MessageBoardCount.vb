''' <summary>
''' Carries message counts and display hints. A total and an unread count are integers starting at
''' zero, the icon class and background colour start empty, and an error MessageInfoModel is created
''' with the instance. The class keeps no link between the two counts. Any rule, such as unread not
''' exceeding the total, is up to the code that fills it.
''' </summary>
Public Class MessageBoardCount
    Private _CountAll As Integer = 0
    Public Property CountAll() As Integer
        Get
            Return _CountAll
        End Get
        Set(ByVal value As Integer)
            _CountAll = value
        End Set
    End Property
    Private _UnReadCount As Integer = 0
    Public Property UnReadCount() As Integer
        Get
            Return _UnReadCount
        End Get
        Set(ByVal value As Integer)
            _UnReadCount = value
        End Set
    End Property
    Private _IconClass As String = String.Empty
    Public Property IconClass() As String
        Get
            Return _IconClass
        End Get
        Set(ByVal value As String)
            _IconClass = value
        End Set
    End Property
    Private _BackGroundColor As String = String.Empty
    Public Property BackGroundColor() As String
        Get
            Return _BackGroundColor
        End Get
        Set(ByVal value As String)
            _BackGroundColor = value
        End Set
    End Property
    Private _ErrorMessageInfo As MessageInfoModel = New MessageInfoModel
    Public Property ErrorMessageInfo() As MessageInfoModel
        Get
            Return _ErrorMessageInfo
        End Get
        Set(ByVal value As MessageInfoModel)
            _ErrorMessageInfo = value
        End Set
    End Property
End Class
