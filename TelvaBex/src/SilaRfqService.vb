''' <summary>
''' Carries one supplier's quote; nullable lead days and validity date stay Nothing when not given,
''' while the string fields start empty rather than Nothing.
''' </summary>
Public NotInheritable Class SilaRfqSupplierQuote
    Property SupplierTreeID As Long
    Property SupplierName As String = String.Empty
    Property LeadDays As Integer?
    Property PaymentTerms As String = String.Empty
    Property ValidUntil As Date?
    Property Note As String = String.Empty
    ''' <summary>
    ''' Created with the object and read-only, so callers add entries to it instead of replacing it.
    ''' </summary>
    ReadOnly Property Prices As New Dictionary(Of Long, Decimal)
End Class

Public NotInheritable Class SilaRfqGenerateResult
    ReadOnly Property Orders As New List(Of VelratoOrderCreateResult)
    Property Message As String = String.Empty
End Class
