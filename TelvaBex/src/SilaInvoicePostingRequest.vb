' Plain data carriers for posting an invoice and for the outcome of a manufacturing revision, plus
' an exception that carries such an outcome. The request is filled through settable properties;
' only HeaderValues starts non-empty, as a fresh dictionary, and the rest keep type defaults.
' Friend properties can be set only from within the same assembly.
Option Explicit On
Option Strict On

Public NotInheritable Class SilaInvoicePostingRequest
    Public Property FatoraID As Long
    Public Property SheetID As Long
    Public Property FormType As Integer
    Public Property DocumentWait As Integer
    Public Property ExpectedDocumentWait As Integer
    Public Property ExpectedDocumentSnapshot As String
    Public Property BaseCurrencyID As Long
    Public Property CostAsLastPurchase As Boolean
    Public Property PurchaseDebitAccountOverride As Long
    Public Property SuppressJournal As Boolean
    Public Property WorkOrderID As Long
    Public Property WorkOrderMovementType As Integer
    ''' <summary>
    ''' Each request gets its own dictionary, and keys match without regard to case, so "Total" and
    ''' "TOTAL" address one entry.
    ''' </summary>
    Public Property HeaderValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public Property Expenses As IEnumerable(Of VelratoInvoiceExpenseLine)
    Public Property ExpectedExpenses As IEnumerable(Of VelratoInvoiceExpenseLine)
    Public Property AllocationMode As SilaInvoiceExpenseAllocationMode
    Public Property AllocationPercentages As IDictionary(Of Long, Decimal)
    Public Property AllocationInputs As IDictionary(Of Long, VelratoInvoiceExpenseAllocationInput)
    Public Property OutputItemID As Long
    Public Property OutputUnitID As Long
    Public Property OutputUnitFactor As Decimal
    Public Property OutputQuantity As Decimal
    Public Property OutputStoreID As Long
    Public Property OutputName As String
    Public Property WorkOrderLoading As Decimal
    Public Property ManufacturingOutputs As IList(Of SilaManufacturingBatchOutput)
    Public Property RevaluationPreviewToken As String
    Public Property ReviewRecipientUserNo As Long
    ''' <summary>
    ''' Nullable, so leaving it unset is distinct from an explicit zero percent.
    ''' </summary>
    Public Property ManufacturingDiscountPercent As Decimal?
    Friend Property EffectiveCorrectionSheetID As Long
    Friend Property PurchaseItemValues As String
    Friend Property PurchaseItemFields As IEnumerable(Of KeyValuePair(Of String, Object))
    Friend Property PurchaseItemDiscountPercent As Decimal
    Public Property LineStoreMove As Integer

    Public Sub New()
    End Sub
End Class

Public NotInheritable Class SilaManufacturingRevisionResult
    Public Property ParentFatoraID As Long
    Public Property ChildFatoraID As Long
    Public Property SheetID As Long
    Public Property RevisionID As Long
    Public Property KnownPreviously As Boolean
    Public Property DocumentSnapshot As String

    Public Sub New()
    End Sub
End Class

''' <summary>
''' Derives from InvalidOperationException, so handlers written for that type also catch it, and it
''' keeps the causing exception as its inner exception.
''' </summary>
Public NotInheritable Class SilaManufacturingRevisionUnknownException
    Inherits InvalidOperationException
    ''' <summary>
    ''' Assigned once in the constructor, it exposes the revision result that was known when the
    ''' failure occurred.
    ''' </summary>
    Public ReadOnly Property NativeResult As SilaManufacturingRevisionResult

    Public Sub New(result As SilaManufacturingRevisionResult, inner As Exception)
        MyBase.New("تعذر تأكيد نتيجة مراجعة التصنيع؛ لا تنشئ نسخة أخرى. أعد قراءة المراجعة المرتبطة بالمصدر.", inner)
        NativeResult = result
    End Sub
End Class
