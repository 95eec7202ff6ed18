''' <summary>The sections of the item master screen: categories, stores and item code series.</summary>
Public Enum UcItemMasterSection
    Category
    Store
    CodeSeries
End Enum
