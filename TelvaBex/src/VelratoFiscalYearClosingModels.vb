''' <summary>
''' Hold the outcome of analysing and running a fiscal year close, and of a prior-year adjustment,
''' with little behaviour beyond table setup. Analysis results carry period dates, readiness flags
''' and a per-step grid as a DataTable. VelratoFiscalYearClosingResult inherits all of that and adds
''' the run, the closing and opening entries, and backup details. Its Fail factory produces a
''' uniform failed result. The adjustment result keeps its own per-account lines table for old,
''' corrected and difference amounts.
''' </summary>
Public Class VelratoFiscalYearClosingStepResult
    Public Property StepCode As String
    Public Property StepName As String
    Public Property StatusText As String
    Public Property IsBlocking As Boolean
    Public Property StepKind As SilaFiscalYearClosingStepKind
    Public Property CanOverride As Boolean
    Public Property Details As String
End Class

Public Class VelratoFiscalYearClosingAnalysisResult
    Public Property Success As Boolean
    Public Property CanExecute As Boolean
    Public Property CanExecuteWithOverride As Boolean
    Public Property HasHardBlockers As Boolean
    Public Property HasAccountingWarnings As Boolean
    Public Property PeriodID As Long
    Public Property ApprovedIssueID As Long
    Public Property PeriodFromDate As Date
    Public Property PeriodToDate As Date
    Public Property NewPeriodFromDate As Date
    Public Property NewPeriodToDate As Date
    Public Property SuggestedArchiveDatabaseName As String
    Public Property LedgerFingerprint As String
    Public Property EffectiveOpeningMode As SilaFiscalYearOpeningMode
    Public Property OpeningFallbackMessage As String
    Public Property Message As String
    Public Property Steps As DataTable

    ''' <summary>
    ''' The constructor always creates Steps, so derived results and those built by Fail also start
    ''' with an empty grid rather than Nothing.
    ''' </summary>
    Public Sub New()
        Steps = CreateStepsTable()
    End Sub

    ''' <summary>
    ''' Column names match VelratoFiscalYearClosingStepResult. StepKind is stored as an Integer, so
    ''' the enum must be converted when rows are added or read.
    ''' </summary>
    Public Shared Function CreateStepsTable() As DataTable
        ' Each call returns a new, empty table, so separate results never share step rows.
        Dim table As New DataTable("FiscalYearClosingSteps")
        table.Columns.Add("StepCode", GetType(String))
        table.Columns.Add("StepName", GetType(String))
        table.Columns.Add("StatusText", GetType(String))
        table.Columns.Add("IsBlocking", GetType(Boolean))
        table.Columns.Add("StepKind", GetType(Integer))
        table.Columns.Add("CanOverride", GetType(Boolean))
        table.Columns.Add("Details", GetType(String))
        Return table
    End Function
End Class

''' <summary>
''' Because this class inherits the analysis result, a run result exposes the analysis flags, dates
''' and steps next to its run-specific fields.
''' </summary>
Public Class VelratoFiscalYearClosingResult
    Inherits VelratoFiscalYearClosingAnalysisResult

    Public Property RunID As Long
    Public Property Status As SilaFiscalYearClosingRunStatus
    Public Property ClosingQaidID As Long
    Public Property OpeningQaidID As Long
    Public Property ArchiveDatabaseName As String
    Public Property BackupPath1 As String
    Public Property BackupPath2 As String
    Public Property BackupError1 As String
    Public Property BackupError2 As String
    Public Property BackupOverrideUsed As Boolean
    Public Property AccountingOverrideUsed As Boolean

    ''' <summary>
    ''' Fail sets Success and CanExecute to False and Status to Failed, and turns a null message
    ''' into an empty string. RunID stays 0 unless it is given, and every other property keeps its
    ''' default.
    ''' </summary>
    Public Shared Function Fail(message As String, Optional runID As Long = 0) As VelratoFiscalYearClosingResult
        Return New VelratoFiscalYearClosingResult() With {
            .Success = False,
            .CanExecute = False,
            .RunID = runID,
            .Status = SilaFiscalYearClosingRunStatus.Failed,
            .Message = If(message, "")
        }
    End Function
End Class

Public Class VelratoPriorYearAdjustmentResult
    Public Property Success As Boolean
    Public Property AdjustmentID As Long
    Public Property QaidID As Long
    Public Property Message As String
    Public Property Lines As DataTable

    ''' <summary>
    ''' Each instance gets its own typed lines table. TreeID is a Long column to match the TreeID of
    ''' VelratoFiscalClosingBalance.
    ''' </summary>
    Public Sub New()
        Lines = New DataTable("PriorYearAdjustmentLines")
        Lines.Columns.Add("TreeID", GetType(Long))
        Lines.Columns.Add("TreeNum", GetType(String))
        Lines.Columns.Add("TreeName", GetType(String))
        Lines.Columns.Add("OldAmount", GetType(Decimal))
        Lines.Columns.Add("CorrectedAmount", GetType(Decimal))
        Lines.Columns.Add("DifferenceAmount", GetType(Decimal))
    End Sub
End Class
