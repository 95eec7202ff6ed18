' Builds a cash flow line set from the database behind sourceConnection, using mapping rows read
' through mappingConnection, and assembles the notes section of a statement package.
' BuildExternalCash assigns activity codes to source accounts and lets unmapped accounts inherit
' them from their ancestors. It then splits each voucher's net cash movement across that voucher's
' contra lines and reconciles the total with the change from opening to closing cash. BuildNotes
' sums account figures per note code through ResolveMap, applies display rules for specific note
' codes, writes note rows and raises diagnostics.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFinancialStatementsService
    Private Shared Function BuildExternalCash(sourceConnection As String, mappingConnection As String, fromDate As Date, toDate As Date) As CashBuild
        Dim result As New CashBuild()
        Dim accounts = LoadAccounts(sourceConnection)
        ' Mapping rows are matched to source accounts by normalized tree number,
        ' case-insensitively, not by the mapping table's TreeID. Accounts with an empty tree
        ' number are skipped, and when several accounts share a number, the first one's TreeID
        ' wins.
        Dim treeToQaid = accounts.Values.Where(Function(item) item.TreeNum <> "").GroupBy(Function(item) NormalizeTreeNumber(item.TreeNum)).ToDictionary(Function(group) group.Key, Function(group) group.First().TreeID, StringComparer.OrdinalIgnoreCase)
        Dim map = ExecuteTable(mappingConnection, "SELECT m.TreeID,ISNULL(t.TreeNum,N'') TreeNum,m.ActivityCode,ISNULL(m.LineCaption,t.TreeName) LineCaption,ISNULL(m.DisplayOrder,0) DisplayOrder FROM dbo.TblCashFlowAccountMap m LEFT JOIN dbo.TblTree t ON m.TreeID=t.TreeID WHERE ISNULL(m.Del,0)<>1")
        Dim activity As New Dictionary(Of Long, Integer)()
        Dim caption As New Dictionary(Of Long, String)()
        Dim order As New Dictionary(Of Long, Integer)()
        ' When two mapping rows resolve to the same source account, the later row overwrites the
        ' earlier one.
        For Each row As DataRow In map.Rows
            Dim treeNum = NormalizeTreeNumber(SafeText(row("TreeNum")))
            Dim treeID As Long
            If treeToQaid.TryGetValue(treeNum, treeID) Then
                activity(treeID) = SafeInteger(row("ActivityCode"))
                caption(treeID) = SafeText(row("LineCaption"))
                order(treeID) = SafeInteger(row("DisplayOrder"))
            End If
        Next
        ' التبويب الجاري ينبغي أن يغطي الحسابات الفرعية والحسابات التفصيلية الجديدة
        ' إذا كان الحساب نقداً قائماً في سنة المقارنة ولم يظهر صراحة في الخريطة المشتركة.
        ' هذا يمنع سقوط ودائع/حسابات بنكية/صناديق باتفال عند ظهور أكواد قاعدة جديدة
        ' بكود/نشاط ربع غير مرغوب ثم إعادة وراثته من الحساب الأعلى كان أو الأقرب.
        Dim mappedActivity As New Dictionary(Of Long, Integer)(activity)
        ' These are snapshots of the explicit mappings. Inheritance therefore copies only from
        ' directly mapped ancestors, never from an account that inherited earlier in this loop, so
        ' the result does not depend on dictionary order.
        Dim mappedCaption As New Dictionary(Of Long, String)(caption)
        Dim mappedOrder As New Dictionary(Of Long, Integer)(order)
        For Each account In accounts.Values
            If Not mappedActivity.ContainsKey(account.TreeID) Then
                Dim parentID = account.ParentID
                Dim visited As New HashSet(Of Long)()
                ' The walk ends at the nearest mapped ancestor, at ParentID 0, or at a parent
                ' missing from accounts. The visited set stops it from looping forever on a cyclic
                ' parent chain.
                While parentID <> 0 AndAlso visited.Add(parentID)
                    If mappedActivity.ContainsKey(parentID) Then
                        activity(account.TreeID) = mappedActivity(parentID)
                        caption(account.TreeID) = mappedCaption(parentID)
                        order(account.TreeID) = mappedOrder(parentID)
                        Exit While
                    End If
                    Dim parent As AccountInfo = Nothing
                    If Not accounts.TryGetValue(parentID, parent) Then Exit While
                    parentID = parent.ParentID
                End While
            End If
        Next
        ' Accounts with activity code 1 form the cash set. If none exist, the method returns early
        ' with CanPrint False and adds no lines.
        Dim cashQaidIDs = activity.Where(Function(pair) pair.Value = 1).Select(Function(pair) pair.Key).ToList()
        If cashQaidIDs.Count = 0 Then
            result.CanPrint = False
            result.Message = "لم يمكن ربط حسابات النقد في قاعدة سنة المقارنة."
            Return result
        End If
        ' The two calls differ only in date and boolean flag. The flag's meaning lives in
        ' QueryAccountBalance.
        result.OpeningCash = QueryAccountBalance(sourceConnection, cashQaidIDs, fromDate, False)
        result.ClosingCash = QueryAccountBalance(sourceConnection, cashQaidIDs, toDate, True)
        Dim journal = LoadCashJournalRows(sourceConnection, cashQaidIDs, fromDate, toDate, Nothing)
        Dim classified As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        Dim captionByKey As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim orderByKey As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim unclassified As Decimal
        ' Journal rows are grouped per voucher (QaidID). requestedCash is the voucher's net ma
        ' minus da over cash accounts, so a transfer between two cash accounts nets to zero and is
        ' skipped.
        For Each group In journal.AsEnumerable().GroupBy(Function(row) SafeLong(row("QaidID")))
            Dim detail = group.ToList()
            Dim requestedCash = detail.Where(Function(row) cashQaidIDs.Contains(SafeLong(row("TreeID")))).Sum(Function(row) SafeDecimal(row("ma")) - SafeDecimal(row("da")))
            If Math.Abs(requestedCash) <= 0.0005D Then Continue For
            Dim requestedContra = detail.Where(Function(row) Not cashQaidIDs.Contains(SafeLong(row("TreeID")))).ToList()
            ' The preferred contra lines are those whose signed amount opposes the cash movement.
            ' If there are none, every non-cash line of the voucher is used instead.
            Dim candidates = requestedContra.Where(Function(row) (SafeDecimal(row("ma")) - SafeDecimal(row("da"))) * requestedCash < 0).ToList()
            If candidates.Count = 0 Then candidates = requestedContra
            Dim candidateTotal = candidates.Sum(Function(row) Math.Abs(SafeDecimal(row("ma")) - SafeDecimal(row("da"))))
            ' With no contra amount to weight by, the whole cash movement counts as unclassified
            ' and adds nothing to classified.
            If candidateTotal <= 0.0005D Then
                unclassified += Math.Abs(requestedCash)
                Continue For
            End If
            Dim allocated As Decimal = Decimal.Zero
            For index = 0 To candidates.Count - 1
                Dim row = candidates(index)
                Dim amount As Decimal
                ' Each candidate gets a share proportional to its absolute amount, and the last
                ' one takes the remainder so the shares sum exactly to requestedCash. For example,
                ' 100 over three equal lines: if RoundMoney gives 33.333 twice, the last line gets
                ' 33.334.
                If index = candidates.Count - 1 Then amount = requestedCash - allocated Else amount = RoundMoney(requestedCash * (Math.Abs(SafeDecimal(row("ma")) - SafeDecimal(row("da"))) / candidateTotal)) : allocated += amount
                Dim treeID = SafeLong(row("TreeID"))
                Dim activityCode = If(activity.ContainsKey(treeID), activity(treeID), 0)
                Dim note = If(caption.ContainsKey(treeID) AndAlso caption(treeID) <> "", caption(treeID), SafeText(row("TreeName")))
                ' Contra accounts with the same activity code and caption merge into one key. The
                ' display order kept is that of the last contributor, defaulting to 9999.
                Dim key = activityCode.ToString() & "|" & note
                If Not classified.ContainsKey(key) Then classified(key) = Decimal.Zero
                classified(key) += amount
                captionByKey(key) = note
                orderByKey(key) = If(order.ContainsKey(treeID), order(treeID), 9999)
                ' Amounts with activity code 0 stay in classified, so they still count in the
                ' reconciliation, but they also add to unclassified and so block printing.
                If activityCode = 0 Then unclassified += Math.Abs(amount)
            Next
        Next
        Dim line = 0
        ' Codes 2 to 5 are emitted in that order and code 0 comes last as Warning rows. A key with
        ' any other code gets no line but still counts in classifiedTotal below.
        For Each activityCode In {2, 3, 4, 5, 0}
            For Each key In classified.Keys.Where(Function(item) item.StartsWith(activityCode.ToString() & "|")).OrderBy(Function(item) orderByKey(item)).ThenBy(Function(item) If(captionByKey.ContainsKey(item), captionByKey(item), item))
                line += 1
                result.Lines.Rows.Add(If(activityCode = 0, "Warning", "Detail"), key, captionByKey(key), "", RoundMoney(classified(key)), Decimal.Zero, line, key, 0)
            Next
        Next
        ' The gap of 10 places the three summary rows after every detail row in display order.
        line += 10
        Dim change = RoundMoney(result.ClosingCash - result.OpeningCash)
        result.Lines.Rows.Add("Summary", "CASH_CHANGE", "صافي التغير في النقدية", "", change, Decimal.Zero, line, "CASH_CHANGE", 0)
        result.Lines.Rows.Add("Summary", "CASH_OPENING", "النقدية أول الفترة", "", result.OpeningCash, Decimal.Zero, line + 1, "CASH_OPENING", 0)
        result.Lines.Rows.Add("Summary", "CASH_CLOSING", "النقدية آخر الفترة", "", result.ClosingCash, Decimal.Zero, line + 2, "CASH_CLOSING", 0)
        Dim classifiedTotal = RoundMoney(classified.Values.Sum())
        Dim difference = RoundMoney(change - classifiedTotal)
        ' Printing needs no unclassified amount and a classified total matching the cash change.
        ' For example, opening 1000 and closing 1250 give a change of 250. Classified flows of 240
        ' leave a difference of 10, so CanPrint is False and a message is set.
        result.CanPrint = unclassified <= 0.0005D AndAlso Math.Abs(difference) <= 0.0005D
        If unclassified > 0.0005D Then result.Message = "توجد حركات نقدية مقارنة غير مصنفة بقيمة " & unclassified.ToString("n3") & "."
        ' A second message is appended on a new line after any unclassified message.
        If Math.Abs(difference) > 0.0005D Then result.Message &= If(result.Message <> "", Environment.NewLine, "") & "فرق مطابقة التدفقات المقارنة يساوي " & difference.ToString("n3") & "."
        Return result
    End Function

    Private Shared Sub BuildNotes(result As SilaFinancialStatementPackageResult, request As SilaFinancialStatementRequest, mappingConnection As String, accounts As Dictionary(Of Long, AccountInfo), mappings As Dictionary(Of Long, MapInfo), resolvedCache As Dictionary(Of Long, ResolvedMap), figures As Dictionary(Of Long, AccountFigures), allowSchemaSetup As Boolean)
        ' allowSchemaSetup selects between the two loaders; the other one is the read-only
        ' variant.
        Dim notes = If(allowSchemaSetup, VelratoFinancialStatementsSchemaService.LoadPeriodNotes(request.PeriodID, request.Profile, mappingConnection), VelratoFinancialStatementsSchemaService.LoadPeriodNotesReadOnly(request.PeriodID, request.Profile, mappingConnection))
        Dim linked As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        Dim comparativeLinked As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        For Each figure In figures
            Dim resolved = ResolveMap(figure.Key, accounts, mappings, resolvedCache)
            If resolved.NoteCode = "" Then Continue For
            ' Both dictionaries are seeded together, so the comparative lookup below never misses
            ' a code that linked has.
            If Not linked.ContainsKey(resolved.NoteCode) Then linked(resolved.NoteCode) = Decimal.Zero : comparativeLinked(resolved.NoteCode) = Decimal.Zero
            ' Position accounts contribute closing balances and performance accounts contribute
            ' movements, with an OCI code taking precedence. An account with a note code but
            ' neither kind of code still creates a zero entry.
            If resolved.PositionCode <> "" Then
                linked(resolved.NoteCode) += PositionDisplayAmount(resolved.PositionCode, figure.Value.Closing)
                comparativeLinked(resolved.NoteCode) += PositionDisplayAmount(resolved.PositionCode, figure.Value.ComparativeClosing)
            ElseIf resolved.PerformanceCode <> "" OrElse resolved.OciCode <> "" Then
                Dim code = If(resolved.OciCode <> "", resolved.OciCode, resolved.PerformanceCode)
                linked(resolved.NoteCode) += PerformanceDisplayAmount(code, figure.Value.Movement)
                comparativeLinked(resolved.NoteCode) += PerformanceDisplayAmount(code, figure.Value.ComparativeMovement)
            End If
        Next
        ' Note 33 is shown only for the two listed profiles when the period starts before the
        ' fixed cutoff date.
        Dim showFsrNote33 = (request.Profile = SilaFinancialReportingProfile.Sme2025 OrElse request.Profile = SilaFinancialReportingProfile.FullIfrs18) AndAlso request.FromDate.Date < New Date(2027, 1, 1)
        Dim showFsrNote34 = False
        ' Note 34 is shown only if the table exists and at least one adjustment with StatusCode 2
        ' is posted to a non-deleted voucher dated within the period, with both ends inclusive.
        If TableExists(mappingConnection, "TblFiscalYearAdjustment") Then showFsrNote34 = SafeLong(ExecuteScalar(mappingConnection, "SELECT COUNT(1) FROM dbo.TblFiscalYearAdjustment a INNER JOIN dbo.TblQaidNo n ON n.QaidID=a.PostedQaidID WHERE a.StatusCode=2 AND n.DocumentDate BETWEEN @FromDate AND @ToDate AND ISNULL(n.Del,0)<>1", New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = request.FromDate.Date}, New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = request.ToDate.Date})) > 0
        If request.IsFirstOperatingPeriod Then
            ' In a first operating period, a fixed note "00" with display order 5 is added that is
            ' already marked required and completed.
            result.Notes.Rows.Add("00", "فترة المقارنة", "هذه أول فترة تشغيل للمنشأة في المنظومة؛ لذلك تعرض أرقام المقارنة بصفر مع هذا الإفصاح.", True, False, True, False, "", Decimal.Zero, Decimal.Zero, 5)
        End If
        For Each note As DataRow In notes.Rows
            Dim code = SafeText(note("NoteCode"))
            If code = "33" AndAlso Not showFsrNote33 Then Continue For
            If code = "34" AndAlso Not showFsrNote34 Then Continue For
            Dim required = SafeBoolean(note("IsRequired")), conditional = SafeBoolean(note("IsConditional")), completed = SafeBoolean(note("IsCompleted")), notApplicable = SafeBoolean(note("IsNotApplicable"))
            Dim text = SafeText(note("NoteText"))
            ' Note 33 is forced to completed and gets default text when blank, so it never
            ' triggers the incomplete diagnostic.
            If code = "33" AndAlso showFsrNote33 Then
                completed = True
                If String.IsNullOrWhiteSpace(text) Then text = "اختارت المنشأة التطبيق المبكر للإطار المحاسبي الجديد على هذه القوائم المالية."
            End If
            Dim amount = If(linked.ContainsKey(code), linked(code), Decimal.Zero)
            Dim comparativeAmount = If(comparativeLinked.ContainsKey(code), comparativeLinked(code), Decimal.Zero)
            ' A conditional note counts as linked when either its current or its comparative
            ' amount is non-zero.
            Dim hasLinked = conditional AndAlso (Math.Abs(amount) > 0.0005D OrElse Math.Abs(comparativeAmount) > 0.0005D)
            If code = "33" Then hasLinked = showFsrNote33
            ' Both statements run under Then. Any note 34 reaching here has already passed the
            ' skip above, so it always ends up required and linked.
            If code = "34" Then hasLinked = showFsrNote34 : required = showFsrNote34
            ' Linked sums are kept unscaled until this point and are scaled only for display.
            result.Notes.Rows.Add(code, SafeText(note("NoteTitle")), text, required, conditional, completed, notApplicable, SafeText(note("NotApplicableReason")), Scale(amount, request.DisplayScale), Scale(comparativeAmount, request.DisplayScale), SafeInteger(note("DisplayOrder")))
            ' A required or linked note must be either completed or marked not applicable, or an
            ' error diagnostic is raised.
            If required OrElse hasLinked Then If Not completed AndAlso Not notApplicable Then AddDiagnostic(result, "Error", "NOTES_INCOMPLETE", "NOTES", "الإيضاح رقم " & code & " غير مكتمل: " & SafeText(note("NoteTitle")), 0L, "", Decimal.Zero, 0L, 0L)
            ' This check runs regardless of required or linked. Marking a note not applicable
            ' always demands a reason.
            If notApplicable AndAlso String.IsNullOrWhiteSpace(SafeText(note("NotApplicableReason"))) Then AddDiagnostic(result, "Error", "NOTE_NA_REASON", "NOTES", "الإيضاح رقم " & code & " محدد كغير منطبق دون ذكر السبب.", 0L, "", Decimal.Zero, 0L, 0L)
        Next
    End Sub
End Class
