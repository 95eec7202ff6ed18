''' <summary>
''' Holds the data objects that carry a financial statement request in and a statement package out,
''' together with small helpers for diagnostics, opening-mode wording, operation outcomes,
''' fiscal-year closing requests and backup checks. The package result builds its own empty tables
''' on construction, so callers fill rows into a fixed column layout rather than creating tables
''' themselves. Diagnostic rows can be classified through SilaFinancialDiagnosticPolicy, whose kind
''' and override answers fit the DiagnosticKind and CanOverride columns of the diagnostics table.
''' The other classes are independent value holders with static factories or text lookups, and they
''' keep no shared mutable state.
''' </summary>
Public Class SilaFinancialStatementRequest
    Public Property PeriodID As Long
    Public Property PeriodName As String
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property ComparativeFromDate As Date?
    Public Property ComparativeToDate As Date?
    Public Property Profile As SilaFinancialReportingProfile
    Public Property DisplayScale As Decimal = 1D
    Public Property IsFirstOperatingPeriod As Boolean
    Public Property ConnectionString As String
    Public Property MappingConnectionString As String
End Class

Public Class SilaFinancialStatementPackageResult
    ''' <summary>
    ''' Each property initializer runs per instance, so every result gets its own fresh, empty
    ''' tables; the three statement tables share one column layout and differ only by table name.
    ''' </summary>
    Public Property FinancialPosition As DataTable = CreateStatementTable("FinancialPosition")
    Public Property ProfitLossAndOci As DataTable = CreateStatementTable("ProfitLossAndOci")
    Public Property ChangesInEquity As DataTable = CreateEquityTable()
    Public Property CashFlows As DataTable = CreateStatementTable("CashFlows")
    Public Property Notes As DataTable = CreateNotesTable()
    Public Property Diagnostics As DataTable = CreateDiagnosticsTable()
    Public Property LedgerFingerprint As String
    ''' <summary>
    ''' Defaults to an empty string rather than Nothing, so callers can test or concatenate it
    ''' without a null check.
    ''' </summary>
    Public Property ValidationMessage As String = ""
    Public Property CanPrepare As Boolean
    Public Property CanApprove As Boolean
    Public Property CanSavePrepared As Boolean
    Public Property HasAccountingExceptions As Boolean
    Public Property HasHardErrors As Boolean
    Public Property AccountingOverrideApproved As Boolean
    Public Property AccountingOverrideReason As String
    Public Property IssueID As Long
    Public Property IssueStatus As SilaFinancialIssueStatus
    Public Property PeriodID As Long
    Public Property VersionNo As Integer

    ''' <summary>
    ''' Builds an empty table with no rows and no primary key, so nothing stops two rows from having
    ''' the same LineKey or LineCode; each call returns a new, independent table.
    ''' </summary>
    Public Shared Function CreateStatementTable(tableName As String) As DataTable
        Dim table As New DataTable(tableName)
        table.Columns.Add("RowKind", GetType(String))
        table.Columns.Add("LineCode", GetType(String))
        table.Columns.Add("StatementLine", GetType(String))
        table.Columns.Add("NoteCode", GetType(String))
        table.Columns.Add("CurrentAmount", GetType(Decimal))
        table.Columns.Add("ComparativeAmount", GetType(Decimal))
        table.Columns.Add("SortOrder", GetType(Integer))
        table.Columns.Add("LineKey", GetType(String))
        table.Columns.Add("MapTreeID", GetType(Long))
        Return table
    End Function

    ''' <summary>
    ''' Each equity component has a current column and a matching Comparative column, plus a Total
    ''' and ComparativeTotal, so one row carries both periods side by side.
    ''' </summary>
    Public Shared Function CreateEquityTable() As DataTable
        Dim table As New DataTable("ChangesInEquity")
        table.Columns.Add("RowKind", GetType(String))
        table.Columns.Add("MovementCode", GetType(String))
        table.Columns.Add("StatementLine", GetType(String))
        table.Columns.Add("Capital", GetType(Decimal))
        table.Columns.Add("Reserves", GetType(Decimal))
        table.Columns.Add("RetainedEarnings", GetType(Decimal))
        table.Columns.Add("Partners", GetType(Decimal))
        table.Columns.Add("OtherEquity", GetType(Decimal))
        table.Columns.Add("Total", GetType(Decimal))
        table.Columns.Add("ComparativeCapital", GetType(Decimal))
        table.Columns.Add("ComparativeReserves", GetType(Decimal))
        table.Columns.Add("ComparativeRetainedEarnings", GetType(Decimal))
        table.Columns.Add("ComparativePartners", GetType(Decimal))
        table.Columns.Add("ComparativeOtherEquity", GetType(Decimal))
        table.Columns.Add("ComparativeTotal", GetType(Decimal))
        table.Columns.Add("SortOrder", GetType(Integer))
        Return table
    End Function

    ''' <summary>
    ''' Notes carry both completion and not-applicable flags plus a reason column; the table itself
    ''' does not check that these flags agree.
    ''' </summary>
    Public Shared Function CreateNotesTable() As DataTable
        Dim table As New DataTable("FinancialStatementNotes")
        table.Columns.Add("NoteCode", GetType(String))
        table.Columns.Add("NoteTitle", GetType(String))
        table.Columns.Add("NoteText", GetType(String))
        table.Columns.Add("IsRequired", GetType(Boolean))
        table.Columns.Add("IsConditional", GetType(Boolean))
        table.Columns.Add("IsCompleted", GetType(Boolean))
        table.Columns.Add("IsNotApplicable", GetType(Boolean))
        table.Columns.Add("NotApplicableReason", GetType(String))
        table.Columns.Add("CurrentAmount", GetType(Decimal))
        table.Columns.Add("ComparativeAmount", GetType(Decimal))
        table.Columns.Add("SortOrder", GetType(Integer))
        Return table
    End Function

    ''' <summary>
    ''' Apart from the descriptive fields, DiagnosticKind and CanOverride can hold the strings and
    ''' flags that SilaFinancialDiagnosticPolicy returns for a row's Severity and DiagnosticCode.
    ''' </summary>
    Public Shared Function CreateDiagnosticsTable() As DataTable
        Dim table As New DataTable("FinancialStatementDiagnostics")
        table.Columns.Add("Severity", GetType(String))
        table.Columns.Add("DiagnosticCode", GetType(String))
        table.Columns.Add("StatementCode", GetType(String))
        table.Columns.Add("Message", GetType(String))
        table.Columns.Add("TreeID", GetType(Long))
        table.Columns.Add("TreeName", GetType(String))
        table.Columns.Add("Amount", GetType(Decimal))
        table.Columns.Add("QaidID", GetType(Long))
        table.Columns.Add("IDNumber", GetType(Long))
        table.Columns.Add("DiagnosticKind", GetType(String))
        table.Columns.Add("CanOverride", GetType(Boolean))
        Return table
    End Function
End Class

Public NotInheritable Class SilaFinancialDiagnosticPolicy
    ''' <summary>
    ''' Error codes in this set are classed as TECHNICAL; matching ignores case, so "schema" and
    ''' "SCHEMA" are treated the same.
    ''' </summary>
    Private Shared ReadOnly HardDiagnosticCodes As New HashSet(Of String)(
        {"REQUEST_REQUIRED", "DATE_RANGE", "CONNECTION", "SCHEMA", "NO_ACCOUNTS", "BUILD_FAILED", "INTERNAL_REFERENCE_TEST_FAILED", "COMPARATIVE_INTERNAL_REFERENCE_TEST_FAILED", "PERIOD_NOT_FOUND", "ISSUE_NOT_FOUND"},
        StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Error codes here are classed as UNBALANCED; they are checked after the hard set, so a code
    ''' listed in both would come out TECHNICAL.
    ''' </summary>
    Private Shared ReadOnly UnbalancedDiagnosticCodes As New HashSet(Of String)(
        {"POSITION_EQUATION", "COMPARATIVE_POSITION_EQUATION"},
        StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string before trimming, so null input never throws.
    ''' For example, severity " error " with code "schema" gives TECHNICAL, "Error" with
    ''' "POSITION_EQUATION" gives UNBALANCED, "Error" with an unknown code gives ACCOUNTING, and any
    ''' other severity, including null, gives INFO whatever the code.
    ''' </summary>
    Public Shared Function KindText(severity As String, diagnosticCode As String) As String
        If String.Equals((severity & "").Trim(), "Error", StringComparison.OrdinalIgnoreCase) Then
            If HardDiagnosticCodes.Contains((diagnosticCode & "").Trim()) Then Return "TECHNICAL"
            If UnbalancedDiagnosticCodes.Contains((diagnosticCode & "").Trim()) Then Return "UNBALANCED"
            Return "ACCOUNTING"
        End If
        Return "INFO"
    End Function

    ''' <summary>
    ''' True only when KindText returns ACCOUNTING, that is, Error severity with a code in neither
    ''' set; technical, unbalanced and non-error diagnostics can never be overridden.
    ''' </summary>
    Public Shared Function CanOverride(severity As String, diagnosticCode As String) As Boolean
        Return String.Equals(KindText(severity, diagnosticCode), "ACCOUNTING", StringComparison.OrdinalIgnoreCase)
    End Function
End Class

Public NotInheritable Class SilaFiscalYearOpeningModeText
    Public Const DirectOpeningBalanceName As String = "ترصيد افتتاحي مباشر (دون مستندات)"
    Public Const OpeningJournalName As String = "افتتاح بقيد محاسبي"
    Public Const OpeningJournalAndInventoryName As String = "افتتاح بقيد محاسبي ومخزون أول المدة"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any mode value not listed, including an undefined enum value, yields an empty string.
    ''' </summary>
    Public Shared Function DisplayName(mode As SilaFiscalYearOpeningMode) As String
        Select Case mode
            Case SilaFiscalYearOpeningMode.LegacyCardBalances : Return DirectOpeningBalanceName
            Case SilaFiscalYearOpeningMode.OpeningJournalOnly : Return OpeningJournalName
            Case SilaFiscalYearOpeningMode.OpeningJournalAndInventory : Return OpeningJournalAndInventoryName
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Unlike DisplayName, an unlisted mode returns a non-empty fallback text rather than an empty
    ''' string.
    ''' </summary>
    Public Shared Function Description(mode As SilaFiscalYearOpeningMode) As String
        Select Case mode
            Case SilaFiscalYearOpeningMode.LegacyCardBalances
                Return "ترصيد افتتاحي مباشر (دون مستندات): ترحيل الحسابات الدائمة إلى أرصدة أول المدة في بطاقات الحسابات دون إنشاء قيد افتتاحي أو مستند مخزون، مع تصفير أرصدة الأصناف."
            Case SilaFiscalYearOpeningMode.OpeningJournalOnly
                Return "افتتاح بقيد محاسبي: إنشاء قيد افتتاحي للحسابات الدائمة، مع تصفير أرصدة الأصناف دون إنشاء مستند مخزون أول المدة."
            Case SilaFiscalYearOpeningMode.OpeningJournalAndInventory
                Return "افتتاح بقيد محاسبي ومخزون أول المدة: إنشاء قيد افتتاحي للحسابات الدائمة وإنشاء مستندات مخزون أول المدة."
            Case Else
                Return "اختر أسلوب إثبات الأرصدة الافتتاحية صراحة قبل التنفيذ."
        End Select
    End Function

    ''' <summary>
    ''' Null becomes an empty string and is returned at once. The replacements must run longest
    ''' phrase first: the first three phrases all start with the phrase on the fourth line, so
    ''' running that shorter one earlier would rewrite only its prefix and leave the rest of the
    ''' longer phrase behind.
    ''' </summary>
    Public Shared Function NormalizeHistoricalText(value As String) As String
        Dim text As String = If(value, "")
        If text = "" Then Return text
        text = text.Replace("الطريقة القديمة بلا مستندات افتتاحية", DirectOpeningBalanceName)
        text = text.Replace("الطريقة القديمة بلا مستند افتتاحي", DirectOpeningBalanceName)
        text = text.Replace("الطريقة القديمة بلا مستندات", DirectOpeningBalanceName)
        text = text.Replace("الطريقة القديمة", DirectOpeningBalanceName)
        text = text.Replace("الطريقة الجديدة", OpeningJournalName)
        Return text
    End Function
End Class

Public Class SilaFinancialOperationResult
    Public Property Success As Boolean
    Public Property ID As Long
    Public Property Message As String

    ''' <summary>
    ''' A null message is stored as an empty string, so Message is never Nothing on results built
    ''' through Ok or Fail.
    ''' </summary>
    Public Shared Function Ok(id As Long, message As String) As SilaFinancialOperationResult
        Return New SilaFinancialOperationResult With {.Success = True, .ID = id, .Message = If(message, "")}
    End Function

    ''' <summary>
    ''' Failure results always carry ID 0, so callers should test Success rather than treating ID 0
    ''' as a valid identifier.
    ''' </summary>
    Public Shared Function Fail(message As String) As SilaFinancialOperationResult
        Return New SilaFinancialOperationResult With {.Success = False, .ID = 0, .Message = If(message, "")}
    End Function
End Class

Public Class SilaFiscalYearClosingRequest
    Public Property PeriodID As Long
    Public Property Mode As SilaFiscalYearClosingMode
    Public Property OpeningMode As SilaFiscalYearOpeningMode
    Public Property CreateArchiveClosingJournal As Boolean
    Public Property ArchiveDatabaseName As String
    Public Property ArchiveCompanyName As String
    Public Property NewPeriodName As String
    Public Property OldPeriodName As String
    Public Property NewPeriodFromDate As Date
    Public Property NewPeriodToDate As Date
    Public Property Reason As String
    Public Property ConnectionString As String
    Public Property AllowAccountingOverride As Boolean
    Public Property OverrideReason As String
    Public Property AcceptOpeningFallback As Boolean
    Public Property AllowBackupOverride As Boolean
    ''' <summary>
    ''' These paired path and error fields use the same two-slot layout as
    ''' SilaFiscalYearBackupPreparationResult.
    ''' </summary>
    Public Property PreparedBackupPath1 As String
    Public Property PreparedBackupPath2 As String
    Public Property PreparedBackupError1 As String
    Public Property PreparedBackupError2 As String
End Class

Public Class SilaFiscalYearBackupPreparationResult
    Public Property BackupPath1 As String
    Public Property BackupPath2 As String
    Public Property BackupError1 As String
    Public Property BackupError2 As String

    ''' <summary>
    ''' A slot counts as verified only when its path is non-blank and its error is blank. For
    ''' example, a path with error "x" gives False, and a blank path with no error also gives False.
    ''' </summary>
    Public ReadOnly Property FirstVerified As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(BackupPath1) AndAlso String.IsNullOrWhiteSpace(BackupError1)
        End Get
    End Property

    Public ReadOnly Property SecondVerified As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(BackupPath2) AndAlso String.IsNullOrWhiteSpace(BackupError2)
        End Get
    End Property

    ''' <summary>
    ''' True when at least one of the two backup slots passes its own check.
    ''' </summary>
    Public ReadOnly Property AnyVerified As Boolean
        Get
            Return FirstVerified OrElse SecondVerified
        End Get
    End Property
End Class
