''' <summary>Which marble wages sheet is printed: the simple one or the internal one with worker wages.</summary>
Public Enum VelratoMarbleWagesSheetMode
    Simple
    Internal
End Enum
