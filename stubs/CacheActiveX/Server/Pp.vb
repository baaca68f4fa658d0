' Stand-in server classes of the package Pp (patients), called members only.
Namespace Server.Pp

    ''' <summary>Patient functions (table Patient: PatientId, KanjiName, KanaName, BirthDay, Sex, …).</summary>
    Public Class Library
        Inherits ServerObject

        ''' <summary>
        ''' Makes the items that a user's profile shows, from [userId, uniqueCode, targetDate, profileClass,
        ''' list of item ids], in place of those made before for the user, unique code and class (table
        ''' MyProfileDispItem: UserId, UniqueCode, ProfileClass, TargetDate, Seq, ItemId, ItemName; master
        ''' ProfileItem: ItemId, ItemName). Returns the number of items made; 0 for an unknown user, an empty
        ''' list or an unknown item.
        ''' </summary>
        Public Function MakeMyProfileDispItem(ByVal sessionId As String, ByVal moduleName As String, ByVal data As Syslist) As Integer
            Dim item As String() = data.ToStrings()
            Dim itemIds As String() = data.ItemList(5).ToStrings()
            If Store.Find("Staff", item(0)) Is Nothing OrElse itemIds.Length = 0 OrElse
               itemIds.Any(Function(id) Store.Find("ProfileItem", id) Is Nothing) Then Return 0
            For Each row In Store.FindAll("MyProfileDispItem", item(0), item(1), item(3))
                Delete("MyProfileDispItem", row)
            Next
            For i As Integer = 0 To itemIds.Length - 1
                Insert("MyProfileDispItem", item(0), item(1), item(3), OnDay(item(2)), CStr(i + 1), itemIds(i), MasterName("ProfileItem", itemIds(i)))
            Next
            Return itemIds.Length
        End Function
    End Class
End Namespace
