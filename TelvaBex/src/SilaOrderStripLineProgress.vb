Option Strict On

''' <summary>
''' One order line's progress. Each line keeps its OWN progress object, so
''' lines at different stages can carry different statuses.
''' </summary>
Public NotInheritable Class SilaOrderStripLineProgress

    Public Property LineID As Long
    Public Property Ordered As Decimal
    Public Property Fulfilled As Decimal
    ''' <summary>
    ''' The draft (not yet posted) quantities are stored apart from the posted Fulfilled and
    ''' Billed figures.
    ''' </summary>
    Public Property FulfilledPending As Decimal
    Public Property Billed As Decimal
    Public Property BilledPending As Decimal

End Class
