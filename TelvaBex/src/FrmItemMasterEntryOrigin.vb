''' <summary>
''' Three entry origins; DirectManagement is zero and so the default value.
''' </summary>
Public Enum FrmItemMasterEntryOrigin
    DirectManagement
    CategoryShortcut
    CodeSeriesShortcut
End Enum
