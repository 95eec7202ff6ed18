' Checks that a posted historical stock-count document, its movement lines and its journal entry
' form exactly one unambiguous binding, and returns that binding as a one-row table.
' ReadCountJournalBindingWithin must run inside the caller's serializable transaction on the same
' connection, and every read takes HOLDLOCK so the rows it checks stay fixed until that
' transaction ends. The checks go in order: the count header, then its movement lines, then (for
' form type 24) the approved count session and its lines, then the journal header and its sides.
' Any mismatch throws VelratoCountJournalBindingException with a review reason instead of
' returning partial data. The nested classes are plain holders whose collections start empty
' rather than Nothing.
Partial Public NotInheritable Class SilaInventoryValuationReplayService
    ''' <summary>
    ''' Holder whose dates start at Date.MinValue and whose Long-keyed collections are created with
    ''' the instance, so readers never meet Nothing.
    ''' </summary>
    Private NotInheritable Class FrozenHistory
        Public ClosedThrough As Date = Date.MinValue
        Public YearStart As Date = Date.MinValue
        Public LastCount As New Dictionary(Of Long, Integer)()
        Public Editable As New Dictionary(Of Long, Boolean)()
        Public AcceptedValueOnly As New HashSet(Of Long)()
    End Class

    ''' <summary>
    ''' Per-replay state, keyed by Long ids, whose dictionaries, lists and sets all start empty when
    ''' the instance is created.
    ''' </summary>
    Private NotInheritable Class EffectiveReplayContext
        Public Rows As DataTable
        Public OriginalRows As DataTable
        Public AcceptedRows As DataTable
        Public CountQuantities As New Dictionary(Of Long, Decimal)()
        Public ReplayValues As New Dictionary(Of Long, Decimal)()
        Public CountAnchors As New Dictionary(Of Long, String)()
        Public Issues As New List(Of String)()
        Public ReviewIssues As New List(Of SilaManufacturingReviewIssue)()
        Public NominalDate, EffectiveDate As Date
        Public AutoCorrect As Boolean
        Public AcceptedValueOnlyIds As New HashSet(Of Long)()
        Public ZeroCounts As New List(Of ZeroCountPlan)()
    End Class

    Private NotInheritable Class ZeroCountPlan
        Public Key, LineID, Sheet, ItemID, StoreID As Long
        ''' <summary>
        ''' Starts as DBNull.Value rather than Nothing, which matches the database null that DataRow
        ''' columns hold.
        ''' </summary>
        Public SlahiaDate As Object = DBNull.Value
        Public CountDate As Date
        Public Binding As DataTable
    End Class

    Private NotInheritable Class EffectiveQuantityChange
        Public Row As DataRow
        Public Difference As Decimal
    End Class

    ''' <summary>
    ''' Returns a one-row table naming the movement, invoice, sheet, journal, session, store,
    ''' inventory tree and variance tree, plus each shared dimension column the journal table
    ''' actually has.
    ''' </summary>
    Friend Shared Function ReadCountJournalBindingWithin(ByVal con As SqlClient.SqlConnection,
            ByVal tx As SqlClient.SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal movement As Long) As DataTable
        ' The owner transaction must already be serializable and tied to this connection, so the
        ' range locks taken by the HOLDLOCK reads below last until it commits.
        If tx Is Nothing OrElse tx.Connection IsNot con OrElse
           tx.IsolationLevel <> IsolationLevel.Serializable Then
            Throw New InvalidOperationException("يلزم مالك معاملة التصنيع المتسلسلة.")
        End If

        ' Joining TblSheet supplies the form type that chooses the validation path below; both
        ' tables are range-locked.
        Dim hdr As DataTable = Query(con, tx, "SELECT f.*,s.DocumentType AS CountFormType FROM dbo.TblFatora f WITH(HOLDLOCK) JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet", "@invoice", invoice, "@sheet", sheet)
        RequireCountBindingColumns(hdr, New String() {"FatoraID", "DocumentType", "DocumentDate", "DocumentWait", "Del", "QaidID", "StoreID", "CountFormType"})
        ' Zero headers and several headers are both reported as an ambiguous binding.
        If hdr.Rows.Count <> 1 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "رأس الجرد التاريخي غير فريد.")
        Dim h As DataRow = hdr.Rows(0)
        Dim countType As Long = L(h, "CountFormType")
        Dim qid As Long = L(h, "QaidID")
        ' AndAlso binds tighter than OrElse, so the first clause fails only when the form type is
        ' neither 7 nor 24. Null or nonzero wait and delete flags, and a journal id of zero or
        ' less, also reject.
        If countType <> 7 AndAlso countType <> 24 OrElse
           h.IsNull("DocumentWait") OrElse h.IsNull("Del") OrElse
           L(h, "DocumentWait") <> 0 OrElse L(h, "Del") <> 0 OrElse qid <= 0 Then
            Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingCostJournal, "لا يوجد قيد جرد تاريخي محفوظ صالح لإثبات حساباته.")
        End If

        Dim raw As DataTable = Query(con, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY IDNumber", "@invoice", invoice, "@sheet", sheet)
        RequireCountBindingColumns(raw, New String() {"IDNumber", "FatoraID", "DocumentType", "ItemID", "StoreID", "SlahiaDate", "KmiaShra", "KmiaPay", "Sum", "CurrSarf", "CurrID", "JardCalcVersion"})
        ' The requested movement must appear exactly once among the lines, and form type 7 allows
        ' only that single line.
        If raw.Rows.Count = 0 _
                OrElse (countType = 7 AndAlso raw.Rows.Count <> 1) _
                OrElse raw.Rows.Cast(Of DataRow).Count(Function(r) L(r, "IDNumber") = movement) <> 1 _
                Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "حركات الجرد لا تطابق هوية مالكها الأصلي.")
        ' Both stay zero for form type 7; a zero originalSheet later lets either tree serve as the
        ' variance side.
        Dim originalSession, originalSheet As Long
        If countType = 24 Then
            RequireCountBindingColumns(raw, New String() {"JardSourceLineID"})
            ' Exactly one approved, undeleted session must exist for the document, and it must
            ' carry the same journal id as the header.
            Dim memo As DataTable = Query(con, tx, "SELECT * FROM dbo.TblItemJardMemo WITH(HOLDLOCK) WHERE FatoraID=@invoice AND SheetID=@sheet AND SessionStatus=N'Approved' AND ISNULL(Del,0)=0", "@invoice", invoice, "@sheet", sheet)
            RequireCountBindingColumns(memo, New String() {"JardSessionID", "FatoraID", "SheetID", "QaidID", "StoreID", "SessionStatus", "Del", "SheetTreeID_AjezFaiedStore"})
            If memo.Rows.Count <> 1 OrElse L(memo.Rows(0), "QaidID") <> qid Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "مرجع جلسة الجرد المعتمدة لا يطابق قيدها.")
            originalSession = L(memo.Rows(0), "JardSessionID")
            originalSheet = L(memo.Rows(0), "SheetTreeID_AjezFaiedStore")
            If raw.Rows.Cast(Of DataRow).Any(Function(row) L(row, "JardCalcVersion") <> 3) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "إصدار حركة الجرد لا يطابق العد المحفوظ.")
            ' Each movement line is traced to its own session line. That line must be unique,
            ' done, version 3 and of positive revision, must match the movement's stock scope as
            ' SameReplayStockScope decides, and must sit in the session's store.
            For Each gr As DataRow In raw.Rows
                Dim countLines As DataTable = Query(con, tx, "SELECT * FROM dbo.TblItemJardMemoLine WITH(HOLDLOCK) WHERE JardSessionLineID=@line AND SessionID=@session", "@line", L(gr, "JardSourceLineID"), "@session", originalSession)
                RequireCountBindingColumns(countLines, New String() {"JardSessionLineID", "SessionID", "ItemID", "StoreID", "SlahiaDate", "CountRevision", "Del", "JardDone", "CalcVersion"})
                If countLines.Rows.Count <> 1 _
                        OrElse L(countLines.Rows(0), "Del") = 1 _
                        OrElse L(countLines.Rows(0), "JardDone") <> 1 _
                        OrElse L(countLines.Rows(0), "CalcVersion") <> 3 _
                        OrElse Not SameReplayStockScope(countLines.Rows(0), gr) _
                        OrElse L(countLines.Rows(0), "CountRevision") <= 0 _
                        OrElse L(gr, "StoreID") <> L(memo.Rows(0), "StoreID") _
                        Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "هوية العد أو مخزنه التاريخي غير مكتملة.")
            Next
        End If
        If countType = 7 Then
            RequireCountBindingColumns(raw, New String() {"JardSourceLineID"})
            ' Single-form counts must be version 2 and have a zero source session line.
            If L(raw.Rows(0), "JardCalcVersion") <> 2 OrElse L(raw.Rows(0), "JardSourceLineID") <> 0 _
                    Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "هوية حركة الجرد الفردي لا تطابق الكاتب الأصلي.")
        End If
        ' All lines must share one positive store, which is later compared with the header store.
        Dim stores As List(Of Long) = raw.Rows.Cast(Of DataRow).Select(Function(gr) L(gr, "StoreID")).Distinct().ToList()
        If stores.Count <> 1 OrElse stores(0) <= 0 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "لا يثبت هذا الجرد حساب مخزن تاريخي واحدًا.")
        Dim deficit, surplus As Decimal
        For Each gr As DataRow In raw.Rows
            ' Null value or currency columns reject before any arithmetic runs on them.
            For Each col As String In New String() {"KmiaShra", "KmiaPay", "Sum", "CurrSarf", "CurrID"}
                If gr.IsNull(col) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "قيمة أو عملة حركة الجرد التاريخية غير محفوظة.")
            Next
            Dim shortage As Decimal = N(gr, "KmiaShra")
            Dim excessCost As Decimal = N(gr, "KmiaPay")
            Dim value As Decimal = N(gr, "Sum")
            ' Each line must be one-sided: exactly one of KmiaShra and KmiaPay is positive, the
            ' value is non-negative, the rate is exactly 1 and a currency is set.
            If shortage < 0 _
                    OrElse excessCost < 0 _
                    OrElse (shortage > 0 AndAlso excessCost > 0) _
                    OrElse shortage + excessCost <= 0 _
                    OrElse value < 0 _
                    OrElse N(gr, "CurrSarf") <> 1 _
                    OrElse L(gr, "CurrID") <= 0 _
                    Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "شكل حركة الجرد لا يطابق الكاتب الأصلي.")
            ' Lines with positive KmiaShra add their Sum to surplus, and the rest add to deficit.
            ' Example: lines (KmiaShra 3, Sum 60) and (KmiaPay 2, Sum 40) give surplus 60 and
            ' deficit 40, totals that the journal sides must match below.
            If shortage > 0 Then
                surplus += value
            Else
                deficit += value
            End If
        Next
        ' A count whose lines carry no value has nothing that a journal could prove, so it is
        ' reported as a missing journal.
        If deficit + surplus <= 0 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingCostJournal, "الجرد بلا قيد موجب يثبت حسابات تصحيح ذي قيمة.")
        Dim qaidRows As DataTable = Query(con, tx, "SELECT * FROM dbo.TblQaidNo WITH(HOLDLOCK) WHERE QaidID=@id", "@id", qid)
        RequireCountBindingColumns(qaidRows, New String() {"QaidID", "DocumentID", "DocumentType", "DocumentDate", "DocumentWait", "Del", "QaidDon"})
        If qaidRows.Rows.Count <> 1 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingCostJournal, "رأس قيد الجرد التاريخي مفقود أو مكرر.")
        Dim qidHdr As DataRow = qaidRows.Rows(0)
        For Each col As String In New String() {"DocumentID", "DocumentType", "DocumentDate", "DocumentWait", "Del", "QaidDon"}
            If qidHdr.IsNull(col) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "هوية أو حالة قيد الجرد التاريخي غير مكتملة.")
        Next
        ' The journal header must point back to this exact invoice and sheet, be neither waiting
        ' nor deleted, and have QaidDon equal to 0 or 1.
        If L(qidHdr, "DocumentID") <> invoice OrElse L(qidHdr, "DocumentType") <> sheet _
                OrElse L(qidHdr, "DocumentWait") <> 0 OrElse L(qidHdr, "Del") <> 0 _
                OrElse (L(qidHdr, "QaidDon") <> 0 AndAlso L(qidHdr, "QaidDon") <> 1) _
                Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "قيد الجرد لا يطابق مصدره التاريخي.")
        ' Selecting by journal id or by document pulls in stray rows of either kind, so the
        ' per-side identity check below rejects extra sides instead of silently ignoring them.
        Dim qaid As DataTable = Query(con, tx, "SELECT * FROM dbo.TblQaid WITH(HOLDLOCK) WHERE QaidID=@id OR (DocumentID=@invoice AND DocumentType=@sheet) ORDER BY IDNumber", "@id", qid, "@invoice", invoice, "@sheet", sheet)
        RequireCountBindingColumns(qaid, New String() {"IDNumber", "QaidID", "DocumentID", "DocumentType", "TreeID", "TreeCostID", "CurrID", "CurrSarf", "ma", "da", "Currma", "Currda", "DocumentWait", "Del"})
        ' A pair of accounts needs at least two sides.
        If qaid.Rows.Count < 2 Then
            Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.MissingCostJournal, "أطراف قيد الجرد التاريخية غير مكتملة.")
        End If
        Dim dimensions As String() = New String() {"TreeCostID", "CurrID", "CurrSarf", "GarmetraAmalID", "GarmetraAmalHarakaType", "ProjectID", "ProjectItemID", "BranchID"}
        Dim reference As DataRow = qaid.Rows(0)
        For Each qa As DataRow In qaid.Rows
            For Each col As String In New String() {"QaidID", "DocumentID", "DocumentType", "TreeID", "CurrID", "CurrSarf", "ma", "da", "Currma", "Currda", "DocumentWait", "Del"}
                If qa.IsNull(col) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "طرف قيد الجرد التاريخي غير مكتمل.")
            Next
            ' Each side must be one-sided and positive at rate 1, with its currency amounts equal
            ' to its base amounts.
            If L(qa, "QaidID") <> qid OrElse L(qa, "DocumentID") <> invoice OrElse L(qa, "DocumentType") <> sheet _
                    OrElse L(qa, "TreeID") <= 0 OrElse L(qa, "CurrID") <= 0 _
                    OrElse N(qa, "CurrSarf") <> 1 OrElse L(qa, "DocumentWait") <> 0 OrElse L(qa, "Del") <> 0 _
                    OrElse N(qa, "ma") < 0 OrElse N(qa, "da") < 0 OrElse N(qa, "ma") + N(qa, "da") <= 0 _
                    OrElse (N(qa, "ma") > 0 AndAlso N(qa, "da") > 0) _
                    OrElse (N(qa, "ma") <> N(qa, "Currma") OrElse N(qa, "da") <> N(qa, "Currda")) _
                    Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "طرف قيد الجرد لا يطابق الكاتب الأصلي.")
            ' Dimension columns that exist must equal those of the first side by IDNumber.
            ' Object.Equals treats two database nulls as equal, and columns that are absent are
            ' skipped.
            For Each dimension As String In dimensions
                If qaid.Columns.Contains(dimension) AndAlso Not Object.Equals(qa(dimension), reference(dimension)) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "أبعاد أطراف الجرد التاريخية لا تثبت ربطًا واحدًا.")
            Next
        Next
        ' The two dates are compared by calendar day only, and a null header date falls into the
        ' throwing branch.
        If Not h.IsNull("DocumentDate") AndAlso CDate(h("DocumentDate")).Date = CDate(qidHdr("DocumentDate")).Date Then
        Else
            Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "تاريخ قيد الجرد لا يطابق مصدره المحفوظ.")
        End If
        If L(h, "StoreID") <> stores(0) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "مخزن رأس الجرد لا يطابق حركاته.")
        ' Every movement's currency must equal the journal currency taken from the first side.
        If raw.Rows.Cast(Of DataRow).Any(Function(row) L(row, "CurrID") <> L(reference, "CurrID")) Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "عملة الجرد لا تطابق قيده التاريخي.")
        Dim trees = qaid.Rows.Cast(Of DataRow).GroupBy(Function(row) L(row, "TreeID")).ToList()
        ' Exactly two distinct trees must appear, one for inventory and one for variance.
        If trees.Count <> 2 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "حسابات الجرد التاريخية ليست زوجًا مثبتًا.")
        Dim inventoryCandidates As New List(Of Long)()
        ' A tree qualifies as inventory when its ma total equals surplus and its da total equals
        ' deficit, while the other tree mirrors them. For form type 24 the other tree must also be
        ' the session's recorded tree. Example: with surplus 60 and deficit 40, inventory has ma
        ' 60 and da 40, and variance has ma 40 and da 60.
        For Each g In trees
            Dim varianceCandidate = trees.Single(Function(other) other IsNot g)
            If (originalSheet = 0 OrElse varianceCandidate.Key = originalSheet) AndAlso
               g.Sum(Function(row) N(row, "ma")) = surplus AndAlso
               g.Sum(Function(row) N(row, "da")) = deficit AndAlso
               varianceCandidate.Sum(Function(row) N(row, "ma")) = deficit AndAlso
               varianceCandidate.Sum(Function(row) N(row, "da")) = surplus Then inventoryCandidates.Add(g.Key)
        Next
        ' Both trees can qualify, for example when surplus equals deficit and no session tree
        ' breaks the tie, and that case is rejected as ambiguous, just like no match.
        If inventoryCandidates.Count <> 1 Then Throw New VelratoCountJournalBindingException(SilaManufacturingReviewReason.AmbiguousCostJournalBinding, "توزيع حساب المخزون والفروقات في الجرد التاريخي غير مثبت دون غموض.")
        ' Identity columns are typed Long, and dimension columns copy the journal's column types
        ' so the reference values assign without conversion.
        Dim replayBinding As New DataTable()
        For Each col As String In New String() {"SourceMovementID", "SourceFatoraID", "SourceDocumentType", "SourceQaidID", "JardSessionID", "StoreID", "InventoryTreeID", "VarianceTreeID"}
            replayBinding.Columns.Add(col, GetType(Long))
        Next
        For Each col As String In dimensions
            If qaid.Columns.Contains(col) Then replayBinding.Columns.Add(col, qaid.Columns(col).DataType)
        Next
        Dim replayRow As DataRow = replayBinding.NewRow()
        replayRow("SourceMovementID") = movement
        replayRow("SourceFatoraID") = invoice
        replayRow("SourceDocumentType") = sheet
        replayRow("SourceQaidID") = qid
        replayRow("JardSessionID") = originalSession
        replayRow("StoreID") = stores(0)
        replayRow("InventoryTreeID") = inventoryCandidates(0)
        ' The other of the two trees becomes the variance account.
        replayRow("VarianceTreeID") = trees.Single(Function(g) g.Key <> inventoryCandidates(0)).Key
        For Each col As String In dimensions
            If qaid.Columns.Contains(col) Then replayRow(col) = reference(col)
        Next
        replayBinding.Rows.Add(replayRow)
        Return replayBinding
    End Function

End Class
