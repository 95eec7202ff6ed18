' Proves, inside the caller's serializable transaction, which journal accounts a stored downstream
' document movement or an approved zero-variance count line posts to, and returns the proof as a
' one-row binding table. ReadCostLegBindingWithin follows a movement from the invoice header to
' its journal and picks out the inventory leg, plus a cost leg when there are two.
' ReadZeroCountBindingWithin builds the same shape of row from the proof columns on a count memo.
' ResolveValueOnlyBindings runs the invoice proof for each pending value-only change, merges the
' bindings into the preview and turns failed proofs into review issues and blockers. All reads use
' HOLDLOCK through the shared Query helper, so the rows read stay locked until the caller's
' transaction ends.
Imports System.Data
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInventoryValuationReplayService
    ''' <summary>
    ''' Binds the command to the caller's connection and transaction. args is a flat list of
    ''' alternating parameter name and value, so it must have an even length. A Nothing value is
    ''' sent as DBNull, which SQL sees as NULL.
    ''' </summary>
    Private Shared Function Command(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
        ByVal sql As String, ByVal args() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, con, tx) With {.CommandTimeout = 120}
        For i = 0 To args.Length - 1 Step 2
            cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Fills a new DataTable through an adapter over the same command. Because the command carries
    ''' tx, every read joins the caller's transaction and keeps its locks.
    ''' </summary>
    Private Shared Function Query(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
        ByVal sql As String, ParamArray args() As Object) As DataTable
        Dim result As New DataTable
        Using cmd = Command(con, tx, sql, args)
            Using da As New SqlDataAdapter(cmd)
                da.Fill(result)
            End Using
        End Using
        Return result
    End Function

    Private Shared Sub Execute(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
        ByVal sql As String, ParamArray args() As Object)
        Using cmd = Command(con, tx, sql, args)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Throws InvalidOperationException rather than the binding exception. The catch in
    ''' ResolveValueOnlyBindings therefore does not turn a schema gap into a review issue, and the
    ''' gap aborts the whole operation.
    ''' </summary>
    Private Shared Sub RequireCountBindingColumns(ByVal table As DataTable, ByVal ParamArray names() As String)
        For Each name In names
            If Not table.Columns.Contains(name) Then Throw New InvalidOperationException("مخطط قاعدة البيانات لا يتضمن حقل ربط الجرد المطلوب: " & name & ". يلزم تحديث المخطط قبل متابعة التصنيع.")
        Next
    End Sub

    ''' <summary>
    ''' Proves which journal legs movement of document (invoice, sheet) posted. It returns one row
    ''' holding the inventory account, the cost account (0 when there is one leg), the leg count,
    ''' the movement currency and the inventory leg's dimension values.
    ''' </summary>
    Friend Shared Function ReadCostLegBindingWithin(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
        ByVal invoice As Long, ByVal sheet As Long, ByVal movement As Long) As DataTable
        ' The HOLDLOCK reads below only keep the proof stable if the caller owns a serializable
        ' transaction on this same connection.
        If tx Is Nothing OrElse tx.Connection IsNot con OrElse tx.IsolationLevel <> IsolationLevel.Serializable Then Throw New InvalidOperationException("يلزم مالك معاملة التصنيع المتسلسلة.")
        ' The sheet row supplies the form type and the stop flags. ISNULL turns missing flags into
        ' 0, which reads as not stopped.
        Dim headers = Query(con, tx, "SELECT f.*,s.DocumentType AS CostFormType,ISNULL(s.StopFatoraQaid,0) AS CostStopQaid,ISNULL(s.StopFatoraCostSale,0) AS CostStopSale,ISNULL(s.TreeID_CostSale,0) AS CostSaleTree FROM dbo.TblFatora f WITH(HOLDLOCK) JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet", "@invoice", invoice, "@sheet", sheet)
        If headers.Rows.Count <> 1 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "رأس المستند اللاحق غير فريد.")
        Dim hd = headers.Rows(0)
        Dim formType As Long = L(hd, "CostFormType")
        Dim qaid As Long = L(hd, "QaidID")
        ' Only form types 1, 3 and 14 are accepted, and the document must be posted (DocumentWait
        ' 0), not deleted and carry a journal id. Null DocumentWait or Del is rejected rather than
        ' defaulted.
        If (formType <> 1 AndAlso formType <> 3 AndAlso formType <> 14) OrElse hd.IsNull("DocumentWait") OrElse hd.IsNull("Del") OrElse L(hd, "DocumentWait") <> 0 OrElse L(hd, "Del") <> 0 OrElse qaid <= 0 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingCostJournal, "لا يوجد قيد تكلفة محفوظ صالح للمستند اللاحق لإثبات حساباته.")
        ' The stop-journal flag blocks every form. The stop-cost-of-sale flag is ignored for form
        ' 14, which posts a single inventory leg.
        If L(hd, "CostStopQaid") = 1 OrElse (formType <> 14 AndAlso L(hd, "CostStopSale") = 1) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingCostJournal, "دفتر المستند اللاحق لا ينشئ قيد تكلفة يثبت حساباته.")
        Dim hv = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE IDNumber=@id AND FatoraID=@invoice AND DocumentType=@sheet", "@id", movement, "@invoice", invoice, "@sheet", sheet)
        ' Runs before the row-count check, so a missing column surfaces as a schema error even
        ' when no movement row matches.
        RequireCountBindingColumns(hv, "IDNumber", "StoreID", "IsEntajRow")
        If hv.Rows.Count <> 1 OrElse L(hv.Rows(0), "StoreID") <= 0 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "حركة المستند اللاحق أو مخزنها غير ثابت.")
        Dim hvr = hv.Rows(0)
        Dim store As Long = L(hvr, "StoreID")
        ' CurrSarf is optional on the movement. When the column exists its value must be exactly
        ' 1.
        If hv.Columns.Contains("CurrSarf") AndAlso N(hvr, "CurrSarf") <> 1D Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "حركة المستند اللاحق بصرف عملة مختلف عن الأساسية؛ تُراجع قبل تصحيح أثرها.")

        Dim qaidh = Query(con, tx, "SELECT * FROM dbo.TblQaidNo WITH(HOLDLOCK) WHERE QaidID=@id", "@id", qaid)
        RequireCountBindingColumns(qaidh, "QaidID", "DocumentID", "DocumentType", "DocumentWait", "Del")
        ' The journal header must point back to this same invoice and sheet, be posted and not
        ' deleted. Otherwise the header's QaidID cannot be trusted as the document's journal.
        If qaidh.Rows.Count <> 1 OrElse L(qaidh.Rows(0), "DocumentID") <> invoice OrElse L(qaidh.Rows(0), "DocumentType") <> sheet OrElse L(qaidh.Rows(0), "DocumentWait") <> 0 OrElse L(qaidh.Rows(0), "Del") <> 0 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "قيد المستند اللاحق لا يطابق مصدره المحفوظ.")
        ' Deleted legs are dropped through ISNULL(Del,0)=0. The rest are ordered by IDNumber.
        Dim legs = Query(con, tx, "SELECT * FROM dbo.TblQaid WITH(HOLDLOCK) WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet AND ISNULL(Del,0)=0 ORDER BY IDNumber", "@qaid", qaid, "@invoice", invoice, "@sheet", sheet)
        RequireCountBindingColumns(legs, "IDNumber", "QaidID", "TreeID", "TreeCostID", "CurrID", "CurrSarf", "ma", "da", "Currma", "Currda", "DocumentWait", "Del")
        ' Recorded role rows map journal lines to roles. The code uses their Role, JournalLineID,
        ' IsEntajRow and StoreID values.
        Dim roles = Query(con, tx, "SELECT * FROM dbo.TblInvoiceJournalCostLeg WITH(HOLDLOCK) WHERE QaidID=@qaid AND FatoraID=@invoice AND DocumentType=@sheet", "@qaid", qaid, "@invoice", invoice, "@sheet", sheet)
        Dim inventory As DataRow = Nothing
        Dim variance As DataRow = Nothing
        ' The default of two legs covers an inventory leg plus a cost leg. Form 14 expects only
        ' the inventory leg.
        Dim expectedLegs As Long = 2
        If formType = 14 Then
            expectedLegs = 1
            If roles.Rows.Count = 0 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "مذكرة تصنيع لاحقة بلا هويات أطراف موثقة.")
            Dim ownerIsEntaj = L(hvr, "IsEntajRow") = 1
            ' Keeps role-1 rows whose IsEntajRow flag matches the movement's flag. For example, a
            ' movement with IsEntajRow 1 and two matching role-1 rows is ambiguous and rejected.
            Dim inventoryRows = roles.Rows.Cast(Of DataRow)().Where(Function(role) CType(L(role, "Role"), Long) = 1 AndAlso CBool(L(role, "IsEntajRow")) = ownerIsEntaj).ToList()
            If inventoryRows.Count <> 1 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "طرف مخزون المذكرة اللاحقة لا يثبت حسابًا واحدًا لهذه الحركة.")
            ' Looks up the role's journal line by IDNumber, formatted with the invariant culture
            ' so the filter text is not localized.
            Dim inventoryLine = legs.Select("IDNumber=" & L(inventoryRows(0), "JournalLineID").ToString(Globalization.CultureInfo.InvariantCulture))
            If inventoryLine.Length <> 1 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "طرف مخزون المذكرة اللاحقة غير موجود في قيدها.")
            inventory = inventoryLine(0)
        Else
            Dim storeRows As New List(Of DataRow)
            Dim costRows As New List(Of DataRow)
            ' When role rows exist, role 2 names the cost leg. Role 3 names the store leg if the
            ' role has no store or the store matches this movement. A role whose line is absent
            ' from the legs is skipped, and the count check below catches the shortfall.
            If roles.Rows.Count > 0 Then
                For Each role In roles.Rows.Cast(Of DataRow)()
                    Dim legsByRole = legs.Select("IDNumber=" & L(role, "JournalLineID").ToString(Globalization.CultureInfo.InvariantCulture))
                    If legsByRole.Length <> 1 Then Continue For
                    If L(role, "Role") = 2 Then
                        costRows.Add(legsByRole(0))
                    ElseIf L(role, "Role") = 3 AndAlso (role.IsNull("StoreID") OrElse L(role, "StoreID") = store) Then
                        storeRows.Add(legsByRole(0))
                    End If
                Next
            Else
                ' Without role rows the legs are matched by account and side. For form 1 the cost
                ' leg must have ma>0 with da=0 and the store leg da>0 with ma=0. Forms 3 and 14
                ' swap the sides.
                Dim storeColumn = If(formType = 1, "ma", "da")
                Dim costColumn = If(formType = 1, "da", "ma")
                Dim costTree = L(headers.Rows(0), "CostSaleTree")
                Dim treeNumber = Query(con, tx, "SELECT StoreTreeID FROM dbo.TblStore WITH(HOLDLOCK) WHERE StoreID=@store", "@store", store)
                ' Both the cost-of-sales account from the sheet and the store's account must be
                ' positive, and the store must resolve to exactly one row.
                If costTree <= 0 OrElse treeNumber.Rows.Count <> 1 OrElse L(treeNumber.Rows(0), "StoreTreeID") <= 0 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "حساب مخزن المستند اللاحق أو حساب تكلفة مبيعاته غير محدد.")
                Dim storeTree = L(treeNumber.Rows(0), "StoreTreeID")
                For Each leg As DataRow In legs.Rows
                    If L(leg, "TreeID") = costTree AndAlso N(leg, storeColumn) > 0 AndAlso N(leg, costColumn) = 0 Then
                        costRows.Add(leg)
                    ElseIf L(leg, "TreeID") = storeTree AndAlso N(leg, costColumn) > 0 AndAlso N(leg, storeColumn) = 0 Then
                        storeRows.Add(leg)
                    End If
                Next
            End If
            ' The cost leg becomes the variance side of the binding.
            If costRows.Count <> 1 OrElse storeRows.Count <> 1 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "أطراف تكلفة المستند اللاحق لا تثبت حساب المخزن والتكلفة دون غموض.")
            variance = costRows(0) : inventory = storeRows(0)
        End If

        ' Each chosen leg must be complete, belong to this journal, use a positive account and
        ' currency at rate 1, be posted, and be one-sided and non-negative. Currency amounts must
        ' also equal base amounts. For example, ma=100, da=0, Currma=100, Currda=0 passes, while
        ' ma=100, da=5 fails.
        Dim track = New List(Of DataRow) From {inventory}
        If variance IsNot Nothing Then track.Add(variance)
        For Each side In track
            For Each c In New String() {"QaidID", "TreeID", "CurrID", "CurrSarf", "ma", "da", "Currma", "Currda", "DocumentWait", "Del"}
                If side.IsNull(c) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "طرف قيد المستند اللاحق غير مكتمل.")
            Next
            If L(side, "QaidID") <> qaid OrElse L(side, "TreeID") <= 0 OrElse L(side, "CurrID") <= 0 OrElse N(side, "CurrSarf") <> 1D OrElse L(side, "DocumentWait") <> 0 OrElse L(side, "Del") <> 0 OrElse N(side, "ma") < 0 OrElse N(side, "da") < 0 OrElse N(side, "ma") + N(side, "da") <= 0 OrElse (N(side, "ma") > 0 AndAlso N(side, "da") > 0) OrElse N(side, "ma") <> N(side, "Currma") OrElse N(side, "da") <> N(side, "Currda") Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "طرف قيد المستند اللاحق لا يطابق الكاتب الأصلي.")
        Next
        ' With two legs, every dimension column present in the legs must hold equal values on
        ' both. Object.Equals treats two DBNull values as equal but 0 and DBNull as different.
        Dim classifications() As String = {"TreeCostID", "CurrID", "CurrSarf", "GarmetraAmalID", "GarmetraAmalHarakaType", "ProjectID", "ProjectItemID", "BranchID"}
        If variance IsNot Nothing Then
            For Each c In classifications
                If legs.Columns.Contains(c) AndAlso Not Object.Equals(variance(c), inventory(c)) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "أبعاد طرفي تكلفة المستند اللاحق لا تثبت ربطًا واحدًا.")
            Next
        End If
        ' The output has fixed Long columns plus whichever dimension columns the journal table
        ' has, typed as in the legs. Dimension values come from the inventory leg, and
        ' JardSessionID 0 marks an invoice-based binding.
        Dim result As New DataTable
        For Each c In New String() {"SourceMovementID", "SourceFatoraID", "SourceDocumentType", "SourceQaidID", "JardSessionID", "StoreID", "InventoryTreeID", "VarianceTreeID", "EffectLegs", "RowCurrID"}
            result.Columns.Add(c, GetType(Long))
        Next
        For Each c In classifications
            If legs.Columns.Contains(c) Then result.Columns.Add(c, legs.Columns(c).DataType)
        Next
        Dim row As DataRow = result.NewRow()
        ' Comes from the movement's CurrID, or 0 when that column is absent.
        ' ResolveValueOnlyBindings compares this value with the job currency, so 0 always fails
        ' there.
        row("RowCurrID") = If(hv.Columns.Contains("CurrID"), L(hvr, "CurrID"), 0L)
        row("SourceMovementID") = movement
        row("SourceFatoraID") = invoice : row("SourceDocumentType") = sheet : row("SourceQaidID") = qaid : row("JardSessionID") = 0L : row("StoreID") = store : row("InventoryTreeID") = L(inventory, "TreeID") : row("VarianceTreeID") = If(variance Is Nothing, 0L, L(variance, "TreeID")) : row("EffectLegs") = expectedLegs
        For Each c In classifications
            If legs.Columns.Contains(c) Then row(c) = inventory(c)
        Next
        result.Rows.Add(row)
        Return result
    End Function

    ''' <summary>
    ''' Proves a binding for each pending value-only change and merges it into
    ''' EffectiveJournalBindings. It also checks that single-leg memo changes net to zero per memo.
    ''' Each failed proof becomes a review issue plus a blocker.
    ''' </summary>
    Private Shared Sub ResolveValueOnlyBindings(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
        ByVal invoice As Long, ByVal sheet As Long, ByVal context As EffectiveReplayContext,
        ByVal result As VelratoInventoryValuationPreview)
        Dim decisionRows = Query(con, tx, "SELECT CurrID FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", invoice, "@sheet", sheet)
        ' Falls back to 0 when the job header is not found exactly once, which makes every
        ' candidate change fail the currency check below.
        Dim jobCurrency As Long = If(decisionRows.Rows.Count = 1, L(decisionRows.Rows(0), "CurrID"), 0L)
        Dim costImpact As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        For Each row As DataRow In result.EffectiveChanges.Rows
            ' Only event kind 3 with a nonzero pending value needs a journal proof.
            If CInt(row("EventKind")) <> 3 OrElse N(row, "PendingValue") = 0D Then Continue For
            Try
                Dim binding = ReadCostLegBindingWithin(con, tx, L(row, "SourceFatoraID"), L(row, "SourceDocumentType"), L(row, "MovementID"))
                ' Both the inventory leg currency and the movement currency must equal the job
                ' currency. This check runs before the merge, so a mismatched binding is never
                ' added.
                If jobCurrency <= 0 OrElse L(binding.Rows(0), "CurrID") <> jobCurrency OrElse L(binding.Rows(0), "RowCurrID") <> jobCurrency Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "عملة قيد المستند اللاحق تخالف عملة مذكرة التصنيع.")
                result.EffectiveJournalBindings.Merge(binding, False, MissingSchemaAction.Add)
                ' Single-leg (form 14) changes are summed per sheet:invoice key. For example, -50
                ' and +50 under key 7:900 net to 0 and pass, while -50 and +40 leave -10 and are
                ' flagged below.
                If L(binding.Rows(0), "EffectLegs") = 1 Then
                    Dim key = L(row, "SourceDocumentType").ToString(Globalization.CultureInfo.InvariantCulture) & ":" & L(row, "SourceFatoraID").ToString(Globalization.CultureInfo.InvariantCulture)
                    costImpact(key) = If(costImpact.ContainsKey(key), costImpact(key), 0D) + N(row, "PendingValue")
                End If
            Catch ex As VelratoCountJournalBindingException
                result.ReviewIssues.Add(New SilaManufacturingReviewIssue With {.Reason = ex.Reason, .MovementID = L(row, "MovementID"), .ItemID = L(row, "ItemID")})
                result.Blockers.Add("تعذر إثبات حسابات تصحيح تكلفة الحركة اللاحقة: " & ex.Message)
            End Try
        Next
        For Each entry In costImpact
            ' Flags a memo whose summed pending value is nonzero. The review issue carries no
            ' movement or item id because it concerns the memo as a whole.
            If entry.Value <> 0D Then result.ReviewIssues.Add(New SilaManufacturingReviewIssue With {.Reason = SilaManufacturingReviewReason.AmbiguousCostJournalBinding}) : result.Blockers.Add("أثر التكلفة على مذكرة التصنيع اللاحقة " & entry.Key & " لا يتوازن بين خاماتها وناتجها؛ تُراجع قبل التصحيح.")
        Next
    End Sub

    ''' <summary>
    ''' Builds a binding for a count line that produced no variance document, taking the accounts
    ''' and currency from proof columns stored on the count memo.
    ''' </summary>
    Friend Shared Function ReadZeroCountBindingWithin(ByVal con As SqlConnection,
        ByVal tx As SqlTransaction, ByVal jardSessionLineId As Long) As DataTable
        If tx Is Nothing OrElse tx.Connection IsNot con OrElse tx.IsolationLevel <> IsolationLevel.Serializable Then Throw New InvalidOperationException("يلزم مالك معاملة التصنيع المتسلسلة.")
        ' All three proof columns must exist before the main query can name them. When any is
        ' missing, the historical proof is reported as unavailable instead of failing with a SQL
        ' error.
        Dim capability = Query(con, tx, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemJardMemo') AND name IN(N'ProofInventoryTreeID',N'ProofVarianceTreeID',N'ProofCurrID')")
        If Convert.ToInt32(capability.Rows(0)(0), Globalization.CultureInfo.InvariantCulture) <> 3 Then
            Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingHistoricalCountBinding, "العد المحفوظ بلا فرق لا يثبت حسابات تصحيحه تاريخيًا؛ يلزم إثبات تاريخي للمراجعة.")
        End If
        ' The left join on the sheet keeps the row when the sheet is missing, and the resulting
        ' null SheetFormType is rejected below.
        Dim rows = Query(con, tx, "SELECT l.JardSessionLineID,l.SessionID,l.ItemID,l.StoreID,l.Del AS LineDeleted,l.JardDone,l.CalcVersion,l.CountRevision,m.JardSessionID,m.SheetID,m.DocumentType AS MemoDocumentType,m.FatoraID AS MemoFatoraID,m.QaidID AS MemoQaidID,m.StoreID AS MemoStoreID,m.TreeCostID AS MemoTreeCostID,m.SessionStatus,m.Del AS MemoDeleted,ISNULL(m.StopFatoraQaid,0) AS MemoStopQaid,ISNULL(m.ProofInventoryTreeID,0) AS ProofInv,ISNULL(m.ProofVarianceTreeID,0) AS ProofVar,ISNULL(m.ProofCurrID,0) AS ProofCurr,s.DocumentType AS SheetFormType FROM dbo.TblItemJardMemoLine l WITH(HOLDLOCK) JOIN dbo.TblItemJardMemo m WITH(HOLDLOCK) ON m.JardSessionID=l.SessionID LEFT JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=m.SheetID WHERE l.JardSessionLineID=@line", "@line", jardSessionLineId)
        If rows.Rows.Count <> 1 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingHistoricalCountBinding, "العد المحفوظ بلا فرق لا يثبت حسابات تصحيحه تاريخيًا؛ يلزم إثبات تاريخي للمراجعة.")
        Dim r = rows.Rows(0)
        If (New String() {"SessionStatus", "MemoDeleted", "LineDeleted", "JardDone", "CalcVersion", "CountRevision", "MemoFatoraID", "MemoQaidID", "StoreID", "MemoStoreID", "SheetID", "MemoDocumentType"}).Any(Function(c) r.IsNull(c)) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingHistoricalCountBinding, "العد المحفوظ بلا فرق لا يثبت حسابات تصحيحه تاريخيًا؛ يلزم إثبات تاريخي للمراجعة.")
        ' Requires form type 24, status Approved, neither line nor memo deleted, JardDone 1,
        ' CalcVersion 3 and a positive revision. The memo must have no invoice or journal, its
        ' document type must equal its sheet, the stores must match and be positive, stop-journal
        ' must be unset, and the proof accounts must be positive and distinct.
        If r.IsNull("SheetFormType") OrElse L(r, "SheetFormType") <> 24 OrElse Convert.ToString(r("SessionStatus"), Globalization.CultureInfo.InvariantCulture) <> "Approved" OrElse L(r, "MemoDeleted") <> 0 OrElse L(r, "LineDeleted") <> 0 OrElse L(r, "JardDone") <> 1 OrElse L(r, "CalcVersion") <> 3 OrElse L(r, "CountRevision") <= 0 OrElse L(r, "MemoFatoraID") <> 0 OrElse L(r, "MemoQaidID") <> 0 OrElse L(r, "MemoDocumentType") <> L(r, "SheetID") OrElse L(r, "StoreID") <= 0 OrElse L(r, "StoreID") <> L(r, "MemoStoreID") OrElse L(r, "MemoStopQaid") = 1 OrElse L(r, "ProofInv") <= 0 OrElse L(r, "ProofVar") <= 0 OrElse L(r, "ProofCurr") <= 0 OrElse L(r, "ProofInv") = L(r, "ProofVar") Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingHistoricalCountBinding, "العد المحفوظ بلا فرق لا يثبت حسابات تصحيحه تاريخيًا؛ يلزم إثبات تاريخي للمراجعة.")
        Dim trees = Query(con, tx, "SELECT COUNT(*) FROM dbo.TblTree WITH(HOLDLOCK) WHERE TreeID IN(@a,@b) AND ISNULL(Del,0)<>1", "@a", L(r, "ProofInv"), "@b", L(r, "ProofVar"))
        ' Because the two accounts were already shown to differ, a count of 2 means both exist and
        ' neither is deleted.
        If Convert.ToInt32(trees.Rows(0)(0), Globalization.CultureInfo.InvariantCulture) <> 2 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingHistoricalCountBinding, "العد المحفوظ بلا فرق لا يثبت حسابات تصحيحه تاريخيًا؛ يلزم إثبات تاريخي للمراجعة.")
        ' TOP(0) returns only the journal table's schema. The dimension columns therefore get the
        ' same types, and appear under the same conditions, as in invoice bindings.
        Dim schema = Query(con, tx, "SELECT TOP(0) * FROM dbo.TblQaid")
        Dim result As New DataTable
        For Each name In {"SourceMovementID", "SourceFatoraID", "SourceDocumentType", "SourceQaidID", "JardSessionID", "StoreID", "InventoryTreeID", "VarianceTreeID"}
            result.Columns.Add(name, GetType(Long))
        Next
        ' Supplies the dimension values: the memo's cost centre, the proof currency at rate 1,
        ' zero for the two Garmetra ids, and NULL for project and branch.
        Dim extras As New Dictionary(Of String, Object) From {{"TreeCostID", L(r, "MemoTreeCostID")}, {"CurrID", L(r, "ProofCurr")}, {"CurrSarf", 1D}, {"GarmetraAmalID", 0L}, {"GarmetraAmalHarakaType", 0L}, {"ProjectID", DBNull.Value}, {"ProjectItemID", DBNull.Value}, {"BranchID", DBNull.Value}}
        For Each name In extras.Keys
            If schema.Columns.Contains(name) Then result.Columns.Add(name, schema.Columns(name).DataType)
        Next
        Dim row As DataRow = result.NewRow()
        row("SourceMovementID") = -jardSessionLineId
        row("SourceFatoraID") = 0L : row("SourceDocumentType") = L(r, "SheetID") : row("SourceQaidID") = 0L : row("JardSessionID") = L(r, "JardSessionID")
        row("StoreID") = L(r, "StoreID") : row("InventoryTreeID") = L(r, "ProofInv") : row("VarianceTreeID") = L(r, "ProofVar")
        For Each item In extras
            If result.Columns.Contains(item.Key) Then row(item.Key) = item.Value
        Next
        result.Rows.Add(row)
        Return result
    End Function
End Class
