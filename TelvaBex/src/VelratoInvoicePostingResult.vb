' Holds the outcome of posting an invoice, plus two exceptions for failed manufacturing
' corrections. The result class is a mutable property bag with no logic of its own; callers fill
' it and read it. Both exceptions copy FatoraID and SheetID from the request, along with a
' revision string, so a handler can locate the saved result without keeping the request.
Imports System.Data

Public NotInheritable Class VelratoInvoicePostingResult
    Public Property QaidID As Long
    Public Property ExpenseBaseTotal As Decimal
    Public Property OutputLineID As Long
    Public Property OutputBaseTotal As Decimal
    Public Property OutputCurrencyTotal As Decimal
    Public Property OutputUnitPrice As Decimal
    Public Property DocumentSnapshot As String
    Public Property BaseTotal As Decimal
    Public Property BaseDiscount As Decimal
    Public Property BaseNet As Decimal
    Public Property AccountID As Long
    Public Property AccountCurrencyID As Long
    Public Property AccountBalance As Decimal
    Public Property MovementContextChanged As Boolean
    Public Property BecameDraft As Boolean
    Public Property PreservedApprovedState As Boolean
    Public Property NeedsReview As Boolean
    Public Property ReviewOccurrenceID As Long
    Public Property ReviewReminderID As Long
    ''' <summary>
    ''' Each instance starts with its own empty list, so callers can add outputs without a null
    ''' check.
    ''' </summary>
    Public Property ManufacturingOutputs As New List(Of SilaManufacturingBatchOutput)
    Public Property EffectiveCorrection As Boolean
    Public Property EffectiveKnownPreviously As Boolean
    Public Property EffectiveDesiredApproved As Boolean
    Public Property EffectivePresentationAllowed As Boolean
    Public Property EffectiveRevision As String
    ''' <summary>
    ''' Stays Nothing unless a caller assigns a table.
    ''' </summary>
    Public Property EffectiveNativeResults As DataTable
End Class


Public NotInheritable Class VelratoManufacturingEffectiveKnownResultException
    Inherits InvalidOperationException

    Public ReadOnly Property Revision As String
    Public ReadOnly Property SourceFatoraID As Long
    Public ReadOnly Property SourceSheetID As Long

    ''' <summary>
    ''' The request is dereferenced after the base constructor runs, so passing Nothing raises
    ''' NullReferenceException instead of this exception.
    ''' </summary>
    Public Sub New(ByVal request As SilaInvoicePostingRequest, ByVal revisionValue As String, ByVal inner As Exception)
        ' The Arabic message says the correction result is already recorded and must not be
        ' recreated; the saved result should be reviewed.
        MyBase.New("نتيجة تصحيح التصنيع مسجلة وتعذر التحقق من اكتمال قراءتها. لا تعِد إنشاءها؛ راجع النتيجة المحفوظة.", inner)
        Revision = revisionValue
        SourceFatoraID = request.FatoraID
        SourceSheetID = request.SheetID
    End Sub
End Class

Public NotInheritable Class VelratoManufacturingEffectiveCommitUnknownException
    Inherits InvalidOperationException

    Public ReadOnly Property Revision As String
    Public ReadOnly Property SourceFatoraID As Long
    Public ReadOnly Property SourceSheetID As Long

    Public Sub New(ByVal request As SilaInvoicePostingRequest, ByVal revisionValue As String, ByVal inner As Exception)
        ' Here the commit outcome itself is unconfirmed; the message asks for the result to be
        ' re-read by the saved request identity instead of recreated.
        MyBase.New("تعذر تأكيد نتيجة تصحيح التصنيع. لا تعِد إنشاءه؛ أعد قراءة النتيجة بهوية الطلب المحفوظة.", inner)
        Revision = revisionValue
        SourceFatoraID = request.FatoraID
        SourceSheetID = request.SheetID
    End Sub
End Class
