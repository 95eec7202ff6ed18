''' <summary>Whether the offline price list knows a price for the line.</summary>
Public Enum SilaOfflinePriceStatus
    Unknown
    Known
End Enum
