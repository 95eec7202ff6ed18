''' <summary>
''' Holds settings only, with no logic and no subclasses; each Boolean starts False and each numeric
''' property starts at zero until a caller sets it.
''' </summary>
Public NotInheritable Class SilaImportNewItemPolicy
    Public Property CanCreateItems As Boolean
    Public Property SheetScopeFiltered As Boolean
    Public Property SheetID As Long
    Public Property FormType As Long
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, as do CostField and SerialField.
    ''' </summary>
    Public Property PriceField As String = ""
    Public Property PriceIsCost As Boolean
    Public Property PriceRequired As Boolean
    Public Property CostField As String = ""
    ''' <summary>
    ''' Unlike the other field-name properties, this one starts with a non-empty name already set.
    ''' </summary>
    Public Property QuantityField As String = "Kmia"
    Public Property CheckStock As Boolean
    Public Property UserCanSkipStock As Boolean
    Public Property AllowRepeatItem As Boolean
    Public Property RepeatByExpiry As Boolean
    Public Property RejectServices As Boolean
    Public Property ExpiryRule As Integer
    Public Property StoreIDForZeroRow As Long
    Public Property SerialField As String = ""
End Class
