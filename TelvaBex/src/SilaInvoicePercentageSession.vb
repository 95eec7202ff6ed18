' Keeps one saved invoice document's percentage rows (dbo.TblFatoraNisba) under guarded edit, and
' offers a separate unguarded read for review. Open builds the session, captures the current
' authority once and runs a first validation that stores a document snapshot. Every later read,
' save or delete goes through Execute, which opens a serializable transaction, rechecks
' permissions and locks, compares the stored snapshot, runs the change and, only after commit,
' refreshes the snapshot, net amount and change flag. If a write's commit outcome is unknown, the
' session refuses all further calls.
Imports System.Data.SqlClient

Friend NotInheritable Class SilaInvoicePercentageSession
    Public ReadOnly Invoice As Long
    Public ReadOnly Sheet As Long
    Public ReadOnly FormType As Integer

    Private ReadOnly _source As String
    Private ReadOnly _authority As SilaQaidDocumentCommandService.CurrentAuthority
    ''' <summary>
    ''' _snapshot is the last state confirmed by a committed Execute; _uncertain blocks every later
    ''' Execute once set; _hasChanges only turns true after a committed write.
    ''' </summary>
    Private _snapshot As String, _uncertain As Boolean, _net As Decimal, _hasChanges As Boolean

    Public ReadOnly Property HasChanges As Boolean
        Get
            Return _hasChanges
        End Get
    End Property

    ''' <summary>
    ''' Callers can pass this back to Open as expectedSnapshot so that a reopened session fails if
    ''' anything changed in between.
    ''' </summary>
    Public ReadOnly Property Snapshot As String
        Get
            Return _snapshot
        End Get
    End Property

    ''' <summary>
    ''' Taken from the header row read before the change ran, with a null column treated as 0.
    ''' </summary>
    Public ReadOnly Property NetAmount As Decimal
        Get
            Return _net
        End Get
    End Property

    ''' <summary>
    ''' Zero or negative ids mean the document was never saved. The authority is captured once here,
    ''' so every later call is checked against this same captured authority.
    ''' </summary>
    Private Sub New(source As String, invoiceID As Long, sheetID As Long, baseType As Integer)
        If invoiceID <= 0 OrElse sheetID <= 0 Then Throw New InvalidOperationException("احفظ المستند المعلق أولاً قبل تعديل النسب.")
        _source = source : Invoice = invoiceID : Sheet = sheetID : FormType = baseType
        _authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If _authority Is Nothing Then Throw New UnauthorizedAccessException("تعذر التحقق من صلاحية تعديل المستند.")
    End Sub

    Public Shared Function Open(source As String, invoiceID As Long, sheetID As Long, baseType As Integer, Optional expectedSnapshot As String = Nothing) As SilaInvoicePercentageSession
        ' A Nothing expectedSnapshot skips the comparison on the first Execute, so the session
        ' adopts whatever state it finds. A non-null one makes Open throw DBConcurrencyException
        ' if the document differs.
        Dim a As New SilaInvoicePercentageSession(source, invoiceID, sheetID, baseType) With {._snapshot = expectedSnapshot}
        ' writes is True, so the companion-write check runs, but with no change delegate nothing
        ' is marked as changed and _uncertain can't be set.
        a.Execute(Nothing, True) : Return a
    End Function

    ''' <summary>
    ''' Shared and standalone: it uses no transaction, locks, snapshot or authority checks. net and
    ''' editableDraft are outputs only.
    ''' </summary>
    Public Shared Function ReadForReview(source As String, invoiceID As Long, sheetID As Long, ByRef net As Decimal, ByRef editableDraft As Boolean) As DataTable
        ' Assigning Nothing to a Decimal yields 0, so invalid ids return 0, False and an empty
        ' table.
        net = Nothing : editableDraft = False : Dim t As New DataTable
        If invoiceID <= 0 OrElse sheetID <= 0 Then Return t
        Using c As New SqlConnection(source)
            c.Open()
            ' Editable needs DocumentWait = 1, Del not set and a linked QaidDon not set. With no
            ' linked entry, the LEFT JOIN yields null, ISNULL makes it 0, and the draft stays
            ' editable.
            Using cmd As New SqlCommand("SELECT TOP(1) ISNULL(f.CurrFatoraAlsafy,0) AS Net,CASE WHEN ISNULL(f.DocumentWait,0)=1 AND ISNULL(f.Del,0)=0 AND ISNULL(n.QaidDon,0)=0 THEN 1 ELSE 0 END AS Editable FROM dbo.TblFatora f LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID AND ISNULL(f.QaidID,0)<>0 WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet", c)
                cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoiceID : cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                Using r = cmd.ExecuteReader()
                    ' If no header row matches, net stays 0 and editableDraft False, but the ratio
                    ' rows below are still read.
                    If r.Read() Then net = Convert.ToDecimal(r.GetValue(0)) : editableDraft = Convert.ToInt32(r.GetValue(1)) = 1
                End Using
            End Using
            Using cmd As New SqlCommand("SELECT a.*,b.TreeParentID,b.TreeNum,b.TreeNumDoted,b.TreeName,(SELECT TreeNum+'-'+TreeName FROM dbo.TblTree WHERE TreeID=b.TreeParentID) AS TreeParentName FROM dbo.TblFatoraNisba a LEFT JOIN dbo.TblTree b ON b.TreeID=a.TreeID WHERE a.FatoraID=@invoice AND a.DocumentType=@sheet ORDER BY a.IDNumber", c)
                Using da As New SqlDataAdapter(cmd)
                    ' The adapter holds the command object itself, so parameters added after its
                    ' construction are still used by Fill.
                    cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoiceID : cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                    da.Fill(t)
                End Using
            End Using
        End Using
        Return t
    End Function

    ''' <summary>
    ''' This reruns every check and refreshes Snapshot and NetAmount. It throws
    ''' DBConcurrencyException if another session changed the document since the last snapshot.
    ''' </summary>
    Public Sub ValidateCurrent()
        Execute(Nothing, True)
    End Sub

    Public Function ReadRatios() As DataTable
        Dim out As DataTable = Nothing
        ' writes = False skips the companion-write check and leaves HasChanges alone, yet the read
        ' still happens inside the locked, snapshot-checked transaction. The result leaves the
        ' lambda through the captured out variable.
        Execute(Sub(connection, transaction) out = ReadTable(connection, transaction, "SELECT a.*,b.TreeParentID,b.TreeNum,b.TreeNumDoted,b.TreeName,(SELECT TreeNum+'-'+TreeName FROM dbo.TblTree WHERE TreeID=b.TreeParentID) AS TreeParentName FROM dbo.TblFatoraNisba a LEFT JOIN dbo.TblTree b ON b.TreeID=a.TreeID WHERE a.FatoraID=@invoice AND a.DocumentType=@sheet ORDER BY a.IDNumber"), False)
        Return out
    End Function

    ''' <summary>
    ''' A ratioID of 0 inserts and returns the new identity; a positive one updates and returns it
    ''' unchanged.
    ''' </summary>
    Public Function Save(ratioID As Long, accountID As Long, value As String, note As String) As Long
        If ratioID < 0 OrElse accountID <= 0 Then Throw New ArgumentException("اختر الحساب المراد إضافة نسبته.")
        Dim out = ratioID
        Execute(Sub(connection, transaction)
                    ' The UPDATE also filters on invoice and sheet, so an id belonging to another
                    ' document affects zero rows and is rejected below.
                    Dim sql = If(ratioID = 0, "INSERT dbo.TblFatoraNisba(FatoraID,DocumentType,TreeID,NisbaQema,NisbaNote) VALUES(@invoice,@sheet,@tree,@value,@note); SELECT CONVERT(bigint,SCOPE_IDENTITY())", "UPDATE dbo.TblFatoraNisba SET TreeID=@tree,NisbaQema=@value,NisbaNote=@note WHERE IDNumber=@ratio AND FatoraID=@invoice AND DocumentType=@sheet")
                    Using cmd = MakeCommand(connection, transaction, sql)
                        ' Null value or note is stored as an empty string; size -1 maps to
                        ' nvarchar(max).
                        cmd.Parameters.Add("@ratio", SqlDbType.BigInt).Value = ratioID : cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = accountID : cmd.Parameters.Add("@value", SqlDbType.NVarChar, -1).Value = If(value, "") : cmd.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = If(note, "")
                        If ratioID = 0 Then
                            ' Throwing here makes Execute roll the insert back.
                            out = Convert.ToInt64(cmd.ExecuteScalar()) : If out <= 0 Then Throw New DBConcurrencyException("تعذر تأكيد هوية صف النسبة.")
                        ElseIf cmd.ExecuteNonQuery() <> 1 Then
                            Throw New DBConcurrencyException("تغير صف النسبة أو لا يتبع المستند المفتوح؛ أعد فتح النسب.")
                        End If
                    End Using
                End Sub, True)
        Return out
    End Function

    Public Sub Delete(ratioID As Long)
        ' As with update, the document filters turn a foreign or already-deleted id into zero rows
        ' and a DBConcurrencyException.
        If ratioID <= 0 Then Throw New ArgumentException("اختر صف النسبة أولاً.")
        Execute(Sub(connection, transaction)
                    Using cmd = MakeCommand(connection, transaction, "DELETE dbo.TblFatoraNisba WHERE IDNumber=@ratio AND FatoraID=@invoice AND DocumentType=@sheet")
                        cmd.Parameters.Add("@ratio", SqlDbType.BigInt).Value = ratioID
                        If cmd.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("تغير صف النسبة أو لا يتبع المستند المفتوح؛ أعد فتح النسب.")
                    End Using
                End Sub, True)
    End Sub

    Private Sub Execute(change As Action(Of SqlConnection, SqlTransaction), Optional writes As Boolean = True)
        ' Once a write may have committed without confirmation, the stored snapshot can't be
        ' trusted, so even reads are refused until a new session is opened.
        If _uncertain Then Throw New InvalidOperationException("تعذر تأكيد نتيجة الحفظ السابق؛ أغلق النسب وأعد قراءة المستند قبل إعادة المحاولة.")
        If writes Then SilaBranchMode.RequireCompanionWrite(SilaBranchHeader.Invoice, Invoice, Sheet)
        ' mayHaveCommitted marks the window where Commit was attempted; committed marks that it
        ' returned.
        Dim mayHaveCommitted = False, committed = False
        Try
            Using c As New SqlConnection(_source)
                c.Open()
                ' Serializable isolation plus the UPDLOCK/HOLDLOCK hints below keep every row read
                ' stable until commit, so checks and change see one consistent state.
                Using t = c.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        SilaPermissionPriorPolicyStore.LockCompanyForRead(c, t) : SilaPermissionEvaluator.RevalidateForWrite(c, t)
                        SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowed(c, t, Invoice, Sheet, True)
                        Dim invoiceRows = ReadTable(c, t, "SELECT * FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet")
                        Dim sheetRows = ReadTable(c, t, "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet")
                        Dim movementRows = ReadTable(c, t, "SELECT * FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet")
                        ' Exactly one header and one sheet row are required before the authority
                        ' is asked about this document's form type.
                        If invoiceRows.Rows.Count <> 1 OrElse sheetRows.Rows.Count <> 1 OrElse Not _authority.AllowsInvoiceLineOrder(c, t, invoiceRows.Rows(0), sheetRows.Rows(0), movementRows, FormType) Then Throw New UnauthorizedAccessException("لا تملك صلاحية تعديل هذا المستند أو تغيرت جلسة العمل؛ أعد فتحه.")
                        RequireFreshLegacyEdit(c, t, invoiceRows.Rows(0))
                        ' Example: Open with Nothing stores snapshot A; another session then adds
                        ' a ratio, making it B; the next call here compares A with B ordinally and
                        ' throws before any change runs.
                        Dim current = SilaInvoiceDocumentPostingService.CaptureSnapshot(c, t, Invoice, Sheet, FormType, True)
                        If _snapshot IsNot Nothing AndAlso Not String.Equals(_snapshot, current, StringComparison.Ordinal) Then Throw New DBConcurrencyException("تغير المستند أو نسبه في جلسة أخرى؛ أغلق النسب وأعد فتحها.")
                        If change IsNot Nothing Then change(c, t)
                        ' The authority is rechecked after the change, against the rows read
                        ' before it.
                        If Not _authority.AllowsInvoiceLineOrder(c, t, invoiceRows.Rows(0), sheetRows.Rows(0), movementRows, FormType) Then Throw New UnauthorizedAccessException("تغيرت صلاحية تعديل المستند أثناء العملية.")
                        ' With no change, the snapshot just taken is reused; otherwise it is
                        ' recaptured so the stored one includes this write.
                        Dim nextSnapshot = If(change Is Nothing, current, SilaInvoiceDocumentPostingService.CaptureSnapshot(c, t, Invoice, Sheet, FormType, True))
                        Dim net As Decimal = If(invoiceRows.Rows(0).IsNull("CurrFatoraAlsafy"), 0D, Convert.ToDecimal(invoiceRows.Rows(0)("CurrFatoraAlsafy")))
                        ' mayHaveCommitted is set just before Commit, so a Commit that throws
                        ' leaves the outcome flagged as unknown for writes.
                        mayHaveCommitted = writes AndAlso change IsNot Nothing : t.Commit() : committed = True
                        ' Session fields change only after a successful commit; a failed call
                        ' leaves the previous snapshot and net in place.
                        _snapshot = nextSnapshot : _net = net : If writes AndAlso change IsNot Nothing Then _hasChanges = True
                    Catch
                        ' Rollback errors are swallowed so that the original exception is the one
                        ' rethrown.
                        Try
                            t.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch
            ' A failure after Commit returned, such as while disposing, is dropped because the
            ' fields already hold the committed state.
            If committed Then Exit Sub
            If mayHaveCommitted Then _uncertain = True
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' An Actor of 0 skips this check. Otherwise the user's group security row is read under
    ''' HOLDLOCK and evaluated against the form's EditDraft permission for this document's owner,
    ''' sheet and store.
    ''' </summary>
    Private Sub RequireFreshLegacyEdit(connection As SqlConnection, transaction As SqlTransaction, header As DataRow)
        If _authority.Actor = 0 Then Return
        Dim permissions As New DataTable()
        Using cmd As New SqlCommand("SELECT s.* FROM dbo.TblUser u WITH(HOLDLOCK) JOIN dbo.TblSecurity s WITH(HOLDLOCK) ON s.GroupNo=u.GroupNo WHERE u.UserNo=@actor", connection, transaction)
            Using da As New SqlDataAdapter(cmd)
                cmd.Parameters.Add("@actor", SqlDbType.BigInt).Value = _authority.Actor : da.Fill(permissions)
            End Using
        End Using
        Dim permissionKey = SilaPermissionCatalog.DocumentPermissionKey(FormType, "EditDraft")
        Dim definition = SilaPermissionCatalog.Find(permissionKey)
        ' Zero or several security rows, or an unknown permission key, both fail closed.
        If permissions.Rows.Count <> 1 OrElse definition Is Nothing Then Throw New UnauthorizedAccessException("تعذر التحقق من صلاحية تعديل المستند الحالية.")
        Dim context As New VelratoPermissionContext With {.ResourceKey = definition.ResourceKey, .OwnerUserNo = Convert.ToInt64(header("SaveUser")), .SheetID = Sheet, .StoreID = If(header.IsNull("StoreID"), 0L, Convert.ToInt64(header("StoreID")))}
        If Not SilaPermissionEvaluator.EvaluateForUser(_authority.Actor, permissions.Rows(0), permissionKey, context, False).ExecuteAllowed Then Throw New UnauthorizedAccessException("لا تملك صلاحية تعديل هذا المستند الآن.")
    End Sub

    Private Function MakeCommand(connection As SqlConnection, transaction As SqlTransaction, sql As String) As SqlCommand
        ' Every statement built here is bound to this session's invoice and sheet; SQL that
        ' doesn't reference a parameter, such as the TblSheet read, simply ignores it.
        Dim cmd As New SqlCommand(sql, connection, transaction) : cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = Invoice : cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = Sheet : Return cmd
    End Function

    Private Function ReadTable(connection As SqlConnection, transaction As SqlTransaction, sql As String) As DataTable
        Dim out As New DataTable
        Using cmd = MakeCommand(connection, transaction, sql)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(out)
            End Using
        End Using
        Return out
    End Function

End Class
