' Holds one tooth entry of a dental formula as eight strings and converts it to and from a
' Syslist. SetData reads Syslist positions 1 through 8 into the properties, and GetData writes
' them back at the same positions. Any change to the position order must be made in both methods
' together. The constructor sets every property to an empty string, so an instance that is never
' loaded holds no Nothing values.
Imports CacheActiveX
''' <summary>
''' 歯書式
''' </summary>
Public Class DentalFormula

    Public Property UpDown As String
    Public Property RightLeft As String
    Public Property ToothType As String
    Public Property ToothPosition As String
    Public Property ToothStatus As String
    Public Property ToothPart As String
    Public Property ToothStatusName As String
    Public Property ToothPartName As String

    Public Sub New()
        With Me
            .UpDown = String.Empty
            .RightLeft = String.Empty
            .ToothType = String.Empty
            .ToothPosition = String.Empty
            .ToothStatus = String.Empty
            .ToothPart = String.Empty
            .ToothStatusName = String.Empty
            .ToothPartName = String.Empty
        End With
    End Sub

    ''' <summary>
    ''' Positions start at 1 and Item(0) is never read. Each value is converted with ToString, so
    ''' every property ends up as a string whatever type the list holds.
    ''' </summary>
    Friend Sub SetData(piListData As Syslist)
        With piListData
            Me.UpDown = .Item(1).ToString
            Me.RightLeft = .Item(2).ToString
            Me.ToothType = .Item(3).ToString
            Me.ToothPosition = .Item(4).ToString
            Me.ToothStatus = .Item(5).ToString
            Me.ToothPart = .Item(6).ToString
            Me.ToothStatusName = .Item(7).ToString
            Me.ToothPartName = .Item(8).ToString
        End With
    End Sub

    ''' <summary>
    ''' Builds a new Syslist on each call, so later edits to this object do not change a list
    ''' returned earlier.
    ''' </summary>
    Friend Function GetData() As Syslist
        Dim wList As Syslist = New Syslist
        With wList
            .Item(1) = Me.UpDown
            .Item(2) = Me.RightLeft
            .Item(3) = Me.ToothType
            .Item(4) = Me.ToothPosition
            .Item(5) = Me.ToothStatus
            .Item(6) = Me.ToothPart
            .Item(7) = Me.ToothStatusName
            .Item(8) = Me.ToothPartName
        End With
        Return wList
    End Function

End Class
