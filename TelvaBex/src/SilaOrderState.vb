''' <summary>
''' State of an order document, stored in its OrderState column: 0 and 1 are open, 2 and 3 are
''' closed; an unknown number shows as a draft.
''' </summary>
Public Enum SilaOrderState
    Draft = 0
    Confirmed = 1
    Closed = 2
    Cancelled = 3
End Enum
