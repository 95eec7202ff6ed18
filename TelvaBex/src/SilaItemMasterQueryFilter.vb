''' <summary>
''' Holds optional category, filter-group, classification and text criteria for an item master
''' query.
''' </summary>
Public Class SilaItemMasterQueryFilter
    Public Property ItemCategoryID As Long?
    Public Property ItemFilterGroupID As Long?
    Public Property ItemFilterClassificationID As Long?
    Public Property SearchText As String
End Class
