''' <summary>
''' Carries item-entry values as plain properties with no logic. String fields start empty rather
''' than Nothing, while the nullable Long IDs stay Nothing until they are set.
''' </summary>
Public Class SilaItemEntryDraft
    Public Property ItemName As String = ""
    Public Property ItemCode As String = ""
    Public Property UnitName As String = ""
    Public Property Barcode As String = ""
    Public Property ItemCategoryID As Long?
    Public Property CategoryCode As String = ""
    Public Property CategoryName As String = ""
    Public Property ItemFilterGroupID As Long?
    Public Property ItemFilterGroupName As String = ""
    Public Property ItemFilterClassificationID As Long?
    Public Property ItemFilterClassificationName As String = ""
    Public Property ItemAlwasf As String = ""
    Public Property ItemCost As Decimal
    Public Property ItemSar As Decimal
    Public Property ItemSarJ As Decimal
    Public Property ItemPartNumber As String = ""
    Public Property ItemModel As String = ""
    Public Property ItemSecondName As String = ""
    Public Property ItemStoreName As String = ""
    Public Property ItemMelsavelLow As Decimal
    Public Property ItemNote As String = ""
End Class

Public Class SilaItemEntrySaveResult
    Public Property ItemID As Integer
    Public Property UnitID As Integer
    Public Property ItemCode As String
    ''' <summary>
    ''' Nullable like the draft's ID, so a missing category stays Nothing instead of 0.
    ''' </summary>
    Public Property ItemCategoryID As Long?
End Class

Public Class SilaItemDuplicateCheckResult
    Public Property ExistingItemId As Integer
    ''' <summary>
    ''' Created along with the instance, so Suggestions starts as an empty list rather than Nothing.
    ''' </summary>
    Public Property Suggestions As New List(Of VelratoSuggestionOption)()
End Class
