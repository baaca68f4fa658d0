''' <summary>
''' Wraps a list of code-and-name records together with a MessageInfoModel, so one object returns
''' both data and message. The list and the message model are created with the instance, so an empty
''' result is an empty list rather than Nothing. Each record pairs a main code and a sub code with a
''' main name, all strings that start empty. Nothing enforces unique codes or any order in the list.
''' </summary>
Public Class GeneralReturnDataModel
    Private _GeneralReturnDataList As New List(Of GeneralReturnData)
    Public Property GeneralReturnDataList() As List(Of GeneralReturnData)
        Get
            Return _GeneralReturnDataList
        End Get
        Set(ByVal value As List(Of GeneralReturnData))
            _GeneralReturnDataList = value
        End Set
    End Property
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
Public Class GeneralReturnData
    Private _MainCode As String = String.Empty
    Public Property MainCode() As String
        Get
            Return _MainCode
        End Get
        Set(ByVal value As String)
            _MainCode = value
        End Set
    End Property
    Private _SubCode As String = String.Empty
    Public Property SubCode() As String
        Get
            Return _SubCode
        End Get
        Set(ByVal value As String)
            _SubCode = value
        End Set
    End Property
    Private _MainName As String = String.Empty
    Public Property MainName() As String
        Get
            Return _MainName
        End Get
        Set(ByVal value As String)
            _MainName = value
        End Set
    End Property
End Class
