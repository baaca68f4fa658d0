' Stand-in server classes of the package Pp (patients), called members only.
Namespace Server.Pp

    ''' <summary>
    ''' Patient functions (table Patient: PatientId, KanjiName, KanaName, BirthDay, Sex (1 male,
    ''' 2 female), AboType, RhType, OtherBloodType, PhotoFile, PatientClass, IrregularFlg).
    ''' </summary>
    Public Class Library
        Inherits ServerObject

        ''' <summary>
        ''' The patient's 17 fields, tab-separated: kana and kanji name, age on baseDate (yyyyMMdd,
        ''' blank: today) for the chart (63歳1ヶ月) and plain, birthday as wareki and yyyy/MM/dd, sex,
        ''' photo path (none with natMode 1, the external mode), then the blood types, each for the
        ''' chart and plain, and their classes (1 known, 0 not). "" for an unknown patient or date.
        ''' </summary>
        Public Function GetPatientBaseInfo(ByVal patientId As String, ByVal natMode As Integer, ByVal baseDate As String) As String
            Dim row As String() = Store.Find("Patient", patientId)
            Dim birth, base As Date
            If row Is Nothing OrElse Not Cm.Library.ParseDate(row(3), birth) Then Return ""
            If String.IsNullOrEmpty(baseDate) Then
                base = Today
            ElseIf Not Cm.Library.ParseDate(baseDate, base) Then
                Return ""
            End If
            Dim months As Integer = (base.Year - birth.Year) * 12 + base.Month - birth.Month - If(base.Day < birth.Day, 1, 0)
            Dim abo As String = row(5), rh As String = row(6), other As String = row(7)
            Dim rhText As String = If(rh = "", "", "Rh(" & rh & ")")
            Return String.Join(vbTab, row(2), row(1), (months \ 12) & "歳" & (months Mod 12) & "ヶ月", months \ 12, Cm.Library.Wareki(birth), birth.ToString("yyyy/MM/dd"),
                               If(row(4) = "1", "男", If(row(4) = "2", "女", "")), If(natMode = 1, "", row(8)),
                               If(abo = "", "", abo & "型"), abo, rh, Trim(If(abo = "", "", abo & "型 ") & rhText), abo & rh, other,
                               If(abo <> "" AndAlso rh <> "", "確定", "未確定"), If(abo <> "" AndAlso rh <> "", "1", "0"), If(other = "", "0", "1"))
        End Function

        ''' <summary>The patient's class (1 registered, 2 reserved: an id given ahead of the first visit); "" for an unknown patient.</summary>
        Public Function CheckReservePatientId(ByVal sessionId As String, ByVal moduleName As String, ByVal patientId As String, ByVal convExc As String) As String
            Dim row As String() = Store.Find("Patient", patientId)
            Return If(row Is Nothing, "", row(9))
        End Function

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

    ''' <summary>Irregular (temporary) patient ids: IrregularFlg 1 in table Patient.</summary>
    Public Class IrregularId
        Inherits ServerObject

        ''' <summary>1 when orders can be made for the patient [patientId]: a known patient whose id is not irregular; else 0.</summary>
        Public Function CheckCanMakeOrder(ByVal sessionId As String, ByVal moduleName As String, ByVal condition As Syslist) As Integer
            Dim row As String() = Store.Find("Patient", condition(1))
            Return If(row IsNot Nothing AndAlso row(10) <> "1", 1, 0)
        End Function
    End Class
End Namespace
