' Reports valuation progress through an ambient sink and holds the preview plan that a later apply
' step works from. A caller sets VelratoValuationProgress.Current, and stage code then calls
' BeginStage for a single event or StartStage for a throttled ticker. Both read the sink from the
' current async flow. VelratoInventoryValuationPreview holds the public tables and lists shown to
' the user, plus internal state that the apply phase reads again. CanApply and
' RequiresConfirmation are both derived from that state rather than stored.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Threading

''' <summary>
''' Immutable snapshot of one progress report: the stage label, the planned total and how many items
''' are done.
''' </summary>
Public NotInheritable Class VelratoValuationProgressInfo
    Public Sub New(ByVal stage As String, ByVal total As Integer, ByVal done As Integer)
        Me.Stage = stage
        Me.Total = total
        Me.Done = done
    End Sub

    Public ReadOnly Property Stage As String

    Public ReadOnly Property Total As Integer

    Public ReadOnly Property Done As Integer
End Class

''' <summary>
''' Shared members only; the private constructor prevents instances.
''' </summary>
Public NotInheritable Class VelratoValuationProgress
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stage labels passed as the stage argument, so a listener can tell the phases apart by
    ''' comparing against these constants.
    ''' </summary>
    Public Const PreviewStage As String = "جارٍ حساب أثر التصنيع على الحركات اللاحقة…"

    Public Const ValuesStage As String = "جارٍ ترصيد الحركات اللاحقة"

    Public Const JournalsStage As String = "تحديث القيود"

    Public Const ItemsStage As String = "تحديث تكلفة الأصناف"

    ''' <summary>
    ''' Because this is AsyncLocal, each async flow sees its own sink. A value set before awaiting
    ''' or starting work flows into that work, but a value set inside a child flow does not flow
    ''' back to the caller.
    ''' </summary>
    Private Shared ReadOnly CurrentValue As New AsyncLocal(Of IProgress(Of VelratoValuationProgressInfo))()

    Public Shared Property Current As IProgress(Of VelratoValuationProgressInfo)
        Get
            Return CurrentValue.Value
        End Get

        Set(ByVal value As IProgress(Of VelratoValuationProgressInfo))
            CurrentValue.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Sends one zero-progress event and nothing after it; does nothing when no sink is set.
    ''' </summary>
    Friend Shared Sub BeginStage(ByVal stage As String, ByVal total As Integer)
        Dim sink = CurrentValue.Value
        If sink IsNot Nothing Then sink.Report(New VelratoValuationProgressInfo(stage, total, 0))
    End Sub

    ''' <summary>
    ''' The ticker captures the sink once here, so changing Current later does not redirect reports
    ''' that are already under way.
    ''' </summary>
    Friend Shared Function StartStage(ByVal stage As String, ByVal total As Integer) As VelratoValuationProgressTicker
        Return New VelratoValuationProgressTicker(CurrentValue.Value, stage, total)
    End Function
End Class

''' <summary>
''' Counts finished items for one stage and forwards throttled reports to the sink captured at
''' construction.
''' </summary>
Friend NotInheritable Class VelratoValuationProgressTicker
    Private ReadOnly _sink As IProgress(Of VelratoValuationProgressInfo)

    Private ReadOnly _stage As String

    Private ReadOnly _total As Integer

    Private ReadOnly _clock As Stopwatch

    Private _done As Integer

    Private _lastReportMs As Long

    Public Sub New(ByVal sink As IProgress(Of VelratoValuationProgressInfo), ByVal stage As String, ByVal total As Integer)
        _sink = sink
        _stage = stage
        _total = total

        ' The stopwatch is only created when there is a sink; Advance returns before touching it
        ' otherwise, so a missing sink never reaches the null clock.
        If _sink IsNot Nothing Then
            _clock = Stopwatch.StartNew()
            _sink.Report(New VelratoValuationProgressInfo(stage, total, 0))
        End If
    End Sub

    Public Sub Advance()
        If _sink Is Nothing Then Return

        _done += 1
        ' Reports when the total is reached, on every 25th item, or when at least 100 ms have
        ' passed since the last report. With total 60 in a fast loop, reports go out at 25, 50 and
        ' 60. With total 0, every call reports because done is already at or past the total.
        If _done >= _total OrElse _done Mod 25 = 0 OrElse _clock.ElapsedMilliseconds - _lastReportMs >= 100 Then
            _lastReportMs = _clock.ElapsedMilliseconds
            _sink.Report(New VelratoValuationProgressInfo(_stage, _total, _done))
        End If
    End Sub
End Class

Public NotInheritable Class VelratoInventoryValuationPreview
    Public Property Snapshot As String

    Public Property FatoraID As Long

    Public Property DocumentType As Long

    Public Property ProposedApproved As Boolean

    Public Property Changes As New DataTable()

    Public Property AllocationChanges As New DataTable()

    Public Property JournalChanges As New DataTable()

    Public Property Blockers As New List(Of String)()

    Public Property Warnings As New List(Of String)()

    Public Property ReviewIssues As New List(Of SilaManufacturingReviewIssue)()

    ''' <summary>
    ''' Review issues only block when approval is proposed; otherwise they are carried but ignored
    ''' here.
    ''' </summary>
    Public ReadOnly Property NeedsSourceReview As Boolean
        Get
            Return ProposedApproved AndAlso ReviewIssues.Count > 0
        End Get
    End Property

    'Closed weighted stock rows whose calculation must be explicitly allowed
    'because the resulting costs would move into a negative stock state.
    Public Property NegativeBalances As New DataTable()

    'Internal data retained so the non-destructive preview and destructive apply phase calculate from the same resolved plan without recording the operation twice.
    Friend Property EffectiveChanges As New DataTable()

    Friend Property EffectiveJournalBindings As New DataTable()

    Friend Property NominalDate As Date

    Friend Property EffectiveDate As Date

    Friend Property EffectivePlanOnly As Boolean

    ''' <summary>
    ''' Starts true, so the calculation counts as complete unless the calculating code clears the
    ''' flag.
    ''' </summary>
    Friend Property EffectiveCalculationComplete As Boolean = True

    Friend Property AutoCorrect As Boolean

    Friend Property ImmutableValueIds As New HashSet(Of Long)()

    Friend Property InPlaceValueIds As New HashSet(Of Long)()

    Friend Property InPlaceMemoKeys As New HashSet(Of String)(StringComparer.Ordinal)

    Friend Property LockedJournalPlans As New List(Of VelratoInventoryValuationJournalChange)()

    ''' <summary>
    ''' Counts distinct sheet:invoice pairs; for example, plans (1,10), (1,10) and (2,10) give 2.
    ''' The invariant culture keeps the key text the same whatever the thread culture is.
    ''' </summary>
    Public ReadOnly Property LockedLaterDocumentCount As Integer
        Get
            Return LockedJournalPlans _
                .Select(Function(p) p.Sheet.ToString(CultureInfo.InvariantCulture) & ":" & p.Invoice.ToString(CultureInfo.InvariantCulture)) _
                .Distinct().Count()
        End Get
    End Property

    ''' <summary>
    ''' Keys are compared ordinally; the two count properties below expose the sizes of these sets.
    ''' </summary>
    Friend Property SettledJournalDocuments As New HashSet(Of String)(StringComparer.Ordinal)

    Friend Property KeptJournalDocuments As New HashSet(Of String)(StringComparer.Ordinal)

    Public ReadOnly Property SettledJournalDocumentCount As Integer
        Get
            Return SettledJournalDocuments.Count
        End Get
    End Property

    Public ReadOnly Property KeptJournalDocumentCount As Integer
        Get
            Return KeptJournalDocuments.Count
        End Get
    End Property

    ''' <summary>
    ''' Keyed by a Long id, so each id maps to one change at most.
    ''' </summary>
    Friend Property Values As New Dictionary(Of Long, VelratoInventoryValuationChange)()

    Friend Property Journals As New List(Of VelratoInventoryValuationJournalChange)()

    Friend Property Manufacturing As New Dictionary(Of String, VelratoManufacturingBatchCostResult)(StringComparer.Ordinal)

    Friend Property MaterialHeaders As New Dictionary(Of String, Decimal())(StringComparer.Ordinal)

    ''' <summary>
    ''' False when the preview is plan-only, when any blocker exists, or when source review is
    ''' needed.
    ''' </summary>
    Public ReadOnly Property CanApply As Boolean
        Get
            Return Not EffectivePlanOnly AndAlso Blockers.Count = 0 AndAlso Not NeedsSourceReview
        End Get
    End Property

    ''' <summary>
    ''' True when any change table has rows or any blocker exists; warnings or review issues on
    ''' their own do not require confirmation.
    ''' </summary>
    Public ReadOnly Property RequiresConfirmation As Boolean
        Get
            Return Changes.Rows.Count > 0 OrElse
                   AllocationChanges.Rows.Count > 0 OrElse
                   JournalChanges.Rows.Count > 0 OrElse
                   NegativeBalances.Rows.Count > 0 OrElse
                   Blockers.Count > 0
        End Get
    End Property

End Class

Partial Friend NotInheritable Class VelratoInventoryValuationChange
    ''' <summary>
    ''' Cost and Total hold the recalculated values; OldCost and OldTotal keep the stored values for
    ''' comparison.
    ''' </summary>
    Public Property Row As DataRow

    Public Property Cost As Decimal

    Public Property Total As Decimal

    Public Property OldCost As Decimal

    Public Property OldTotal As Decimal

    'نصيب هذا الصرف من تكلفة المخزون قبل تحميل تكلفة تصنيعه؛
    'يُستخدم لاحقًا كأساس توزيع هذه التكلفة على سطور متعددة
    Public Property GrossCost As Decimal?

    'الإجمالي بعملة الفاتورة (TotalAdmin لصرف صنف خارج الأصناف المباعة)؛
    'بدونه لا يُقارَن الإجمالي بعملة الحركة كاملًا مع القيد الثابت
    'ولا يُسترد الفرق إلى مركزي تكلفة الأصناف عند تكرار الصرف
    Public Property CurrencyTotal As Decimal?
End Class

''' <summary>
''' One planned journal update for an invoice and sheet pair, with the new and old cost and the
''' per-leg detail.
''' </summary>
Friend NotInheritable Class VelratoInventoryValuationJournalChange
    Public Property Invoice As Long

    Public Property Sheet As Long

    Public Property Qaid As Long

    Public Property FormType As Integer

    Public Property NewCost As Decimal

    Public Property OldCost As Decimal

    Public Property Legs As DataTable

    ''' <summary>
    ''' These dictionaries are keyed by Long ids and filled by the valuation code.
    ''' </summary>
    Public Property StoreCosts As New Dictionary(Of Long, Decimal)()

    Public Property Amounts As New Dictionary(Of Long, Decimal)()

    'رصيد كل حركة في studentanidmlf مُرجَّحًا بمبالغ قيد التكاليف الثابت؛
    'يُطابق صف استرداد كل حركة بعينه. ويُفرَّق عن Amounts (مُرجَّح بالكمية)
    'حين يكون الصنف موزونًا بكمية مختلفة عن مبلغه في تلك الفاتورة
    Public Property CurrencyAmounts As New Dictionary(Of Long, Decimal)()

    Public Property NewExpenseRows As New List(Of SilaManufacturingExpenseJournalRow)()

    Public Property NewCostLegs As New List(Of VelratoInventoryValuationNewCostLeg)()

    Public Property LockedQaidDon As Integer
End Class

Friend NotInheritable Class VelratoInventoryValuationNewCostLeg
    Public Property Role As Integer

    Public Property TreeID As Long

    Public Property CenterID As Long

    Public Property StoreID As Long

    Public Property CurrencyID As Long

    Public Property ExchangeRate As Decimal

    Public Property Debit As Decimal

    Public Property Credit As Decimal
End Class

''' <summary>
''' Inherits InvalidOperationException, so handlers for that type also catch it; Reason carries the
''' review category.
''' </summary>
Friend NotInheritable Class VelratoCountJournalBindingException
    Inherits InvalidOperationException

    Public ReadOnly Property Reason As SilaManufacturingReviewReason

    Public Sub New(ByVal reason As SilaManufacturingReviewReason, ByVal message As String)
        MyBase.New(message)
        Me.Reason = reason
    End Sub
End Class
