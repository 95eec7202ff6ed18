' Carries out several steps of a fiscal-year rollover on SQL Server. It renames a suffixed archive
' database back to its base name and repoints rollover, statement and registry rows at it. It
' captures account and inventory balances for a run into snapshot tables keyed by RolloverID, and
' later steps read those tables back to rebuild item balances, post opening-stock documents and
' check the opening entry. For a given run ID, the capture methods must therefore run before the
' restore, document and verify methods. Purging is done under temporary session markers that are
' put back afterwards.
Option Strict On
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaFiscalYearClosingService

    ''' <summary>
    ''' Only a name ending in an underscore and one or two digits is a candidate: "A_B_12" gives
    ''' base name "A_B", while "A_B" or "A_123" is returned unchanged. It is also returned unchanged
    ''' when no open rollover run names the base.
    ''' </summary>
    Private Shared Function RestoreIntendedArchiveName(connectionString As String, archiveName As String) As String
        Dim match = Regex.Match(archiveName, "^(.+)_(\d{1,2})$")
        If Not match.Success Then Return archiveName
        Dim intendedName = match.Groups(1).Value
        ' Counts rollover rows that name the base name and whose status differs from the value
        ' bound to @Completed. The rename only goes ahead while such a run exists.
        Dim activeRunCount = ToLong(ExecuteScalarValue(connectionString, "SELECT COUNT(1) FROM dbo.TblFiscalYearRollover WHERE ArchiveDatabaseName=@Name AND StatusCode<>@Completed", Parameter("@Name", SqlDbType.NVarChar, intendedName, 128), Parameter("@Completed", SqlDbType.Int, 7)))
        If activeRunCount = 0 Then Return archiveName
        ' A database that already holds the base name must be removed first. If
        ' TryDropLeftoverArchive fails, the suffixed name is returned so callers keep pointing at
        ' a database that still exists.
        If DatabaseExists(connectionString, intendedName) AndAlso Not TryDropLeftoverArchive(connectionString, intendedName) Then Return archiveName
        SetDatabaseUpdateability(connectionString, archiveName, False)
        ' The rename runs from a master connection so that this session does not itself hold the
        ' database being renamed.
        Using master As New SqlConnection(BuildMasterConnectionString(connectionString))
            master.Open()
            ' Database names cannot be parameters in ALTER DATABASE, so both names are normalised
            ' and bracket-quoted before concatenation.
            Dim sourceBracket = QuoteIdentifier(NormalizeDatabaseName(archiveName))
            Dim targetBracket = QuoteIdentifier(NormalizeDatabaseName(intendedName))
            Try
                ' SINGLE_USER WITH ROLLBACK IMMEDIATE disconnects other sessions and rolls back
                ' their work so MODIFY NAME can get exclusive access. Both statements go in one
                ' batch so no session reconnects in between.
                Using command As New SqlCommand("ALTER DATABASE " & sourceBracket & " SET SINGLE_USER WITH ROLLBACK IMMEDIATE;" &
                                                "ALTER DATABASE " & sourceBracket & " MODIFY NAME=" & targetBracket & ";", master)
                    ' No client timeout, because rolling back other sessions' open transactions
                    ' can take arbitrarily long.
                    command.CommandTimeout = 0
                    command.ExecuteNonQuery()
                End Using
            Finally
                ' Runs whether or not the rename worked and returns the database to MULTI_USER
                ' under whichever name it now has. DB_ID skips the name that no longer exists, so
                ' this batch does not fail on it.
                Using cleanup As New SqlCommand("IF DB_ID(@New) IS NOT NULL ALTER DATABASE " & targetBracket & " SET MULTI_USER;" &
                                                "IF DB_ID(@Old) IS NOT NULL ALTER DATABASE " & sourceBracket & " SET MULTI_USER;", master)
                    cleanup.Parameters.Add(Parameter("@New", SqlDbType.NVarChar, intendedName, 128))
                    cleanup.Parameters.Add(Parameter("@Old", SqlDbType.NVarChar, archiveName, 128))
                    cleanup.ExecuteNonQuery()
                End Using
            End Try
        End Using
        ' Drops pooled connections that were bound to the old name or killed by the rollback, so
        ' later opens start fresh.
        SqlConnection.ClearAllPools()
        ' The statement-period update is guarded by OBJECT_ID and COL_LENGTH so the same batch
        ' runs on databases lacking that table or column.
        Dim renameSql = "UPDATE dbo.TblFiscalYearRollover SET ArchiveDatabaseName=@New WHERE ArchiveDatabaseName=@Old;" &
                        "IF OBJECT_ID(N'dbo.TblFinancialStatementPeriod',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFinancialStatementPeriod',N'SourceDatabaseName') IS NOT NULL UPDATE dbo.TblFinancialStatementPeriod SET SourceDatabaseName=@New WHERE SourceDatabaseName=@Old;"
        ' The same rename is applied in the current database and in the renamed archive, since
        ' either can hold rows with the old name. A failure on one target does not stop the other.
        For Each targetConnection In {connectionString, BuildDatabaseConnectionString(connectionString, intendedName, False)}
            Try
                Using connection As New SqlConnection(targetConnection)
                    connection.Open()
                    NonQuery(connection, Nothing, renameSql,
                       Parameter("@New", SqlDbType.NVarChar, intendedName, 128),
                       Parameter("@Old", SqlDbType.NVarChar, archiveName, 128))
                End Using
            Catch
            End Try
        Next
        Try
            ' The central registry update is also guarded per table, so a central database lacking
            ' either table is just skipped.
            Using connection As New SqlConnection(BuildCentralConnectionString())
                connection.Open()
                NonQuery(connection, Nothing,
                   "IF OBJECT_ID(N'dbo.TblCompanyFinancialYearRegistry',N'U') IS NOT NULL UPDATE dbo.TblCompanyFinancialYearRegistry SET DatabaseName=@New WHERE DatabaseName=@Old;" &
                   "IF OBJECT_ID(N'dbo.COMPANY',N'U') IS NOT NULL UPDATE dbo.COMPANY SET databasename=@New WHERE databasename=@Old;",
                   Parameter("@New", SqlDbType.NVarChar, intendedName, 128),
                   Parameter("@Old", SqlDbType.NVarChar, archiveName, 128))
            End Using
        Catch
        End Try
        ' The base name is returned once the database itself was renamed, regardless of how the
        ' reference updates fared.
        Return intendedName
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction. Existing snapshot rows for the run are deleted first,
    ''' so calling it again for the same run ID rebuilds rather than duplicates.
    ''' </summary>
    Private Shared Sub CaptureAccountSnapshot(connection As SqlConnection, transaction As SqlTransaction, runID As Long, fromDate As Date, toDate As Date)
        ' #SilaRollG sums, per account, cost centre and currency up to @ToDate, local L=ma−da and
        ' currency C, with rates ≤0 counted as 1. IsQaidLast lines count only before @FromDate.
        ' Kind 1 means every rate is 1. Kind 2 means L and C share a sign and L/C lies within
        ' [MinR×0.5, MaxR×2]. Kind 3 books C at MaxR plus a main-currency remainder. Example:
        ' C=100, L=−50, MaxR=3.8 gives Kind 3, 380 at 3.8 and −430 at rate 1, still totalling −50.
        ' OpeningAmount copies closing only for position-coded accounts, and is zeroed for
        ' performance or OCI rows.
        NonQuery(connection, transaction,
                 "DELETE FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID;" &
                 "IF OBJECT_ID(N'tempdb..#SilaRollG') IS NOT NULL DROP TABLE #SilaRollG;" &
                 "IF OBJECT_ID(N'tempdb..#SilaRollR') IS NOT NULL DROP TABLE #SilaRollR;" & ResolvedAccountMapCte() &
                 " SELECT q.TreeID,ISNULL(q.TreeCostID,0) TreeCostID,ISNULL(q.CurrID,0) CurrID,CAST(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS decimal(28,3)) L,CAST(SUM(ISNULL(q.Currma,0)-ISNULL(q.Currda,0)) AS decimal(28,3)) C,MIN(CASE WHEN ISNULL(q.CurrSarf,0)<=0 THEN 1 ELSE q.CurrSarf END) MinR,MAX(CASE WHEN ISNULL(q.CurrSarf,0)<=0 THEN 1 ELSE q.CurrSarf END) MaxR,MAX(CASE WHEN ISNULL(r.PositionCode,'')<>'' THEN 1 ELSE 0 END) HasPos,MAX(ISNULL(r.PositionCode,'')) PositionCode,MAX(ISNULL(r.PerformanceCode,'')) PerformanceCode,MAX(ISNULL(r.OciCode,'')) OciCode,MAX(ISNULL(r.EquityComponentCode,'')) EquityComponentCode INTO #SilaRollG FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID LEFT JOIN ResolvedMap r ON r.TreeID=q.TreeID WHERE n.DocumentDate<=@ToDate " & ActiveFilter("q", "n") & " AND (ISNULL(n.IsQaidLast,0)<>1 OR n.DocumentDate<@FromDate) GROUP BY q.TreeID,ISNULL(q.TreeCostID,0),ISNULL(q.CurrID,0);" &
                 "DECLARE @MainCurr bigint=(SELECT TOP(1) CurrID FROM #SilaRollG WHERE MinR=1 AND MaxR=1 GROUP BY CurrID ORDER BY SUM(ABS(L)) DESC);" &
                 "IF @MainCurr IS NULL AND OBJECT_ID(N'dbo.TblCurrency',N'U') IS NOT NULL SET @MainCurr=(SELECT TOP(1) CurrID FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1 ORDER BY CASE WHEN CurrSarf=1 THEN 0 ELSE 1 END,CurrID);SET @MainCurr=ISNULL(@MainCurr,0);" &
                 "SELECT g.*,k.Kind,k.AvgRate INTO #SilaRollR FROM #SilaRollG g CROSS APPLY(SELECT CASE WHEN g.MinR=1 AND g.MaxR=1 THEN 1 WHEN ABS(g.C)>=0.0005 AND ABS(g.L)>=0.0005 AND SIGN(g.L)=SIGN(g.C) AND CAST(g.L AS float)/CAST(g.C AS float) BETWEEN CAST(g.MinR AS float)*0.5 AND CAST(g.MaxR AS float)*2.0 THEN 2 ELSE 3 END Kind,CASE WHEN ABS(g.C)>=0.0005 AND ABS(g.L)>=0.0005 AND SIGN(g.L)=SIGN(g.C) THEN CAST(CAST(g.L AS float)/CAST(g.C AS float) AS decimal(28,9)) ELSE g.MaxR END AvgRate) k;" &
                 "INSERT INTO dbo.TblFiscalYearRolloverBalance(RolloverID,TreeID,TreeCostID,CurrID,CurrSarf,ClosingAmount,OpeningAmount,PositionCode,PerformanceCode,OciCode,EquityComponentCode) SELECT @RunID,x.TreeID,x.TreeCostID,x.CurrID,x.Sarf,SUM(x.Amount),SUM(CASE WHEN x.HasPos=1 THEN x.Amount ELSE 0 END),MAX(x.PositionCode),MAX(x.PerformanceCode),MAX(x.OciCode),MAX(x.EquityComponentCode) FROM( SELECT TreeID,TreeCostID,CurrID,CAST(1 AS decimal(28,9)) Sarf,L Amount,HasPos,PositionCode,PerformanceCode,OciCode,EquityComponentCode FROM #SilaRollR WHERE Kind=1 UNION ALL SELECT TreeID,TreeCostID,CurrID,AvgRate,L,HasPos,PositionCode,PerformanceCode,OciCode,EquityComponentCode FROM #SilaRollR WHERE Kind=2 UNION ALL SELECT TreeID,TreeCostID,CurrID,MaxR,CAST(ROUND(C*MaxR,3) AS decimal(28,3)),HasPos,PositionCode,PerformanceCode,OciCode,EquityComponentCode FROM #SilaRollR WHERE Kind=3 AND ABS(C)>=0.0005 UNION ALL SELECT TreeID,TreeCostID,@MainCurr,CAST(1 AS decimal(28,9)),CAST(L-CASE WHEN ABS(C)>=0.0005 THEN ROUND(C*MaxR,3) ELSE 0 END AS decimal(28,3)),HasPos,PositionCode,PerformanceCode,OciCode,EquityComponentCode FROM #SilaRollR WHERE Kind=3) x GROUP BY x.TreeID,x.TreeCostID,x.CurrID,x.Sarf HAVING ABS(SUM(x.Amount))>@Tolerance OR (MAX(x.CurrID)<>@MainCurr AND MAX(x.Sarf)<>1);" &
                 "DROP TABLE #SilaRollR;DROP TABLE #SilaRollG;" &
                 "UPDATE dbo.TblFiscalYearRolloverBalance SET OpeningAmount=0 WHERE RolloverID=@RunID AND (ISNULL(PerformanceCode,'')<>'' OR ISNULL(OciCode,'')<>'');",
                 Parameter("@RunID", SqlDbType.BigInt, runID), Parameter("@FromDate", SqlDbType.[Date], fromDate),
                 Parameter("@ToDate", SqlDbType.[Date], toDate), DecimalParameter("@Tolerance", Tolerance))

        ' Every amount moved below falls back to the retained-earnings account, so a zero ID
        ' aborts the capture and, with it, the caller's transaction.
        Dim retainedTreeID = LoadRetainedEarningsTree(connection, transaction)
        If retainedTreeID = 0 Then Throw New Exception("حساب الأرباح المرحلة غير مضبوط.")
        Dim mainCurrencyID = LoadSnapshotMainCurrency(connection, transaction, runID)

        ' Closing totals of performance-coded rows without an OCI code are grouped per cost
        ' centre. Each total is added to the retained account's opening amount in the main
        ' currency at rate 1.
        Dim performanceRows = Table(connection, transaction,
                                    "SELECT TreeCostID,SUM(ClosingAmount) Amount FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID AND ISNULL(PerformanceCode,'')<>'' AND ISNULL(OciCode,'')='' GROUP BY TreeCostID HAVING ABS(SUM(ClosingAmount))>@Tolerance",
                                    Parameter("@RunID", SqlDbType.BigInt, runID), DecimalParameter("@Tolerance", Tolerance))
        For Each row As DataRow In performanceRows.Rows
            UpsertSnapshotOpeningAmount(connection, transaction, runID, retainedTreeID, ToLong(row("TreeCostID")), mainCurrencyID, 1D, ToDecimal(row("Amount")))
        Next

        ' OCI rows are grouped by OCI code, equity component and cost centre. Each group's closing
        ' total goes to the tree mapped for its equity component.
        Dim equityRows = Table(connection, transaction,
                               "SELECT OciCode,ISNULL(EquityComponentCode,'') EquityComponentCode,TreeCostID,SUM(ClosingAmount) Amount FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID AND ISNULL(OciCode,'')<>'' GROUP BY OciCode,ISNULL(EquityComponentCode,''),TreeCostID HAVING ABS(SUM(ClosingAmount))>@Tolerance",
                               Parameter("@RunID", SqlDbType.BigInt, runID), DecimalParameter("@Tolerance", Tolerance))
        For Each row As DataRow In equityRows.Rows
            Dim targetTreeID = LoadEquityTargetTree(connection, transaction, ToText(row("EquityComponentCode")))
            ' When no tree is mapped for the component, the amount lands in retained earnings like
            ' the performance totals.
            If targetTreeID = 0 Then targetTreeID = retainedTreeID
            UpsertSnapshotOpeningAmount(connection, transaction, runID, targetTreeID, ToLong(row("TreeCostID")), mainCurrencyID, 1D, ToDecimal(row("Amount")))
        Next

        ' If the old year's entries balance, the opening amounts total zero. Any residue beyond
        ' Tolerance is booked negated on retained earnings at cost centre 0 (a sum of 12.5 books
        ' −12.5), and the shared _openingBalancingNote records the gap.
        Dim openingSum = ToDecimal(Scalar(connection, transaction, "SELECT ISNULL(SUM(OpeningAmount),0) FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID", Parameter("@RunID", SqlDbType.BigInt, runID)))
        If Math.Abs(openingSum) > Tolerance Then
            UpsertSnapshotOpeningAmount(connection, transaction, runID, retainedTreeID, 0L, mainCurrencyID, 1D, -openingSum)
            _openingBalancingNote = "قيود السنة القديمة غير متوازنة بفرق " & openingSum.ToString("n3") & "، فحُمّل الفرق على حساب الأرباح المرحلة ليتوازن قيد الافتتاح. راجع ميزان السنة القديمة في الأرشيف."
        End If
    End Sub

    ''' <summary>
    ''' Snapshots the item stock as of toDate for the run, deleting the run's earlier rows first.
    ''' </summary>
    Private Shared Sub CaptureInventorySnapshot(connection As SqlConnection, transaction As SqlTransaction, runID As Long, toDate As Date)
        ' The first insert nets purchased minus issued quantity per item and store from live,
        ' non-waiting invoice lines up to @ToDate. Sheets that stop movements and the listed
        ' document types are excluded, and the store falls back to the header's store, then 0.
        ' Cost is the item's current ItemCost, so 10 in, 4 out at 2.5 gives 6 and 15.000. The
        ' second insert adds, under store 0, items with no snapshot row but a non-zero
        ' ItemMelsavel.
        NonQuery(connection, transaction,
                 "DELETE FROM dbo.TblFiscalYearRolloverInventory WHERE RolloverID=@RunID;" &
                 "INSERT INTO dbo.TblFiscalYearRolloverInventory(RolloverID,ItemID,StoreID,Quantity,UnitCost,TotalCost) SELECT @RunID,h.ItemID,ISNULL(h.StoreID,ISNULL(f.StoreID,0)),SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),MAX(ISNULL(i.ItemCost,0)),ROUND(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))*MAX(ISNULL(i.ItemCost,0)),3) FROM dbo.TblFatoraHaraka h INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType INNER JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType INNER JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE f.DocumentDate<=@ToDate AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18) AND ISNULL(i.Del,0)<>1 GROUP BY h.ItemID,ISNULL(h.StoreID,ISNULL(f.StoreID,0)) HAVING ABS(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)))>@Tolerance;" &
                 "INSERT INTO dbo.TblFiscalYearRolloverInventory(RolloverID,ItemID,StoreID,Quantity,UnitCost,TotalCost) SELECT @RunID,i.ItemID,0,ISNULL(i.ItemMelsavel,0),ISNULL(i.ItemCost,0),ROUND(ISNULL(i.ItemMelsavel,0)*ISNULL(i.ItemCost,0),3) FROM dbo.TblItem i WHERE ISNULL(i.Del,0)<>1 AND ABS(ISNULL(i.ItemMelsavel,0))>@Tolerance AND NOT EXISTS(SELECT 1 FROM dbo.TblFiscalYearRolloverInventory r WHERE r.RolloverID=@RunID AND r.ItemID=i.ItemID)",
                 Parameter("@RunID", SqlDbType.BigInt, runID), Parameter("@ToDate", SqlDbType.[Date], toDate), DecimalParameter("@Tolerance", Tolerance))
    End Sub

    ''' <summary>
    ''' Every item is zeroed first so items missing from the snapshot end at 0. Snapshot quantities
    ''' are then summed across stores, and the per-item unit cost is taken with MAX.
    ''' </summary>
    Private Shared Sub RestoreInventoryBalances(connection As SqlConnection, transaction As SqlTransaction, runID As Long)
        NonQuery(connection, transaction,
                 "UPDATE i SET ItemMelsavel=0 FROM dbo.TblItem i;" &
                 "UPDATE i SET ItemMelsavel=s.Quantity,ItemCost=s.UnitCost FROM dbo.TblItem i INNER JOIN (SELECT ItemID,SUM(Quantity) Quantity,MAX(UnitCost) UnitCost FROM dbo.TblFiscalYearRolloverInventory WHERE RolloverID=@RunID GROUP BY ItemID) s ON i.ItemID=s.ItemID",
                 Parameter("@RunID", SqlDbType.BigInt, runID))
    End Sub

    ''' <summary>
    ''' Needs the first-period numbering table and the lowest non-deleted sheet with DocumentType 6.
    ''' It throws when either is missing. It writes one document per store that has a non-zero
    ''' snapshot quantity.
    ''' </summary>
    Private Shared Sub CreateOpeningInventoryDocuments(connection As SqlConnection, transaction As SqlTransaction, runID As Long, documentDate As Date)
        If Not TableExists(connection, transaction, "TblFatoraFirstNo") Then Throw New Exception("جدول ترقيم مخزون أول المدة غير موجود.")
        Dim sheetID = ToLong(Scalar(connection, transaction, "SELECT TOP(1) SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=6 ORDER BY SheetID"))
        If sheetID = 0 Then Throw New Exception("دفتر مخزون أول المدة غير موجود.")
        Dim rows = Table(connection, transaction,
                         "SELECT DISTINCT StoreID FROM dbo.TblFiscalYearRolloverInventory WHERE RolloverID=@RunID AND ABS(Quantity)>@Tolerance ORDER BY StoreID",
                         Parameter("@RunID", SqlDbType.BigInt, runID), DecimalParameter("@Tolerance", Tolerance))
        For Each row As DataRow In rows.Rows
            Dim storeID = ToLong(row("StoreID"))
            ' A store that already has a live document tagged with this run is skipped, so a rerun
            ' does not post it twice.
            Dim existingInvoiceID = ToLong(Scalar(connection, transaction, "SELECT TOP(1) FatoraID FROM dbo.TblFatora WHERE RolloverID=@RunID AND DocumentType=@SheetID AND ISNULL(StoreID,0)=@StoreID AND ISNULL(Del,0)<>1", Parameter("@RunID", SqlDbType.BigInt, runID), Parameter("@SheetID", SqlDbType.BigInt, sheetID), Parameter("@StoreID", SqlDbType.BigInt, storeID)))
            If existingInvoiceID <> 0 Then Continue For
            ' The identity from the numbering table becomes both the FatoraID and the DocumentNo
            ' of the new document.
            Dim invoiceID = ToLong(Scalar(connection, transaction, "INSERT INTO dbo.TblFatoraFirstNo(SaveUser) VALUES(@UserID);SELECT CAST(SCOPE_IDENTITY() AS bigint);", Parameter("@UserID", SqlDbType.BigInt, CurrentUserID())))
            Dim invoiceTotal = ToDecimal(Scalar(connection, transaction, "SELECT ISNULL(SUM(TotalCost),0) FROM dbo.TblFiscalYearRolloverInventory WHERE RolloverID=@RunID AND StoreID=@StoreID", Parameter("@RunID", SqlDbType.BigInt, runID), Parameter("@StoreID", SqlDbType.BigInt, storeID)))
            ' The header is written at rate 1 with all four totals equal, not waiting, and tagged
            ' with RolloverID so the check above finds it on a rerun.
            NonQuery(connection, transaction,
                     "INSERT INTO dbo.TblFatora(FatoraID,DocumentNo,DocumentType,DocumentDate,StoreID,FatoraNote,FatoraTotal,FatoraAlsafy,CurrFatoraTotal,CurrFatoraAlsafy,CurrSarf,DocumentWait,SaveUser,SaveDate,SaveTime,Del,RolloverID) VALUES(@FatoraID,@DocumentNo,@SheetID,@DocumentDate,@StoreID,@Note,@Total,@Total,@Total,@Total,1,0,@UserID,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0,@RunID)",
                     Parameter("@FatoraID", SqlDbType.BigInt, invoiceID), Parameter("@DocumentNo", SqlDbType.NVarChar, invoiceID.ToString(), 50), Parameter("@SheetID", SqlDbType.BigInt, sheetID),
                     Parameter("@DocumentDate", SqlDbType.[Date], documentDate), Parameter("@StoreID", SqlDbType.BigInt, storeID),
                     Parameter("@Note", SqlDbType.NVarChar, "مخزون أول المدة من الترحيل رقم " & runID.ToString(), 500), DecimalParameter("@Total", invoiceTotal),
                     Parameter("@UserID", SqlDbType.BigInt, CurrentUserID()), Parameter("@RunID", SqlDbType.BigInt, runID))
            ' Each line is written as an inflow: KmiaShra holds the quantity and KmiaPay is 0, so
            ' the same purchase-minus-issue formula reads the quantity back.
            NonQuery(connection, transaction,
                     "INSERT INTO dbo.TblFatoraHaraka(FatoraID,DocumentType,ItemID,FatoraKmia,Kmia,KmiaShra,KmiaPay,Sar,CurrSar,[Sum],ItemCost,StoreID,Note) SELECT @FatoraID,@SheetID,ItemID,Quantity,Quantity,Quantity,0,UnitCost,UnitCost,TotalCost,UnitCost,StoreID,@Note FROM dbo.TblFiscalYearRolloverInventory WHERE RolloverID=@RunID AND StoreID=@StoreID AND ABS(Quantity)>@Tolerance",
                     Parameter("@FatoraID", SqlDbType.BigInt, invoiceID), Parameter("@SheetID", SqlDbType.BigInt, sheetID),
                     Parameter("@RunID", SqlDbType.BigInt, runID), Parameter("@StoreID", SqlDbType.BigInt, storeID),
                     Parameter("@Note", SqlDbType.NVarChar, "رصيد افتتاحي مرحل", 200), DecimalParameter("@Tolerance", Tolerance))
        Next
    End Sub

    ''' <summary>
    ''' Each table is touched only if it exists. Only non-deleted rows have their journal and
    ''' invoice references set to 0.
    ''' </summary>
    Private Shared Sub RelinkCarriedFixedAssetDetails(connection As SqlConnection, transaction As SqlTransaction)
        If TableExists(connection, transaction, "TblFixedAssetMovement") Then NonQuery(connection, transaction, "UPDATE dbo.TblFixedAssetMovement SET QaidID=0,QaidDocumentType=0,QaidDocumentID=0,FatoraID=0,DocumentType=0 WHERE ISNULL(Del,0)<>1")
        If TableExists(connection, transaction, "TblFixedAssetDepRun") Then NonQuery(connection, transaction, "UPDATE dbo.TblFixedAssetDepRun SET QaidID=0,QaidDocumentType=0,QaidDocumentID=0 WHERE ISNULL(Del,0)<>1")
        If TableExists(connection, transaction, "TblFixedAssetDepLine") Then NonQuery(connection, transaction, "UPDATE dbo.TblFixedAssetDepLine SET QaidID=0,QaidDocumentType=0,QaidDocumentID=0 WHERE ISNULL(Del,0)<>1")
    End Sub

    Private Shared Sub VerifyOpeningSnapshot(connection As SqlConnection, transaction As SqlTransaction, runID As Long, openingQaidID As Long)
        ' For each account, cost centre and currency in the snapshot, compares the opening total
        ' with the net of that group's lines in the opening entry. Groups absent from the entry
        ' compare against 0. Absolute gaps are summed, so 100 vs 99.5 plus 0 vs −0.4 gives 0.9.
        ' Entry lines for groups outside the snapshot are not counted.
        Dim difference = ToDecimal(Scalar(connection, transaction,
                                         "SELECT ISNULL(SUM(ABS(ISNULL(s.OpeningAmount,0)-ISNULL(q.Amount,0))),0) FROM (SELECT TreeID,TreeCostID,CurrID,SUM(OpeningAmount) OpeningAmount FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID GROUP BY TreeID,TreeCostID,CurrID) s OUTER APPLY (SELECT SUM(ISNULL(x.ma,0)-ISNULL(x.da,0)) Amount FROM dbo.TblQaid x WHERE x.QaidID=@QaidID AND x.TreeID=s.TreeID AND ISNULL(x.TreeCostID,0)=s.TreeCostID AND ISNULL(x.CurrID,0)=s.CurrID) q",
                                         Parameter("@QaidID", SqlDbType.BigInt, openingQaidID), Parameter("@RunID", SqlDbType.BigInt, runID)))
        If Math.Abs(difference) > Tolerance Then Throw New Exception("فشل تحقق مطابقة القيد الافتتاحي. الفرق " & difference.ToString("n3"))
        ' The run is marked Verified only after the check passes. A failure throws before the
        ' status changes.
        UpdateRunStatus(connection, transaction, runID, SilaFiscalYearClosingRunStatus.Verified)
    End Sub

    Private Shared Sub PurgeExplicitMovementTables(connection As SqlConnection, transaction As SqlTransaction, Optional archiveDatabase As String = Nothing)
        ' The earlier value is read first so the finally block can put back exactly what the
        ' session had before the purge.
        Dim previousWriterContext = Scalar(connection, transaction, "SELECT SESSION_CONTEXT(N'SilaFiscalPurgeWriter')")
        NonQuery(connection, transaction, "EXEC sys.sp_set_session_context @key=N'SilaFiscalPurgeWriter',@value=1")

        Dim previousContext = Scalar(connection, transaction, "SELECT CONTEXT_INFO()")
        ' CONTEXT_INFO is session-wide, so its previous value is likewise saved and put back
        ' afterwards.
        NonQuery(connection, transaction, "SET CONTEXT_INFO 0x53494C415F494E564F4943455F504F5354")
        ' The Finally sits inside the Using, so both markers are restored before the batch-writer
        ' scope is disposed.
        Using SilaManufacturingBatchService.EnterBatchWriter(connection, transaction)
            Try
                PurgeExplicitMovementTablesWithinWriter(connection, transaction, archiveDatabase)
            Finally
                Try
                    If previousContext Is Nothing OrElse previousContext Is DBNull.Value Then
                        ' No earlier value existed, so CONTEXT_INFO is cleared instead of being
                        ' restored.
                        NonQuery(connection, transaction, "SET CONTEXT_INFO 0x")
                    Else
                        ' The saved bytes go through a declared varbinary(128) variable, which SET
                        ' CONTEXT_INFO accepts.
                        NonQuery(connection, transaction, "DECLARE @c varbinary(128)=@value; SET CONTEXT_INFO @c", Parameter("@value", SqlDbType.VarBinary, previousContext, 128))
                    End If
                Catch
                End Try
                If previousWriterContext Is Nothing OrElse previousWriterContext Is DBNull.Value Then
                    ' Passing NULL resets the key so later statements in the session no longer see
                    ' the marker.
                    NonQuery(connection, transaction, "EXEC sys.sp_set_session_context @key=N'SilaFiscalPurgeWriter',@value=NULL")
                Else
                    ' A Variant parameter keeps the earlier value's original SQL type when it is
                    ' written back.
                    NonQuery(connection, transaction, "EXEC sys.sp_set_session_context @key=N'SilaFiscalPurgeWriter',@value=@value", Parameter("@value", SqlDbType.Variant, previousWriterContext))
                End If
            End Try
        End Using
    End Sub

End Class
