' Builds the inventory-valuation preview for a manufacturing document, checks a preview token
' against the current data, and applies the planned values. Preview opens its own serializable
' transaction and takes the invoice posting lock. It then takes either the effective-movement
' withdrawal path or the normal decision path, and commits. CaptureSourceSnapshot turns the
' current permission identity, the ledger rows and related manufacturing, cost and journal tables
' into one SHA-256 hex string. ValidatePreview recomputes that string and rejects a token that no
' longer matches. Apply runs inside the caller's transaction, redoes the decision preview and
' refuses to write while blockers or unconfirmed locked journal plans remain.
Imports System.Data.SqlClient
Imports System.IO

Partial Public NotInheritable Class SilaInventoryValuationReplayService
    ''' <summary>
    ''' Appended to a snapshot token to carry consent to rewrite locked journals; ValidatePreview
    ''' strips it before comparing, so the hash part must come first.
    ''' </summary>
    Public Const LockedJournalRewriteSuffix As String = "|VelratoLockedJournalRewrite"
    ''' <summary>
    ''' Compared case-insensitively with "Scoped"; any other value makes CaptureSourceSnapshot hash
    ''' whole tables and skip the temp document table. Being shared and writable, it applies to
    ''' every caller in the process.
    ''' </summary>
    Private Shared ScopeMode As String = "Scoped"
    Private Shared ReadOnly KeptJournalsByTransaction As New System.Runtime.CompilerServices.ConditionalWeakTable(Of SqlTransaction, HashSet(Of String))()
    Private Shared ReadOnly LedgerMovementColumns() As String = {
        "IDNumber", "FatoraID", "DocumentType", "ItemID", "StoreID", "KmiaShra", "KmiaPay", "Kmia",
        "ItemCost", "InventoryCostTotal", "IsEntajRow", "ExpenseAllocated", "CostBeforeExpenses",
        "CurrSarf", "CurrSar", "Sar", "Sum", "UnitKmia", "HideRow", "SlahiaDate", "JardCalcVersion",
        "JardSourceLineID", "KmiaJard", "JardRawCountKmia", "WasteOfIDNumber"}
    Private Shared ReadOnly TempTableCreate As String = "CREATE TABLE "
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The transaction is Serializable and the link count uses HOLDLOCK, so rows read here stay
    ''' locked until commit. Any exception leaves the Using block without Commit, and disposing the
    ''' uncommitted transaction rolls everything back.
    ''' </summary>
    Public Shared Function Preview(connectionString As String, invoice As Long, sheet As Long, proposedApproved As Boolean, costAsLastPurchase As Boolean) As VelratoInventoryValuationPreview
        VelratoValuationProgress.BeginStage("جارٍ حساب أثر التصنيع على الحركات اللاحقة…", 0)
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
                ' The effective path applies only to a non-approved proposal whose document
                ' already has accepted effective links. Exists short-circuits first, so the count
                ' query never runs against a missing table.
                Dim effective = Not proposedApproved AndAlso Exists(con, tx, "TblInventoryEffectiveMovementLink") AndAlso
                    Convert.ToInt64(Query(con, tx, "SELECT COUNT_BIG(*) FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1", "@id", invoice, "@sheet", sheet).Rows(0).Item(0)) > 0
                Dim result = If(effective,
                                 PreviewEffectiveWithin(con, tx, invoice, sheet, False, costAsLastPurchase, False),
                                 PreviewDecisionWithin(con, tx, invoice, sheet, proposedApproved, costAsLastPurchase))
                If effective Then
                    SilaInvoiceDocumentPostingService.AuthorizeEffectiveWithdrawalPreviewWithin(con, tx, invoice, sheet, result)
                    ' The withdrawal must be fully calculated with no review issues and no
                    ' negative balances. Otherwise the throw abandons the transaction before
                    ' Commit.
                    If Not result.EffectiveCalculationComplete OrElse result.ReviewIssues.Count <> 0 OrElse result.NegativeBalances.Rows.Count <> 0 Then Throw New InvalidOperationException("سحب الأثر غير مكتمل؛ بقيت المسودة وآثارها محفوظة للمراجعة.")
                    ' On the effective path the returned preview carries no per-row, journal or
                    ' allocation change tables, only the result and a fresh snapshot.
                    result.Changes = New DataTable()
                    result.JournalChanges = New DataTable()
                    result.AllocationChanges = New DataTable()
                    ' Taken after the authorization call in the same transaction, so the token
                    ' reflects the state that call left behind.
                    result.Snapshot = CaptureSourceSnapshot(con, tx, invoice, sheet)
                End If
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    Public Shared Function CaptureSourceSnapshot(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As String
        ' Scoped mode limits most tables to documents seen in the ledger read; unscoped mode
        ' hashes every row of each table.
        Dim scoped = String.Equals(ScopeMode, "Scoped", StringComparison.OrdinalIgnoreCase)
        Dim snapshotDocuments As New HashSet(Of String)(StringComparer.Ordinal)
        Using sha = System.Security.Cryptography.SHA256.Create()
            ' The permission identity is hashed first, so the same data viewed under another
            ' identity yields a different token.
            HashText(sha, TelvaBex.VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() & Environment.NewLine)
            ' ReadLedgerSql supplies the ledger query, which must return FatoraID and SheetID
            ' columns. Its row order is hashed as returned.
            Using cmd = Command(con, tx, ReadLedgerSql(con, tx, invoice, sheet), New Object() {"@invoice", invoice, "@sheet", sheet}), reader = cmd.ExecuteReader()
                Dim fatoraOrdinal = reader.GetOrdinal("FatoraID")
                Dim sheetOrdinal = reader.GetOrdinal("SheetID")
                While reader.Read()
                    ' Keys are "sheet:fatora" in invariant digits, e.g. sheet 7 and invoice 1500
                    ' give "7:1500"; the HashSet drops repeats.
                    If scoped Then snapshotDocuments.Add(Convert.ToInt64(reader.GetValue(sheetOrdinal), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture) & ":" & Convert.ToInt64(reader.GetValue(fatoraOrdinal), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
                    For i = 0 To reader.FieldCount - 1
                        HashCanonicalValue(sha, If(reader.IsDBNull(i), "<NULL>", Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture)))
                    Next
                    HashText(sha, Environment.NewLine)
                End While
            End Using
            ' The temp document table must exist before the scoped table queries and the final
            ' journal query, which all reference it.
            If scoped Then FillSnapshotDocumentTable(con, tx, snapshotDocuments)
            For Each tableName In {
                "TblManufacturingBatch", "TblManufacturingBatchOutput", "TblManufacturingBatchContribution",
                "TblManufacturingBatchExpenseOrigin", "TblManufacturingDemandReturnMap", "TblManufacturingDemandLink",
                "TblInvoiceJournalCostLeg", "TblFatoraCostSource", "TblFatoraExpense",
                "TblFinancialStatementPeriod", "TblFiscalYearDatabaseState", "TblProgSetting",
                "TblSheet", "TblInventoryEffectiveMovementLink", "TblItemJardMemo", "TblItemJardMemoLine", "TblManufacturingSourceRevision", "TblManufacturingSourceRevisionRow"}
                ' Tables absent from the database are skipped, so snapshots stay comparable on
                ' schemas without them.
                If Not Exists(con, tx, tableName) Then Continue For
                Dim sql = BuildSnapshotTableSql(tableName, scoped)
                If sql Is Nothing Then Continue For
                Dim rows As New List(Of String)
                Using cmd = Command(con, tx, sql, New Object() {}), reader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim line As New Text.StringBuilder
                        For i = 0 To reader.FieldCount - 1
                            ' Binary columns are hashed as Base64 text, everything else as
                            ' invariant-culture text.
                            Dim value = If(reader.IsDBNull(i), "<NULL>", If(TypeOf reader.GetValue(i) Is Byte(),
                                                                           Convert.ToBase64String(CType(reader.GetValue(i), Byte())),
                                                                           Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture)))
                            ' Length-prefixed fields keep boundaries unambiguous: "12","3" becomes
                            ' "2:12|1:3|" while "123","" becomes "3:123|0:|".
                            line.Append(value.Length).Append(":"c).Append(value).Append("|"c)
                        Next
                        rows.Add(line.ToString())
                    End While
                End Using
                ' Rows are sorted ordinally before hashing, so the database's return order for
                ' these tables does not change the hash.
                For Each row In rows.OrderBy(Function(value) value, StringComparer.Ordinal)
                    HashText(sha, row)
                    HashText(sha, Environment.NewLine)
                Next
            Next
            ' Journal lines are hashed in IDNumber order together with each header's QaidDon and
            ' DocumentDate. In scoped mode they are limited to snapshot documents.
            Dim finalSql = "SELECT q.*,n.QaidDon,n.DocumentDate FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID" &
                If(scoped, " WHERE " & SnapshotDocumentExists("q.DocumentID", "q.DocumentType"), "") & " ORDER BY q.IDNumber"
            Using cmd = Command(con, tx, finalSql, New Object() {}), reader = cmd.ExecuteReader()
                While reader.Read()
                    For i = 0 To reader.FieldCount - 1
                        HashCanonicalValue(sha, If(reader.IsDBNull(i), "<NULL>", Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture)))
                    Next
                End While
            End Using
            sha.TransformFinalBlock(New Byte() {}, 0, 0)
            ' BitConverter yields uppercase hex pairs joined by dashes; removing them gives a
            ' 64-character token.
            Return BitConverter.ToString(sha.Hash).Replace("-", "")
        End Using
    End Function
    Private Shared Sub HashText(sha As System.Security.Cryptography.SHA256, text As String)
        ' Empty text adds nothing. HashCanonicalValue never passes empty text, since "" becomes
        ' "0:|".
        If text.Length = 0 Then Return
        Dim bytes = System.Text.Encoding.UTF8.GetBytes(text)
        sha.TransformBlock(bytes, 0, bytes.Length, bytes, 0)
    End Sub
    Private Shared Sub HashCanonicalValue(sha As System.Security.Cryptography.SHA256, value As String)
        HashText(sha, value.Length.ToString() & ":" & value & "|")
    End Sub
    ''' <summary>
    ''' In unscoped mode every table is read in full. In scoped mode the settings, sheet, period and
    ''' fiscal-state tables stay unfiltered and the rest are filtered. A name matching no case
    ''' returns Nothing, which the caller skips.
    ''' </summary>
    Private Shared Function BuildSnapshotTableSql(name As String, scoped As Boolean) As String
        If Not scoped Then Return "SELECT * FROM dbo.[" & name & "]"
        Select Case name
            Case "TblProgSetting", "TblSheet", "TblFinancialStatementPeriod", "TblFiscalYearDatabaseState"
                Return "SELECT * FROM dbo.[" & name & "]"
            Case "TblManufacturingBatch", "TblManufacturingBatchOutput", "TblManufacturingBatchContribution",
                 "TblManufacturingBatchExpenseOrigin", "TblManufacturingDemandLink"
                Return "SELECT t.* FROM dbo.[" & name & "] t WHERE " & SnapshotDocumentExists("t.FatoraID", "t.DocumentType")
            Case "TblManufacturingDemandReturnMap"
                ' A row is kept when either side of the mapping belongs to a snapshot document.
                Return "SELECT t.* FROM dbo.[" & name & "] t WHERE " & SnapshotDocumentExists("t.ReturnFatoraID", "t.ReturnDocumentType") & " OR " & SnapshotDocumentExists("t.SourceFatoraID", "t.SourceDocumentType")
            Case "TblInventoryEffectiveMovementLink"
                Return "SELECT t.* FROM dbo.[" & name & "] t WHERE " & SnapshotDocumentExists("t.OriginFatoraID", "t.OriginDocumentType") & " OR " & SnapshotDocumentExists("t.NativeFatoraID", "t.NativeDocumentType") & " OR " & SnapshotDocumentExists("t.SourceFatoraID", "t.SourceDocumentType")
            Case "TblManufacturingSourceRevision"
                Return "SELECT t.* FROM dbo.[" & name & "] t WHERE " & SnapshotDocumentExists("t.RootFatoraID", "t.RootDocumentType") & " OR " & SnapshotDocumentExists("t.ParentFatoraID", "t.ParentDocumentType") & " OR " & SnapshotDocumentExists("t.ChildFatoraID", "t.ChildDocumentType")
            Case "TblManufacturingSourceRevisionRow"
                ' Revision rows have no document columns, so they are kept through their parent
                ' revision's root, parent or child document.
                Return "SELECT r.* FROM dbo.[" & name & "] r WHERE EXISTS(SELECT 1 FROM dbo.TblManufacturingSourceRevision mr WHERE mr.RevisionID=r.RevisionID AND (" &
                    SnapshotDocumentExists("mr.RootFatoraID", "mr.RootDocumentType") & " OR " &
                    SnapshotDocumentExists("mr.ParentFatoraID", "mr.ParentDocumentType") & " OR " &
                    SnapshotDocumentExists("mr.ChildFatoraID", "mr.ChildDocumentType") & "))"
            Case "TblInvoiceJournalCostLeg", "TblFatoraExpense"
                Return "SELECT t.* FROM dbo.[" & name & "] t WHERE " & SnapshotDocumentExists("t.FatoraID", "t.DocumentType")
            Case "TblFatoraCostSource"
                Return "SELECT t.* FROM dbo.[" & name & "] t WHERE " & SnapshotDocumentExists("t.FatoraID", "t.DocumentType") & " OR " & SnapshotDocumentExists("t.SourceDocumentID", "t.SourceDocumentType")
            Case "TblItemJardMemoLine"
                ' Memo lines are limited to items in #VelratoReplayScopeItem, not to documents.
                Return "SELECT t.* FROM dbo.[" & name & "] t WHERE EXISTS(SELECT 1 FROM #VelratoReplayScopeItem si WHERE si.ItemID=t.ItemID)"
            Case "TblItemJardMemo"
                ' A memo is kept when any of its lines touches a scoped item or the memo itself
                ' belongs to a snapshot document. Both memo tables need #VelratoReplayScopeItem to
                ' exist on the connection.
                Return "SELECT t.* FROM dbo.[" & name & "] t WHERE EXISTS(SELECT 1 FROM dbo.TblItemJardMemoLine l WHERE l.SessionID=t.JardSessionID AND EXISTS(SELECT 1 FROM #VelratoReplayScopeItem si WHERE si.ItemID=l.ItemID)) OR " & SnapshotDocumentExists("t.FatoraID", "t.DocumentType")
        End Select
        Return Nothing
    End Function
    Private Shared Function SnapshotDocumentExists(fatoraColumn As String, sheetColumn As String) As String
        ' The sheet column is matched against DocumentType, because FillSnapshotDocumentTable
        ' stores the sheet part of each key there.
        Return "EXISTS(SELECT 1 FROM #VelratoReplaySnapshotDocument d WHERE d.FatoraID=" & fatoraColumn & " AND d.DocumentType=" & sheetColumn & ")"
    End Function
    Private Shared Sub FillSnapshotDocumentTable(con As SqlConnection, tx As SqlTransaction, documents As HashSet(Of String))
        ' Dropping any earlier copy lets the table be rebuilt on each snapshot within the same
        ' session.
        Dim sql As New Text.StringBuilder("IF OBJECT_ID(N'tempdb..#VelratoReplaySnapshotDocument') IS NOT NULL DROP TABLE #VelratoReplaySnapshotDocument;" &
                                          TempTableCreate & "#VelratoReplaySnapshotDocument(DocumentType bigint NOT NULL,FatoraID bigint NOT NULL,PRIMARY KEY(DocumentType,FatoraID));")
        Dim batchCount = 0
        For Each item In documents
            ' parts(0) is the sheet and parts(1) the invoice. Both come from Int64 formatting, so
            ' only digits and a minus sign enter the SQL text.
            Dim parts = item.Split(":"c)
            If batchCount = 0 Then sql.Append("INSERT #VelratoReplaySnapshotDocument(DocumentType,FatoraID) VALUES")
            If batchCount > 0 Then sql.Append(","c)
            sql.Append("("c).Append(parts(0)).Append(","c).Append(parts(1)).Append(")"c)
            batchCount += 1
            ' A single INSERT ... VALUES in SQL Server accepts at most 1000 rows, so a new INSERT
            ' starts every 1000 keys. For example, 2500 keys give statements of 1000, 1000 and 500
            ' rows.
            If batchCount = 1000 Then
                sql.Append(";"c)
                batchCount = 0
            End If
        Next
        ' With no documents the table is created empty, so every scoped filter matches nothing.
        ' The whole script then runs in one Execute call.
        If batchCount > 0 Then sql.Append(";"c)
        Execute(con, tx, sql.ToString())
    End Sub

    Friend Shared Function PreviewWithin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, approved As Boolean, lastPurchase As Boolean) As VelratoInventoryValuationPreview
        ' The caller must own a transaction on this same connection, since Build reads and writes
        ' within it.
        If tx Is Nothing OrElse tx.Connection IsNot con Then Throw New InvalidOperationException("يلزم مالك معاملة التصنيع.")
        Return Build(con, tx, invoice, sheet, approved, lastPurchase, Nothing)
    End Function

    Friend Shared Function PreviewDecisionWithin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, approved As Boolean, lastPurchase As Boolean) As VelratoInventoryValuationPreview
        Dim normal = PreviewWithin(con, tx, invoice, sheet, approved, lastPurchase)
        ' The effective-link check runs only for an approved, non-last-purchase preview that needs
        ' no source review, and only if the link table exists and holds accepted links of this
        ' document (as Preview takes the effective path).
        If Not approved OrElse lastPurchase OrElse normal.NeedsSourceReview OrElse Not Exists(con, tx, "TblInventoryEffectiveMovementLink") OrElse
           Convert.ToInt64(Query(con, tx, "SELECT COUNT_BIG(*) FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1", "@id", invoice, "@sheet", sheet).Rows(0).Item(0)) = 0 Then Return normal

        ' The effective result is used only for its review issues; its other values are discarded.
        Dim effective = PreviewEffectiveWithin(con, tx, invoice, sheet, approved, lastPurchase, True)
        For Each issue In effective.ReviewIssues
            ' Duplicates are detected by object identity, not by value equality.
            If Not normal.ReviewIssues.Any(Function(current) current Is issue) Then normal.ReviewIssues.Add(issue)
        Next
        Return normal
    End Function

    Public Shared Function TokenAllowsLockedRewrite(token As String) As Boolean
        Return Not String.IsNullOrEmpty(token) AndAlso token.EndsWith(LockedJournalRewriteSuffix, StringComparison.Ordinal)
    End Function

    Public Shared Sub ValidatePreview(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, expected As String)
        If String.IsNullOrWhiteSpace(expected) Then Throw New DBConcurrencyException("اعرض معاينة أثر التصنيع على تكلفة الحركات قبل الاعتماد.")
        ' For example, "<hash>|VelratoLockedJournalRewrite" is compared as "<hash>". A token
        ' without the suffix is compared whole.
        Dim expectedSnapshot = If(TokenAllowsLockedRewrite(expected), expected.Substring(0, expected.Length - LockedJournalRewriteSuffix.Length), expected)
        ' Any change to hashed ledger, cost, journal or settings rows, or to the permission
        ' identity, since the preview raises a concurrency error.
        If Not String.Equals(expectedSnapshot, CaptureSourceSnapshot(con, tx, invoice, sheet), StringComparison.Ordinal) Then Throw New DBConcurrencyException("تغيرت حركة أو تكلفة أو قيد بعد المعاينة؛ أعد المعاينة قبل الحفظ.")
    End Sub

    Public Shared Function Apply(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, approved As Boolean,
                                 costAsLastPurchase As Boolean, userID As Long,
                                 Optional allowLockedJournalRewrite As Boolean = False) As VelratoInventoryValuationPreview
        ' Runs before any preview work, so a document that fails this assertion never reaches the
        ' valuation.
        SilaInvoiceDocumentPostingService.AssertManufacturingSourceRevisionRequired(con, tx, invoice, sheet)
        VelratoValuationProgress.BeginStage("جارٍ حساب أثر التصنيع على الحركات اللاحقة…", 0)
        ' The preview is recomputed inside the caller's transaction rather than reused, so the
        ' values applied match the data under the current locks.
        Dim preview = PreviewDecisionWithin(con, tx, invoice, sheet, approved, costAsLastPurchase)
        ' All blockers are reported together, one per line.
        If Not preview.CanApply Then Throw New InvalidOperationException(String.Join(Environment.NewLine, preview.Blockers))
        If preview.LockedJournalPlans.Count > 0 AndAlso Not allowLockedJournalRewrite Then
            Throw New InvalidOperationException("قيود تكلفة لاحقة مقفلة تحتاج تأكيد المستخدم بتحديثها؛ أعد المعاينة وأكد المتابعة.")
        End If
        ' Writes happen only after both checks pass. Committing or rolling back remains with the
        ' owner of the transaction.
        ApplyPlannedValuesWithin(con, tx, preview, costAsLastPurchase, userID, invoice, sheet, False, allowLockedJournalRewrite)
        Return preview
    End Function
End Class
