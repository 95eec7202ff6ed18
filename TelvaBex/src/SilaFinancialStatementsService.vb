' Builds a financial statement package for a period from ledger and mapping data, and runs the
' life cycle of saved issues: prepare, approve, revise, reload, list and check readiness for
' Tarheel. Every BuildDraft overload funnels into BuildDraftCore, differing only in whether schema
' setup may run and whether a branch read scope applies. The core validates the request, resolves
' two connection strings, loads accounts, mappings and figures, then runs the statement builders
' in a fixed order where later builders consume totals from earlier ones, and finally stamps the
' ledger fingerprint. Approve and ValidateTarheelReady rebuild a fresh draft and compare its
' fingerprint and snapshot signature with the stored issue before accepting it. Failures come back
' as Error diagnostics or Fail results rather than exceptions, except in LoadIssues, which throws
' on a schema error.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFinancialStatementsService

    Private Const PriorUnclosedLineCode As String = "EQUITY_PRIOR_UNCLOSED"
    Private Const PriorUnclosedCaption As String = "أرباح (خسائر) سنوات سابقة غير مقفلة"

    ''' <summary>
    ''' With only shared members and a private constructor, the NotInheritable class cannot be
    ''' instantiated and acts as a static module.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' This public entry always allows schema setup and applies no branch scope, so EnsureSchema
    ''' may run against the mapping database before anything is read.
    ''' </summary>
    Public Shared Function BuildDraft(ByVal request As SilaFinancialStatementRequest) As SilaFinancialStatementPackageResult
        Return BuildDraftCore(request, True, Nothing)
    End Function

    Friend Shared Function BuildDraft(ByVal request As SilaFinancialStatementRequest,
                                      ByVal scope As SilaFinancialBranchReadScope) As SilaFinancialStatementPackageResult
        Return BuildDraftCore(request, True, scope)
    End Function

    ''' <summary>
    ''' The ReadOnly variants pass False, which skips EnsureSchema here and is also forwarded to
    ''' BuildCashFlows and BuildNotes.
    ''' </summary>
    Friend Shared Function BuildDraftReadOnly(ByVal request As SilaFinancialStatementRequest) As SilaFinancialStatementPackageResult
        Return BuildDraftCore(request, False, Nothing)
    End Function

    Friend Shared Function BuildDraftReadOnly(ByVal request As SilaFinancialStatementRequest,
                                              ByVal scope As SilaFinancialBranchReadScope) As SilaFinancialStatementPackageResult
        Return BuildDraftCore(request, False, scope)
    End Function

    ''' <summary>
    ''' Each return path passes the result through FinishValidation first, including the catch-all,
    ''' so callers always receive a finished result object and never an exception from the build
    ''' steps inside the Try.
    ''' </summary>
    Private Shared Function BuildDraftCore(ByVal request As SilaFinancialStatementRequest,
                                           ByVal allowSchemaSetup As Boolean,
                                           ByVal scope As SilaFinancialBranchReadScope) As SilaFinancialStatementPackageResult
        Dim result As New SilaFinancialStatementPackageResult()

        If request Is Nothing Then
            AddDiagnostic(result, "Error", "REQUEST_REQUIRED", "PACKAGE", "لم يتم تحديد طلب القوائم المالية.", 0, "", 0D, 0, 0)
            FinishValidation(result)
            Return result
        End If
        ' Only the date parts are compared, so a same-day range passes even when FromDate carries
        ' a later time than ToDate.
        If request.FromDate.Date > request.ToDate.Date Then
            AddDiagnostic(result, "Error", "DATE_RANGE", "PACKAGE", "تاريخ بداية الفترة أكبر من تاريخ النهاية.", 0, "", 0D, 0, 0)
            FinishValidation(result)
            Return result
        End If
        ' This writes back into the caller's request object: a zero or negative scale becomes 1
        ' for this build and for any later use of the same request.
        If request.DisplayScale <= 0D Then request.DisplayScale = 1D

        Dim defaultConnectionString As String
        ' If resolving the default connection throws, the request's own connection string, or an
        ' empty string, becomes the default. Each of the two strings then takes its request value
        ' trimmed when non-blank, else that default; for example a blank MappingConnectionString
        ' with a failed resolution reuses the untrimmed request ConnectionString.
        Try
            defaultConnectionString = VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)
        Catch ex As Exception
            defaultConnectionString = If(request.ConnectionString, "")
        End Try
        Dim connectionString As String = If(String.IsNullOrWhiteSpace(request.ConnectionString), defaultConnectionString, request.ConnectionString.Trim())
        Dim mappingConnectionString As String = If(String.IsNullOrWhiteSpace(request.MappingConnectionString), defaultConnectionString, request.MappingConnectionString.Trim())

        ' Both strings must be non-blank; a failed default plus blank request fields ends here
        ' before any database work.
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(mappingConnectionString) Then
            AddDiagnostic(result, "Error", "CONNECTION", "PACKAGE", "اتصال قاعدة البيانات غير متاح.", 0, "", 0D, 0, 0)
            FinishValidation(result)
            Return result
        End If

        If allowSchemaSetup Then
            ' An empty return means the schema is ready; any other text is the error message shown
            ' in the diagnostic.
            Dim schemaError As String = VelratoFinancialStatementsSchemaService.EnsureSchema(mappingConnectionString)
            If schemaError <> "" Then
                AddDiagnostic(result, "Error", "SCHEMA", "PACKAGE", "تعذر تجهيز جداول القوائم المالية: " & schemaError, 0, "", 0D, 0, 0)
                FinishValidation(result)
                Return result
            End If
        End If

        Try
            Dim importedComparative As ImportedComparativeSnapshot = TryLoadImportedComparative(request.PeriodID)
            ' A branch-scoped build cannot be combined with an imported comparative snapshot; the
            ' exception is caught below and reported as BUILD_FAILED carrying this code as its
            ' message.
            If scope IsNot Nothing AndAlso scope.IsBranchScoped AndAlso importedComparative IsNot Nothing Then
                Throw New InvalidOperationException("COMPARATIVE_SCOPE_UNAVAILABLE")
            End If

            ' With a snapshot, the builders work on a copy without comparative figures, and the
            ' snapshot's comparative figures are applied afterwards, scaled by the request's
            ' DisplayScale.
            Dim currentRequest As SilaFinancialStatementRequest = If(importedComparative Is Nothing,
                request,
                CloneWithoutComparative(request))

            Dim accounts As Dictionary(Of Long, AccountInfo) = LoadAccounts(connectionString)
            ' An empty chart of accounts stops the build before mappings, figures or statements
            ' are loaded.
            If accounts.Count = 0 Then
                AddDiagnostic(result, "Error", "NO_ACCOUNTS", "PACKAGE", "دليل الحسابات فارغ.", 0, "", 0D, 0, 0)
                FinishValidation(result)
                Return result
            End If
            ' Runs on the loaded dictionary before mappings, figures and builders read it.
            MarkWorkInProgress(connectionString, accounts)

            Dim maps As Dictionary(Of Long, MapInfo) = LoadMappings(connectionString, mappingConnectionString, accounts)
            ' Starts empty and is passed to the validation step before any builder; every later
            ' step receives this same instance.
            Dim resolved As New Dictionary(Of Long, ResolvedMap)()
            Dim figures As Dictionary(Of Long, AccountFigures) = LoadAccountFigures(connectionString, currentRequest, accounts.Keys, scope)
            Dim lineDefinitions As Dictionary(Of String, LineDefinition) = LoadLineDefinitions(mappingConnectionString, currentRequest.Profile)
            Dim finalAccountsReference As SilaLegacyFinalAccountsReference = VelratoFinancialStatementsInternalTestService.BuildReference(currentRequest, connectionString, scope)

            ValidateExternalAccountLinks(result, connectionString, mappingConnectionString, accounts, figures)

            ValidateLedgerAndMappings(result, accounts, maps, resolved, figures, lineDefinitions, connectionString, currentRequest, scope)

            CheckUnflaggedOpeningJournal(result, currentRequest, connectionString, accounts, maps, resolved, scope)

            ' The order is required: performance totals feed BuildPosition, both performance and
            ' position totals feed BuildEquity, and position totals feed BuildCashFlows. Tagged
            ' transfer values are loaded in between because only BuildPosition uses them.
            Dim performanceTotals As PerformanceTotals = BuildPerformance(result, currentRequest, accounts, maps, resolved, figures, lineDefinitions, finalAccountsReference)
            Dim taggedTransfers As Dictionary(Of String, EquityValues) = LoadTaggedTransferValues(connectionString, currentRequest, accounts, maps, resolved, scope)
            Dim positionTotals As PositionTotals = BuildPosition(result, currentRequest, accounts, maps, resolved, figures, lineDefinitions, performanceTotals, taggedTransfers, finalAccountsReference)
            BuildEquity(result, currentRequest, connectionString, accounts, maps, resolved, figures, performanceTotals, positionTotals, scope)
            BuildCashFlows(result, currentRequest, connectionString, mappingConnectionString, positionTotals, allowSchemaSetup, scope)
            BuildNotes(result, currentRequest, mappingConnectionString, accounts, maps, resolved, figures, allowSchemaSetup)
            ' Runs after all statements exist, reusing the reference built before validation, and
            ' appends its findings to the same diagnostics.
            VelratoFinancialStatementsInternalTestService.RunAndAppendDiagnostics(result, currentRequest, connectionString, mappingConnectionString, finalAccountsReference, scope)
            If importedComparative Is Nothing Then
                ' Comparison availability is only checked when the comparative figures come from
                ' the ledger rather than from an imported snapshot.
                ValidateComparisonAvailability(result, currentRequest, connectionString, scope)
            Else
                ApplyImportedComparative(result, importedComparative, currentRequest.DisplayScale)
                AddDiagnostic(result, "Info", "COMPARATIVE_IMPORTED", "PACKAGE", "تم عرض أرقام المقارنة من لقطة قراءة فقط مستوردة من قاعدة السنة السابقة.", 0, "", 0D, 0, 0)
            End If
            ' Uses the same connection and branch scope as the build; Approve and
            ' ValidateTarheelReady compare this value with the stored one to detect ledger changes
            ' made after preparation.
            result.LedgerFingerprint = CalculateLedgerFingerprint(connectionString, currentRequest.ToDate, scope)

            FinishValidation(result)
        Catch ex As Exception
            AddDiagnostic(result, "Error", "BUILD_FAILED", "PACKAGE", "تعذر تجهيز حزمة القوائم المالية: " & ex.Message, 0, "", 0D, 0, 0)
            FinishValidation(result)
        End Try

        Return result
    End Function

    Public Shared Function BuildDraft(ByVal periodID As Long) As SilaFinancialStatementPackageResult
        ' Checking the period here turns a missing period into a PERIOD_NOT_FOUND diagnostic; the
        ' period is then read again by GetRequestForPeriod, and the build uses the default
        ' connection with schema setup allowed.
        If VelratoFinancialStatementsSchemaService.GetPeriod(periodID, Nothing) Is Nothing Then
            Dim missingResult As New SilaFinancialStatementPackageResult()
            AddDiagnostic(missingResult, "Error", "PERIOD_NOT_FOUND", "PACKAGE", "الفترة المالية غير موجودة.", 0, "", 0D, 0, 0)
            FinishValidation(missingResult)
            Return missingResult
        End If

        Return BuildDraft(GetRequestForPeriod(periodID))
    End Function

    Public Shared Function GetRequestForPeriod(ByVal periodID As Long) As SilaFinancialStatementRequest
        Dim period As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(periodID, Nothing)
        ' An unknown period yields Nothing instead of an exception, so callers must check the
        ' result.
        If period Is Nothing Then Return Nothing
        Return RequestFromPeriod(period)
    End Function

    Friend Shared Function GetRequestForPeriod(ByVal periodID As Long,
                                               ByVal connectionString As String) As SilaFinancialStatementRequest
        Dim period As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(periodID, connectionString)
        If period Is Nothing Then Return Nothing
        Return RequestFromPeriod(period)
    End Function

    ''' <summary>
    ''' True only when the period exists, names a nonzero comparative period, that period is flagged
    ''' IsImported, and it has an issue with status code 4 or 2. A zero ID returns False at once,
    ''' and any exception on the way also yields False.
    ''' </summary>
    Friend Shared Function HasImportedComparative(ByVal periodID As Long,
                                                  ByVal connectionString As String) As Boolean
        If periodID = 0 Then Return False
        Try
            Dim period As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(periodID, connectionString)
            If period Is Nothing Then Return False

            Dim comparativeID As Long = SafeLong(period("ComparativePeriodID"))
            If comparativeID = 0 Then Return False

            Dim comparative As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(comparativeID, connectionString)
            If comparative Is Nothing OrElse Not SafeBoolean(comparative("IsImported")) Then
                Return False
            End If

            ' TOP(1) ordered by VersionNo descending picks the newest matching issue; only whether
            ' one exists matters, since SafeLong turns a missing row into 0.
            Dim approvedIssueID As Long = SafeLong(ExecuteScalar(connectionString,
                "SELECT TOP(1) IssueID " &
                "FROM dbo.TblFinancialStatementIssue " &
                "WHERE PeriodID=@PeriodID AND StatusCode IN (4,2) " &
                "ORDER BY VersionNo DESC",
                New SqlParameter("@PeriodID", SqlDbType.BigInt) With {.Value = comparativeID}))
            Return approvedIssueID <> 0
        Catch
            Return False
        End Try
    End Function

#Region " Package Actions "

    ''' <summary>
    ''' Requires the prepare permission, builds a draft with schema setup allowed, and saves it with
    ''' Prepared status only when CanSavePrepared holds; the validation message is appended on a new
    ''' line when present.
    ''' </summary>
    Public Shared Function Prepare(ByVal periodID As Long) As SilaFinancialOperationResult
        If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowPrepareFinancialStatements", Nothing) Then
            Return SilaFinancialOperationResult.Fail("لا توجد صلاحية إعداد القوائم المالية.")
        End If

        Dim package As SilaFinancialStatementPackageResult = BuildDraft(periodID)
        If Not package.CanSavePrepared Then
            Return SilaFinancialOperationResult.Fail("تعذر حفظ النسخة المعدة بسبب خطأ مانع (خطأ فني أو قوائم غير متوازنة)." & If(String.IsNullOrWhiteSpace(package.ValidationMessage), "", Environment.NewLine & package.ValidationMessage))
        End If

        Return SavePreparedPackage(package, periodID, Nothing, SilaFinancialIssueStatus.Prepared)
    End Function

    Public Shared Function Approve(ByVal issueID As Long) As SilaFinancialOperationResult
        Return Approve(issueID, "")
    End Function

    ''' <summary>
    ''' Approval succeeds only for a Prepared issue whose period still builds without blocking
    ''' errors, whose ledger fingerprint is unchanged, whose stored package matches a fresh build by
    ''' snapshot signature, and, when accounting exceptions exist, only with a non-blank override
    ''' reason.
    ''' </summary>
    Public Shared Function Approve(ByVal issueID As Long, ByVal accountingOverrideReason As String) As SilaFinancialOperationResult
        If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowApproveFinancialStatements", Nothing) Then
            Return SilaFinancialOperationResult.Fail("لا توجد صلاحية اعتماد القوائم المالية.")
        End If

        Dim issue As DataRow = LoadIssueHeader(issueID)
        If issue Is Nothing Then Return SilaFinancialOperationResult.Fail("الإصدار المالي غير موجود.")
        If SafeInteger(issue("StatusCode")) <> SilaFinancialIssueStatus.Prepared Then
            Return SilaFinancialOperationResult.Fail("يمكن اعتماد إصدار حالته «معد» فقط.")
        End If

        ' The draft is rebuilt from the issue's period, not read from storage, so it reflects the
        ' current ledger and mappings.
        Dim prepared As SilaFinancialStatementPackageResult = BuildDraft(SafeLong(issue("PeriodID")))
        If prepared.HasHardErrors OrElse Not prepared.CanSavePrepared Then
            Return SilaFinancialOperationResult.Fail("تعذر اعتماد الإصدار بسبب خطأ مانع (خطأ فني أو قوائم غير متوازنة)." & If(String.IsNullOrWhiteSpace(prepared.ValidationMessage), "", Environment.NewLine & prepared.ValidationMessage))
        End If
        ' A mismatch means journal lines dated up to the period end changed after the issue was
        ' prepared, including toggled Del or DocumentWait flags.
        If Not String.Equals(SafeText(issue("LedgerFingerprint")), prepared.LedgerFingerprint, StringComparison.OrdinalIgnoreCase) Then
            Return SilaFinancialOperationResult.Fail("تغيرت القيود بعد إعداد الإصدار. أنشئ إصداراً معداً جديداً قبل الاعتماد.")
        End If

        ' Reloading the stored issue gives a package in the same shape as the fresh build, so both
        ' can be reduced to signatures and compared.
        Dim withAccountInfo As SilaFinancialStatementPackageResult = LoadApproved(issueID)
        If Not String.Equals(PackageSnapshotSignature(withAccountInfo), PackageSnapshotSignature(prepared), StringComparison.OrdinalIgnoreCase) Then
            Return SilaFinancialOperationResult.Fail("تغيرت التصنيفات أو الإيضاحات أو نتائج القوائم بعد إعداد الإصدار. أنشئ إصداراً معداً جديداً قبل الاعتماد.")
        End If

        ' Exceptions count if either the stored header flag or the reloaded diagnostics report
        ' them; a reason made only of spaces is treated as missing.
        Dim hasAccountingExceptions As Boolean = SafeBoolean(issue("HasAccountingExceptions")) OrElse withAccountInfo.HasAccountingExceptions
        Dim overrideReason As String = If(accountingOverrideReason, "").Trim()
        If hasAccountingExceptions AndAlso String.IsNullOrWhiteSpace(overrideReason) Then
            Return SilaFinancialOperationResult.Fail("الإصدار المعد يحتوي ملاحظات محاسبية. أدخل سبب التجاوز قبل الاعتماد.")
        End If

        Try
            Using cn As New SqlConnection(CurrentConnectionString())
                cn.Open()
                Using tx As SqlTransaction = cn.BeginTransaction()
                    ' Other approved issues of the same period are superseded and pointed at this
                    ' issue; running inside the transaction lets a later rollback restore them.
                    Using cmd As New SqlCommand("UPDATE dbo.TblFinancialStatementIssue SET StatusCode=@Superseded,SupersededByIssueID=@IssueID WHERE PeriodID=@PeriodID AND StatusCode=@Approved AND IssueID<>@IssueID", cn, tx)
                        cmd.Parameters.Add("@Superseded", SqlDbType.Int).Value = SilaFinancialIssueStatus.Superseded
                        cmd.Parameters.Add("@Approved", SqlDbType.Int).Value = SilaFinancialIssueStatus.Approved
                        cmd.Parameters.Add("@IssueID", SqlDbType.BigInt).Value = issueID
                        cmd.Parameters.Add("@PeriodID", SqlDbType.BigInt).Value = SafeLong(issue("PeriodID"))
                        cmd.ExecuteNonQuery()
                    End Using

                    ' The StatusCode=Prepared guard makes this a compare-and-set: if the status
                    ' changed after the check above, zero rows update, and the rollback also
                    ' undoes the supersede step.
                    Using cmd As New SqlCommand("UPDATE dbo.TblFinancialStatementIssue SET StatusCode=@Approved,ApprovedUser=@UserID,ApprovedDate=SYSDATETIME(),ExceptionApproved=@ExceptionApproved,ExceptionReason=@ExceptionReason,ExceptionUser=@ExceptionUser,ExceptionDate=@ExceptionDate WHERE IssueID=@IssueID AND StatusCode=@Prepared", cn, tx)
                        cmd.Parameters.Add("@Approved", SqlDbType.Int).Value = SilaFinancialIssueStatus.Approved
                        cmd.Parameters.Add("@Prepared", SqlDbType.Int).Value = SilaFinancialIssueStatus.Prepared
                        cmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                        cmd.Parameters.Add("@ExceptionApproved", SqlDbType.Bit).Value = hasAccountingExceptions
                        ' The exception reason, user and date are stored only when exceptions
                        ' exist; otherwise all three are written as NULL.
                        cmd.Parameters.Add("@ExceptionReason", SqlDbType.NVarChar, 1000).Value = If(hasAccountingExceptions, CType(overrideReason, Object), DBNull.Value)
                        cmd.Parameters.Add("@ExceptionUser", SqlDbType.BigInt).Value = If(hasAccountingExceptions, CType(CurrentUserID(), Object), DBNull.Value)
                        cmd.Parameters.Add("@ExceptionDate", SqlDbType.DateTime2).Value = If(hasAccountingExceptions, CType(DateTime.Now, Object), DBNull.Value)
                        cmd.Parameters.Add("@IssueID", SqlDbType.BigInt).Value = issueID
                        If cmd.ExecuteNonQuery() <> 1 Then
                            tx.Rollback()
                            Return SilaFinancialOperationResult.Fail("تعذر اعتماد الإصدار بسبب تغير حالته.")
                        End If
                    End Using
                    ' Commit happens only after both updates succeed; if an exception escapes
                    ' first, disposing the uncommitted transaction rolls it back.
                    tx.Commit()
                End Using
            End Using
            Return SilaFinancialOperationResult.Ok(issueID, If(hasAccountingExceptions, "تم اعتماد القوائم المالية بتجاوز محاسبي مسجل.", "تم اعتماد القوائم المالية وحفظ الإصدار النهائي."))
        Catch ex As Exception
            Return SilaFinancialOperationResult.Fail(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A revision is simply a new prepared build of the issue's period; the source issue itself is
    ''' not changed here.
    ''' </summary>
    Public Shared Function CreateRevision(ByVal issueID As Long) As SilaFinancialOperationResult
        Dim issue As DataRow = LoadIssueHeader(issueID)
        If issue Is Nothing Then Return SilaFinancialOperationResult.Fail("الإصدار المالي غير موجود.")
        Return Prepare(SafeLong(issue("PeriodID")))
    End Function

    ''' <summary>
    ''' Rebuilds a package purely from stored issue rows for any issue status, without touching the
    ''' ledger.
    ''' </summary>
    Public Shared Function LoadApproved(ByVal issueID As Long) As SilaFinancialStatementPackageResult
        Dim issue As DataRow = LoadIssueHeader(issueID)
        If issue Is Nothing Then
            Dim missingResult As New SilaFinancialStatementPackageResult()
            AddDiagnostic(missingResult, "Error", "ISSUE_NOT_FOUND", "PACKAGE", "الإصدار المالي غير موجود.", 0, "", 0D, 0, 0)
            FinishValidation(missingResult)
            Return missingResult
        End If

        Dim result As New SilaFinancialStatementPackageResult() With {
            .IssueID = issueID,
            .IssueStatus = SafeInteger(issue("StatusCode")),
            .PeriodID = SafeLong(issue("PeriodID")),
            .VersionNo = SafeInteger(issue("VersionNo")),
            .LedgerFingerprint = SafeText(issue("LedgerFingerprint"))
        }

        ' One query fetches all lines of the issue; each Restore call picks its own statement code
        ' from that table, in stored sort order.
        Dim lineTable As DataTable = ExecuteTable(CurrentConnectionString(), "SELECT * FROM dbo.TblFinancialStatementIssueLine WHERE IssueID=@IssueID ORDER BY StatementCode,SortOrder,IssueLineID", New SqlParameter("@IssueID", SqlDbType.BigInt) With {.Value = issueID})
        RestoreStatement(lineTable, "POSITION", result.FinancialPosition)
        RestoreStatement(lineTable, "PERFORMANCE", result.ProfitLossAndOci)
        RestoreStatement(lineTable, "CASHFLOW", result.CashFlows)
        RestoreEquity(lineTable, result.ChangesInEquity)

        Dim noteTable As DataTable = ExecuteTable(CurrentConnectionString(), "SELECT * FROM dbo.TblFinancialStatementIssueNote WHERE IssueID=@IssueID ORDER BY DisplayOrder,NoteCode", New SqlParameter("@IssueID", SqlDbType.BigInt) With {.Value = issueID})
        For Each row As DataRow In noteTable.Rows
            result.Notes.Rows.Add(SafeText(row("NoteCode")), SafeText(row("NoteTitle")), SafeText(row("NoteText")), SafeBoolean(row("IsRequired")), False, SafeBoolean(row("IsCompleted")), SafeBoolean(row("IsNotApplicable")), SafeText(row("NotApplicableReason")), SafeDecimal(row("CurrentAmount")), SafeDecimal(row("ComparativeAmount")), SafeInteger(row("DisplayOrder")))
        Next

        Dim diagnosticTable As DataTable = ExecuteTable(CurrentConnectionString(), "SELECT Severity,DiagnosticCode,StatementCode,Message,TreeID,TreeName,Amount,QaidID,IDNumber,DiagnosticKind,CanOverride FROM dbo.TblFinancialStatementIssueDiagnostic WHERE IssueID=@IssueID ORDER BY IssueDiagnosticID", New SqlParameter("@IssueID", SqlDbType.BigInt) With {.Value = issueID})
        For Each row As DataRow In diagnosticTable.Rows
            result.Diagnostics.Rows.Add(SafeText(row("Severity")), SafeText(row("DiagnosticCode")), SafeText(row("StatementCode")), SafeText(row("Message")), SafeLong(row("TreeID")), SafeText(row("TreeName")), SafeDecimal(row("Amount")), SafeLong(row("QaidID")), SafeLong(row("IDNumber")), SafeText(row("DiagnosticKind")), SafeBoolean(row("CanOverride")))
        Next

        ' Validation runs before the override fields and flags below are set, so those assignments
        ' are final. The stored header flag is combined with the restored diagnostics, so either
        ' source marks exceptions.
        FinishValidation(result)
        result.HasAccountingExceptions = result.HasAccountingExceptions OrElse SafeBoolean(issue("HasAccountingExceptions"))
        result.AccountingOverrideApproved = SafeBoolean(issue("ExceptionApproved"))
        result.AccountingOverrideReason = SafeText(issue("ExceptionReason"))
        ' A stored issue can never be prepared again from this result; approval is offered only
        ' for a Prepared issue without hard errors.
        result.CanPrepare = False
        result.CanApprove = result.IssueStatus = SilaFinancialIssueStatus.Prepared AndAlso Not result.HasHardErrors
        Return result
    End Function

    Public Shared Function LoadIssues(ByVal periodID As Long) As DataTable
        ' Unlike FindAnnualPeriod, a schema error here is thrown rather than returned as an empty
        ' or zero value.
        Dim schemaError As String = VelratoFinancialStatementsSchemaService.EnsureSchema(Nothing)
        If schemaError <> "" Then Throw New Exception(schemaError)
        ' CASE takes the first match, so the exception-specific labels for status 1 and 2 are
        ' tested before the plain labels for those codes.
        Return ExecuteTable(CurrentConnectionString(), "SELECT IssueID,PeriodID,VersionNo,StatusCode,CASE WHEN StatusCode=1 AND ISNULL(HasAccountingExceptions,0)=1 THEN N'معد مع ملاحظات' WHEN StatusCode=2 AND ISNULL(ExceptionApproved,0)=1 THEN N'معتمد بتجاوز محاسبي' WHEN StatusCode=1 THEN N'معد' WHEN StatusCode=2 THEN N'معتمد' WHEN StatusCode=3 THEN N'مستبدل' WHEN StatusCode=4 THEN N'مستورد' ELSE N'' END StatusName,PreparedUser,PreparedDate,ApprovedUser,ApprovedDate,LedgerFingerprint,SourceDatabaseName,HasAccountingExceptions,ExceptionApproved,ExceptionReason,ExceptionUser,ExceptionDate FROM dbo.TblFinancialStatementIssue WHERE PeriodID=@PeriodID ORDER BY VersionNo DESC", New SqlParameter("@PeriodID", SqlDbType.BigInt) With {.Value = periodID})
    End Function

    Public Shared Function GetLatestApprovedIssue(ByVal periodID As Long) As Long
        ' SafeLong turns the NULL from a period with no issue of status 2 or 4 into 0.
        Return SafeLong(ExecuteScalar(CurrentConnectionString(), "SELECT TOP(1) IssueID FROM dbo.TblFinancialStatementIssue WHERE PeriodID=@PeriodID AND StatusCode IN (2,4) ORDER BY VersionNo DESC", New SqlParameter("@PeriodID", SqlDbType.BigInt) With {.Value = periodID}))
    End Function

    Public Shared Function FindAnnualPeriod(ByVal fromDate As Date, ByVal toDate As Date) As Long
        Dim schemaError As String = VelratoFinancialStatementsSchemaService.EnsureSchema(Nothing)
        If schemaError <> "" Then Return 0
        ' Dates must match exactly and the period must not be deleted; when several match, the
        ' highest PeriodID wins, and 0 means none or a schema error.
        Return SafeLong(ExecuteScalar(CurrentConnectionString(),
            "SELECT TOP(1) PeriodID FROM dbo.TblFinancialStatementPeriod WHERE Del<>1 AND PeriodKind=@PeriodKind AND FromDate=@FromDate AND ToDate=@ToDate ORDER BY PeriodID DESC",
            New SqlParameter("@PeriodKind", SqlDbType.Int) With {.Value = SilaFinancialStatementPeriodKind.Annual},
            New SqlParameter("@FromDate", SqlDbType.[Date]) With {.Value = fromDate.Date},
            New SqlParameter("@ToDate", SqlDbType.[Date]) With {.Value = toDate.Date}))
    End Function

    ''' <summary>
    ''' Checks, in order, that the period is annual, that it has an issue with status 2 or 4, that
    ''' the whole-ledger fingerprint at the period end still matches, and that a fresh build gives
    ''' the same snapshot signature as the stored issue.
    ''' </summary>
    Public Shared Function ValidateTarheelReady(ByVal periodID As Long) As SilaFinancialOperationResult
        Dim period As DataRow = VelratoFinancialStatementsSchemaService.GetPeriod(periodID, Nothing)
        If period Is Nothing Then Return SilaFinancialOperationResult.Fail("حدد فترة مالية سنوية للترحيل.")
        If SafeInteger(period("PeriodKind")) <> SilaFinancialStatementPeriodKind.Annual Then Return SilaFinancialOperationResult.Fail("الترحيل يتطلب فترة مالية سنوية.")

        Dim issueID As Long = GetLatestApprovedIssue(periodID)
        If issueID = 0 Then Return SilaFinancialOperationResult.Fail("لا توجد حزمة مالية معتمدة لهذه الفترة.")

        Dim issue As DataRow = LoadIssueHeader(issueID)
        ' No branch scope is passed, so the whole ledger is hashed; the cheap fingerprint
        ' comparison runs before the costly draft build.
        Dim currentFingerprint As String = CalculateLedgerFingerprint(CurrentConnectionString(), SafeDate(period("ToDate")), Nothing)
        If Not String.Equals(SafeText(issue("LedgerFingerprint")), currentFingerprint, StringComparison.OrdinalIgnoreCase) Then
            Return SilaFinancialOperationResult.Fail("تغيرت القيود بعد اعتماد الحزمة المالية. أنشئ واعتمد إصداراً جديداً قبل الترحيل.")
        End If
        Dim approved As SilaFinancialStatementPackageResult = LoadApproved(issueID)
        Dim current As SilaFinancialStatementPackageResult = BuildDraft(periodID)
        ' A fresh build with hard errors cannot be trusted for the signature comparison, so
        ' readiness fails without comparing.
        If current.HasHardErrors Then
            Return SilaFinancialOperationResult.Fail("تعذر التحقق من الحزمة المعتمدة بسبب خطأ فني في بناء المسودة الحالية.")
        End If
        If Not String.Equals(PackageSnapshotSignature(approved), PackageSnapshotSignature(current), StringComparison.OrdinalIgnoreCase) Then
            Return SilaFinancialOperationResult.Fail("تغيرت التصنيفات أو الإيضاحات أو نتائج القوائم بعد الاعتماد. أنشئ واعتمد إصداراً جديداً قبل التصفير أو الترحيل.")
        End If
        Return SilaFinancialOperationResult.Ok(issueID, "")
    End Function

#End Region
End Class
