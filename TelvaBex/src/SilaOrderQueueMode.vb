''' <summary>Which work the order queue screen lists.</summary>
Public Enum SilaOrderQueueMode
    Fulfil
    Bill
    Produce
End Enum
