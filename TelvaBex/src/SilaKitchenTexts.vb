''' <summary>
''' Fixed Arabic labels for orders: repeated, edited, deleted, grouped, and a note that other items
''' exist; the private constructor blocks instances.
''' </summary>
Friend NotInheritable Class SilaKitchenTexts
    Public Const Repeated As String = "طلبية مـكررة"
    Public Const Edited As String = "تم التعديل على الطلبية"
    Public Const Deleted As String = "تم حـذف الطلبية"
    Public Const GroupedTitle As String = " طـلبيـة مجمعة "
    Public Const OtherItemsNote As String = "يوجد أصـنـاف أخرى لـهذه الـطلبيــة"

    Private Sub New()
    End Sub
End Class
