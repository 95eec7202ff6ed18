Option Strict On
Option Explicit On
Imports System.Data.SqlClient
Imports System.Globalization
Partial Public NotInheritable Class SilaMarbleFactoryService
#Region "التقارير"
    ''' <summary>
    ''' Returns an approved wage statement for one technician over an inclusive date range. It
    ''' merges invoice-based marble operations (SourceKind 0) and daily wages (SourceKind 1) into
    ''' one table sorted by date and document number. It then adds display-only text columns.
    ''' Callers need wage-view permission.
    ''' </summary>
    Public Function ReadTechnicianStatement(workerID As Long, fromDate As Date, toDate As Date) As DataTable
        RequireWagePermission()
        ' A range whose start and end fall on the same day is accepted; only a worker ID of zero
        ' or less, or an end date before the start date, is rejected.
        If workerID <= 0 OrElse toDate.Date < fromDate.Date Then Throw New ArgumentException("الفني أو فترة الكشف غير صحيحة.")
        Dim sql As String
        Dim result As DataTable
        Using con = OpenConnection()
            ' Operation rows need a non-deleted group, an invoice that is neither deleted nor
            ' waiting, and an accrual that is posted and not deleted. Quantity is SalesQuantity
            ' when WageKind is 1 and WageQuantity otherwise. NetServiceAmount is converted with
            ' CurrSarf, treated as 1 when null, and rounded to 4 places. Daily-wage rows need a
            ' journal header that is not deleted and not waiting, where a null DocumentWait counts
            ' as waiting. They fill service-only columns with zero constants so the UNION column
            ' types line up.
            sql = "SELECT o.FatoraID,o.DocumentType AS SheetID,f.DocumentNo AS InvoiceNumber,f.DocumentDate AS InvoiceDate," _
                & "o.ServiceName,o.Edges,CASE WHEN o.WageKind=1 THEN o.SalesQuantity ELSE o.WageQuantity END AS Quantity,o.SalesUnit,o.WageUnit,o.WageKind," _
                & "o.WageRate,ROUND(o.NetServiceCurrency*ISNULL(f.CurrSarf,1),4) AS NetServiceAmount,o.WageBase AS WageAmount,o.WageCurrency AS CurrencyWageAmount,f.CurrID,c.CurrName AS CurrencyName," _
                & "CAST(CASE WHEN f.Del=1 THEN 2 WHEN f.DocumentWait=1 THEN 1 ELSE 0 END AS int) AS DocumentState," _
                & "accrual.QaidID,accrual.JournalSheetID,CAST(0 AS int) AS SourceKind " _
                & "FROM dbo.TblMarbleOperation o " _
                & "JOIN dbo.TblMarbleGroup g ON g.GroupID=o.GroupID AND g.Del=0 " _
                & "JOIN dbo.TblFatora f ON f.FatoraID=o.FatoraID AND f.DocumentType=o.DocumentType " _
                & "LEFT JOIN dbo.TblCurrency c ON c.CurrID=f.CurrID " _
                & "LEFT JOIN dbo.TblMarbleAccrual accrual ON accrual.FatoraID=o.FatoraID AND accrual.DocumentType=o.DocumentType " _
                & "WHERE o.TechnicianTreeID=@worker AND o.Del=0 AND f.DocumentDate>=@from AND f.DocumentDate<@until " _
                & "AND ISNULL(f.Del,0)<>1 AND f.DocumentWait=0 AND accrual.Posted=1 AND accrual.Del=0 " & FendaTraedAssetPostingService.AllowedBookFilter("f.DocumentType") _
                & " UNION ALL SELECT CAST(0 AS bigint) AS FatoraID,d.JournalSheetID AS SheetID,q.DocumentNo AS InvoiceNumber,d.WorkDate AS InvoiceDate," _
                & "N'يومية عمل' AS ServiceName,CAST(0 AS int) AS Edges,d.DayCount AS Quantity,CAST(0 AS int) AS SalesUnit,CAST(3 AS int) AS WageUnit," _
                & "CAST(0 AS int) AS WageKind,d.DayRate AS WageRate,CAST(0 AS decimal(28,6)) AS NetServiceAmount,d.AmountBase AS WageAmount,d.AmountCurrency AS CurrencyWageAmount," _
                & "d.CurrID,c.CurrName AS CurrencyName,CAST(0 AS int) AS DocumentState,d.QaidID,d.JournalSheetID,CAST(1 AS int) AS SourceKind " _
                & "FROM dbo.TblMarbleDailyWage d " _
                & "JOIN dbo.TblQaidNo q ON q.QaidID=d.QaidID AND q.DocumentType=d.JournalSheetID AND q.DocumentID=d.JournalDocumentID " _
                & "LEFT JOIN dbo.TblCurrency c ON c.CurrID=d.CurrID " _
                & "WHERE d.TechnicianTreeID=@worker AND d.Del=0 AND ISNULL(q.Del,0)=0 AND ISNULL(q.DocumentWait,1)=0 AND d.WorkDate>=@from AND d.WorkDate<@until " & FendaTraedAssetPostingService.AllowedBookFilter("d.JournalSheetID") _
                & CutStatementBranch(CutWageSchemaReady(con, Nothing), CutUnitSchemaReady(con, Nothing)) & " ORDER BY InvoiceDate,InvoiceNumber"
            Dim rows As DataTable
            If Not SilaDocumentClassification.IsRestrictedSession() Then
                ' Both branches pass @until as the day after toDate, used with a strict less-than.
                ' A range ending on day 5 therefore covers every time on day 5 up to midnight.
                rows = Query(con, Nothing, sql, "@worker", workerID, "@from", fromDate.Date, "@until", toDate.Date.AddDays(1))
            Else
                ' This branch sends the same three values as the other branch, but as explicitly
                ' typed BigInt and DateTime2 parameters through the read-only loader, with a 60
                ' timeout.
                Dim parameters As SqlParameter() = New SqlParameter() {New SqlParameter("@worker", SqlDbType.BigInt) With {.Value = workerID},
                    New SqlParameter("@from", SqlDbType.DateTime2) With {.Value = fromDate.Date},
                    New SqlParameter("@until", SqlDbType.DateTime2) With {.Value = toDate.Date.AddDays(1)}}
                rows = VelratoReadOnlyDataLoader.ExecuteDataTable(sql, parameters, 60)
                ' The statement is run a second time through the normal Query. Both result sets go
                ' to AppendHiddenDifference, together with the three amount columns and
                ' ServiceName as the label column.
                Using visible = Query(con, Nothing, sql, "@worker", workerID, "@from", fromDate.Date, "@until", toDate.Date.AddDays(1))
                    SilaClassifiedStatementRows.AppendHiddenDifference(rows, visible,
                        {"NetServiceAmount", "WageAmount", "CurrencyWageAmount"}, "ServiceName")
                End Using
            End If
            ' The text columns are added after loading so they exist whichever branch produced the
            ' rows.
            rows.Columns.Add("EdgesText", GetType(String))
            rows.Columns.Add("UnitName", GetType(String))
            rows.Columns.Add("WageRateText", GetType(String))
            rows.Columns.Add("StatusText", GetType(String))
            For Each row As DataRow In rows.Rows
                row("EdgesText") = VelratoMarbleMath.EdgeCodes(CType(Convert.ToInt32(N(row, "Edges")), SilaMarbleEdges))
                ' The unit source follows the same WageKind rule as the Quantity expression in the
                ' SQL, so the unit and quantity always come from the same side.
                Dim unitColumn As String = If(N(row, "WageKind") = 1D, "SalesUnit", "WageUnit")
                ' Daily-wage rows get a fixed day label and skip the unit lookup, so the constant
                ' WageUnit 3 from the SQL is never looked up for them.
                row("UnitName") = If(N(row, "SourceKind") = 1D, "يومية", VelratoMarbleMath.UnitName(CType(Convert.ToInt32(N(row, unitColumn)), SilaMarbleUnit)))
                row("WageRateText") = VelratoMarbleMath.RateText(CType(Convert.ToInt32(N(row, "WageKind")), SilaMarbleRateKind), N(row, "WageRate"))
                ' Every row is labelled approved. Both SQL branches already keep only approved,
                ' posted records.
                row("StatusText") = "معتمد"
            Next
            ' The context is checked again after the long query and formatting, before any data is
            ' handed back.
            AssertContext()
            result = rows
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Copies the header row into a new one-row table and tags it with the invoice's
    ''' DocumentFormType. It builds a permission context from that row and checks the document's
    ''' Print permission. The table is returned only if both steps succeed; on success the caller
    ''' owns and must dispose it.
    ''' </summary>
    Private Shared Function AuthorizedMarblePrintRecord(header As DataRow, invoice As Long, sheet As Long) As DataTable
        Dim row = header.Table.Clone()
        row.ImportRow(header)
        ' The existence check lets a header that already carries the tag column be copied without
        ' a duplicate-column error.
        If Not row.Columns.Contains("__SilaInvoiceType") Then row.Columns.Add("__SilaInvoiceType", GetType(Long))
        row.Rows(0)("__SilaInvoiceType") = header("DocumentFormType")
        Dim resolved As VelratoPermissionContext = Nothing
        Dim documentForm As Long = Convert.ToInt64(N(header, "DocumentFormType"))
        If Not SilaInvoicePrintRecordContext.TryCreate(row.Rows(0), invoice, sheet,
                                                      documentForm, resolved) OrElse
           Not SilaPermissionEvaluator.Evaluate(SilaPermissionCatalog.DocumentPermissionKey(documentForm, "Print"),
                                                resolved, False).ExecuteAllowed Then
            ' The clone is disposed before throwing, since no caller will receive it.
            row.Dispose()
            Throw New UnauthorizedAccessException("لا تملك طباعة هذا السجل ضمن دفاترك ونطاق مستنداتك.")
        End If
        Return row
    End Function

    ''' <summary>
    ''' Builds a report header for one invoice and book. CustomerMobileNo joins the country code to
    ''' the mobile number with a single leading zero removed, so code "12" and mobile "0345" give
    ''' "12345". Null parts become empty strings, and an empty mobile number yields just the code.
    ''' </summary>
    Private Shared Function ReadMarbleReportHeaderProjection(con As SqlConnection, tx As SqlTransaction,
                                                             invoice As Long, sheet As Long) As DataTable
        Return Query(con, tx,
            "SELECT f.DocumentNo AS InvoiceNumber,f.DocumentDate AS InvoiceDate," _
            & "t.TreeName AS CustomerName,c.CurrName AS CurrencyName,f.FatoraNote AS InvoiceNote,f.TreeID AS CustomerTreeID," _
            & "ISNULL(t.ContCode,N'')+CASE WHEN LEFT(ISNULL(t.MobileNo,N''),1)=N'0' THEN SUBSTRING(ISNULL(t.MobileNo,N''),2,LEN(ISNULL(t.MobileNo,N''))-1) ELSE ISNULL(t.MobileNo,N'') END AS CustomerMobileNo " _
            & "FROM dbo.TblFatora f LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID LEFT JOIN dbo.TblCurrency c ON c.CurrID=f.CurrID " _
            & "WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet",
            "@invoice", invoice, "@sheet", sheet)
    End Function

    ''' <summary>
    ''' Loads the printable header of an invoice. Two independent print checks must both pass before
    ''' the header query runs.
    ''' </summary>
    Public Function LoadReportHeader(invoice As Long, sheet As Long) As DataTable
        Dim result As DataTable
        Using con = OpenConnection()
            Dim header As DataRow = ReadInvoice(con, Nothing, invoice, sheet, False)
            ' The authorized copy is only needed for its permission check, which throws on
            ' refusal. The returned table is disposed at once.
            Using AuthorizedMarblePrintRecord(header, invoice, sheet)
            End Using
            ' This second check asks the evaluator directly for the "print" action on the form
            ' type. It runs in addition to the record-scoped check above.
            If Not SilaPermissionEvaluator.CanExecuteDocument(Convert.ToInt64(N(header, "DocumentFormType")), "print", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية طباعة هذه الفاتورة.")
            ' This query is identical to the one in ReadMarbleReportHeaderProjection. Any change
            ' to the header columns has to be made in both places.
            Dim table As DataTable = Query(con, Nothing,
                "SELECT f.DocumentNo AS InvoiceNumber,f.DocumentDate AS InvoiceDate," _
                & "t.TreeName AS CustomerName,c.CurrName AS CurrencyName,f.FatoraNote AS InvoiceNote,f.TreeID AS CustomerTreeID," _
                & "ISNULL(t.ContCode,N'')+CASE WHEN LEFT(ISNULL(t.MobileNo,N''),1)=N'0' THEN SUBSTRING(ISNULL(t.MobileNo,N''),2,LEN(ISNULL(t.MobileNo,N''))-1) ELSE ISNULL(t.MobileNo,N'') END AS CustomerMobileNo " _
                & "FROM dbo.TblFatora f LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID LEFT JOIN dbo.TblCurrency c ON c.CurrID=f.CurrID " _
                & "WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet",
                "@invoice", invoice, "@sheet", sheet)
            AssertContext()
            result = table
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Builds an empty invoice report schema whose optional column groups depend on the flags. Code
    ''' filling or reading it must test for columns such as UnitPrice, WorkerAmount or IsImplicit
    ''' before using them. Quantity, IsService, RowOrder and GroupID are present in every variant.
    ''' </summary>
    Private Shared Function CreateReportTable(includeWages As Boolean, includeSalePrices As Boolean, Optional includeImplicit As Boolean = False) As DataTable
        Dim table As New DataTable("MarbleInvoice")
        For Each numeric As String In {"LengthCm", "WidthCm", "PieceCount"}
            table.Columns.Add(numeric, GetType(Decimal))
        Next
        table.Columns.Add("EdgesMask", GetType(Integer))
        For Each text As String In {"Description", "MaterialName", "Dimensions", "Edges", "WorkerName", "UnitName"}
            table.Columns.Add(text, GetType(String))
        Next
        If includeImplicit Then
            table.Columns.Add("IsImplicit", GetType(Boolean))
            table.Columns.Add("WorkerTreeID", GetType(Long))
            table.Columns.Add("Category", GetType(String))
            table.Columns.Add("WorkerUnitName", GetType(String))
            table.Columns.Add("SketchMarkup", GetType(String))
            table.Columns.Add("PieceSketchMarkup", GetType(String))
        End If
        table.Columns.Add("Quantity", GetType(Decimal))
        If includeSalePrices Then
            For Each money As String In {"UnitPrice", "GrossAmount", "DiscountAmount", "NetAmount"}
                table.Columns.Add(money, GetType(Decimal))
            Next
        End If
        table.Columns.Add("IsService", GetType(Boolean))
        table.Columns.Add("RowOrder", GetType(Long))
        table.Columns.Add("GroupID", GetType(Guid))
        If includeWages Then
            table.Columns.Add("WorkerRateText", GetType(String))
            table.Columns.Add("WorkerQuantity", GetType(Decimal))
            table.Columns.Add("WorkerAmount", GetType(Decimal))
        End If
        Return table
    End Function

    ''' <summary>
    ''' Returns the direct-quantity text whenever length or width is zero or negative. Otherwise it
    ''' formats with the current culture, up to three decimals for sizes and a whole piece count.
    ''' For example, 120.5, 60 and 3 give "120.5 × 60 سم، 3 قطعة".
    ''' </summary>
    Private Shared Function DimensionsText(row As DataRow) As String
        If N(row, "LengthCm") <= 0D OrElse N(row, "WidthCm") <= 0D Then Return "كمية مدخلة مباشرة"
        Return N(row, "LengthCm").ToString("0.###", CultureInfo.CurrentCulture) & " × " &
               N(row, "WidthCm").ToString("0.###", CultureInfo.CurrentCulture) & " سم، " &
               N(row, "PieceCount").ToString("0", CultureInfo.CurrentCulture) & " قطعة"
    End Function

    ''' <summary>
    ''' Checks the session context before the wage permission, so an invalid context fails first.
    ''' </summary>
    Private Sub RequireWagePermission()
        AssertContext()
        If Not SilaMarbleRuntime.CanViewWages() Then Throw New UnauthorizedAccessException("لا تملك صلاحية عرض أو طباعة أجور الفنيين.")
    End Sub
#End Region
#Region "التشغيل اليومي"
    ''' <summary>
    ''' Posts a daily wage as a journal in the base currency under a serializable transaction. It
    ''' requires both wage-view and journal-approve permissions. The draft is validated before the
    ''' connection opens, so malformed input never starts a transaction.
    ''' </summary>
    Public Function SaveDailyWage(draft As SilaMarbleDailyWageDraft, baseCurrencyID As Long,
                                  Optional beforeCommit As Action = Nothing) As SilaMarbleAccrualResult
        RequireWagePermission()
        If Not SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "approve", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية إثبات القيد المالي.")
        ValidateDailyWageDraft(draft, baseCurrencyID)
        Dim result As SilaMarbleAccrualResult
        Using con = OpenConnection(), tx = con.BeginTransaction(IsolationLevel.Serializable)
            RequireFeature(con, tx)
            result = SaveDailyWageWithin(con, tx, draft, baseCurrencyID, _actorID, Nothing, False, Nothing)
            ' beforeCommit runs inside the open transaction, so an exception from it rolls
            ' everything back when the transaction is disposed uncommitted. A replay with
            ' WasUnchanged set skips it.
            If Not result.WasUnchanged AndAlso beforeCommit IsNot Nothing Then beforeCommit()
            AssertContext()
            tx.Commit()
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Enforces these ranges: DayCount greater than 0, below 1,000,000, with at most 3 decimals;
    ''' DayRate greater than 0, below 10^12, with at most 6 decimals; a note of at most 1000
    ''' characters; and a work date no earlier than the lowest SQL Server datetime value. It returns
    ''' the rounded total used for the journal.
    ''' </summary>
    Private Shared Function ValidateDailyWageDraft(draft As SilaMarbleDailyWageDraft, baseCurrencyID As Long) As Decimal
        If draft Is Nothing OrElse draft.SourceID = Guid.Empty OrElse draft.TechnicianTreeID <= 0L OrElse
           baseCurrencyID <= 0L OrElse draft.DayCount <= 0D OrElse
           draft.DayCount >= 1000000D OrElse draft.DayCount <> Decimal.Round(draft.DayCount, 3) OrElse
           draft.DayRate <= 0D OrElse draft.DayRate >= 1000000000000D OrElse draft.DayRate <> Decimal.Round(draft.DayRate, 6) OrElse
           If(draft.Note, String.Empty).Length > 1000 OrElse draft.WorkDate.Date < New Date(1753, 1, 1) Then Throw New ArgumentException("بيانات اليومية غير صحيحة.")
        ' A classification of -1 skips validation. Any other value is checked, and a non-empty
        ' message is raised as an access error rather than an argument error.
        If draft.DocumentClassification <> -1 Then
            Dim classificationError As String = VelratoDocumentClassificationFamilies.Validate(
                draft.DocumentClassification)
            If classificationError <> String.Empty Then
                Throw New UnauthorizedAccessException(classificationError)
            End If
        End If
        ' Rounding is to 4 places away from zero. A DayCount of 0.5 with a DayRate of 0.0001 gives
        ' 0.00005, which rounds to 0.0001. A DayCount of 0.001 with a DayRate of 0.00001 rounds to
        ' 0 and is rejected on the next line.
        Dim total As Decimal = Decimal.Round(draft.DayCount * draft.DayRate, 4, MidpointRounding.AwayFromZero)
        If total <= 0D Then Throw New ArgumentException("مبلغ اليومية يجب أن يكون موجبًا.")
        ' A rate of 1 is passed because daily wages are always booked in the base currency,
        ' matching the CurrSarf of 1 stored with the record.
        ValidateJournalMoney(total, 1D)
        Return total
    End Function

    ''' <summary>
    ''' Creates or replays a daily wage identified by SourceID within the caller's transaction. A
    ''' new save allocates a journal number, inserts a two-line journal and the wage record,
    ''' verifies the two against each other and refreshes both account balances. A replay with
    ''' identical data only re-verifies the existing journal.
    ''' </summary>
    Friend Shared Function SaveDailyWageWithin(con As SqlConnection, tx As SqlTransaction, draft As SilaMarbleDailyWageDraft,
                                               baseCurrencyID As Long, actorID As Long, carriedNo As String,
                                               Optional waiting As Boolean = False,
                                               Optional resolvedBook As DataRow = Nothing) As SilaMarbleAccrualResult
        Dim total As Decimal = ValidateDailyWageDraft(draft, baseCurrencyID)
        ' The posting lock is taken before looking up SourceID, so two concurrent saves of the
        ' same draft run one after the other.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        ' UPDLOCK with HOLDLOCK keeps the SourceID range locked until commit, so no other
        ' transaction can insert the same SourceID between this check and the insert below.
        Dim existing As DataTable = Query(con, tx, "SELECT * FROM dbo.TblMarbleDailyWage WITH(UPDLOCK,HOLDLOCK) WHERE SourceID=@source", "@source", draft.SourceID)
        If existing.Rows.Count = 1 Then
            Dim daily = existing.Rows(0)
            ' A stored record that is deleted, or that differs in any field, is treated as a
            ' conflict. Notes are compared trimmed, with null treated as empty.
            If N(daily, "Del") <> 0D OrElse L(daily, "TechnicianTreeID") <> draft.TechnicianTreeID OrElse Convert.ToDateTime(daily("WorkDate"), CultureInfo.InvariantCulture).Date <> draft.WorkDate.Date OrElse N(daily, "DayCount") <> draft.DayCount OrElse N(daily, "DayRate") <> draft.DayRate OrElse T(daily, "Note") <> If(draft.Note, String.Empty).Trim() OrElse L(daily, "CurrID") <> baseCurrencyID Then
                Throw New Data.DBConcurrencyException("هذه اليومية محفوظة بمعلومات أخرى؛ لم يُنشأ قيد إضافي.")
            End If
            ' A replay also confirms that the stored journal is still present, approved (or
            ' waiting when saved so) and matching.
            VerifyDailyJournal(con, tx, daily, waiting)
            ' Returning the stored amounts with WasUnchanged set is what stops SaveDailyWage from
            ' running beforeCommit on a replay.
            Return New SilaMarbleAccrualResult With {.QaidID = L(daily, "QaidID"), .TotalCurrency = N(daily, "AmountCurrency"), .TotalBase = N(daily, "AmountBase"), .WasUnchanged = True}
        End If
        ValidateAccount(con, tx, draft.TechnicianTreeID)
        ' Settings come from the first row, by IDNumber, whose ProgGroupNo is 0 or null. HOLDLOCK
        ' keeps that row stable until the transaction ends.
        Dim settings As DataTable = Query(con, tx, "SELECT TOP(1) MarbleExpenseTreeID,MarbleJournalSheetID FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        If settings.Rows.Count <> 1 Then Throw New InvalidOperationException("إعداد الشركة العام غير موجود.")
        Dim expense As Long = L(settings.Rows(0), "MarbleExpenseTreeID")
        ' With equal accounts, both journal lines would post to one account.
        If expense = draft.TechnicianTreeID Then Throw New InvalidOperationException("حساب الفني يختلف عن حساب مصروف اليومية.")
        ValidateAccount(con, tx, expense)
        ' A caller may supply an already resolved book. Otherwise the book named in the company
        ' settings is resolved.
        Dim book As DataRow = If(resolvedBook, ResolveJournalBook(con, tx, L(settings.Rows(0), "MarbleJournalSheetID")))
        Dim sheet As Long = L(book, "SheetID")
        ' The document number is drawn from the counter named by the book's TblNoName, inside the
        ' same transaction.
        Dim document As Long = AllocateJournalNumber(con, tx, T(book, "TblNoName"))
        Dim technicianName As String = Convert.ToString(Scalar(con, tx, "SELECT TreeName FROM dbo.TblTree WHERE TreeID=@tree", "@tree", draft.TechnicianTreeID), CultureInfo.InvariantCulture)
        Dim note As String = "يومية مصنعيات رخام - " & technicianName & If(String.IsNullOrWhiteSpace(draft.Note), "", " - " & draft.Note.Trim())
        ' The header is inserted as not waiting. DocumentNo is the trimmed carried number when one
        ' is given, otherwise the allocated number as invariant text. The new QaidID comes from
        ' SCOPE_IDENTITY.
        Dim qaid As Long = CType(Scalar(con, tx, "INSERT dbo.TblQaidNo(DocumentType,DocumentID,DocumentDate,DocumentNo,QaidNote,DocumentWait,SaveUser,SaveDate,SaveTime,Del,QaidDon,ShiftID) VALUES(@book,@document,@date,@no,@note,0,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0,0,0); SELECT CONVERT(bigint,SCOPE_IDENTITY());", "@book", sheet, "@document", document, "@date", draft.WorkDate.Date, "@no", If(String.IsNullOrWhiteSpace(carriedNo), document.ToString(CultureInfo.InvariantCulture), carriedNo.Trim()), "@note", note, "@user", actorID), Long)
        ' Only positive classifications are written to the journal; -1 and 0 leave it
        ' unclassified.
        If draft.DocumentClassification > 0 Then
            Execute(con, tx, VelratoDocumentClassificationFamilies.JournalLevelSql(
                qaid, draft.DocumentClassification))
        End If
        ' The two calls differ only in account and the boolean flag. Both use the same total at
        ' rate 1 in currency and base, so the pair carries equal amounts.
        AddWorkerJournalLine(con, tx, qaid, sheet, document, expense, 0L, baseCurrencyID, 1D, total, total, True, note)
        AddWorkerJournalLine(con, tx, qaid, sheet, document, draft.TechnicianTreeID, 0L, baseCurrencyID, 1D, total, total, False, note)
        ' The wage row stores CurrSarf 1 and the same total as both AmountCurrency and AmountBase.
        ' VerifyDailyJournal later relies on these values.
        Execute(con, tx, "INSERT dbo.TblMarbleDailyWage(SourceID,TechnicianTreeID,TechnicianName,WorkDate,DayCount,DayRate,Note,QaidID,JournalSheetID,JournalDocumentID,CurrID,CurrSarf,AmountCurrency,AmountBase,ExpenseTreeID,SaveUser,SaveDate,SaveTime,Del) VALUES(@source,@worker,@workerName,@date,@days,@rate,@note,@qaid,@book,@document,@currency,1,@amount,@amount,@expense,@user,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0)", "@source", draft.SourceID, "@worker", draft.TechnicianTreeID, "@workerName", technicianName, "@date", draft.WorkDate.Date, "@days", draft.DayCount, "@rate", draft.DayRate, "@note", If(draft.Note, String.Empty).Trim(), "@qaid", qaid, "@book", sheet, "@document", document, "@currency", baseCurrencyID, "@amount", total, "@expense", expense, "@user", actorID)
        ' Verification runs with waiting disallowed, which succeeds because the journal is still
        ' non-waiting here. That is why it must come before the waiting update below.
        VerifyDailyJournal(con, tx, Query(con, tx, "SELECT * FROM dbo.TblMarbleDailyWage WHERE SourceID=@source", "@source", draft.SourceID).Rows(0))
        ' The two accounts are refreshed in ascending ID order, whichever of them is the expense
        ' account.
        SilaInventoryAtomicOperations.RefreshAccount(Math.Min(expense, draft.TechnicianTreeID), con, tx)
        SilaInventoryAtomicOperations.RefreshAccount(Math.Max(expense, draft.TechnicianTreeID), con, tx)
        ' For a waiting save, both the header and its lines are switched to waiting only after
        ' verification, and the journal is then refreshed.
        If waiting Then
            Execute(con, tx, "UPDATE dbo.TblQaidNo SET DocumentWait=1 WHERE QaidID=@qaid; UPDATE dbo.TblQaid SET DocumentWait=1 WHERE QaidID=@qaid;", "@qaid", qaid)
            SilaInventoryAtomicOperations.RefreshJournal(qaid, con, tx)
        End If
        ' WasUnchanged keeps its default False here, marking a newly created journal.
        Return New SilaMarbleAccrualResult With {.QaidID = qaid, .TotalCurrency = total, .TotalBase = total}
    End Function

    ''' <summary>
    ''' Strict form of the check, used right after insertion, where a waiting journal is not
    ''' acceptable.
    ''' </summary>
    Private Shared Sub VerifyDailyJournal(con As SqlConnection, tx As SqlTransaction, saved As DataRow)
        VerifyDailyJournal(con, tx, saved, False)
    End Sub

    ''' <summary>
    ''' Same checks as above. When allowWaiting is True, a waiting header and its waiting lines are also accepted.
    ''' </summary>
    Private Shared Sub VerifyDailyJournal(con As SqlConnection, tx As SqlTransaction, saved As DataRow, allowWaiting As Boolean)
        ' The header must match the stored QaidID, book and document number exactly once, and must
        ' not be deleted. A null DocumentWait counts as waiting, so it passes only when waiting is
        ' allowed.
        Dim qaid As Long = L(saved, "QaidID")
        If Query(con, tx, "SELECT QaidID FROM dbo.TblQaidNo WITH(HOLDLOCK) WHERE QaidID=@qaid AND DocumentType=@book AND DocumentID=@document AND ISNULL(Del,0)=0 AND (ISNULL(DocumentWait,1)=0 OR @allowWaiting=1)", "@qaid", qaid, "@book", L(saved, "JournalSheetID"), "@document", L(saved, "JournalDocumentID"), "@allowWaiting", If(allowWaiting, 1, 0)).Rows.Count <> 1 Then Throw New InvalidOperationException("قيد اليومية مفقود أو غير معتمد؛ راجع اليومية المحفوظة.")
        ' Only the technician is keyed in these maps. The expense account, currency, rate and
        ' totals are passed separately to JournalMatches.
        Dim currency As New SortedDictionary(Of Long, Decimal) From {{L(saved, "TechnicianTreeID"), N(saved, "AmountCurrency")}}
        Dim baseAmounts As New SortedDictionary(Of Long, Decimal) From {{L(saved, "TechnicianTreeID"), N(saved, "AmountBase")}}
        If Not JournalMatches(con, tx, qaid, currency, baseAmounts, L(saved, "ExpenseTreeID"), L(saved, "CurrID"), N(saved, "CurrSarf"), N(saved, "AmountCurrency"), N(saved, "AmountBase"), allowWaiting) Then Throw New InvalidOperationException("قيد اليومية لا يطابق مبلغها أو حساب الفني.")
    End Sub
#End Region
#Region "تغيير العملة"
    ''' <summary>
    ''' Wraps the transactional overload in a serializable transaction of its own. The expected old
    ''' currency and rate are passed through with the new values, and beforeCommit runs before the
    ''' commit, so an exception from it rolls back the change.
    ''' </summary>
    Public Sub ChangeInvoiceCurrency(invoice As Long, sheet As Long, expectedOldCurrency As Long,
                                     expectedOldRate As Decimal, newCurrency As Long, newRate As Decimal,
                                     Optional beforeCommit As Action = Nothing)
        Using con = OpenConnection(), tx = con.BeginTransaction(IsolationLevel.Serializable)
            ChangeInvoiceCurrency(con, tx, invoice, sheet, expectedOldCurrency, expectedOldRate, newCurrency, newRate)
            If beforeCommit IsNot Nothing Then beforeCommit()
            AssertContext()
            tx.Commit()
        End Using
    End Sub
#End Region
End Class
