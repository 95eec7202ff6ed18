''' <summary>The quantity a bill follows; Auto lets the book's billing policy decide.</summary>
Public Enum SilaOrderBillBasis
    Auto
    Ordered
    Received
End Enum
