''' <summary>
''' Plain data carriers for an invoice import: each pasted row becomes a SilaInvoicePastedLine, a
''' run's choices and cancellation sit in SilaInvoiceImportOptions, and SilaInvoiceImportSettings
''' holds the target IDs, rule flags and the ImportLines delegate, which takes the lines and
''' options, reports progress text and returns a SilaImportSaveResult.
''' </summary>
Public NotInheritable Class SilaInvoicePastedLine
    Public Property RowNumber As Integer
    Public Property ClientKey As Guid
    Public Property ItemID As Long
    Public Property UnitID As Long
    Public Property Quantity As Decimal
    Public Property UnitPrice As Decimal?
    Public Property ExpiryDate As Date?
    ''' <summary>
    ''' Starts as an empty list, so serials can be added without a null check unless the property is
    ''' reassigned.
    ''' </summary>
    Public Property SerialNumbers As List(Of String) = New List(Of String)()
End Class

Public NotInheritable Class SilaInvoiceImportOptions
    Public Property ContinueOnLowStock As Boolean
    Public Property ContinueWithoutExpiry As Boolean
    ''' <summary>
    ''' Left unset, this is the default token, which never signals cancellation.
    ''' </summary>
    Public Property Cancellation As Threading.CancellationToken
End Class

Public NotInheritable Class SilaInvoiceImportSettings
    Public Property FormType As Long
    Public Property SheetID As Long
    Public Property FatoraID As Long
    Public Property StoreID As Long
    Public Property AllowRepeatItem As Boolean
    Public Property UserCanSkipStock As Boolean
    Public Property CheckStock As Boolean
    Public Property PriceRequired As Boolean
    Public Property CanChangePrice As Boolean
    Public Property ExpiryEnabled As Boolean
    Public Property SheetScopeFiltered As Boolean
    Public Property IncludePackageBarcode As Boolean
    Public Property CanCreateItems As Boolean
    Public Property NewItemPriceIsCost As Boolean
    Public Property UserCanSkipSerial As Boolean
    ''' <summary>
    ''' Stays Nothing until assigned, so it must be set before it is invoked.
    ''' </summary>
    Public Property ImportLines As Func(Of IList(Of SilaInvoicePastedLine), SilaInvoiceImportOptions, IProgress(Of String), Task(Of SilaImportSaveResult))

End Class
