''' <summary>How imported recipients meet the rows already in the list.</summary>
Public Enum SilaWhatsAppImportMode
    Merge
    Replace
End Enum
