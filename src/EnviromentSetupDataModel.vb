''' <summary>
''' Holds the outcome of an environment setup read: a list of item records and a MessageInfoModel.
''' Both are created with the instance rather than left as Nothing, so a caller can iterate the list
''' or read MessageInfo at once, unless a setter replaces them with Nothing. Each item is a set of
''' identifier strings ending in the set value, all defaulting to empty. Even valueNumber is a
''' string, so any numeric use needs a conversion by the reader. No member checks or relates the
''' values.
''' </summary>
Public Class EnviromentSetupDataModel
    Public Property EnviromentSetupList() As New List(Of EnviromentSetupItemData)
    Private _MessageInfo As MessageInfoModel = New MessageInfoModel
    Public Property MessageInfo() As MessageInfoModel
        Get
            Return _MessageInfo
        End Get
        Set(value As MessageInfoModel)
            _MessageInfo = value
        End Set
    End Property
End Class
Public Class EnviromentSetupItemData
    Private _subId As String = ""
    Public Property subId() As String
        Get
            Return _subId
        End Get
        Set(ByVal value As String)
            _subId = value
        End Set
    End Property
    Private _processId As String = ""
    Public Property processId() As String
        Get
            Return _processId
        End Get
        Set(value As String)
            _processId = value
        End Set
    End Property
    Private _sectionId As String = ""
    Public Property sectionId() As String
        Get
            Return _sectionId
        End Get
        Set(value As String)
            _sectionId = value
        End Set
    End Property
    Private _itemId As String = ""
    Public Property itemId() As String
        Get
            Return _itemId
        End Get
        Set(value As String)
            _itemId = value
        End Set
    End Property
    Private _valueNumber As String = ""
    Public Property valueNumber() As String
        Get
            Return _valueNumber
        End Get
        Set(value As String)
            _valueNumber = value
        End Set
    End Property
    Private _setValue As String = ""
    Public Property setValue() As String
        Get
            Return _setValue
        End Get
        Set(value As String)
            _setValue = value
        End Set
    End Property
End Class
