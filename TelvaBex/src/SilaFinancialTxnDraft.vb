''' <summary>
''' Draft model for a Financial Transaction: header, reminder, lines and saved state.
''' </summary>
Public NotInheritable Class SilaFinancialTxnDraft
    ''' <summary>Header state.</summary>
    Public Property DocumentClassification As SilaDocumentClassificationLevel?
    Public Property SheetID As Long
    Public Property FinancialTxnID As Long
    ''' <summary>
    ''' Defaults to the date on which the draft object is created, not the date it is saved.
    ''' </summary>
    Public Property DocumentDate As Date = Date.Today
    Public Property HeaderTreeID As Long
    Public Property HeaderTreeCostID As Long
    Public Property CurrID As Long
    Public Property CurrSarf As Decimal
    Public Property Note As String = ""
    Public Property BranchID As Long
    Public Property ProjectID As Long
    Public Property ProjectItemID As Long
    Public Property SaveToken As Guid
    Public Property ReminderDate As Date?
    Public Property ReminderTime As TimeSpan?
    Public Property ReminderNote As String = ""
    Public Property ReminderLeadMinutes As Integer?
    ''' <summary>
    ''' The list reference cannot be replaced, but its contents can change, so callers add and
    ''' remove lines in place.
    ''' </summary>
    Public ReadOnly Property Lines As New List(Of SilaFinancialTxnLine)

    Public Property DocumentNo As String = ""
    Public Property QaidID As Long
    ''' <summary>
    ''' A new draft starts as pending.
    ''' </summary>
    Public Property IsPending As Boolean = True
    Public Property IsLocked As Boolean
    Public Property IsDeleted As Boolean
    Public Property ShiftID As Long
    Public Property SaveUser As Long
    Public Property HeaderTreeName As String = ""

    ''' <summary>
    ''' Computes current totals through VelratoFinancialTxnService.
    ''' </summary>
    Public ReadOnly Property Totals As SilaFinancialTxnTotals
        Get
            ' Nothing is cached: every read recomputes the totals from the draft's current state,
            ' so edits to Lines are reflected immediately but each access repeats the computation.
            Return VelratoFinancialTxnService.ComputeTotals(Me)
        End Get
    End Property
End Class
