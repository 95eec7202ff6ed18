''' <summary>
''' Sealed data holders with no behaviour: auto-properties, some with defaults applied when each
''' instance is constructed.
''' </summary>
Public NotInheritable Class SilaMarbleCloneResult
    Public Property GroupsCloned As Integer
    Public Property GroupsSkipped As Integer
    ''' <summary>
    ''' Starts True, so a new result reports true unless a caller sets it False.
    ''' </summary>
    Public Property TargetSupportsMarble As Boolean = True
End Class

Public NotInheritable Class SilaMarbleAccrualResult
    Public Property QaidID As Long
    Public Property TotalBase As Decimal
    Public Property TotalCurrency As Decimal
    Public Property WasUnchanged As Boolean
End Class

Public NotInheritable Class SilaMarbleDiscountInput
    Public Property LineID As Long
    Public Property Amount As Decimal
    ''' <summary>
    ''' Defaults to 1, so an input built without setting it keeps its amount unscaled by any rate.
    ''' </summary>
    Public Property ExchangeRate As Decimal = 1D
End Class

Public NotInheritable Class SilaMarbleDailyWageDraft
    ''' <summary>
    ''' Each new draft gets its own fresh Guid at construction.
    ''' </summary>
    Public Property SourceID As Guid = Guid.NewGuid()
    Public Property TechnicianTreeID As Long
    Public Property TechnicianName As String = ""
    ''' <summary>
    ''' Date.Today is read per instance at construction, giving the local date with midnight time.
    ''' </summary>
    Public Property WorkDate As Date = Date.Today
    Public Property DayCount As Decimal = 1D
    Public Property DayRate As Decimal
    Public Property Note As String = ""
    Public Property DocumentClassification As Integer = -1
End Class

Public NotInheritable Class SilaMarbleWageAmount
    Public Property CurrencyAmount As Decimal
    Public Property BaseAmount As Decimal
End Class
