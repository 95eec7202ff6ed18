' Year-end closing helpers for two stages, mostly run on the caller's SqlConnection and
' SqlTransaction so their writes commit or roll back together. The purge stage clears the listed
' movement tables. It keeps CRM documents by flagging them or moving them to an archive database,
' and it keeps selected scanner rows. Its last step resets numbering tables whose sheets are all
' left empty. The rollover stage creates or reuses the next annual period, loads performance and
' OCI balances through a shared recursive account-map CTE, and accumulates opening amounts into a
' snapshot. A SHA-256 fingerprint of journal rows is computed on its own connection.
Imports System.Data.SqlClient
Imports System.Text

Partial Public NotInheritable Class SilaFiscalYearClosingService

#Region "Analysis Helpers"

    ''' <summary>
    ''' Order matters here: CRM documents are handled first, then tables are cleared in array order
    ''' with one statement each, and numbering is reset last. The reset decides emptiness with
    ''' EXISTS checks against movement tables, so it must run after the deletes.
    ''' </summary>
    Private Shared Sub PurgeExplicitMovementTablesWithinWriter(connection As SqlConnection, transaction As SqlTransaction, archiveDatabase As String)
        ' لا يُفرغ TblCrmDocument: يُوسَم Available=0 أو يُنقل إلى قاعدة الأرشيف.
        If TableExists(connection, transaction, "TblCrmDocument") Then
            ' Only rows of the current database that are still available are touched. With no
            ' archive name they are flagged unavailable; otherwise their DatabaseName is repointed
            ' to the archive, which also takes them out of this filter on a later run.
            If String.IsNullOrWhiteSpace(archiveDatabase) Then
                NonQuery(connection, transaction, "UPDATE dbo.TblCrmDocument SET Available=0 WHERE DatabaseName=DB_NAME() AND Available=1")
            Else
                NonQuery(connection, transaction, "UPDATE dbo.TblCrmDocument SET DatabaseName=@archive WHERE DatabaseName=DB_NAME() AND Available=1", Parameter("@archive", SqlDbType.NVarChar, archiveDatabase, 128))
            End If
        End If
        ' Tables missing from this database are skipped instead of failing the transaction.
        For Each tableName In ExplicitMovementTables()
            If Not TableExists(connection, transaction, tableName) Then Continue For
            ' Scanner rows whose DocumentType is in the preserved list survive, and rows with a
            ' NULL type are deleted. When TblCrmSettings exists, the six archive types are
            ' extended with four more, giving ten kept values in the IN list.
            If tableName = "TblScanner" Then
                Dim preserved = MasterCardArchiveDocumentTypes()
                If TableExists(connection, transaction, "TblCrmSettings") Then preserved &= ",91001,91002,91003,91004"
                NonQuery(connection, transaction, "DELETE FROM dbo.TblScanner WHERE DocumentType IS NULL OR DocumentType NOT IN(" & preserved & ")")
            Else
                NonQuery(connection, transaction, "DELETE FROM dbo." & QuoteIdentifier(tableName))
            End If
        Next
        ' Runs inside the same transaction so that it sees the rows deleted above as already gone.
        ResetEmptyBookNumbering(connection, transaction)
    End Sub

    ' لا يصفر عداد دفتر إلا بعد حذف جميع سجلاته؛ وإذا بقيت حركات مرتبطة، لا يتطابق النطاق ويُتجاوز الدفتر.
    Friend Shared Function ResetEmptyBookNumbering(connection As SqlConnection, transaction As SqlTransaction) As Integer
        If Not TableExists(connection, transaction, "TblSheet") Then Return 0
        ' COL_LENGTH probes let the same SELECT work on schemas without TblNoName or NumberPrefix.
        ' Missing columns are replaced by empty-string literals, so the row-reading code below is
        ' the same in both cases.
        Dim hasNoName = ToLong(Scalar(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet',N'TblNoName') IS NULL THEN 0 ELSE 1 END")) = 1
        Dim hasPrefixYear = ToLong(Scalar(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet',N'NumberPrefix') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet',N'NextNumber') IS NOT NULL THEN 1 ELSE 0 END")) = 1
        Dim sheets = Table(connection, transaction,
            "SELECT SheetID,ISNULL(DocumentType,0) DocumentType," &
            If(hasNoName, "LTRIM(RTRIM(ISNULL(TblNoName,N'')))", "CAST(N'' AS nvarchar(200))") & " TblNoName," &
            If(hasPrefixYear, "LTRIM(RTRIM(ISNULL(NumberPrefix,N'')))", "CAST(N'' AS nvarchar(30))") & " NumberPrefix FROM dbo.TblSheet")
        ' empty collects sheet IDs with no movements. sheetsByTable groups sheet IDs by numbering
        ' table name, case-insensitively, so names differing only in case share one group.
        Dim empty As New HashSet(Of Long)()
        Dim sheetsByTable As New Dictionary(Of String, List(Of Long))(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In sheets.Rows
            Dim sheetID = ToLong(row("SheetID"))
            Dim docType = CInt(ToLong(row("DocumentType")))
            Dim movementTable As String = Nothing
            Dim isEmpty As Boolean
            ' Document types with no movement table, other than 22, are skipped entirely: they are
            ' neither marked empty nor grouped.
            Dim tableName = VelratoDocumentNumbering.DocumentTable(docType, movementTable)
            If tableName IsNot Nothing Then
                ' The movement table's DocumentType column is matched against the sheet's ID, not
                ' against the sheet's document type.
                isEmpty = ToLong(Scalar(connection, transaction, "SELECT CASE WHEN EXISTS(SELECT 1 FROM " & tableName & " WHERE DocumentType=@s) THEN 0 ELSE 1 END", Parameter("@s", SqlDbType.BigInt, sheetID, 0))) = 1
            ElseIf docType = 22 Then
                ' For type 22, emptiness is table-wide: the sheet counts as empty only if
                ' TblKhedma is absent or has no rows at all.
                isEmpty = Not TableExists(connection, transaction, "TblKhedma") OrElse ToLong(Scalar(connection, transaction, "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblKhedma) THEN 0 ELSE 1 END")) = 1
            Else
                Continue For
            End If
            If isEmpty Then empty.Add(sheetID)
            Dim noNameTable As String = Nothing
            Dim registeredTable = ToText(row("TblNoName"))
            ' The sheet's own TblNoName wins. Otherwise type 22 uses TblKhedmaNo, and other types
            ' ask SilaBookService.NumberingTableBase. A blank result leaves the sheet ungrouped,
            ' so no table is reset for it even if it was added to empty.
            If registeredTable = "" Then registeredTable = If(docType = 22, "TblKhedmaNo", SilaBookService.NumberingTableBase(docType, noNameTable))
            If String.IsNullOrWhiteSpace(registeredTable) Then Continue For
            If Not sheetsByTable.ContainsKey(registeredTable) Then sheetsByTable(registeredTable) = New List(Of Long)()
            sheetsByTable(registeredTable).Add(sheetID)
            ' الدفتر ذو البادئة الخالي من الحركات يعود ترقيمه إلى 1.
            If isEmpty Then
                ' Uses sp_executesql so the UPDATE is compiled only at run time, after the
                ' NumberYear column probe. NumberYear is cleared only where that column exists.
                ' The probe query runs again for each empty prefixed sheet.
                If hasPrefixYear AndAlso ToText(row("NumberPrefix")) <> "" Then NonQuery(connection, transaction, "EXEC sys.sp_executesql N'UPDATE dbo.TblSheet SET NextNumber=1" & If(ToLong(Scalar(connection, transaction, "SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet',N'NumberYear') IS NULL THEN 0 ELSE 1 END")) = 1, ",NumberYear=NULL", "") & " WHERE SheetID=@s', N'@s bigint', @s=@s", Parameter("@s", SqlDbType.BigInt, sheetID, 0))
            End If
        Next

        Dim reset As Integer = 0
        For Each pair In sheetsByTable
            ' A shared numbering table is reset only when every sheet pointing at it is empty. For
            ' example, if sheets 3 and 7 both use one table and only sheet 3 is empty, the table
            ' is left untouched.
            If Not pair.Value.All(AddressOf empty.Contains) Then Continue For
            Dim baseName = pair.Key
            ' Names containing square brackets, a single quote or a semicolon are skipped. So are
            ' tables that don't exist or have no identity column, since the reset below relies on
            ' reseeding identity.
            If baseName.IndexOfAny({ChrW(91), ChrW(93), ChrW(39), ChrW(59)}) >= 0 OrElse Not TableExists(connection, transaction, baseName) OrElse ToLong(Scalar(connection, transaction, "SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.identity_columns WHERE object_id=OBJECT_ID(@t)) THEN 1 ELSE 0 END", Parameter("@t", SqlDbType.NVarChar, "dbo." & baseName, 300))) <> 1 Then Continue For
            Dim tableSql = "dbo." & QuoteIdentifier(baseName)
            ' Without incoming foreign keys, TRUNCATE empties the table and restarts identity.
            ' Otherwise DELETE plus CHECKIDENT RESEED 0 is used, so the next insert gets 1. Quotes
            ' are doubled once for the EXEC literal and twice for the literal nested inside
            ' CHECKIDENT.
            NonQuery(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM sys.foreign_keys WHERE referenced_object_id=OBJECT_ID(@t)) EXEC(N'" & "TRUNCATE TABLE " & tableSql.Replace("'", "''") & "') ELSE BEGIN EXEC(N'" & "DELETE FROM " & tableSql.Replace("'", "''") & "'); EXEC(N'" & "DBCC CHECKIDENT(''" & tableSql.Replace("'", "''''") & "'', RESEED, 0) WITH NO_INFOMSGS'); END", Parameter("@t", SqlDbType.NVarChar, "dbo." & baseName, 300))
            reset += 1
        Next
        Return reset
    End Function

    ''' <summary>
    ''' Returned as a ready comma-separated list that is spliced straight into the TblScanner IN
    ''' clause, so it must stay numeric values joined by commas.
    ''' </summary>
    Friend Shared Function MasterCardArchiveDocumentTypes() As String
        ' أنواع مستندات الماسح الضوئي التي تُستبقى عند الإقفال.
        Return "66666666,7777777,44444444,88888888,55555555,55555556"
    End Function

    ''' <summary>
    ''' Names are matched exactly as written, including both naming styles such as TblVisit and
    ''' tbl_visit. TblScanner is last and is the only entry that is filtered rather than fully
    ''' deleted.
    ''' </summary>
    Private Shared Function ExplicitMovementTables() As String()
        Return {
        "TblEsalAndFatora","TblFatoraNisba","TblInventoryEffectiveMovementLink",
        "TblManufacturingBatchExpenseOrigin","TblManufacturingBatchContribution","TblManufacturingDemandLink",
        "TblManufacturingBatchOutput","TblManufacturingBatch","TblManufacturingDemandReturnMap",
        "TblManufacturingOperationAudit","TblManufacturingReviewOccurrence","TblManufacturingSourceRevisionRow",
        "TblManufacturingSourceRevision","TblInvoiceJournalCostLeg","TblFatoraExpense","TblFatoraCostSource",
        "TblInventoryRevaluationAudit","TblFatoraHaraka","TblFatora","TblEsal","TblQaid","TblQaidNo","TblQaidMalyNo",
        "TblFinancialStatementEquityMovementMap",
        "TblCurrencyEsalPayNo","TblCurrencyEsalPayNo_29","TblCurrencyEsalShraNo","TblEsalHajezNo","TblEsalQabdNo",
        "TblEsalSarfNo","TblEsalSarfNo_19","TblEsalTahweelNo","TblFatoraGarmetraPayNo","TblFatoraGarmetraShraNo",
        "TblFatoraEntajNo","TblFatoraEstelamNo","TblFatoraFirstNo","TblFatoraJardMemoNo","TblFatoraJardNo",
        "TblFatoraPayNo","TblFatoraPayNo_17","TblFatoraPayNo_18","TblFatoraReturnPayNo","TblFatoraReturnShraNo",
        "TblFatoraSarfNo","TblFatoraShraNo","TblFatoraShraNo_21","TblFatoraStoreNo","TblFatoraTempPayNo",
        "TblFatoraTempPayNo_22","TblFatoraTempPayNo_23","TblFatoraTempShraNo","TblQaidMalyNo_20","TblTalabyaNo",
        "TblItemJardMemoLine","TblItemJardMemo","TblItemJardValueCorrection","TblPayrollLine","TblPayrollRun",
        "TblUserShiftAccountClose","TblUserShiftMember","TblUserShift","TblUserHitory",
        "TblTelegramBotUsageLimit","VelratoAiClientUsageLog","VelratoAiClientDailyUsage",
        "TblDoctorEncounterAttachment","TblDoctorEncounterAudit","TblDoctorEncounterDiagnosis","TblDoctorEncounterFieldValue",
        "TblDoctorEncounterObservation","TblDoctorEncounterOrder","TblDoctorEncounterProcedure","TblDoctorEncounter",
        "TblClinicalBodyMapEvent","TblClinicalDocumentVersion","TblDentalChartEvent","TblDentalPeriodontalMeasurement",
        "TblAudiogramMeasurement","TblEyeVisionPrescriptionLens","TblEyeVisionPrescription","TblPediatricGrowthMeasurement",
        "TblPregnancyFollowUp","TblSpirometryMeasurement","TblWoundFollowUp",
        "TblAlamalyatHaraka","TblAlamalyat","TblEwa","TblExam","TblKhedmaNo","TblKhedma","TblPresVisit",
        "TblVisit","tbl_alamalyat_haraka","tbl_alamalyat","tbl_ewa","tbl_exam","tbl_pres_visit","tbl_sick_n","tbl_visit",
        "TblScanner"}
    End Function

#End Region

#Region "Rollover Helpers"

    ''' <summary>
    ''' Safe to repeat: an active annual period (PeriodKind=1) with the same from and to dates is
    ''' returned instead of inserting a duplicate. A new row takes the request's PeriodID as its
    ''' comparative period, or NULL when that is 0, and the new ID comes from SCOPE_IDENTITY.
    ''' </summary>
    Private Shared Function CreateNextAnnualPeriod(connection As SqlConnection, transaction As SqlTransaction, request As SilaFiscalYearClosingRequest, analysis As VelratoFiscalYearClosingAnalysisResult, sourceDatabaseName As String) As Long
        Dim existing = ToLong(Scalar(connection, transaction, "SELECT TOP(1) PeriodID FROM dbo.TblFinancialStatementPeriod WHERE ISNULL(Del,0)<>1 AND PeriodKind=1 AND FromDate=@FromDate AND ToDate=@ToDate",
                                     Parameter("@FromDate", SqlDbType.Date, analysis.NewPeriodFromDate, 0),
                                     Parameter("@ToDate", SqlDbType.Date, analysis.NewPeriodToDate, 0)))
        If existing <> 0 Then Return existing

        ' نسخ إطار العرض ومقياس العرض من الفترة المصدر.
        Dim source = Table(connection, transaction, "SELECT FrameworkCode,DisplayScale FROM dbo.TblFinancialStatementPeriod WHERE PeriodID=@PeriodID",
                           Parameter("@PeriodID", SqlDbType.BigInt, request.PeriodID, 0))
        ' When the source period row is not found, framework code 1 and display scale 1 are used.
        Dim frameworkCode As Integer = If(source.Rows.Count = 0, 1, Convert.ToInt32(source.Rows(0)("FrameworkCode")))
        Dim displayScale As Decimal = If(source.Rows.Count = 0, 1D, ToDecimal(source.Rows(0)("DisplayScale")))
        ' A blank requested name becomes the Arabic fiscal-year label followed by the year of
        ' NewPeriodFromDate; otherwise the trimmed request name is used.
        Dim newName = If(String.IsNullOrWhiteSpace(request.NewPeriodName), "السنة المالية " & analysis.NewPeriodFromDate.Year.ToString(), request.NewPeriodName.Trim())
        Return ToLong(Scalar(connection, transaction, "INSERT INTO dbo.TblFinancialStatementPeriod(PeriodName,FromDate,ToDate,PeriodKind,FrameworkCode,DisplayScale,IsFirstOperatingPeriod,ComparativePeriodID,SourceDatabaseName,IsImported,SaveUser,SaveDate,SaveTime,Del) VALUES(@Name,@FromDate,@ToDate,1,@Framework,@Scale,0,@Comparative,@Source,0,@UserID,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0); SELECT CAST(SCOPE_IDENTITY() AS bigint);",
                             Parameter("@Name", SqlDbType.NVarChar, newName, 100),
                             Parameter("@FromDate", SqlDbType.Date, analysis.NewPeriodFromDate, 0),
                             Parameter("@ToDate", SqlDbType.Date, analysis.NewPeriodToDate, 0),
                             Parameter("@Framework", SqlDbType.Int, frameworkCode, 0),
                             DecimalParameter("@Scale", displayScale),
                             Parameter("@Comparative", SqlDbType.BigInt, If(request.PeriodID = 0L, DBNull.Value, CType(request.PeriodID, Object)), 0),
                             NullableTextParameter("@Source", sourceDatabaseName, 128),
                             Parameter("@UserID", SqlDbType.BigInt, CurrentUserID(), 0)))
    End Function

    Private Shared Sub UpdateYearStartDate(connection As SqlConnection, transaction As SqlTransaction, startDate As Date)
        ' The UPDATE has no WHERE clause, so every TblProgSetting row gets the new start date,
        ' with its time part stripped.
        NonQuery(connection, transaction, "UPDATE dbo.TblProgSetting SET YearStartDate=@StartDate",
                 Parameter("@StartDate", SqlDbType.Date, startDate.Date, 0))
    End Sub

    Private Shared Sub MarkPeriodCompleted(connection As SqlConnection, transaction As SqlTransaction,
                                           periodID As Long, runID As Long, Optional periodName As String = "")
        ' A blank or whitespace name becomes NULL through NULLIF, so COALESCE keeps the existing
        ' PeriodName. Omitting the argument therefore only marks the period completed and links
        ' the run.
        NonQuery(connection, transaction, "UPDATE dbo.TblFinancialStatementPeriod SET TarheelCompleted=1,TarheelCompletedDate=SYSDATETIME(),PeriodName=COALESCE(NULLIF(LTRIM(RTRIM(@Name)),N''),PeriodName),FiscalClosingRunID=@RunID,EditUser=@UserID,EditDate=CAST(GETDATE() AS date),EditTime=CAST(GETDATE() AS time) WHERE PeriodID=@PeriodID",
                 Parameter("@RunID", SqlDbType.BigInt, runID, 0),
                 Parameter("@Name", SqlDbType.NVarChar, If(periodName, ""), 200),
                 Parameter("@UserID", SqlDbType.BigInt, CurrentUserID(), 0),
                 Parameter("@PeriodID", SqlDbType.BigInt, periodID, 0))
    End Sub

    ''' <summary>
    ''' Sums ma minus da per account, cost center, currency and rate. A rate of 0 or NULL is treated
    ''' as 1 in both the SELECT and the GROUP BY, so those rows merge with rate-1 rows. Groups whose
    ''' absolute net is within Tolerance are dropped. MAX over the codes is harmless because all
    ''' rows of one TreeID share one resolved mapping.
    ''' </summary>
    Private Shared Function LoadTemporaryClosingLines(connection As SqlConnection, transaction As SqlTransaction,
                                                      fromDate As Date, toDate As Date) As DataTable
        ' أرصدة حسابات الأداء والدخل الشامل الآخر للفترة، دون قيود الافتتاح والإقفال.
        Return Table(connection, transaction, ResolvedAccountMapCte() & " " &
               "SELECT q.TreeID,ISNULL(q.TreeCostID,0) TreeCostID,ISNULL(q.CurrID,0) CurrID,CASE WHEN ISNULL(q.CurrSarf,0)=0 THEN 1 ELSE q.CurrSarf END CurrSarf," &
               "SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) Amount,MAX(ISNULL(r.PerformanceCode,'')) PerformanceCode,MAX(ISNULL(r.OciCode,'')) OciCode,MAX(ISNULL(r.EquityComponentCode,'')) EquityComponentCode " &
               "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID INNER JOIN ResolvedMap r ON r.TreeID=q.TreeID " &
               "WHERE n.DocumentDate BETWEEN @FromDate AND @ToDate " & ActiveFilter("q", "n") & " AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1 AND r.IsConfirmed=1 AND (ISNULL(r.PerformanceCode,'')<>'' OR ISNULL(r.OciCode,'')<>'') " &
               "GROUP BY q.TreeID,ISNULL(q.TreeCostID,0),ISNULL(q.CurrID,0),CASE WHEN ISNULL(q.CurrSarf,0)=0 THEN 1 ELSE q.CurrSarf END HAVING ABS(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)))>@Tolerance",
               Parameter("@FromDate", SqlDbType.Date, fromDate, 0),
               Parameter("@ToDate", SqlDbType.Date, toDate, 0),
               DecimalParameter("@Tolerance", Tolerance))
    End Function

    ''' <summary>
    ''' Returns 0 for a blank code or when nothing matches. Among confirmed EQUITY-position mappings
    ''' with no performance or OCI code, the lowest TreeID wins.
    ''' </summary>
    Private Shared Function LoadEquityTargetTree(connection As SqlConnection, transaction As SqlTransaction,
                                                 componentCode As String) As Long
        If String.IsNullOrWhiteSpace(componentCode) Then Return 0
        Return ToLong(Scalar(connection, transaction, ResolvedAccountMapCte() & " " &
                   "SELECT TOP(1) r.TreeID FROM ResolvedMap r WHERE r.IsConfirmed=1 AND ISNULL(r.EquityComponentCode,'')=@Component AND ISNULL(r.PositionCode,'') LIKE 'EQUITY%' AND ISNULL(r.PerformanceCode,'')='' AND ISNULL(r.OciCode,'')='' ORDER BY r.TreeID",
                   Parameter("@Component", SqlDbType.VarChar, componentCode.Trim(), 50)))
    End Function

    Private Shared Sub UpsertSnapshotOpeningAmount(connection As SqlConnection, transaction As SqlTransaction,
                                                   runID As Long, treeID As Long, treeCostID As Long,
                                                   currID As Long, currSarf As Decimal, amount As Decimal)
        ' Normalizes the rate the same way LoadTemporaryClosingLines does, so keys from both sides
        ' line up.
        If currSarf = 0D Then currSarf = 1D
        ' Amounts accumulate per run, account, cost center, currency and rate. Calling with 100
        ' and then with -40 for the same key leaves OpeningAmount at 60. New rows start with
        ' ClosingAmount 0 and fixed EQUITY_OTHER and OTHER codes.
        NonQuery(connection, transaction, "IF EXISTS(SELECT 1 FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID AND TreeID=@TreeID AND TreeCostID=@TreeCostID AND CurrID=@CurrID AND CurrSarf=@CurrSarf) UPDATE dbo.TblFiscalYearRolloverBalance SET OpeningAmount=OpeningAmount+@Amount WHERE RolloverID=@RunID AND TreeID=@TreeID AND TreeCostID=@TreeCostID AND CurrID=@CurrID AND CurrSarf=@CurrSarf ELSE INSERT INTO dbo.TblFiscalYearRolloverBalance(RolloverID,TreeID,TreeCostID,CurrID,CurrSarf,ClosingAmount,OpeningAmount,PositionCode,PerformanceCode,OciCode,EquityComponentCode) VALUES(@RunID,@TreeID,@TreeCostID,@CurrID,@CurrSarf,0,@Amount,'EQUITY_OTHER','','','OTHER')",
                 Parameter("@RunID", SqlDbType.BigInt, runID, 0),
                 Parameter("@TreeID", SqlDbType.BigInt, treeID, 0),
                 Parameter("@TreeCostID", SqlDbType.BigInt, treeCostID, 0),
                 Parameter("@CurrID", SqlDbType.BigInt, currID, 0),
                 DecimalParameter("@CurrSarf", currSarf),
                 DecimalParameter("@Amount", amount))
    End Sub

    Private Shared Function LoadSnapshotMainCurrency(connection As SqlConnection, transaction As SqlTransaction, runID As Long) As Long
        ' Picks the rate-1 currency with the largest total absolute ClosingAmount in this run's
        ' snapshot. Failing that, it takes the first active TblCurrency row, preferring CurrSarf=1
        ' and then the lowest CurrID. It returns 0 when neither finds a row.
        Return ToLong(Scalar(connection, transaction, "DECLARE @c bigint=(SELECT TOP(1) CurrID FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID AND CurrSarf=1 GROUP BY CurrID ORDER BY SUM(ABS(ClosingAmount)) DESC);IF @c IS NULL AND OBJECT_ID(N'dbo.TblCurrency',N'U') IS NOT NULL SET @c=(SELECT TOP(1) CurrID FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1 ORDER BY CASE WHEN CurrSarf=1 THEN 0 ELSE 1 END,CurrID);SELECT ISNULL(@c,0);",
                         Parameter("@RunID", SqlDbType.BigInt, runID, 0)))
    End Function

    Private Shared Function ResolvedAccountMapCte() As String
        ' Walks each active account up its parent chain, capped by Lvl<30, and joins mappings
        ' found on any ancestor; the nearest ancestor wins through ROW_NUMBER ordered by Lvl. For
        ' example, if account 500 sits under 50 under 5 and only 50 and 5 are mapped, 50's mapping
        ' is used at Lvl 1. The leading semicolon lets the CTE follow earlier statements.
        Return ";WITH Ancestors AS(" &
               " SELECT t.TreeID,t.TreeID AncestorID,0 Lvl FROM dbo.TblTree t WHERE ISNULL(t.Del,0)<>1" &
               " UNION ALL SELECT a.TreeID,p.TreeParentID,a.Lvl+1 FROM Ancestors a " &
               " INNER JOIN dbo.TblTree p ON p.TreeID=a.AncestorID WHERE ISNULL(p.TreeParentID,0)<>0 AND a.Lvl<30)," &
               "Resolved AS( SELECT a.TreeID,m.PositionCode,m.PerformanceCode,m.OciCode,m.EquityComponentCode,m.IsConfirmed, ROW_NUMBER() OVER(PARTITION BY a.TreeID ORDER BY a.Lvl) rn" &
               " FROM Ancestors a " &
               " INNER JOIN dbo.TblFinancialStatementAccountMap m ON m.TreeID=a.AncestorID AND ISNULL(m.Del,0)<>1)," &
               "ResolvedMap AS(SELECT * FROM Resolved WHERE rn=1)"
    End Function

    Private Shared Function ResolvedMappingCountSql(fieldName As String) As String
        ' fieldName is concatenated into the SQL, so callers must pass a ResolvedMap column name.
        Return ResolvedAccountMapCte() & " SELECT COUNT(1) FROM ResolvedMap m WHERE ISNULL(m." & fieldName & ",'')<>''"
    End Function

    Private Shared Function LoadRetainedEarningsTree(connectionString As String) As Long
        ' Runs outside any transaction on its own connection string. It reads the newest
        ' TblTreeStatic row by IDNumber, and a NULL tree ID gives 0.
        Return ToLong(ExecuteScalarValue(connectionString, "SELECT TOP(1) ISNULL(TreeID_Alrebah,0) FROM dbo.TblTreeStatic ORDER BY IDNumber DESC"))
    End Function

    Private Shared Function LoadRetainedEarningsTree(connection As SqlConnection, transaction As SqlTransaction) As Long
        ' Same query as the connection-string overload, run on the caller's transaction so it sees
        ' uncommitted closing work.
        Return ToLong(Scalar(connection, transaction, "SELECT TOP(1) ISNULL(TreeID_Alrebah,0) FROM dbo.TblTreeStatic ORDER BY IDNumber DESC"))
    End Function

    ''' <summary>
    ''' Produces a stable lowercase 64-character hex SHA-256 over journal header and line rows dated
    ''' up to toDate, excluding closing entries. The ORDER BY fixes the row sequence, so unchanged
    ''' data yields the same string. It uses its own connection, outside any caller transaction.
    ''' </summary>
    Private Shared Function CalculateOperationalFingerprint(connectionString As String, toDate As Date) As String
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand("SELECT n.QaidID,n.DocumentDate,n.DocumentType,n.DocumentID,n.DocumentNo,n.DocumentWait,n.Del,q.IDNumber,q.TreeID,q.TreeCostID,q.ma,q.da,q.Currma,q.Currda,q.CurrID,q.CurrSarf,q.DocumentWait,q.Del FROM dbo.TblQaidNo n INNER JOIN dbo.TblQaid q ON n.QaidID=q.QaidID WHERE n.DocumentDate<=@ToDate AND ISNULL(n.IsQaidLast,0)<>1 ORDER BY n.QaidID,q.IDNumber", connection)
                    command.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
                    command.CommandTimeout = 240
                    ' SequentialAccess is compatible here because GetValues reads every column in
                    ' order in one call.
                    Using reader = command.ExecuteReader(CommandBehavior.SequentialAccess)
                        While reader.Read()
                            Dim values(reader.FieldCount - 1) As Object : reader.GetValues(values)
                            Dim row As New StringBuilder()
                            For index = 0 To values.Length - 1
                                If index > 0 Then row.Append("|"c)
                                ' NULL contributes an empty field between the pipe separators.
                                ' Dates use the round-trip "O" format and other values use
                                ' invariant culture, so the hash doesn't depend on the machine's
                                ' locale.
                                If values(index) IsNot DBNull.Value Then
                                    If TypeOf values(index) Is Date Then row.Append(CDate(values(index)).ToString("O", System.Globalization.CultureInfo.InvariantCulture))
                                    If Not TypeOf values(index) Is Date Then row.Append(Convert.ToString(values(index), System.Globalization.CultureInfo.InvariantCulture))
                                End If
                            Next
                            ' Each row ends with a newline and is fed to the hash incrementally as
                            ' UTF-8, so the full result set is never held in memory.
                            row.AppendLine() : Dim bytes = Encoding.UTF8.GetBytes(row.ToString()) : sha.TransformBlock(bytes, 0, bytes.Length, Nothing, 0)
                        End While
                    End Using
                End Using
            End Using
            ' Finalizing with an empty block is required before sha.Hash can be read.
            sha.TransformFinalBlock(New Byte() {}, 0, 0)
            Return BitConverter.ToString(sha.Hash).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

#End Region

End Class
