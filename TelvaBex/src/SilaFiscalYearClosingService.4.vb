' Opening balances for a new fiscal year are rebuilt from a per-account snapshot stored in
' TblFiscalYearRolloverBalance under a rollover run ID. ApplySelectedOpening uses the opening mode
' to choose the steps: write the snapshot onto account cards only, or first post an opening
' journal through CreateOpeningJournalFromSnapshot, CreateJournal and InsertJournalLines, and in
' one mode also carry inventory over. RealignLastRollover recomputes the snapshot inside the
' archive database of the latest completed rollover. In one serializable master transaction it
' then replaces the stored snapshot, rewrites the lines of the existing opening journal in place
' and reapplies the card balances. The private helpers all take the caller's connection and
' transaction, so their writes share that transaction.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFiscalYearClosingService

    ''' <summary>
    ''' Returns SQL condition text, not a result. The text refers to an alias v with TreeID and
    ''' TreeID_1 columns and is meant to be embedded in a query. The latest TblProgSetting TreeType
    ''' picks one of three branches.
    ''' </summary>
    Private Shared Function BuildLegacyCarryPredicate(connection As SqlConnection, transaction As SqlTransaction) As String
        ' A null TreeType becomes 0 and falls through to the leaf-account branch at the end.
        Dim treeType As Long = ToLong(Scalar(connection, transaction, "SELECT TOP(1) ISNULL(TreeType,0) FROM dbo.TblProgSetting ORDER BY IDNumber DESC"))
        Dim staticRows As DataTable = Table(connection, transaction, "SELECT TOP(1) ISNULL(TreeID_Customer,0) TreeID_Customer,ISNULL(TreeID_Supplier,0) TreeID_Supplier,ISNULL(TreeID_Employee,0) TreeID_Employee,ISNULL(TreeID_Khazena,0) TreeID_Khazena,ISNULL(TreeID_Bank,0) TreeID_Bank,ISNULL(TreeID_Mandob,0) TreeID_Mandob,ISNULL(TreeID_MakhzonFirst,0) TreeID_MakhzonFirst,ISNULL(TreeID_Alrebah,0) TreeID_Alrebah FROM dbo.TblTreeStatic ORDER BY IDNumber DESC")
        Dim groupTreeIDs As New List(Of Long)()
        Dim rootTreeIDs As New List(Of Long)()
        ' If TblTreeStatic has no rows, both lists stay empty. TreeType 1 then drops to the leaf
        ' branch, and no extra roots are added.
        If staticRows.Rows.Count > 0 Then
            For Each columnName As String In New String() {"TreeID_Customer", "TreeID_Supplier", "TreeID_Employee", "TreeID_Khazena", "TreeID_Bank", "TreeID_Mandob"}
                Dim treeID As Long = ToLong(staticRows.Rows(0)(columnName))
                ' Zero means the setting is unset and is skipped. Repeated IDs are added once, so
                ' each appears only once in the IN list.
                If treeID <> 0 AndAlso Not groupTreeIDs.Contains(treeID) Then groupTreeIDs.Add(treeID)
            Next
            For Each columnName As String In New String() {"TreeID_MakhzonFirst", "TreeID_Alrebah"}
                Dim rootTreeID As Long = ToLong(staticRows.Rows(0)(columnName))
                If rootTreeID <> 0 AndAlso Not rootTreeIDs.Contains(rootTreeID) Then rootTreeIDs.Add(rootTreeID)
            Next
        End If
        ' The extra roots are ORed onto whichever branch is returned. Example: MakhzonFirst 40 and
        ' Alrebah 0 give " OR v.TreeID IN (40)".
        Dim extraRoots As String = If(rootTreeIDs.Count = 0, "", " OR v.TreeID IN (" & String.Join(",", rootTreeIDs) & ")")
        ' Example: TreeType 1 with group IDs 3, 3 and 7 returns "v.TreeID_1 IN (3,7)". TreeType 1
        ' with no nonzero group IDs uses the final branch instead.
        If treeType = 1 AndAlso groupTreeIDs.Count > 0 Then
            Return "v.TreeID_1 IN (" & String.Join(",", groupTreeIDs) & ")" & extraRoots
        ElseIf treeType = 2 Then
            ' For TreeType 2, the condition matches top-level accounts (parent null or 0) whose
            ' trimmed TreeNum starts with 1, 2 or 5.
            Return "v.TreeID_1 IN (SELECT TreeID FROM dbo.TblTree WHERE ISNULL(TreeParentID,0)=0 AND LEFT(LTRIM(RTRIM(CONVERT(nvarchar(max),TreeNum))),1) IN (N'1',N'2',N'5'))" & extraRoots
        Else
            ' For any other TreeType, the condition keeps only accounts that no other account
            ' names as parent, i.e. leaf accounts.
            Return "NOT EXISTS(SELECT 1 FROM dbo.TblTree child WHERE child.TreeParentID=v.TreeID)" & extraRoots
        End If
    End Function

    ''' <summary>
    ''' Returns the opening journal's QaidID, or 0 in LegacyCardBalances mode, which posts no
    ''' journal. In the journal modes the journal is built from the snapshot before the cards are
    ''' overwritten. An unrecognised mode throws and leaves the caller's transaction to roll back.
    ''' </summary>
    Private Shared Function ApplySelectedOpening(connection As SqlConnection, transaction As SqlTransaction, runID As Long, openingMode As SilaFiscalYearOpeningMode, documentDate As Date) As Long
        Dim qaidID As Long = 0
        Select Case openingMode
            Case SilaFiscalYearOpeningMode.LegacyCardBalances
                ApplyOpeningBalancesToCards(connection, transaction, runID)
                ' Every item's ItemMelsavel is zeroed in the two modes that do not carry inventory
                ' over. OpeningJournalAndInventory restores inventory balances instead.
                NonQuery(connection, transaction, "UPDATE dbo.TblItem SET ItemMelsavel=0")
            Case SilaFiscalYearOpeningMode.OpeningJournalOnly
                qaidID = CreateOpeningJournalFromSnapshot(connection, transaction, runID, documentDate)
                ApplyOpeningBalancesToCards(connection, transaction, runID)
                NonQuery(connection, transaction, "UPDATE dbo.TblItem SET ItemMelsavel=0")
            Case SilaFiscalYearOpeningMode.OpeningJournalAndInventory
                qaidID = CreateOpeningJournalFromSnapshot(connection, transaction, runID, documentDate)
                ApplyOpeningBalancesToCards(connection, transaction, runID)
                CreateOpeningInventoryDocuments(connection, transaction, runID, documentDate)
                RestoreInventoryBalances(connection, transaction, runID)
            Case Else
                Throw New Exception("لم يُحدد أسلوب إثبات الأرصدة الافتتاحية.")
        End Select
        Return qaidID
    End Function

    ''' <summary>
    ''' All cards are zeroed first, so accounts missing from the snapshot open at zero. Positive
    ''' amounts go to MelsavelFirstMa. Negative amounts stay negative in MelsavelFirstDa.
    ''' </summary>
    Private Shared Sub ApplyOpeningBalancesToCards(connection As SqlConnection, transaction As SqlTransaction, runID As Long)
        ' After the card update, TblTreeMelsavel is emptied entirely and rebuilt per account,
        ' currency and cost center. The currency amount is OpeningAmount divided by CurrSarf, with
        ' a zero rate treated as 1; for example 750 at rate 3.75 gives 200. AvgCurrSarf takes the
        ' largest rate in each group.
        NonQuery(connection, transaction, "UPDATE dbo.TblTree SET TreeMelsavel=0,MelsavelFirstMa=0,MelsavelFirstDa=0;" &
            "UPDATE t SET TreeMelsavel=s.Amount,MelsavelFirstMa=CASE WHEN s.Amount>0 THEN s.Amount ELSE 0 END,MelsavelFirstDa=CASE WHEN s.Amount<0 THEN s.Amount ELSE 0 END " &
            "FROM dbo.TblTree t INNER JOIN(SELECT TreeID,SUM(OpeningAmount) Amount FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID GROUP BY TreeID) s ON s.TreeID=t.TreeID;" &
            "DELETE FROM dbo.TblTreeMelsavel;" &
            "INSERT INTO dbo.TblTreeMelsavel(TreeID,CurrID,TreeCostID,TreeCurrMelsavel,AvgCurrSarf) " &
            "SELECT TreeID,CurrID,TreeCostID,SUM(OpeningAmount/CASE WHEN CurrSarf=0 THEN 1 ELSE CurrSarf END),MAX(CurrSarf) " &
            "FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID GROUP BY TreeID,CurrID,TreeCostID;",
            Parameter("@RunID", SqlDbType.BigInt, runID, 0))
    End Sub

    Private Shared Function CreateOpeningJournalFromSnapshot(connection As SqlConnection, transaction As SqlTransaction, runID As Long, documentDate As Date) As Long
        ' Repeat calls for one run are harmless. If a non-deleted IsQaidFirst journal already
        ' carries this RolloverID, its ID is returned and nothing is posted. The lowest such
        ' QaidID wins.
        Dim existingQaidID As Long = ToLong(Scalar(connection, transaction, "SELECT TOP(1) QaidID FROM dbo.TblQaidNo WHERE RolloverID=@RunID AND ISNULL(IsQaidFirst,0)=1 AND ISNULL(Del,0)<>1 ORDER BY QaidID", Parameter("@RunID", SqlDbType.BigInt, runID, 0)))
        If existingQaidID <> 0 Then
            Return existingQaidID
        End If
        ' Rows with an absolute amount of 0.0005 or less are dropped. The ORDER BY keeps journal
        ' lines in a stable account, cost center and currency order.
        Dim lines As DataTable = Table(connection, transaction, "SELECT TreeID,TreeCostID,CurrID,CurrSarf,OpeningAmount Amount FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID AND ABS(OpeningAmount)>@Tolerance ORDER BY TreeID,TreeCostID,CurrID", Parameter("@RunID", SqlDbType.BigInt, runID, 0), DecimalParameter("@Tolerance", 0.0005D))
        If lines.Rows.Count = 0 Then Throw New Exception("لقطة الأرصدة الافتتاحية فارغة.")
        Dim sum As Decimal = lines.AsEnumerable().Sum(Function(row) ToDecimal(row("Amount")))
        ' The signed amounts must net to within 0.0005 of zero. Example: +1000.000 and -999.999
        ' net to 0.001, so this throws and shows the difference to three decimals.
        If Math.Abs(sum) > 0.0005D Then Throw New Exception("لقطة الأرصدة الافتتاحية غير متوازنة. الفرق " & sum.ToString("n3"))
        ' The journal is flagged first and not last and tagged with runID, which is what the
        ' lookup above searches for.
        Return CreateJournal(connection, transaction, documentDate, "قيد افتتاح السنة من عملية الترحيل رقم " & runID.ToString(), True, False, runID, lines, "Amount")
    End Function

    ''' <summary>
    ''' Posts a complete journal and returns its new QaidID. It uses the first active sheet of
    ''' DocumentType 11, inserts a TblQaidMalyNo row to obtain a DocumentID, numbers the journal
    ''' within the sheet, inserts the TblQaidNo header and then the lines. With no active sheet it
    ''' throws before writing anything.
    ''' </summary>
    Private Shared Function CreateJournal(connection As SqlConnection, transaction As SqlTransaction, documentDate As Date, note As String, isFirst As Boolean, isLast As Boolean, runID As Long, lines As DataTable, amountColumn As String) As Long
        Dim sheet As DataTable = Table(connection, transaction, "SELECT TOP(1) SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=11 ORDER BY SheetID")
        If sheet.Rows.Count = 0 Then Throw New Exception("لا يوجد دفتر قيد مالي فعال.")
        Dim sheetID As Long = ToLong(sheet.Rows(0)("SheetID"))
        Dim documentID As Long = ToLong(Scalar(connection, transaction, "INSERT INTO dbo.TblQaidMalyNo(SaveUser) VALUES(@UserID); SELECT CAST(SCOPE_IDENTITY() AS bigint);", Parameter("@UserID", SqlDbType.BigInt, CurrentUserID(), 0)))
        ' The next number is the largest purely numeric DocumentNo in this sheet plus one, and
        ' non-numeric numbers count as 0. Example: "12", "A7" and "9" give "13"; a sheet with no
        ' journals gives "1". TblQaidNo.DocumentType holds the sheet ID here, matching the header
        ' insert below.
        Dim documentNo As String = ToText(Scalar(connection, transaction, "SELECT CONVERT(nvarchar(50),ISNULL(MAX(CASE WHEN ISNUMERIC(DocumentNo)=1 AND DocumentNo NOT LIKE N'%[^0-9]%' THEN CONVERT(bigint,DocumentNo) ELSE 0 END),0)+1) FROM dbo.TblQaidNo WHERE DocumentType=@SheetID", Parameter("@SheetID", SqlDbType.BigInt, sheetID, 0)))
        ' SaveDate and SaveTime come from the server clock. The stored RolloverID lets
        ' CreateOpeningJournalFromSnapshot find this journal again.
        Dim qaidID As Long = ToLong(Scalar(connection, transaction, "INSERT INTO dbo.TblQaidNo(DocumentNo,DocumentType,DocumentID,DocumentDate,QaidNote,DocumentWait,SaveUser,SaveDate,SaveTime,Del,QaidDon,IsQaidFirst,IsQaidLast,RolloverID) VALUES(@DocumentNo,@SheetID,@DocumentID,@DocumentDate,@Note,0,@UserID,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0,0,@IsFirst,@IsLast,@RunID);SELECT CAST(SCOPE_IDENTITY() AS bigint);", Parameter("@DocumentNo", SqlDbType.NVarChar, documentNo, 50), Parameter("@SheetID", SqlDbType.BigInt, sheetID, 0), Parameter("@DocumentID", SqlDbType.BigInt, documentID, 0), Parameter("@DocumentDate", SqlDbType.Date, documentDate, 0), Parameter("@Note", SqlDbType.NVarChar, note, 500), Parameter("@UserID", SqlDbType.BigInt, CurrentUserID(), 0), Parameter("@IsFirst", SqlDbType.Bit, isFirst, 0), Parameter("@IsLast", SqlDbType.Bit, isLast, 0), Parameter("@RunID", SqlDbType.BigInt, runID, 0)))
        InsertJournalLines(connection, transaction, qaidID, sheetID, documentID, note, lines, amountColumn)
        Return qaidID
    End Function

    ''' <summary>
    ''' Writes one TblQaid row per line, and the sign decides the side. A positive amount goes to
    ''' ma, and a negative amount goes to da as its absolute value. If the TreeCostID, CurrID or
    ''' CurrSarf columns are absent, they default to 0, 0 and 1.
    ''' </summary>
    Private Shared Sub InsertJournalLines(connection As SqlConnection, transaction As SqlTransaction, qaidID As Long, sheetID As Long, documentID As Long, note As String, lines As DataTable, amountColumn As String)
        For Each row As DataRow In lines.Rows
            Dim amount As Decimal = ToDecimal(row(amountColumn))
            ' Near-zero amounts are skipped even when the caller did not filter them.
            If Math.Abs(amount) <= 0.0005D Then Continue For
            Dim costCenterID As Long = If(lines.Columns.Contains("TreeCostID"), ToLong(row("TreeCostID")), 0)
            Dim currencyID As Long = If(lines.Columns.Contains("CurrID"), ToLong(row("CurrID")), 0)
            Dim currencyRate As Decimal = If(lines.Columns.Contains("CurrSarf"), ToDecimal(row("CurrSarf")), 1D)
            ' A zero rate is treated as 1 so the currency division below cannot fail.
            If currencyRate = 0D Then currencyRate = 1D
            ' Example: amount -750 at rate 3.75 gives ma 0, da 750, Currma 0 and Currda 200.000.
            ' Currency amounts are rounded to three decimals.
            NonQuery(connection, transaction, "INSERT INTO dbo.TblQaid(QaidID,DocumentType,DocumentID,TreeID,TreeCostID,ma,da,Currma,Currda,CurrID,CurrSarf,Note,DocumentWait,Del) VALUES(@QaidID,@SheetID,@DocumentID,@TreeID,@TreeCostID,@Ma,@Da,@CurrMa,@CurrDa,@CurrID,@CurrSarf,@Note,0,0)", Parameter("@QaidID", SqlDbType.BigInt, qaidID, 0), Parameter("@SheetID", SqlDbType.BigInt, sheetID, 0), Parameter("@DocumentID", SqlDbType.BigInt, documentID, 0), Parameter("@TreeID", SqlDbType.BigInt, ToLong(row("TreeID")), 0), Parameter("@TreeCostID", SqlDbType.BigInt, costCenterID, 0), DecimalParameter("@Ma", If(amount > 0D, amount, 0D)), DecimalParameter("@Da", If(amount < 0D, Math.Abs(amount), 0D)), DecimalParameter("@CurrMa", If(amount > 0D, Math.Round(amount / currencyRate, 3), 0D)), DecimalParameter("@CurrDa", If(amount < 0D, Math.Round(Math.Abs(amount) / currencyRate, 3), 0D)), Parameter("@CurrID", SqlDbType.BigInt, currencyID, 0), DecimalParameter("@CurrSarf", currencyRate), Parameter("@Note", SqlDbType.NVarChar, note, 500))
        Next
    End Sub

    ''' <summary>
    ''' Re-derives the latest completed rollover's opening balances from its archive database and
    ''' realigns the master data with them. Every failure, including exceptions, comes back as a
    ''' Fail result rather than a throw. The archive work is discarded, and all master changes
    ''' commit together or not at all.
    ''' </summary>
    Public Shared Function RealignLastRollover(Optional connectionString As String = Nothing) As VelratoFiscalYearClosingResult
        Dim masterConnectionString As String
        Dim runID As Long
        Dim archiveDatabaseName As String
        Dim periodFrom As Date
        Dim periodTo As Date
        Dim openingQaidID As Long
        Dim runParameters As DataTable
        Dim intendedArchiveDatabaseName As String
        Dim archiveNameNote As String
        Dim accountSnapshot As DataTable
        Dim balancingNote As String
        Dim snapshotDifference As Decimal
        Dim openingLineCount As Integer
        Dim emptyBookCount As Integer
        Try
            ' A blank or missing connection string is resolved through
            ' VelratoFinancialStatementsSchemaService.
            masterConnectionString = If(String.IsNullOrWhiteSpace(connectionString), VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing), connectionString)
            Using connection As New SqlClient.SqlConnection(masterConnectionString)
                connection.Open()
                ' If the rollover table does not exist, the query returns zero rows, so the next
                ' line fails cleanly instead of erroring. Otherwise only runs with StatusCode 7,
                ' ModeCode 1 and a nonblank archive name qualify, newest RolloverID first.
                runParameters = Table(connection, Nothing, "IF OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NULL SELECT TOP(0) 0 RolloverID ELSE SELECT TOP(1) RolloverID,ArchiveDatabaseName,PeriodFromDate,PeriodToDate,ISNULL(OpeningQaidID,0) OpeningQaidID FROM dbo.TblFiscalYearRollover WHERE StatusCode=@Completed AND ModeCode=@Mode AND ISNULL(ArchiveDatabaseName,N'')<>N'' ORDER BY RolloverID DESC", Parameter("@Completed", SqlDbType.Int, 7, 0), Parameter("@Mode", SqlDbType.Int, 1, 0))
            End Using
            If runParameters.Rows.Count = 0 Then Return VelratoFiscalYearClosingResult.Fail("لا يوجد ترحيل سابق بقاعدة مستقلة في هذه الشركة.", 0L)
            runID = ToLong(runParameters.Rows(0)("RolloverID"))
            archiveDatabaseName = ToText(runParameters.Rows(0)("ArchiveDatabaseName"))
            periodFrom = Convert.ToDateTime(runParameters.Rows(0)("PeriodFromDate")).Date
            periodTo = Convert.ToDateTime(runParameters.Rows(0)("PeriodToDate")).Date
            openingQaidID = ToLong(runParameters.Rows(0)("OpeningQaidID"))
            If Not DatabaseExists(masterConnectionString, archiveDatabaseName) Then Return VelratoFiscalYearClosingResult.Fail("قاعدة أرشيف السنة غير موجودة على هذا الخادم: " & archiveDatabaseName, runID)
            ' The name returned here replaces the stored one for every later step. When it
            ' differs, the change is reported in the success message.
            intendedArchiveDatabaseName = RestoreIntendedArchiveName(masterConnectionString, archiveDatabaseName)
            archiveNameNote = If(String.Equals(intendedArchiveDatabaseName, archiveDatabaseName, StringComparison.OrdinalIgnoreCase), "", "صار اسم قاعدة الأرشيف " & intendedArchiveDatabaseName & " بدل " & archiveDatabaseName & ".")
            archiveDatabaseName = intendedArchiveDatabaseName
            SetDatabaseUpdateability(masterConnectionString, archiveDatabaseName, False)
            Using archiveConnection As New SqlClient.SqlConnection(BuildDatabaseConnectionString(masterConnectionString, archiveDatabaseName, False))
                archiveConnection.Open()
                ' The snapshot is computed inside the archive under a transaction that is always
                ' rolled back. Rows are read into accountSnapshot before the rollback, so only
                ' that in-memory copy survives.
                Using verificationTransaction As SqlClient.SqlTransaction = archiveConnection.BeginTransaction()
                    ' The shared note field is cleared first so that a note left by an earlier
                    ' call cannot appear in this result.
                    _openingBalancingNote = Nothing
                    CaptureAccountSnapshot(archiveConnection, verificationTransaction, runID, periodFrom, periodTo)
                    balancingNote = _openingBalancingNote
                    accountSnapshot = Table(archiveConnection, verificationTransaction, "SELECT TreeID,TreeCostID,CurrID,CurrSarf,ClosingAmount,OpeningAmount,PositionCode,PerformanceCode,OciCode,EquityComponentCode FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID", Parameter("@RunID", SqlDbType.BigInt, runID, 0))
                    verificationTransaction.Rollback()
                End Using
            End Using
            snapshotDifference = accountSnapshot.AsEnumerable().Sum(Function(row) ToDecimal(row("OpeningAmount")))
            ' Balance is checked before the master database is opened for writing, so an
            ' unbalanced snapshot changes nothing.
            If Math.Abs(snapshotDifference) > Tolerance Then Return VelratoFiscalYearClosingResult.Fail("أرصدة الافتتاح المحسوبة من الأرشيف غير متوازنة بفرق " & snapshotDifference.ToString("n3") & "؛ لم يتغير شيء.", runID)
            Using masterConnection As New SqlClient.SqlConnection(masterConnectionString)
                masterConnection.Open()
                ' Everything up to Commit runs in one serializable transaction. Any exception
                ' disposes it uncommitted and is reported by the Catch below.
                Using transaction As SqlClient.SqlTransaction = masterConnection.BeginTransaction(IsolationLevel.Serializable)
                    ' The run's stored snapshot is replaced wholesale rather than merged, so rows
                    ' that vanished from the archive calculation disappear too.
                    NonQuery(masterConnection, transaction, "DELETE FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID", Parameter("@RunID", SqlDbType.BigInt, runID, 0))
                    For Each row As DataRow In accountSnapshot.Rows
                        NonQuery(masterConnection, transaction, "INSERT INTO dbo.TblFiscalYearRolloverBalance(RolloverID,TreeID,TreeCostID,CurrID,CurrSarf,ClosingAmount,OpeningAmount,PositionCode,PerformanceCode,OciCode,EquityComponentCode) VALUES(@RunID,@TreeID,@CostID,@CurrID,@Sarf,@Closing,@Opening,@Pos,@Perf,@Oci,@Equity)", Parameter("@RunID", SqlDbType.BigInt, runID, 0), Parameter("@TreeID", SqlDbType.BigInt, ToLong(row("TreeID")), 0), Parameter("@CostID", SqlDbType.BigInt, ToLong(row("TreeCostID")), 0), Parameter("@CurrID", SqlDbType.BigInt, ToLong(row("CurrID")), 0), DecimalParameter("@Sarf", ToDecimal(row("CurrSarf"))), DecimalParameter("@Closing", ToDecimal(row("ClosingAmount"))), DecimalParameter("@Opening", ToDecimal(row("OpeningAmount"))), Parameter("@Pos", SqlDbType.VarChar, ToText(row("PositionCode")), 50), Parameter("@Perf", SqlDbType.VarChar, ToText(row("PerformanceCode")), 50), Parameter("@Oci", SqlDbType.VarChar, ToText(row("OciCode")), 50), Parameter("@Equity", SqlDbType.VarChar, ToText(row("EquityComponentCode")), 50))
                    Next
                    ' The journal is rewritten only when the run recorded one and its header still
                    ' exists. The header keeps its QaidID, DocumentType, DocumentID and note, and
                    ' only the lines are replaced.
                    If openingQaidID <> 0 Then
                        Dim oldOpening As DataTable = Table(masterConnection, transaction, "SELECT TOP(1) n.DocumentType,n.DocumentID,ISNULL(n.QaidNote,N'') QaidNote FROM dbo.TblQaidNo n WHERE n.QaidID=@QaidID", Parameter("@QaidID", SqlDbType.BigInt, openingQaidID, 0))
                        If oldOpening.Rows.Count <> 0 Then
                            Dim newOpeningLines As DataTable = Table(masterConnection, transaction, "SELECT TreeID,TreeCostID,CurrID,CurrSarf,OpeningAmount Amount FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID AND ABS(OpeningAmount)>@Tolerance ORDER BY TreeID,TreeCostID,CurrID", Parameter("@RunID", SqlDbType.BigInt, runID, 0), DecimalParameter("@Tolerance", Tolerance))
                            ' The session's CONTEXT_INFO is saved as hex text. A fixed binary
                            ' marker is set for the line delete and insert, and the Finally block
                            ' restores the old value. An empty or "0x" saved value is restored as
                            ' empty.
                            Dim savedContext As String = ToText(Scalar(masterConnection, transaction, "SELECT CONVERT(varchar(260),ISNULL(CONTEXT_INFO(),0x),1)"))
                            NonQuery(masterConnection, transaction, "SET CONTEXT_INFO 0x53494C415F494E564F4943455F504F5354")
                            Try
                                NonQuery(masterConnection, transaction, "DELETE FROM dbo.TblQaid WHERE QaidID=@QaidID", Parameter("@QaidID", SqlDbType.BigInt, openingQaidID, 0))
                                InsertJournalLines(masterConnection, transaction, openingQaidID, ToLong(oldOpening.Rows(0)("DocumentType")), ToLong(oldOpening.Rows(0)("DocumentID")), ToText(oldOpening.Rows(0)("QaidNote")), newOpeningLines, "Amount")
                            Finally
                                NonQuery(masterConnection, transaction, If(String.IsNullOrWhiteSpace(savedContext) OrElse savedContext = "0x", "SET CONTEXT_INFO 0x", "DECLARE @c varbinary(128)=" & savedContext & "; SET CONTEXT_INFO @c"))
                            End Try
                            ' Counts the lines written, which the message reports; it stays 0 when
                            ' no journal was rewritten.
                            openingLineCount = newOpeningLines.Rows.Count
                        End If
                    End If
                    ' Cards and TblTreeMelsavel are rebuilt from the snapshot that was just
                    ' stored, inside the same transaction.
                    ApplyOpeningBalancesToCards(masterConnection, transaction, runID)
                    ' The count is used only to decide whether the message mentions books
                    ' restarting their numbering.
                    emptyBookCount = ResetEmptyBookNumbering(masterConnection, transaction)
                    transaction.Commit()
                End Using
            End Using
            SqlConnection.ClearAllPools()
            ' Each optional message part is added only when its count is nonzero or its note is
            ' nonblank.
            Return New VelratoFiscalYearClosingResult() With {.Success = True, .RunID = runID, .Status = SilaFiscalYearClosingRunStatus.Completed, .OpeningQaidID = openingQaidID, .ArchiveDatabaseName = archiveDatabaseName, .Message = "طابقت أرصدة الافتتاح أرصدة نهاية السنة في الأرشيف (بالعملة المحلية وبكل عملة)." & If(openingLineCount = 0, "", Environment.NewLine & "أعيد بناء قيد الافتتاح: " & openingLineCount.ToString("n0") & " سطرًا.") & If(archiveNameNote = "", "", Environment.NewLine & archiveNameNote) & If(emptyBookCount = 0, "", Environment.NewLine & "الدفاتر التي لم يُكتب فيها مستند بعد تبدأ ترقيمها من 1.") & If(String.IsNullOrWhiteSpace(balancingNote), "", Environment.NewLine & balancingNote) & Environment.NewLine & "مستندات السنة الجديدة لم تتغير."}
        Catch ex As Exception
            ' The run ID is reported as 0 here even when it was already read.
            Return VelratoFiscalYearClosingResult.Fail("تعذرت مطابقة الافتتاح، ولم يتغير شيء: " & ex.Message, 0L)
        End Try
    End Function

End Class
