' Wraps edits to one saved invoice or document (header in TblFatora, lines in TblFatoraHaraka,
' serial numbers and commission rows) so that each change runs inside its own serializable
' transaction. Before running, that transaction re-checks permissions, whether the document may be
' changed, and that the document still matches what the caller loaded. The factories capture the
' current authority and an optional expected snapshot or header. Execute then opens a connection,
' validates, runs the supplied change delegate, re-reads and re-validates, commits, and refreshes
' the cached snapshot, header copy, net amount and read stamp. The ValidateHeaderWrite family
' applies the same header rules inside a transaction the caller owns, either issuing its own reads
' or using tables from the single batch built by HeaderWriteReadsSql.
Option Strict On

Imports System.Data.SqlClient
Imports System.Text

''' <summary>
''' Transaction-owning document editing seam shared by the invoice/document forms.
''' Keep SQL and authority mediation here instead of growing individual WinForms.
''' </summary>
Friend NotInheritable Class SilaInvoiceDraftTools
    Public ReadOnly Invoice, Sheet As Long
    ''' <summary>
    ''' Passed to the authority check, snapshot capture and permission-key lookup; the values 1, 10
    ''' and 14 also switch behaviour in RefreshAutomaticCommissions, SaveHeader and ChangeLineStore.
    ''' </summary>
    Public ReadOnly FormType As Integer
    Public ReadOnly Source As String
    ''' <summary>
    ''' Connection string that Execute uses to open a fresh SqlConnection for every call, so no
    ''' connection or transaction outlives a single operation.
    ''' </summary>
    Private ReadOnly _source As String
    ''' <summary>
    ''' Captured once in the constructor and never replaced. An Actor of 0 makes the RequireFresh*,
    ''' RequireStoreChange* and IsOwnPendingDraft checks return early without reading the group's
    ''' security row.
    ''' </summary>
    Private ReadOnly _authority As SilaQaidDocumentCommandService.CurrentAuthority
    ''' <summary>
    ''' Expected document snapshot. When non-null, Execute compares it ordinally with a freshly
    ''' captured snapshot and throws DBConcurrencyException on any difference; after each commit it
    ''' is replaced with the post-commit snapshot.
    ''' </summary>
    Private _snapshot As String
    ''' <summary>
    ''' One-row detached copy of the header as last known. RequireOriginalHeader compares the live
    ''' header against Rows(0), and every successful Execute replaces it with the header re-read
    ''' inside that transaction.
    ''' </summary>
    Private _headerSnapshot As DataTable
    ''' <summary>
    ''' Latched when a write delegate ran but the commit could not be confirmed. Once set, every
    ''' later Execute throws, so the instance must be discarded and the document reopened.
    ''' </summary>
    Private _uncertain As Boolean
    ''' <summary>
    ''' CurrFatoraAlsafy from the header as read in the last committed transaction; 0 when the
    ''' column is NULL.
    ''' </summary>
    Private _net As Decimal
    ''' <summary>
    ''' Becomes True after the first committed Execute that ran a write delegate and is never reset.
    ''' </summary>
    Private _hasChanges As Boolean
    ''' <summary>
    ''' Only updated when a committed Execute ran a change delegate; validation-only calls leave the
    ''' previous stamp in place.
    ''' </summary>
    Private _committedReadStamp As String
    ''' <summary>
    ''' When True, the ValidateHeaderWrite paths require the ChangeStore permission even if no store
    ''' column is being changed.
    ''' </summary>
    Friend Property RequireLineStoreChangePermission As Boolean
    ''' <summary>
    ''' Generic denial text. DraftEditDeniedMessage falls back to it whenever it cannot show that
    ''' the EditDraft permission itself is missing.
    ''' </summary>
    Friend Const DraftEditChangedMessage As String = "تغيرت صلاحية تعديل المستند."
    ''' <summary>
    ''' Shown only when the evaluator gives a definite, non-transient denial for a known EditDraft
    ''' permission key.
    ''' </summary>
    Friend Const DraftEditNotGrantedMessage As String = "لا تملك صلاحية «تعديل المسودة» لهذا النوع من المستندات. اطلب من مدير النظام منحها لمجموعتك."
    Public ReadOnly Property CommittedReadStamp As String
        Get
            Return _committedReadStamp
        End Get
    End Property
    Public ReadOnly Property HasChanges As Boolean
        Get
            Return _hasChanges
        End Get
    End Property
    Public ReadOnly Property Snapshot As String
        Get
            Return _snapshot
        End Get
    End Property
    Public ReadOnly Property NetAmount As Decimal
        Get
            Return _net
        End Get
    End Property
    ''' <summary>
    ''' Reached only through the factories. Non-positive IDs mean the document has not been saved
    ''' yet and are rejected. A missing authority also throws, so every instance holds a non-null
    ''' _authority.
    ''' </summary>
    Private Sub New(source As String, invoiceID As Long, sheetID As Long, baseType As Integer)
        If invoiceID <= 0 OrElse sheetID <= 0 Then
            Throw New InvalidOperationException("احفظ المستند المعلق أولاً قبل تنفيذ الإجراء.")
        End If
        _source = source
        Me.Source = source
        Invoice = invoiceID
        Sheet = sheetID
        FormType = baseType
        _authority =
            SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If _authority Is Nothing Then _
            Throw New UnauthorizedAccessException(
                "تعذر التحقق من صلاحية تعديل المستند.")
    End Sub

    ''' <summary>
    ''' Builds the instance and runs Execute with no delegate. That performs the full permission and
    ''' mutation checks and, when expectedSnapshot is given, the snapshot comparison, then fills the
    ''' cached snapshot, header, net amount and so on. Any mismatch throws here, so the caller never
    ''' receives an instance that failed validation.
    ''' </summary>
    Public Shared Function Open(source As String,
                                invoiceID As Long,
                                sheetID As Long,
                                baseType As Integer,
                                Optional expectedSnapshot As String = Nothing) _
        As SilaInvoiceDraftTools

        Dim tools As New SilaInvoiceDraftTools(
            source, invoiceID, sheetID, baseType) With {
            ._snapshot = expectedSnapshot}
        ' With a Nothing delegate, mutationAttempted stays False, so a failure here never latches
        ' _uncertain.
        tools.Execute(Nothing)
        Return tools
    End Function

    ''' <summary>
    ''' Like Open, but also pins the header the caller loaded, so the first Execute fails with
    ''' DBConcurrencyException if any compared header column has changed since then.
    ''' </summary>
    Public Shared Function OpenWithHeader(
            source As String, invoiceID As Long,
            sheetID As Long, baseType As Integer,
            expectedSnapshot As String,
            expectedHeader As DataRow) As SilaInvoiceDraftTools

        If expectedHeader Is Nothing Then
            Throw New InvalidOperationException(
                "أعد تحميل المستند قبل حفظ التعديلات.")
        End If
        Dim tools As New SilaInvoiceDraftTools(
            source, invoiceID, sheetID, baseType) With {
            ._snapshot = expectedSnapshot}
        ' Clone plus ImportRow makes a detached copy, so later edits to the caller's row do not
        ' move the comparison baseline.
        tools._headerSnapshot = expectedHeader.Table.Clone()
        tools._headerSnapshot.ImportRow(expectedHeader)
        tools.Execute(Nothing)
        Return tools
    End Function

    ''' <summary>
    ''' Does not run Execute or open a connection. It only captures authority and a header baseline
    ''' for the ValidateHeaderWrite family used inside a caller's own transaction. Invoice comes
    ''' from FatoraID and Sheet from the row's DocumentType, and _snapshot stays Nothing.
    ''' </summary>
    Friend Shared Function CaptureHeaderWriter(
            source As String, original As DataRow,
            baseType As Integer) As SilaInvoiceDraftTools

        If original Is Nothing Then _
            Throw New DBConcurrencyException("أعد تحميل المستند قبل الحفظ.")
        Dim tools As New SilaInvoiceDraftTools(
            source, Convert.ToInt64(original("FatoraID")),
            Convert.ToInt64(original("DocumentType")), baseType) With {
            ._headerSnapshot = original.Table.Clone()}
        tools._headerSnapshot.ImportRow(original)
        Return tools
    End Function

    ''' <summary>
    ''' Chooses the denial text. Actor 0, a header whose DocumentWait is present and not 1, an
    ''' evaluator result that allows, is transient or has an empty key, and any exception all yield
    ''' DraftEditChangedMessage. Example: DocumentWait=2 returns the generic message without
    ''' consulting the evaluator.
    ''' </summary>
    Private Function DraftEditDeniedMessage(header As DataRow) As String
        Try
            If _authority.Actor = 0 Then Return DraftEditChangedMessage
            If header IsNot Nothing AndAlso
                    header.Table.Columns.Contains("DocumentWait") AndAlso
                    Not header.IsNull("DocumentWait") AndAlso
                    Convert.ToInt32(header("DocumentWait"),
                        Globalization.CultureInfo.InvariantCulture) <> 1 Then
                Return DraftEditChangedMessage
            End If
            Dim decision = SilaPermissionEvaluator.EvaluateDocumentDecision(
                FormType, "EditDraft", False)
            If Not decision.ExecuteAllowed AndAlso
                    Not decision.Transient AndAlso
                    decision.PermissionKey <> String.Empty Then _
                Return DraftEditNotGrantedMessage
        Catch
        End Try
        Return DraftEditChangedMessage
    End Function
    ''' <summary>
    ''' Default entry point: the caller does not hold the guard, so the method takes the company
    ''' read lock and checks mutation eligibility itself.
    ''' </summary>
    Friend Sub ValidateHeaderWrite(connection As SqlConnection,
                                  transaction As SqlTransaction,
                                  header As DataRow,
                                  Optional desired As IDictionary(Of String, Object) = Nothing)
        ValidateHeaderWrite(connection, transaction, header, desired, False)
    End Sub

    ''' <summary>
    ''' Validates a header write inside the caller's transaction. The order is: generation or
    ''' company lock, permission revalidation, optional mutation check, baseline header comparison,
    ''' sheet and line authority, EditDraft, optional ChangeStore. When desired values are supplied
    ''' it then runs the store-change check and repeats authority and EditDraft against a copy with
    ''' the destination columns applied. Any failure throws, leaving rollback to the caller.
    ''' </summary>
    Friend Sub ValidateHeaderWrite(connection As SqlConnection,
                                   transaction As SqlTransaction,
                                   header As DataRow,
                                   desired As IDictionary(Of String, Object),
                                   guardHeld As Boolean)
        Dim cgRows As DataTable = Nothing, bookRows As DataTable = Nothing
        ' With guardHeld True, one round trip reads the CG generation row, the sheet row and the
        ' locked line rows, and the generation value is parsed instead of taking the company lock.
        If guardHeld Then
            Dim batch As New DataSet()
            Using command = MakeCommand(connection, transaction,
                "SELECT LegacyCompat,ProfileVersion FROM " &
                "dbo.TblSecurityDataScope WITH(HOLDLOCK) WHERE " &
                "PrincipalType=1 AND PrincipalID=0 AND ResourceKey=@silaCgKey " &
                "AND ProfileReady=0 AND ScopeMode=1; SELECT * FROM " &
                "dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet; SELECT * " &
                "FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE " &
                "FatoraID=@invoice AND DocumentType=@sheet")
                command.Parameters.Add(
                    "@silaCgKey", SqlDbType.NVarChar, 180).Value =
                    SilaPermissionPriorPolicy.StorageKey("CG", "", "")
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(batch)
                End Using
            End Using
            ' Fill adds one table per result set, so any count other than three means the batch
            ' did not return the expected shape.
            If batch.Tables.Count <> 3 Then _
                Throw New InvalidOperationException("تعذر قراءة حالة المستند.")
            SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
            If batch.Tables(0).Rows.Count = 0 Then _
                Throw New InvalidOperationException("PERMISSION_PRIOR_GENERATION_MISSING")
            ' The parsed metadata is discarded; the call is kept for whatever checking Parse
            ' performs on the stored generation value and version.
            SilaPermissionPriorPolicy.Parse(
                SilaPermissionPriorPolicy.StorageKey("CG", "", ""),
                Convert.ToString(batch.Tables(0).Rows(0).Item(0),
                    Globalization.CultureInfo.InvariantCulture), 1, 0,
                Convert.ToInt32(batch.Tables(0).Rows(0).Item(1),
                    Globalization.CultureInfo.InvariantCulture))
            cgRows = batch.Tables(1)
            bookRows = batch.Tables(2)
        Else
            SilaPermissionPriorPolicyStore.LockCompanyForRead(
                connection, transaction)
        End If
        ' Runs on both paths, after the lock or generation read, so the revalidation sees state
        ' that is already held.
        SilaPermissionEvaluator.RevalidateForWrite(connection, transaction)
        If Not guardHeld Then _
            SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowed(
                connection, transaction, Invoice, Sheet, True)
        ' Requires a header baseline (from CaptureHeaderWriter, OpenWithHeader or a committed
        ' Execute), since Rows(0) is read directly.
        RequireOriginalHeader(_headerSnapshot.Rows(0), header)
        If Not guardHeld Then
            ' Without the guard, the sheet and line rows are read here with the same lock hints
            ' the batch uses.
            cgRows = ReadTable(connection, transaction,
                "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet")
            bookRows = ReadTable(connection, transaction,
                "SELECT * FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) " &
                "WHERE FatoraID=@invoice AND DocumentType=@sheet")
        End If
        ' Exactly one sheet row is required. Authority is judged against the header as it stands
        ' now, with the locked lines.
        If cgRows.Rows.Count <> 1 OrElse
                Not _authority.AllowsInvoiceDraftEdit(connection, transaction,
                    header, cgRows.Rows(0), bookRows, FormType) Then _
                Throw New UnauthorizedAccessException(DraftEditDeniedMessage(header))
        RequireFreshLegacyEdit(connection, transaction, header)
        ' Checked only for a real actor; the group row is read fresh inside the transaction so a
        ' permission revoked since opening is honoured.
        If RequireLineStoreChangePermission AndAlso _authority.Actor <> 0 Then
            Dim group As New DataTable()
            Using command = New SqlCommand(
                "SELECT s.* FROM dbo.TblUser u WITH(HOLDLOCK) JOIN " &
                "dbo.TblSecurity s WITH(HOLDLOCK) ON s.GroupNo=u.GroupNo WHERE " &
                "u.UserNo=@actor", connection, transaction)
                Using adapter As New SqlDataAdapter(command)
                    command.Parameters.Add(
                        "@actor", SqlDbType.BigInt).Value = _authority.Actor
                    adapter.Fill(group)
                End Using
            End Using
            RequireStoreChangePermissionFromRows(header, group)
        End If
        ' Without desired values the validation ends here and no destination checks are made.
        If desired Is Nothing Then Return
        ' Demands ChangeStore only when one of the four store columns actually differs from the
        ' current header.
        RequireStoreChange(connection, transaction, header, desired)
        ' A detached copy lets the desired destination values be applied without touching the
        ' caller's row; a Nothing value becomes DBNull.
        Dim moved = header.Table.Clone()
        moved.ImportRow(header)
        Dim row = moved.Rows(0)
        For Each columnName In {
            "StoreID", "FromStoreID", "ToStoreID", "EntajStoreID",
            "BranchID", "ProjectID", "TreeCostID"}
            If row.Table.Columns.Contains(columnName) AndAlso
                    desired.ContainsKey(columnName) Then _
                row(columnName) = If(desired(columnName), DBNull.Value)
        Next
        ' Authority is evaluated again for the document as it would look after the write. For
        ' example, moving StoreID from 3 to 7 is checked against the scope for store 7.
        If Not _authority.AllowsInvoiceDraftEdit(connection, transaction,
                row, cgRows.Rows(0), bookRows, FormType) Then _
            Throw New UnauthorizedAccessException(
                "لا تملك صلاحية نقل المستند إلى المخزن أو الفرع المحدد.")
        ' Repeated with the moved row because the EditDraft context carries StoreID, which may
        ' have just changed.
        RequireFreshLegacyEdit(connection, transaction, row)
    End Sub

    ''' <summary>
    ''' Same rule set as ValidateHeaderWrite but driven by tables the caller already read. As wired
    ''' by ValidateHeaderWriteFromBatch, cgRow is the CG generation row, book is the TblSheet row,
    ''' lines are the TblFatoraHaraka rows, and legacyEditRows is the actor's TblSecurity group row.
    ''' The generation stamp from ParseNativeGeneration replaces the live revalidation read.
    ''' </summary>
    Friend Sub ValidateHeaderWriteFromTables(
            header As DataRow, desired As IDictionary(Of String, Object),
            cgRow As DataTable, book As DataTable, lines As DataTable,
            generation As String, legacyEditRows As DataTable,
            connection As SqlConnection, transaction As SqlTransaction)

        If cgRow Is Nothing OrElse book Is Nothing OrElse lines Is Nothing Then
            Throw New InvalidOperationException("تعذر قراءة حالة المستند.")
        End If
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        ' An empty generation result means no CG row matched the key, which is reported with this
        ' fixed marker string.
        If cgRow.Rows.Count = 0 Then _
            Throw New InvalidOperationException("PERMISSION_PRIOR_GENERATION_MISSING")
        SilaPermissionPriorPolicy.Parse(
            SilaPermissionPriorPolicy.StorageKey("CG", "", ""),
            Convert.ToString(cgRow.Rows(0).Item(0),
                Globalization.CultureInfo.InvariantCulture), 1, 0,
            Convert.ToInt32(cgRow.Rows(0).Item(1),
                Globalization.CultureInfo.InvariantCulture))
        SilaPermissionEvaluator.RevalidateForWriteWithGeneration(
            connection, generation)
        RequireOriginalHeader(_headerSnapshot.Rows(0), header)
        ' Here book holds the sheet row, so exactly one sheet row is required before authority is
        ' checked against the header and lines.
        If book.Rows.Count <> 1 OrElse
                Not _authority.AllowsInvoiceDraftEdit(
                    connection, transaction, header, book.Rows(0),
                    lines, FormType) Then _
            Throw New UnauthorizedAccessException(DraftEditDeniedMessage(header))
        RequireFreshLegacyEditFromRows(header, legacyEditRows)
        ' No actor test is needed here because RequireStoreChangePermissionFromRows returns
        ' immediately for Actor 0.
        If RequireLineStoreChangePermission Then _
            RequireStoreChangePermissionFromRows(header, legacyEditRows)
        If desired Is Nothing Then Return
        RequireStoreChangeFromRows(header, desired, legacyEditRows)
        Dim moved = header.Table.Clone()
        moved.ImportRow(header)
        Dim row = moved.Rows(0)
        For Each columnName In {
            "StoreID", "FromStoreID", "ToStoreID", "EntajStoreID",
            "BranchID", "ProjectID", "TreeCostID"}
            If row.Table.Columns.Contains(columnName) AndAlso
                    desired.ContainsKey(columnName) Then _
                row(columnName) = If(desired(columnName), DBNull.Value)
        Next
        If Not _authority.AllowsInvoiceDraftEdit(
                connection, transaction, row, book.Rows(0),
                lines, FormType) Then _
            Throw New UnauthorizedAccessException(
                "لا تملك صلاحية نقل المستند إلى المخزن أو الفرع المحدد.")
        RequireFreshLegacyEditFromRows(row, legacyEditRows)
    End Sub

    Friend Function HeaderWriteReadsSql(
            userNo As Long,
            parameters As List(Of SqlParameter),
            ByRef tableCount As Integer) As String

        Dim sql As New StringBuilder()
        sql.Append(
            "SELECT LegacyCompat,ProfileVersion FROM " &
            "dbo.TblSecurityDataScope WITH(HOLDLOCK) WHERE " &
            "PrincipalType=1 AND PrincipalID=0 AND ResourceKey=@silaCgKey " &
            "AND ProfileReady=0 AND ScopeMode=1; SELECT * FROM " &
            "dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet; SELECT * " &
            "FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE " &
            "FatoraID=@invoice AND DocumentType=@sheet;").AppendLine()
        ' @silaCgKey and @silaGenGeneration both carry the CG storage key, so the same generation
        ' row is read by the first query and by the native generation query.
        parameters.Add(New SqlParameter(
            "@silaCgKey", SqlDbType.NVarChar, 180) With {
            .Value = SilaPermissionPriorPolicy.StorageKey("CG", "", "")})
        sql.Append(NativeGenerationReadSql(userNo)).AppendLine()
        parameters.Add(New SqlParameter(
            "@silaGenCompany", SqlDbType.NVarChar, 180) With {
            .Value = SilaPermissionPriorPolicy.StorageKey("CO", "", "")})
        parameters.Add(New SqlParameter(
            "@silaGenGeneration", SqlDbType.NVarChar, 180) With {
            .Value = SilaPermissionPriorPolicy.StorageKey("CG", "", "")})
        ' Selects the migration state row whose Notes feed the mode hash in ParseNativeGeneration.
        parameters.Add(New SqlParameter(
            "@silaGenVersion", SqlDbType.Int) With {.Value = 2})
        ' Added only for a user, matching NativeGenerationReadSql, which references @silaGenUser
        ' only when userNo > 0.
        If userNo > 0 Then parameters.Add(New SqlParameter(
            "@silaGenUser", SqlDbType.BigInt) With {.Value = userNo})
        If _authority.Actor <> 0 Then
            sql.Append(
                "SELECT s.* FROM dbo.TblUser u WITH(HOLDLOCK) JOIN " &
                "dbo.TblSecurity s WITH(HOLDLOCK) ON s.GroupNo=u.GroupNo WHERE " &
                "u.UserNo=@silaActor;")
            parameters.Add(New SqlParameter("@silaActor", SqlDbType.BigInt) With {
                .Value = _authority.Actor})
        Else
            ' Without an actor, a zero-row placeholder keeps the table count fixed; the FromRows
            ' checks all return early for Actor 0 and never read it.
            sql.Append("SELECT CONVERT(int,NULL) AS SilaNoActor WHERE 1=0;")
        End If
        ' Example: userNo=12 gives 3+5+1=9 tables; userNo=0 gives 3+2+1=6.
        ' ValidateHeaderWriteFromBatch recomputes the same count, so both must receive the same
        ' userNo.
        tableCount = 3 + If(userNo > 0, 5, 2) + 1
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Consumes tables in HeaderWriteReadsSql order. With userNo=12, indexes 0-2 are the document
    ''' reads, 3-7 the native generation slice and 8 the group row. With userNo=0 the slice is 3-4
    ''' and the group row is 5.
    ''' </summary>
    Friend Sub ValidateHeaderWriteFromBatch(
            header As DataRow, desired As IDictionary(Of String, Object),
            userNo As Long, tables As IList(Of DataTable),
            connection As SqlConnection, transaction As SqlTransaction)

        Dim nativeTableCount = If(userNo > 0, 5, 2)
        If tables Is Nothing OrElse
                tables.Count <> 3 + nativeTableCount + 1 Then _
            Throw New InvalidOperationException("تعذر قراءة حالة المستند.")
        ' Each table is copied because a DataTable already owned by one DataSet cannot be added to
        ' another.
        Dim nativeBatch As New DataSet()
        For i = 0 To nativeTableCount - 1
            nativeBatch.Tables.Add(tables(3 + i).Copy())
        Next
        Dim generation = ParseNativeGeneration(
            nativeBatch, userNo, connection, transaction)
        ValidateHeaderWriteFromTables(
            header, desired, tables(0), tables(1), tables(2), generation,
            tables(3 + nativeTableCount), connection, transaction)
    End Sub
    ''' <summary>
    ''' Returns the native generation queries. Result sets in order: CO and CG scope rows; for a
    ''' user, that user's PermissionInstanceID; the migration notes for the version; then, for a
    ''' user, a flag for whether TblGroupAndSheet exists and the group, role and sheet rows. That
    ''' makes 5 tables for userNo &gt; 0 and 2 otherwise.
    ''' </summary>
    Friend Shared Function NativeGenerationReadSql(userNo As Long) As String
        Dim sql As New StringBuilder()
        sql.Append("SELECT ResourceKey,LegacyCompat,ProfileVersion FROM " &
            "dbo.TblSecurityDataScope WITH(HOLDLOCK) WHERE " &
            "PrincipalType=1 AND PrincipalID=0 AND ResourceKey IN(" &
            "@silaGenCompany,@silaGenGeneration) AND ProfileReady=0 AND " &
            "ScopeMode=1;")
        If userNo > 0 Then _
            sql.Append(
                "SELECT PermissionInstanceID FROM dbo.TblUser WITH(HOLDLOCK) " &
                "WHERE UserNo=@silaGenUser;")
        sql.Append(
            "SELECT ISNULL(Notes,N'') FROM dbo.TblSecurityMigrationState " &
            "WHERE MigrationVersion=@silaGenVersion;")
        ' Both branches return the same three columns (GroupNo, PermissionInstanceID, SheetID), so
        ' the parser reads one fixed layout. When TblGroupAndSheet is absent SheetID is NULL, and
        ' groups come from the user's own group plus any role assignments.
        If userNo > 0 Then sql.Append(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblGroupAndSheet',N'U') IS " &
            "NULL THEN 1 ELSE 0 END;IF OBJECT_ID(N'dbo.TblGroupAndSheet',N'U') " &
            "IS NULL BEGIN ;WITH MemberGroups AS(SELECT GroupNo FROM " &
            "dbo.TblUser WHERE UserNo=@silaGenUser UNION SELECT GroupNo FROM " &
            "dbo.TblUserSecurityRole WHERE UserNo=@silaGenUser) SELECT " &
            "m.GroupNo,r.PermissionInstanceID,CAST(NULL AS bigint) SheetID " &
            "FROM MemberGroups m LEFT JOIN dbo.TblSecurity r ON r.GroupNo=" &
            "m.GroupNo WHERE m.GroupNo>0 ORDER BY m.GroupNo; END ELSE BEGIN " &
            ";WITH MemberGroups AS(SELECT GroupNo FROM " &
            "dbo.TblUser WHERE UserNo=@silaGenUser UNION SELECT GroupNo FROM " &
            "dbo.TblUserSecurityRole WHERE UserNo=@silaGenUser) SELECT " &
            "m.GroupNo,r.PermissionInstanceID,b.SheetID FROM MemberGroups m " &
            "LEFT JOIN dbo.TblSecurity r ON r.GroupNo=m.GroupNo LEFT JOIN " &
            "dbo.TblGroupAndSheet b ON b.GroupNo=m.GroupNo WHERE m.GroupNo>0 " &
            "ORDER BY m.GroupNo,b.SheetID; END")
        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Turns the native batch into a generation stamp string. The stamp joins the source binding,
    ''' the shared company field c, the generation revision, userNo, the actor identity, a hash of
    ''' the migration notes and, for a user, a hash of the group and role signature. Any change to
    ''' those inputs yields a different stamp. A missing row or mismatched binding throws a marker
    ''' exception.
    ''' </summary>
    Friend Shared Function ParseNativeGeneration(
            batch As DataSet, userNo As Long,
            connection As SqlConnection, transaction As SqlTransaction) As String

        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        ' Requires an open connection and, when a transaction is given, one on that same
        ' connection at Serializable level.
        If connection Is Nothing OrElse
                connection.State <> ConnectionState.Open OrElse
                (transaction IsNot Nothing AndAlso
                 (Not ReferenceEquals(transaction.Connection, connection) OrElse
                  transaction.IsolationLevel <> IsolationLevel.Serializable)) Then
            Throw New InvalidOperationException(
                "PERMISSION_PRIOR_SERIALIZABLE_OWNER_REQUIRED")
        End If
        ' A negative userNo is refused; 0 selects the shorter, non-user table layout.
        If userNo < 0 Then _
            Throw New InvalidOperationException(
                "PERMISSION_PRIOR_SOURCE_BINDING_UNAVAILABLE")
        Dim company As SilaPermissionPriorMetadata = Nothing
        Dim generation As SilaPermissionPriorMetadata = Nothing
        Dim modeActor = "administrator"
        Dim modeValue As Object = Nothing
        Dim roleSignature As New StringBuilder()
        ' A row whose Kind is not CO is taken as the generation row; if several rows share a kind,
        ' the last one read wins.
        For Each row As DataRow In batch.Tables(0).Rows
            Dim metadata = SilaPermissionPriorPolicy.Parse(
                DirectCast(row(0), String), DirectCast(row(1), String), 1, 0,
                Convert.ToInt32(row(2),
                    Globalization.CultureInfo.InvariantCulture))
            If metadata.Kind = "CO" Then _
                company = metadata Else _
                generation = metadata
        Next
        ' Both rows must exist and carry the same c field, binding the generation to the company.
        If company Is Nothing OrElse generation Is Nothing OrElse
                company.Fields("c") <> generation.Fields("c") Then _
            Throw New InvalidOperationException(
                "PERMISSION_PRIOR_GENERATION_BINDING")
        ' The user's PermissionInstanceID replaces the default "administrator" actor, as 32 hex
        ' digits without dashes. A missing or empty Guid throws.
        If userNo > 0 Then
            Dim userId As Object = Nothing
            If batch.Tables(1).Rows.Count > 0 Then _
                userId = batch.Tables(1).Rows(0).Item(0)
            If userId Is Nothing OrElse IsDBNull(userId) OrElse
                    CType(userId, Guid) = Guid.Empty Then _
                Throw New InvalidOperationException(
                    "PERMISSION_PRIOR_USER_NOT_FOUND")
            modeActor = CType(userId, Guid).ToString("N")
        End If
        ' The migration notes table shifts from index 1 to 2 when the user table is present.
        Dim modeTable =
            If(userNo > 0, batch.Tables(2), batch.Tables(1))
        If modeTable.Rows.Count > 0 Then _
            modeValue = modeTable.Rows(0).Item(0)
        If modeValue Is Nothing OrElse IsDBNull(modeValue) Then _
            Throw New InvalidOperationException(
                "PERMISSION_PRIOR_MODE_STATE_MISSING")
        If userNo > 0 Then
            ' A leading marker records that TblGroupAndSheet was absent, so its presence or
            ' absence changes the signature.
            If batch.Tables(3).Rows.Count > 0 AndAlso
                    Convert.ToInt32(batch.Tables(3).Rows(0).Item(0),
                        Globalization.CultureInfo.InvariantCulture) = 1 Then _
                roleSignature.Append("books-absent|")
            ' Each row adds "group:role:sheet|". For example, group 4 with no security row and
            ' sheet 9 gives "4:missing-role:9|". The SQL ORDER BY keeps the signature
            ' deterministic.
            For Each roleRow As DataRow In batch.Tables(4).Rows
                roleSignature.Append(Convert.ToInt64(roleRow(0),
                    Globalization.CultureInfo.InvariantCulture).ToString(
                        Globalization.CultureInfo.InvariantCulture)).
                    Append(":"c)
                roleSignature.Append(
                    If(roleRow.IsNull(1), "missing-role",
                       CType(roleRow(1), Guid).ToString("N"))).Append(":"c)
                roleSignature.Append(
                    If(roleRow.IsNull(2), "no-book",
                       Convert.ToInt64(roleRow(2),
                           Globalization.CultureInfo.InvariantCulture).ToString(
                               Globalization.CultureInfo.InvariantCulture))).
                    Append("|"c)
            Next
        End If
        ' SHA-256 of the notes text, rendered by BitConverter as uppercase hex with its dashes
        ' removed, giving 64 characters.
        Dim modeHash As String
        Using hash = Security.Cryptography.SHA256.Create()
            modeHash = BitConverter.ToString(hash.ComputeHash(
                Text.Encoding.UTF8.GetBytes(
                    Convert.ToString(modeValue,
                        Globalization.CultureInfo.InvariantCulture)))).
                Replace("-", String.Empty)
        End Using
        ' Shape: binding:c:revision:userNo:actor:modeHash, plus :roleHash for a user. Example:
        ' userNo 0 yields "...:0:administrator:<64 hex>" with no role segment.
        Dim generationStamp =
            SilaPermissionPriorPolicyStore.ReadSourceBinding(
                connection, transaction) & ":" & company.Fields("c") & ":" &
            generation.Revision.ToString(
                Globalization.CultureInfo.InvariantCulture) & ":" &
            userNo.ToString(Globalization.CultureInfo.InvariantCulture) & ":" &
            modeActor
        generationStamp &= ":" & modeHash
        If userNo > 0 Then
            Using hash = Security.Cryptography.SHA256.Create()
                generationStamp &= ":" & BitConverter.ToString(
                    hash.ComputeHash(Text.Encoding.UTF8.GetBytes(
                        roleSignature.ToString()))).Replace("-", String.Empty)
            End Using
        End If
        Return generationStamp
    End Function

    ''' <summary>
    ''' Returns a row from a fresh copy on every call, so callers cannot change the cached baseline.
    ''' Nothing until a header has been captured or committed.
    ''' </summary>
    Public ReadOnly Property CommittedHeader As DataRow
        Get
            Return If(_headerSnapshot Is Nothing,
                Nothing,
                _headerSnapshot.Copy().Rows(0))
        End Get
    End Property
    ''' <summary>
    ''' Walks the live header's columns and skips operational and workflow fields and byte-array
    ''' columns. A column missing from the baseline, or a differing value, throws
    ''' DBConcurrencyException. Columns present only in the baseline are not checked. Object.Equals
    ''' treats DBNull as equal to DBNull, but a boxed Int32 5 differs from a boxed Int64 5.
    ''' </summary>
    Friend Shared Sub RequireOriginalHeader(expected As DataRow, actual As DataRow)
        If expected Is Nothing Then _
            Throw New DBConcurrencyException("يلزم تحميل المستند قبل حفظ التعديلات.")
        For Each column As DataColumn In actual.Table.Columns
            If IsOperationalHeaderField(column.ColumnName) OrElse
                    column.DataType Is GetType(Byte()) Then Continue For
            If Not expected.Table.Columns.Contains(column.ColumnName) OrElse
                    Not HeaderValueEquals(expected(column.ColumnName),
                        actual(column.ColumnName)) Then
                Throw New DBConcurrencyException(
                    "تغيرت بيانات رأس المستند؛ أعد قراءته قبل الحفظ.")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Runs the full validation without writing and refreshes the cached snapshot, header, net
    ''' amount and so on; a concurrent change surfaces here as an exception.
    ''' </summary>
    Public Sub ValidateCurrent()
        Execute(Nothing)
    End Sub

    Public Sub ExecuteBatch(statements As IEnumerable(Of String))
        Dim sql = statements.ToArray()
        Execute(Sub(c, t)
                    For Each text As String In sql
                        Using command = MakeCommand(c, t, text)
                            command.ExecuteNonQuery()
                        End Using
                    Next
                End Sub)
    End Sub

    ''' <summary>
    ''' Checks the store-change permission against the cached header, then updates the pending,
    ''' non-deleted header with a parameterised SET list. Identity, status, audit and operational
    ''' fields are skipped. Unless FormType is 10, the header's branch, project, cost centre and,
    ''' except for FormType 14, store are then pushed down to the lines.
    ''' </summary>
    Public Sub SaveHeader(values As IDictionary(Of String, Object))
        Execute(Sub(c, t)
                    RequireStoreChange(
                        c, t, _headerSnapshot.Rows(0), values)
                    Dim assignments As New List(Of String)()
                    Using command = MakeCommand(c, t, "")
                        For Each pair In values
                            If pair.Key.Equals("FatoraID", StringComparison.OrdinalIgnoreCase) OrElse
                               pair.Key.Equals("DocumentType", StringComparison.OrdinalIgnoreCase) OrElse
                               pair.Key.Equals("DocumentWait", StringComparison.OrdinalIgnoreCase) OrElse
                               pair.Key.Equals("Del", StringComparison.OrdinalIgnoreCase) OrElse
                               pair.Key.Equals("QaidID", StringComparison.OrdinalIgnoreCase) OrElse
                               pair.Key.Equals("SaveUser", StringComparison.OrdinalIgnoreCase) OrElse
                               pair.Key.Equals("IDNumber", StringComparison.OrdinalIgnoreCase) OrElse
                               pair.Key.Equals("SaveDate", StringComparison.OrdinalIgnoreCase) OrElse
                               IsOperationalHeaderField(pair.Key) Then Continue For
                            ' Column names are concatenated into the SQL, so only plain
                            ' identifiers are accepted, and they are also bracketed.
                            If Not Text.RegularExpressions.Regex.IsMatch(
                                    pair.Key, "^[A-Za-z][A-Za-z0-9_]*$") Then
                                Throw New ArgumentException("Invalid header field")
                            End If
                            ' Parameters are numbered by assignment count, giving @value0, @value1
                            ' and so on in the order the keys are enumerated.
                            Dim parameter = "@value" & assignments.Count.ToString(
                                Globalization.CultureInfo.InvariantCulture)
                            assignments.Add("[" & pair.Key & "]=" & parameter)
                            command.Parameters.AddWithValue(
                                parameter, If(pair.Value, DBNull.Value))
                        Next
                        ' Return only leaves the delegate. With nothing to assign, no UPDATE or
                        ' line propagation runs, yet Execute still commits and marks HasChanges.
                        If assignments.Count = 0 Then Return
                        command.CommandText =
                            "UPDATE dbo.TblFatora SET " &
                            String.Join(",", assignments) &
                            " WHERE FatoraID=@invoice AND DocumentType=@sheet " &
                            "AND DocumentWait=1 AND ISNULL(Del,0)=0"
                        ' The WHERE clause also requires DocumentWait=1 and Del not set, so a
                        ' document posted or deleted meanwhile updates 0 rows and throws.
                        If command.ExecuteNonQuery() <> 1 Then _
                            Throw New DBConcurrencyException("تغير المستند قبل حفظ المسودة.")
                    End Using
                    If FormType = 10 Then Return
                    ' Taken from the baseline before the update; when StoreID is absent or NULL it
                    ' stays 0, so only lines with NULL or 0 stores follow.
                    Dim previousStore As Long = 0
                    If _headerSnapshot.Rows(0).Table.Columns.Contains("StoreID") AndAlso
                       Not _headerSnapshot.Rows(0).IsNull("StoreID") Then _
                        previousStore = Convert.ToInt64(_headerSnapshot.Rows(0)("StoreID"))
                    ' Lines follow the new header store only when their store was empty or equal
                    ' to the old header store. Example: old 3, new 7: a line on 3 becomes 7, a
                    ' line on 5 stays 5, and a NULL line becomes 7.
                    Using command = MakeCommand(c, t,
                        "UPDATE l SET " &
                        If(FormType = 14, "", "StoreID=CASE WHEN " &
                        "ISNULL(l.StoreID,0) IN (0,@previousStore) THEN " &
                        "h.StoreID ELSE l.StoreID END,") &
                        "TreeCostID=h.TreeCostID,ProjectID=h.ProjectID," &
                        "BranchID=h.BranchID FROM dbo.TblFatoraHaraka l JOIN " &
                        "dbo.TblFatora h ON h.FatoraID=l.FatoraID AND " &
                        "h.DocumentType=l.DocumentType WHERE h.FatoraID=@invoice" &
                        " AND h.DocumentType=@sheet")
                        command.Parameters.Add("@previousStore", SqlDbType.BigInt).
                            Value = previousStore
                        command.ExecuteNonQuery()
                    End Using
                End Sub)
    End Sub

    ''' <summary>
    ''' Replaces every rule-linked commission row (ItemNisbaID not NULL) with the given rows; rows
    ''' without a rule link are kept. The input is copied before the transaction, so caller edits
    ''' during the call have no effect.
    ''' </summary>
    Public Sub ReplaceAutomaticCommissions(rows As DataTable)
        If rows Is Nothing Then Throw New ArgumentNullException(NameOf(rows))
        Dim desired = rows.Copy()
        Execute(Sub(c, t)
                    Using delete = MakeCommand(
                        c, t, "DELETE FROM dbo.TblFatoraNisba " &
                        "WHERE FatoraID=@invoice AND DocumentType=@sheet AND " &
                        "ItemNisbaID IS NOT NULL")
                        delete.ExecuteNonQuery()
                    End Using
                    For Each row As DataRow In desired.Rows
                        ' Do not link by ItemID alone: bound rules and rows with
                        ' equal item references must receive the correct line id.
                        If Convert.ToInt64(row("ItemNisbaID")) <= 0 OrElse
                            Convert.ToInt64(row("TreeID")) <= 0 Then _
                            Throw New InvalidOperationException(
                                "بيانات نسبة الصنف غير صالحة.")
                        ' The EXISTS guard inserts only when a matching line exists. @line=0
                        ' accepts any line carrying the item, and one insert must land for each
                        ' row or the whole replacement, including the delete, rolls back.
                        Using insert = MakeCommand(
                            c, t, "INSERT dbo.TblFatoraNisba(FatoraID,DocumentType,TreeID,NisbaQema,NisbaNote,ItemID,ItemNisbaID,FatoraHarakaID) " &
                            "SELECT @invoice,@sheet,@tree,@value,@note,@item,@rule,@line " &
                            "WHERE EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka " &
                            "WHERE FatoraID=@invoice AND DocumentType=@sheet " &
                            "AND ItemID=@item AND (@line=0 OR IDNumber=@line))")
                            insert.Parameters.Add("@tree", SqlDbType.BigInt).Value = row("TreeID")
                            insert.Parameters.Add("@value", SqlDbType.NVarChar, -1).Value = row("NisbaQema")
                            insert.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = row("NisbaNote")
                            insert.Parameters.Add("@item", SqlDbType.BigInt).Value = row("ItemID")
                            insert.Parameters.Add("@rule", SqlDbType.BigInt).Value = row("ItemNisbaID")
                            insert.Parameters.Add("@line", SqlDbType.BigInt).Value = row("FatoraHarakaID")
                            If insert.ExecuteNonQuery() <> 1 Then _
                                Throw New DBConcurrencyException(
                                    "سطر النسبة لا يتبع المستند المفتوح.")
                        End Using
                    Next
                End Sub)
    End Sub

    ''' <summary>
    ''' Recalculates percentage commissions for FormType 1 only. The statement runs only when both
    ''' link columns exist; otherwise it is a no-op. Each value is line Sum × net/gross ×
    ''' percent/100, rounded to 3 places. Example: Sum 200, gross 1000, net 900 and rule "5%" gives
    ''' 9.000. Gross 0 yields 0.
    ''' </summary>
    Public Sub RefreshAutomaticCommissions(gross As Decimal, net As Decimal)
        If FormType <> 1 Then Return
        Execute(Sub(c, t)
                    ' Only visible lines, rules whose value contains %, and commission rows whose
                    ' stored value has no % are updated; a percent that does not convert is
                    ' skipped.
                    Using command = MakeCommand(
                        c, t, "IF COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemNisbaID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraNisba',N'FatoraHarakaID') IS NOT NULL EXEC sys.sp_executesql N'UPDATE r SET NisbaQema=" &
                        "CONVERT(nvarchar(60),CONVERT(decimal(28,3),ROUND(" &
                        "CASE WHEN @gross=0 THEN 0 ELSE ISNULL(h.Sum,0)*@net" &
                        "/@gross END*TRY_CONVERT(decimal(28,9),REPLACE(" &
                        "n.ItemNisbaQema,''%'',''''))/100,3))) FROM " &
                        "dbo.TblFatoraNisba r JOIN dbo.TblFatoraHaraka h ON " &
                        "h.IDNumber=r.FatoraHarakaID AND h.FatoraID=r.FatoraID " &
                        "AND h.DocumentType=r.DocumentType JOIN dbo.TblItemNisba" &
                        " n ON n.IDNumber=r.ItemNisbaID AND n.ItemID=h.ItemID " &
                        "AND n.TreeID=r.TreeID WHERE r.FatoraID=@invoice AND " &
                        "r.DocumentType=@sheet AND ISNULL(h.HideRow,0)=0 AND " &
                        "CHARINDEX(''%'',n.ItemNisbaQema)>0 AND " &
                        "CHARINDEX(''%'',r.NisbaQema)=0 AND TRY_CONVERT(" &
                        "decimal(28,9),REPLACE(n.ItemNisbaQema,''%''," &
                        "'''')) IS NOT NULL', N'@invoice bigint,@sheet bigint," &
                        "@gross decimal(28,9),@net decimal(28,9)',@invoice," &
                        "@sheet,@gross,@net")
                        command.Parameters.Add(
                            "@gross", SqlDbType.Decimal).Value = gross
                        ' Precision 28 and scale 9 match the decimal(28,9) declaration inside the
                        ' sp_executesql parameter list.
                        command.Parameters("@gross").Precision = 28
                        command.Parameters("@gross").Scale = 9
                        command.Parameters.Add(
                            "@net", SqlDbType.Decimal).Value = net
                        command.Parameters("@net").Precision = 28
                        command.Parameters("@net").Scale = 9
                        command.ExecuteNonQuery()
                    End Using
                End Sub)
    End Sub

    ''' <summary>
    ''' Saves a serial number: serialID 0 inserts, a positive ID updates. It returns the new
    ''' identity or the unchanged ID. The serial is trimmed, must be unique within the document, and
    ''' new inserts are capped by the line's absolute quantity.
    ''' </summary>
    Public Function SaveSerial(serialID As Long, lineID As Long,
                               serial As String, purchaseQuantity As Decimal,
                               saleQuantity As Decimal) As Long
        If serialID < 0 OrElse lineID <= 0 OrElse
           String.IsNullOrWhiteSpace(serial) Then _
            Throw New ArgumentException("اختر الصنف واكتب الرقم التسلسلي.")
        Dim created As Long
        ' Starts as serialID so an update returns the same ID. An insert overwrites it from inside
        ' the delegate, and if Execute throws the method never returns.
        created = serialID
        Execute(
            Sub(c, t)
                Dim itemID As Long
                Dim quantity As Decimal
                Using command = MakeCommand(c, t,
                    "SELECT ItemID,Kmia " &
                    "FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) " &
                    "WHERE IDNumber=@line AND FatoraID=@invoice " &
                    "AND DocumentType=@sheet")
                    command.Parameters.Add(
                        "@line", SqlDbType.BigInt).Value = lineID
                    Using reader = command.ExecuteReader()
                        If Not reader.Read() Then _
                            Throw New DBConcurrencyException(
                                "الصنف لا يتبع المستند المفتوح.")
                        itemID = Convert.ToInt64(reader("ItemID"))
                        ' The quantity is taken as an absolute value, so Kmia -3 and 3 both allow
                        ' three serials; NULL counts as 0, which blocks every insert.
                        quantity = Math.Abs(
                            If(Convert.IsDBNull(reader("Kmia")), 0D,
                               Convert.ToDecimal(reader("Kmia"))))
                    End Using
                End Using
                Using command = MakeCommand(c, t,
                    "SELECT COUNT(*) FROM dbo.TblSerialNumber " &
                    "WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND " &
                    "DocumentType=@sheet AND SerialNumber=@serial AND " &
                    "SerialID<>@id")
                    command.Parameters.Add(
                        "@serial", SqlDbType.NVarChar, -1).Value =
                        serial.Trim()
                    command.Parameters.Add(
                        "@id", SqlDbType.BigInt).Value = serialID
                    If Convert.ToInt64(command.ExecuteScalar()) > 0 Then _
                        Throw New InvalidOperationException(
                            "الرقم التسلسلي موجود في المستند بالفعل.")
                End Using
                If serialID = 0 Then
                    Using command = MakeCommand(c, t,
                        "SELECT COUNT(*) FROM dbo.TblSerialNumber " &
                        "WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND " &
                        "DocumentType=@sheet AND ItemIDNumber=@line")
                        command.Parameters.Add(
                            "@line", SqlDbType.BigInt).Value = lineID
                        ' Example: quantity 3 with 3 serials already on the line means 3 >= 3, so
                        ' a fourth insert is rejected. Updates skip this count.
                        If Convert.ToDecimal(command.ExecuteScalar()) >=
                            quantity Then _
                            Throw New InvalidOperationException(
                                "وصلت إلى عدد الأرقام التسلسلية المسموح " &
                                "لكمية الصنف.")
                    End Using
                End If
                ' The UPDATE also requires the serial's line and item to match, so an ID belonging
                ' to another line or document updates 0 rows and throws.
                Using command = MakeCommand(
                    c, t,
                    If(serialID = 0,
                       "INSERT dbo.TblSerialNumber(" &
                       "ItemIDNumber,SerialItemID,DocumentType,FatoraID," &
                       "SerialNumber,SerialKmiaShra,SerialKmiaPay" &
                       ") VALUES(@line,@item,@sheet,@invoice,@serial," &
                       "@purchase,@sale);SELECT CONVERT(bigint," &
                       "SCOPE_IDENTITY())",
                       "UPDATE dbo.TblSerialNumber SET SerialNumber=" &
                       "@serial,SerialKmiaShra=@purchase,SerialKmiaPay=" &
                       "@sale WHERE SerialID=@id AND ItemIDNumber=@line " &
                       "AND SerialItemID=@item AND FatoraID=@invoice " &
                       "AND DocumentType=@sheet"))
                    command.Parameters.Add(
                        "@line", SqlDbType.BigInt).Value = lineID
                    command.Parameters.Add(
                        "@item", SqlDbType.BigInt).Value = itemID
                    command.Parameters.Add(
                        "@id", SqlDbType.BigInt).Value = serialID
                    command.Parameters.Add(
                        "@serial", SqlDbType.NVarChar, -1).Value =
                        serial.Trim()
                    command.Parameters.AddWithValue(
                        "@purchase", purchaseQuantity)
                    command.Parameters.AddWithValue(
                        "@sale", saleQuantity)
                    If serialID = 0 Then
                        ' SCOPE_IDENTITY runs in the same batch as the INSERT and is converted to
                        ' bigint there.
                        created = Convert.ToInt64(command.ExecuteScalar())
                    ElseIf command.ExecuteNonQuery() <> 1 Then
                        Throw New DBConcurrencyException(
                            "الرقم التسلسلي لا يتبع الصنف في المستند " &
                            "المفتوح.")
                    End If
                End Using
            End Sub)
        Return created
    End Function

    ''' <summary>
    ''' Deletes only when the ID, line and document all match; any other count than one raises a
    ''' concurrency exception and rolls back.
    ''' </summary>
    Public Sub DeleteSerial(serialID As Long, lineID As Long)
        If serialID <= 0 OrElse lineID <= 0 Then _
            Throw New ArgumentException("اختر الرقم التسلسلي أولاً.")
        Execute(Sub(c, t)
                    Using command = MakeCommand(c, t,
                        "DELETE FROM dbo.TblSerialNumber WHERE " &
                        "SerialID=@id AND ItemIDNumber=@line AND " &
                        "FatoraID=@invoice AND DocumentType=@sheet")
                        command.Parameters.Add(
                            "@id", SqlDbType.BigInt).Value = serialID
                        command.Parameters.Add(
                            "@line", SqlDbType.BigInt).Value = lineID
                        If command.ExecuteNonQuery() <> 1 Then _
                            Throw New DBConcurrencyException(
                                "تغير الرقم التسلسلي أو لا يتبع المستند المفتوح.")
                    End Using
                End Sub)
    End Sub

    ''' <summary>
    ''' Changes one line's store. It rejects FormTypes 10 and 14, lines flagged IsEntajRow, and
    ''' sheets with a fixed FatoraStoreID. The target store must exist, and for a real actor the
    ''' ChangeStore permission is checked against the current header before the guarded UPDATE.
    ''' </summary>
    Public Sub ChangeLineStore(lineID As Long, newStoreID As Long)
        If FormType = 10 OrElse FormType = 14 Then Throw New InvalidOperationException(
            "لا يمكن تغيير مخزن هذا الصنف من هنا.")
        If lineID <= 0 OrElse newStoreID <= 0 Then Throw New ArgumentException(
            "اختر الصنف والمخزن أولًا.")
        Execute(Sub(c, t)
                    Using command = MakeCommand(
                        c, t,
                        "SELECT StoreID, ISNULL(IsEntajRow,0) AS IsEntajRow " &
                        "FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) " &
                        "WHERE IDNumber=@line AND FatoraID=@invoice AND " &
                        "DocumentType=@sheet")
                        command.Parameters.Add(
                            "@line", SqlDbType.BigInt).Value = lineID
                        Using reader = command.ExecuteReader()
                            If Not reader.Read() Then _
                                Throw New DBConcurrencyException(
                                    "الصنف لا يتبع المستند المفتوح.")
                            If Convert.ToInt32(reader("IsEntajRow")) = 1 Then _
                                Throw New InvalidOperationException(
                                    "لا يمكن تغيير مخزن هذا الصنف من هنا.")
                        End Using
                    End Using
                    Using command = MakeCommand(
                        c, t,
                        "SELECT ISNULL(FatoraStoreID,0) FROM " &
                        "dbo.TblSheet WITH(HOLDLOCK) " &
                        "WHERE SheetID=@sheet")
                        ' Any non-zero FatoraStoreID on the sheet means the store is fixed for the
                        ' whole sheet, so per-line changes are refused.
                        If Convert.ToInt64(command.ExecuteScalar()) <> 0 _
                            Then _
                            Throw New InvalidOperationException(
                                "المخزن ثابت في هذا الدفتر ولا يمكن " &
                                "تغييره للصنف.")
                    End Using
                    Using command = MakeCommand(
                        c, t,
                        "SELECT COUNT(*) FROM dbo.TblStore WITH(HOLDLOCK) " &
                        "WHERE StoreID=@store")
                        command.Parameters.Add(
                            "@store", SqlDbType.BigInt).Value = newStoreID
                        If Convert.ToInt64(
                            command.ExecuteScalar()) = 0 Then _
                            Throw New InvalidOperationException(
                                "المخزن المحدد غير موجود.")
                    End Using
                    ' The header is read again inside this transaction so the ChangeStore
                    ' evaluation uses its current SaveUser.
                    If _authority.Actor <> 0 Then
                        Dim header = ReadTable(
                            c, t, "SELECT * FROM dbo.TblFatora WITH(UPDLOCK," &
                            "HOLDLOCK) WHERE FatoraID=@invoice AND " &
                            "DocumentType=@sheet")
                        Dim group As New DataTable()
                        Using command = New SqlCommand(
                            "SELECT s.* FROM dbo.TblUser u WITH(HOLDLOCK) " &
                            "JOIN dbo.TblSecurity s WITH(HOLDLOCK) " &
                            "ON s.GroupNo=u.GroupNo WHERE u.UserNo=@actor",
                            c, t)
                            Using adapter As New SqlDataAdapter(command)
                                command.Parameters.Add(
                                    "@actor", SqlDbType.BigInt).Value =
                                    _authority.Actor
                                adapter.Fill(group)
                            End Using
                        End Using
                        RequireStoreChangePermissionFromRows(
                            header.Rows(0), group)
                    End If
                    ' The UPDATE repeats the IsEntajRow condition, so a line flagged after the
                    ' earlier read changes 0 rows and throws.
                    Using command = MakeCommand(
                        c, t,
                        "UPDATE dbo.TblFatoraHaraka SET StoreID=@store WHERE " &
                        "IDNumber=@line AND FatoraID=@invoice AND " &
                        "DocumentType=@sheet AND ISNULL(IsEntajRow,0)<>1")
                        command.Parameters.Add(
                            "@line", SqlDbType.BigInt).Value = lineID
                        command.Parameters.Add(
                            "@store", SqlDbType.BigInt).Value = newStoreID
                        If command.ExecuteNonQuery() <> 1 Then _
                            Throw New DBConcurrencyException(
                                "الصنف لا يتبع المستند المفتوح.")
                    End Using
                End Sub)
    End Sub

    ''' <summary>
    ''' Sets RealCheckOutDate, or NULL when value is Nothing, on every document in this sheet that
    ''' shares the reservation. Each member is locked and must pass the mutation check, authority,
    ''' EditDraft and AllowCheckOut checks. Its RoomStatus must be NULL, -1 or 1, and the date must
    ''' fall within its stay.
    ''' </summary>
    Public Sub SetReservationCheckout(value As Date?)
        Execute(Sub(c, t)
                    ' Execute has already confirmed the header row exists, so Rows(0) is present.
                    Dim header = ReadTable(
                        c, t, "SELECT * FROM dbo.TblFatora WITH(UPDLOCK," &
                        "HOLDLOCK) WHERE FatoraID=@invoice AND " &
                        "DocumentType=@sheet").Rows(0)
                    If header.IsNull("HajezID") OrElse
                       Convert.ToInt64(header("HajezID")) <= 0 OrElse
                       header.IsNull("HajezDocumentType") Then _
                        Throw New InvalidOperationException(
                            "لا يوجد حجز محفوظ مرتبط بهذا المستند.")
                    Dim members As New DataTable()
                    Using command = MakeCommand(
                        c, t, "SELECT * FROM dbo.TblFatora WITH(UPDLOCK," &
                        "HOLDLOCK) WHERE HajezID=@reservation AND " &
                        "HajezDocumentType=@reservationSheet AND " &
                        "DocumentType=@sheet ORDER BY FatoraID")
                        Using adapter As New SqlDataAdapter(command)
                            command.Parameters.Add(
                                "@reservation", SqlDbType.BigInt).Value =
                                header("HajezID")
                            command.Parameters.Add(
                                "@reservationSheet", SqlDbType.BigInt).Value =
                                header("HajezDocumentType")
                            adapter.Fill(members)
                        End Using
                    End Using
                    Dim cg = ReadTable(
                        c, t, "SELECT * FROM dbo.TblSheet " &
                        "WITH(HOLDLOCK) WHERE SheetID=@sheet")
                    ' Every member is validated before anything is written, so one failing member
                    ' blocks the update for the whole reservation.
                    For Each member As DataRow In members.Rows
                        Dim memberID =
                            Convert.ToInt64(member("FatoraID"))
                        SilaInvoiceDocumentPostingService.
                            AssertInvoiceMutationAllowed(
                                c, t, memberID, Sheet, True)
                        Dim lines As New DataTable()
                        Using command = New SqlCommand(
                            "SELECT * FROM dbo.TblFatoraHaraka WITH(UPDLOCK," &
                            "HOLDLOCK) WHERE FatoraID=@member AND " &
                            "DocumentType=@sheet", c, t)
                            Using adapter As New SqlDataAdapter(command)
                                command.Parameters.Add(
                                    "@member", SqlDbType.BigInt).Value =
                                    memberID
                                command.Parameters.Add(
                                    "@sheet", SqlDbType.BigInt).Value = Sheet
                                adapter.Fill(lines)
                            End Using
                        End Using
                        If Not _authority.AllowsInvoiceDraftEdit(
                                c, t, member, cg.Rows(0), lines, FormType) Then _
                            Throw New UnauthorizedAccessException(
                                "يجب أن تكون جميع مستندات الحجز معلقة " &
                                "ومسموحاً لك بتعديلها.")
                        RequireFreshLegacyEdit(c, t, member)
                        RequireFreshOperationPermission(c, t, "AllowCheckOut")
                        If Not member.IsNull("RoomStatus") AndAlso
                           Convert.ToInt32(member("RoomStatus")) <> -1 AndAlso
                           Convert.ToInt32(member("RoomStatus")) <> 1 Then _
                            Throw New InvalidOperationException(
                                "تسجيل الخروج متاح للحجز المؤكد فقط.")
                        ' Dates are compared by day. Example: check-in on day 10 and check-out on
                        ' day 14 accepts day 14 and rejects day 15; a member missing either date
                        ' rejects any value.
                        If value.HasValue AndAlso
                           (member.IsNull("CheckInDate") OrElse
                            member.IsNull("CheckOutDate") OrElse
                            value.Value.Date <
                            Convert.ToDateTime(
                                member("CheckInDate")).Date OrElse
                            value.Value.Date >
                            Convert.ToDateTime(
                                member("CheckOutDate")).Date) Then _
                            Throw New InvalidOperationException(
                                "تاريخ الخروج الفعلي يجب أن يقع ضمن مدة " &
                                "جميع مستندات الحجز.")
                    Next
                    Using command = MakeCommand(
                        c, t, "UPDATE dbo.TblFatora SET " &
                        "RealCheckOutDate=@date WHERE HajezID=@reservation " &
                        "AND HajezDocumentType=@reservationSheet AND " &
                        "DocumentType=@sheet")
                        command.Parameters.Add(
                            "@reservation", SqlDbType.BigInt).Value =
                            header("HajezID")
                        command.Parameters.Add(
                            "@reservationSheet", SqlDbType.BigInt).Value =
                            header("HajezDocumentType")
                        command.Parameters.Add(
                            "@date", SqlDbType.DateTime).Value =
                            If(value.HasValue, CType(value.Value, Object),
                               DBNull.Value)
                        ' The member rows stay locked under HOLDLOCK, so the UPDATE must touch
                        ' exactly that many rows; any other count means the set changed.
                        If command.ExecuteNonQuery() <> members.Rows.Count Then _
                            Throw New DBConcurrencyException(
                                "تغيرت مستندات الحجز أثناء الحفظ.")
                    End Using
                End Sub)
    End Sub
    ''' <summary>
    ''' Reads the AllowCheckOut value of the actor's group inside the transaction. A missing user,
    ''' NULL or any value other than 1 denies; Actor 0 skips the check.
    ''' </summary>
    Private Sub RequireFreshOperationPermission(connection As SqlConnection,
                                                transaction As SqlTransaction,
                                                permission As String)
        If _authority.Actor = 0 Then Exit Sub
        Using command As New SqlCommand(
            "SELECT s.AllowCheckOut FROM dbo.TblUser u WITH(HOLDLOCK) " &
            "JOIN dbo.TblSecurity s WITH(HOLDLOCK) ON s.GroupNo=u.GroupNo " &
            "WHERE u.UserNo=@actor", connection, transaction)
            command.Parameters.Add("@actor", SqlDbType.BigInt).Value =
                _authority.Actor
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse Convert.IsDBNull(value) OrElse
                    Convert.ToInt32(value) <> 1 Then _
                Throw New UnauthorizedAccessException(
                    "لا تملك صلاحية تسجيل الخروج الآن.")
        End Using
    End Sub
    ''' <summary>
    ''' Runs one operation in its own serializable transaction. The steps are: lock and revalidate,
    ''' assert mutation is allowed, read and lock the header, sheet and lines, check authority and
    ''' EditDraft, compare snapshot and header baseline. Then it runs the delegate, re-reads and
    ''' re-checks, captures the new snapshot and stamp, and commits. Cached state changes only after
    ''' a successful commit.
    ''' </summary>
    Private Sub Execute(change As Action(Of SqlConnection, SqlTransaction),
                        Optional writes As Boolean = True)
        ' Once a write may or may not have committed, nothing further is attempted on this
        ' instance.
        If _uncertain Then Throw New InvalidOperationException(
            "تعذر تأكيد نتيجة الحفظ السابق؛ أغلق المستند وأعد قراءة " &
            "المستند قبل إعادة المحاولة.")
        Dim mutationAttempted = False
        Dim committed = False
        Try
            Using connection As New SqlConnection(_source)
                connection.Open()
                ' Serializable isolation plus the lock hints keep the header, sheet and lines
                ' locked until commit, so the checks still hold when the delegate writes.
                Using transaction = connection.BeginTransaction(
                    IsolationLevel.Serializable)
                    Try
                        SilaPermissionPriorPolicyStore.LockCompanyForRead(
                            connection, transaction)
                        SilaPermissionEvaluator.RevalidateForWrite(connection,
                            transaction)
                        SilaInvoiceDocumentPostingService.
                            AssertInvoiceMutationAllowed(
                                connection, transaction, Invoice, Sheet, True)
                        Dim header = ReadTable(connection, transaction,
                            "SELECT * FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) " &
                            "WHERE FatoraID=@invoice AND DocumentType=@sheet")
                        Dim cg = ReadTable(connection, transaction,
                            "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) " &
                            "WHERE SheetID=@sheet")
                        Dim lines = ReadTable(connection, transaction,
                            "SELECT * FROM dbo.TblFatoraHaraka WITH(UPDLOCK," &
                            "HOLDLOCK) WHERE FatoraID=@invoice AND " &
                            "DocumentType=@sheet")
                        ' Authority is checked against the pre-change state and requires exactly
                        ' one header and one sheet row.
                        If header.Rows.Count <> 1 OrElse cg.Rows.Count <> 1 _
                           OrElse
                           Not _authority.AllowsInvoiceDraftEdit(
                                connection, transaction, header.Rows(0),
                                cg.Rows(0), lines, FormType) Then _
                            Throw New UnauthorizedAccessException(
                                "لا تملك صلاحية تعديل هذا المستند أو " &
                                "تغيرت جلسة العمل؛ أعد فتحه.")
                        RequireFreshLegacyEdit(connection, transaction,
                            header.Rows(0))
                        Dim current = SilaInvoiceDocumentPostingService.
                            CaptureSnapshot(connection, transaction,
                                Invoice, Sheet, FormType, True)
                        ' With no expected snapshot, as after CaptureHeaderWriter, this comparison
                        ' is skipped until the first commit stores one.
                        If _snapshot IsNot Nothing AndAlso
                           Not String.Equals(
                               _snapshot, current, StringComparison.Ordinal) _
                            Then _
                            Throw New DBConcurrencyException(
                                "تغير المستند أو بياناته في جلسة أخرى؛ " &
                                "أغلق المستند وأعد فتحها.")
                        If _headerSnapshot IsNot Nothing Then _
                            RequireOriginalHeader(
                                _headerSnapshot.Rows(0), header.Rows(0))
                        If change IsNot Nothing Then
                            change(connection, transaction)
                            ' The delegate may have changed the header and lines, so they are
                            ' re-read and the mutation rule is asserted against the new state.
                            header = ReadTable(
                                connection, transaction,
                                "SELECT * FROM dbo.TblFatora WITH(UPDLOCK," &
                                "HOLDLOCK) WHERE FatoraID=@invoice AND " &
                                "DocumentType=@sheet")
                            lines = ReadTable(
                                connection, transaction,
                                "SELECT * FROM dbo.TblFatoraHaraka WITH(" &
                                "UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice " &
                                "AND DocumentType=@sheet")
                            SilaInvoiceDocumentPostingService.
                                AssertInvoiceMutationAllowed(
                                    connection, transaction,
                                    Invoice, Sheet, True)
                        End If
                        ' Runs on every path; the header and lines are post-change when a delegate
                        ' ran, but the sheet row is the one read before the change.
                        If Not _authority.AllowsInvoiceDraftEdit(
                                connection, transaction, header.Rows(0),
                                cg.Rows(0), lines, FormType) Then _
                            Throw New UnauthorizedAccessException(
                                "تغيرت صلاحية تعديل المستند أثناء العملية.")
                        ' A validation-only call reuses the snapshot it just compared instead of
                        ' capturing a second one.
                        Dim nextSnapshot =
                            If(change Is Nothing, current,
                               SilaInvoiceDocumentPostingService.
                                    CaptureSnapshot(connection, transaction,
                                        Invoice, Sheet, FormType, True))
                        Dim net = If(header.Rows(0).IsNull("CurrFatoraAlsafy"),
                            0D, Convert.ToDecimal(
                                header.Rows(0)("CurrFatoraAlsafy")))
                        Dim readStamp =
                            If(change Is Nothing, Nothing,
                               SilaInvoiceLineOrderService.
                                    ReadOpeningStampWithLockHeld(
                                        connection, transaction,
                                        Invoice, Sheet))
                        ' Set just before Commit. If Commit throws after a write, the outcome is
                        ' unknown and the outer handler latches _uncertain; failures before this
                        ' point leave it False.
                        mutationAttempted = writes AndAlso change IsNot Nothing
                        transaction.Commit()
                        committed = True
                        _snapshot = nextSnapshot
                        _net = net
                        If readStamp IsNot Nothing Then _
                            _committedReadStamp = readStamp
                        _headerSnapshot = header.Copy()
                        If writes AndAlso change IsNot Nothing Then _
                            _hasChanges = True
                    Catch
                        ' Rollback errors are discarded so the original exception is the one
                        ' rethrown.
                        Try : transaction.Rollback() : Catch : End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch
            ' After a successful commit the change is durable, so exceptions raised afterwards,
            ' such as while disposing, are not propagated.
            If committed Then Return
            If mutationAttempted Then _uncertain = True
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Demands the ChangeStore permission only when one of the four store columns differs between
    ''' header and desired, with NULL, Nothing and DBNull all read as 0. Example: header NULL,
    ''' desired 0 counts as no change; desired 7 counts as a change. The actor's group row is read
    ''' fresh, and the evaluation uses SaveUser as owner and this sheet.
    ''' </summary>
    Private Sub RequireStoreChange(
            connection As SqlConnection,
            transaction As SqlTransaction,
            header As DataRow,
            desired As IDictionary(Of String, Object))
        If _authority.Actor = 0 Then Exit Sub
        Dim changed = False
        For Each columnName In {
            "StoreID", "FromStoreID", "ToStoreID", "EntajStoreID"}
            If header.Table.Columns.Contains(columnName) AndAlso
               desired.ContainsKey(columnName) AndAlso
               (If(header.IsNull(columnName), 0L,
                Convert.ToInt64(header(columnName))) <>
                If(desired(columnName) Is Nothing OrElse
                    Convert.IsDBNull(desired(columnName)),
                   0L, Convert.ToInt64(desired(columnName)))) Then _
                changed = True
        Next
        If Not changed Then Exit Sub

        Dim group As New DataTable()
        Using command = New SqlCommand(
            "SELECT s.* FROM dbo.TblUser u WITH(HOLDLOCK) JOIN " &
            "dbo.TblSecurity s WITH(HOLDLOCK) ON s.GroupNo=u.GroupNo WHERE " &
            "u.UserNo=@actor", connection, transaction)
            Using adapter As New SqlDataAdapter(command)
                command.Parameters.Add(
                    "@actor", SqlDbType.BigInt).Value = _authority.Actor
                adapter.Fill(group)
            End Using
        End Using
        ' The descriptor is the catalog entry for the legacy ChangeStore field with action Access;
        ' without it, or without exactly one group row, the write is refused.
        Dim listed = SilaPermissionCatalog.FindByLegacyField("ChangeStore")
        Dim descriptor = listed.FirstOrDefault(
            Function(item) String.Equals(
                item.ActionName, "Access", StringComparison.OrdinalIgnoreCase))
        If group.Rows.Count <> 1 OrElse descriptor Is Nothing Then _
            Throw New UnauthorizedAccessException(
                "تعذر التحقق من صلاحية تغيير مخزن المستند.")
        Dim context As New VelratoPermissionContext With {
            .ResourceKey = descriptor.ResourceKey,
            .OwnerUserNo =
                Convert.ToInt64(header("SaveUser")),
            .SheetID = Sheet
        }
        If Not SilaPermissionEvaluator.EvaluateForRevalidatedWriter(
               _authority.Actor,
               group.Rows(0), descriptor.PermissionKey, context, False).
               ExecuteAllowed Then _
            Throw New UnauthorizedAccessException(
                "لا تملك صلاحية تغيير مخزن المستند.")
    End Sub

    ''' <summary>
    ''' Same change detection as RequireStoreChange, but the permission is judged against a group
    ''' row the caller already read.
    ''' </summary>
    Private Sub RequireStoreChangeFromRows(header As DataRow,
                                          desired As IDictionary(Of String, Object),
                                          legacy As DataTable)
        If _authority.Actor = 0 Then Exit Sub
        Dim changed = False
        For Each columnName In {
            "StoreID", "FromStoreID", "ToStoreID", "EntajStoreID"}
            If header.Table.Columns.Contains(columnName) AndAlso
               desired.ContainsKey(columnName) AndAlso
               (If(header.IsNull(columnName), 0L,
                   Convert.ToInt64(header(columnName))) <>
                If(desired(columnName) Is Nothing OrElse
                    Convert.IsDBNull(desired(columnName)),
                   0L, Convert.ToInt64(desired(columnName)))) Then _
                changed = True
        Next
        If Not changed Then Exit Sub
        RequireStoreChangePermissionFromRows(header, legacy)
    End Sub

    ''' <summary>
    ''' Evaluates ChangeStore unconditionally for a real actor; callers decide whether a store
    ''' change is involved.
    ''' </summary>
    Private Sub RequireStoreChangePermissionFromRows(header As DataRow,
                                                     legacy As DataTable)
        If _authority.Actor = 0 Then Exit Sub
        Dim listed = SilaPermissionCatalog.FindByLegacyField("ChangeStore")
        Dim descriptor = listed.FirstOrDefault(
            Function(item) String.Equals(
                item.ActionName, "Access", StringComparison.OrdinalIgnoreCase))
        If legacy.Rows.Count <> 1 OrElse descriptor Is Nothing Then _
            Throw New UnauthorizedAccessException(
                "تعذر التحقق من صلاحية تغيير مخزن المستند.")
        Dim context As New VelratoPermissionContext With {
            .ResourceKey = descriptor.ResourceKey,
            .OwnerUserNo = Convert.ToInt64(header("SaveUser")),
            .SheetID = Sheet}
        If Not SilaPermissionEvaluator.EvaluateForRevalidatedWriter(
               _authority.Actor,
               legacy.Rows(0), descriptor.PermissionKey, context, False).
               ExecuteAllowed Then _
            Throw New UnauthorizedAccessException(
                "لا تملك صلاحية تغيير مخزن المستند.")
    End Sub

    ''' <summary>
    ''' True only for a real actor who saved the document, when it is still pending, not deleted and
    ''' not printed. Missing or NULL status columns do not block. Such drafts skip the EditDraft
    ''' check in the RequireFresh* methods.
    ''' </summary>
    Private Function IsOwnPendingDraft(header As DataRow) As Boolean
        If _authority.Actor = 0 OrElse header Is Nothing OrElse
           Not header.Table.Columns.Contains("SaveUser") OrElse
           header.IsNull("SaveUser") Then Return False
        If header.Table.Columns.Contains("DocumentWait") AndAlso
           Not header.IsNull("DocumentWait") AndAlso
           Convert.ToInt32(header("DocumentWait"),
                Globalization.CultureInfo.InvariantCulture) <> 1 _
            Then Return False
        If header.Table.Columns.Contains("Del") AndAlso
           Not header.IsNull("Del") AndAlso
           Convert.ToInt32(header("Del"),
                Globalization.CultureInfo.InvariantCulture) <> 0 _
            Then Return False
        If header.Table.Columns.Contains("FatoraPrinted") AndAlso
           Not header.IsNull("FatoraPrinted") AndAlso
           Convert.ToInt32(header("FatoraPrinted"),
                Globalization.CultureInfo.InvariantCulture) <> 0 _
            Then Return False
        Return Convert.ToInt64(header("SaveUser"),
            Globalization.CultureInfo.InvariantCulture) = _authority.Actor
    End Function

    ''' <summary>
    ''' For anything but the actor's own pending draft, re-reads the group row and evaluates the
    ''' FormType's EditDraft permission with owner, sheet and header store. An empty store counts as
    ''' 0.
    ''' </summary>
    Private Sub RequireFreshLegacyEdit(
            connection As SqlConnection,
            transaction As SqlTransaction,
            header As DataRow)
        If _authority.Actor = 0 OrElse IsOwnPendingDraft(header) Then _
            Exit Sub
        Dim group As New DataTable()
        Using command = New SqlCommand(
            "SELECT s.* FROM dbo.TblUser u WITH(HOLDLOCK) JOIN " &
            "dbo.TblSecurity s WITH(HOLDLOCK) ON s.GroupNo=u.GroupNo WHERE " &
            "u.UserNo=@actor", connection, transaction)
            Using adapter As New SqlDataAdapter(command)
                command.Parameters.Add(
                    "@actor", SqlDbType.BigInt).Value = _authority.Actor
                adapter.Fill(group)
            End Using
        End Using
        Dim key = SilaPermissionCatalog.DocumentPermissionKey(
            FormType, "EditDraft")
        Dim descriptor = SilaPermissionCatalog.Find(key)
        If group.Rows.Count <> 1 OrElse descriptor Is Nothing Then _
            Throw New UnauthorizedAccessException(
                "تعذر التحقق من صلاحية تعديل المستند الحالية.")
        Dim context As New VelratoPermissionContext With {
            .ResourceKey = descriptor.ResourceKey,
            .OwnerUserNo = Convert.ToInt64(header("SaveUser")),
            .SheetID = Sheet,
            .StoreID = If(header.IsNull("StoreID"), 0L,
                Convert.ToInt64(header("StoreID")))}
        If Not SilaPermissionEvaluator.EvaluateForRevalidatedWriter(
               _authority.Actor, group.Rows(0), key, context, False).ExecuteAllowed Then _
            Throw New UnauthorizedAccessException(
                "لا تملك صلاحية تعديل هذا المستند الآن.")
    End Sub


    ''' <summary>
    ''' Same EditDraft evaluation as RequireFreshLegacyEdit, using a group row the caller supplied
    ''' instead of reading one.
    ''' </summary>
    Private Sub RequireFreshLegacyEditFromRows(header As DataRow,
                                              legacy As DataTable)
        If _authority.Actor = 0 OrElse IsOwnPendingDraft(header) Then _
            Exit Sub
        Dim key = SilaPermissionCatalog.DocumentPermissionKey(
            FormType, "EditDraft")
        Dim descriptor = SilaPermissionCatalog.Find(key)
        If legacy.Rows.Count <> 1 OrElse descriptor Is Nothing Then _
            Throw New UnauthorizedAccessException(
                "تعذر التحقق من صلاحية تعديل المستند الحالية.")
        Dim context As New VelratoPermissionContext With {
            .ResourceKey = descriptor.ResourceKey,
            .OwnerUserNo = Convert.ToInt64(header("SaveUser")),
            .SheetID = Sheet,
            .StoreID = If(header.IsNull("StoreID"), 0L,
                Convert.ToInt64(header("StoreID")))}
        If Not SilaPermissionEvaluator.EvaluateForRevalidatedWriter(
               _authority.Actor, legacy.Rows(0), key, context, False).
               ExecuteAllowed Then _
            Throw New UnauthorizedAccessException(
                "لا تملك صلاحية تعديل هذا المستند الآن.")
    End Sub
    ''' <summary>
    ''' Byte arrays are compared by content, because Object.Equals on arrays compares references;
    ''' other values use Object.Equals.
    ''' </summary>
    Private Shared Function HeaderValueEquals(left As Object,
                                              right As Object) As Boolean
        If TypeOf left Is Byte() AndAlso TypeOf right Is Byte() Then _
            Return CType(left, Byte()).SequenceEqual(CType(right, Byte()))
        Return Object.Equals(left, right)
    End Function
    ''' <summary>
    ''' These fields may change while a document is open, so they are excluded from the header
    ''' baseline comparison and are never written by SaveHeader.
    ''' </summary>
    Private Shared Function IsOperationalHeaderField(name As String) As Boolean
        Return name.Equals("FatoraBusy", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("FatoraBusyUntil", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("FatoraBusyUser", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("FatoraBusyHost", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("FatoraPrinted", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("FatoraTaslemPrinted", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("VarianceAwaiting", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("DocumentClassification", StringComparison.OrdinalIgnoreCase) OrElse
            IsOrderWorkflowStateField(name)
    End Function

    Private Shared Function IsOrderWorkflowStateField(name As String) As Boolean
        Return name.Equals("FulfilState", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("BillState", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("OrderState", StringComparison.OrdinalIgnoreCase) OrElse
            name.Equals("OrderClosedBy", StringComparison.OrdinalIgnoreCase)
    End Function
    Private Function MakeCommand(connection As SqlConnection,
                                 transaction As SqlTransaction,
                                 sql As String) As SqlCommand
        Dim command As New SqlCommand(sql, connection, transaction)
        command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = Invoice
        command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = Sheet
        Return command
    End Function

    Private Function ReadTable(connection As SqlConnection,
                               transaction As SqlTransaction,
                               sql As String) As DataTable
        Dim table As New DataTable()
        Using command = MakeCommand(connection, transaction, sql)
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(table)
            End Using
        End Using
        Return table
    End Function
End Class
