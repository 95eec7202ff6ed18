''' <summary>Outcome of saving a slab barcode.</summary>
Public Enum SilaSlabSaveOutcome
    Inserted
    Updated
    Failed
    EmptyBarcode
    MissingItem
    MissingUnit
    DuplicateSameItem
    DuplicateOtherItem
    BarcodeUsedAsPack
    PackUsedAsBarcode
End Enum
