' Lays out the invoice totals bar, keeps the grid's item-count summary on one column, and runs the
' non-blocking approve-and-print posting path, with its eligibility checks, ledger registration
' and cleanup. Totals atoms are placed right to left: a grid or row method works out each atom's
' target width, then PlaceTotalsAtom stretches the atom's parts and positions its controls. For
' posting, TryBeginApproveNoWaitPosting checks ApproveNoWaitEligible, registers the running save
' task in VelratoInvoiceApprovalLedger, stores the on-screen display under the entry id, and
' continues on a UI scheduler captured on first use. Leftover scans run once per connection string
' on a worker thread and post any findings back to the UI context. Lifecycle overrides,
' branch-balance hooks, item-picker wiring and permission messages complete the file.
Imports System.Threading
Imports DevExpress.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ' ===== تصميم شريط الإجماليات =====
    ' منطق كل عمود (بنود التوزيع + الاستيعاب): المفاتيح الكبيرة (كلمات,حـ.الفاتورة) تحصل على أوسع نصيب مباشرة
    ' حسب طولها؛ إن عجز العرض توزّع على البنود بنسبة الطول المُعاقَبة بإعصار الخطوط الكبيرة.

    Private Sub PlaceTotalsAtom(ByVal atm As TotalsAtom, ByVal rightX As Integer, ByVal y As Integer,
                                ByVal targetW As Integer, ByVal rh As Integer, ByVal s As Double)
        ' 1) مدّ أجزاء المفاتيح (هي أول كل فاصل) لتملأ targetW بالكامل، الأطول أولاً. ثم قصّ الزائد لمثلها (الكود
        '    لا يترك فراغًا لكلمات لانتظام البنود الأساسية أسفله). 2) ثبّت المفتاح إلى اليمين.
        Dim slack As Integer = targetW - atm.Width
        ' Upper bound for any stretched part, scaled by s; at s = 1.5 the cap is 390, and a part
        ' already at or above it receives nothing.
        Dim cap As Integer = CInt(260 * s)
        ' مسح حتى يكتفي العمود أو قصّ ما فائض عن أعرض صفّ؛ نأخذ الأطول أولاً (كلمات الأطول + حـ.الفاتورة).
        Dim gp As New List(Of TotalsPart)
        ' Only parts flagged Stretch take up slack; every other part keeps the width it already
        ' has.
        For Each pp As TotalsPart In atm.Parts
            If pp.Stretch Then gp.Add(pp)
        Next
        Dim iter As Integer = 0
        ' Each round splits the remaining slack evenly among parts still under the cap, and parts
        ' that reach the cap drop out so later rounds go to the rest. Example with cap 260, slack
        ' 100 and parts at 200 and 250: per = 50, so the first grows to 250 and the second gains
        ' 10 to reach 260, leaving slack 40. Next round the first gains 10 to 260 and the loop
        ' ends with 30 unused. There are at most 6 rounds, so some slack can remain.
        While slack > 0 AndAlso gp.Count > 0 AndAlso iter < 6
            iter += 1
            ' Math.Max keeps per at least 1 when slack is smaller than the part count, so every
            ' round still makes progress; the Min with slack on the next line stops the total
            ' handed out from exceeding slack.
            Dim per As Integer = Math.Max(1, slack \ gp.Count)
            Dim still As New List(Of TotalsPart)
            For Each pp As TotalsPart In gp
                Dim add As Integer = Math.Min(Math.Min(per, slack), cap - pp.Width)
                If add > 0 Then
                    pp.Width += add
                    slack -= add
                End If
                If pp.Width < cap Then still.Add(pp)
            Next
            gp = still
        End While
        ' Total width is every part width plus the scaled gap between neighbours, with no gap
        ' after the last part.
        Dim totalW As Integer = 0
        For i As Integer = 0 To atm.Parts.Count - 1
            totalW += atm.Parts(i).Width
            If i < atm.Parts.Count - 1 Then totalW += CInt(atm.Parts(i).Gap * s)
        Next
        Dim ax As Integer = rightX
        Dim ay As Integer = y
        ' With a Host container, the host is placed with its right edge at rightX, and the parts
        ' are then positioned in the host's client coordinates, starting at its right edge and at
        ' top 0.
        If atm.Host IsNot Nothing Then
            PlaceTotalsControl(atm.Host, rightX - totalW, y, totalW, rh)
            ax = atm.Host.ClientSize.Width
            ay = 0
        End If
        Dim cx As Integer = ax
        For i As Integer = 0 To atm.Parts.Count - 1
            Dim pp As TotalsPart = atm.Parts(i)
            ' Caption parts keep their own height and are centred in the row; with rh 30 and a
            ' caption 20 high, the offset is (30 - 20) \ 2 = 5. Other parts fill the full row
            ' height.
            Dim pH As Integer = If(pp.IsCaption, pp.Ctl.Height, rh)
            Dim pY As Integer = If(pp.IsCaption, ay + (rh - pH) \ 2, ay)
            ' Parts are laid out right to left: cx is the current part's right edge, and it then
            ' moves left by that part's width plus its scaled gap.
            PlaceTotalsControl(pp.Ctl, cx - pp.Width, pY, pp.Width, pH)
            cx -= pp.Width + CInt(pp.Gap * s)
        Next
    End Sub
    ''' <summary>
    ''' Spreads the row's spare width (avail minus RowWidth) evenly over the atoms, capping each
    ''' atom's growth at 60% of its own width, and sends what is left into the space between atoms.
    ''' Example: avail 1000, RowWidth 700, atoms 100/200/300 wide gives extra 300 and per 100. The
    ''' caps are 60, 100 and 100, so allot is 260, and gap = min(40 \ 2, 48*s) = 20 at s = 1.
    ''' </summary>
    Private Sub PlaceTotalsRow(ByVal atoms As List(Of TotalsAtom), ByVal avail As Integer, ByVal gapAtoms As Integer,
                               ByVal rightEdge As Integer, ByVal y As Integer, ByVal rh As Integer, ByVal s As Double)
        Dim extra As Integer = Math.Max(0, avail - RowWidth(atoms, gapAtoms))
        Dim per As Integer = If(atoms.Count > 0, extra \ atoms.Count, 0)
        Dim allot As Integer = 0
        Dim targets As New List(Of Integer)
        For Each atm As TotalsAtom In atoms
            Dim cap As Integer = Math.Min(per, CInt(atm.Width * 0.6))
            targets.Add(atm.Width + cap)
            allot += cap
        Next
        ' Because each cap is at most per and per * count is at most extra, allot never exceeds
        ' extra. The extra gap is therefore never negative, and it is limited to 48*s.
        Dim gap As Integer = If(atoms.Count > 1, Math.Min((extra - allot) \ (atoms.Count - 1), CInt(48 * s)), 0)
        Dim x As Integer = rightEdge
        For i As Integer = 0 To atoms.Count - 1
            PlaceTotalsAtom(atoms(i), x, y, targets(i), rh, s)
            ' The next atom's right edge is this atom's right edge minus its target width, the
            ' fixed gapAtoms and the extra gap.
            x -= targets(i) + gapAtoms + gap
        Next
    End Sub

    ' الشبكة الموحّدة: ثلاث أعمدة بالترتيب من اليمين فارغ، كود الفاتورة، ثم (الوحدة الصغرى و عدد الأصناف).
    ' كل عمود حسب ترويسته (مفتاح + قيمة)؛ والعمود الأيسر الذي يسع «كود الفاتورة» هو المرشّح لامتصاص اتساع شريط
    ' الإجماليات الذي يصل عبر المسافة المُعبر عنها بـ spread. فارق العرض يُعالَج بين العمودين الأسفلين (الوحدة
    ' الصغرى و عدد الأصناف) فيبقى العمود العلوي فارغًا حتى لا يُغيَّر عرض «كود الفاتورة».
    Private Sub PlaceTotalsGrid(ByVal gapAtoms As Integer, ByVal rightEdge As Integer, ByVal y As Integer,
                              ByVal rh As Integer, ByVal rowGap As Integer, ByVal s As Double, ByVal spread As Integer)
        ' w(0), w(1) and w(2) are the right, middle and left column widths, in that order.
        Dim w() As Integer = GridColumns(gapAtoms)
        ' توزيع اتساع شريط الإجماليات على الأعمدة الثلاثة.
        If spread > 0 Then
            ' Spread is split into thirds, with the division remainder going to the left column; a
            ' spread of 10 adds 3, 3 and 4.
            w(0) += spread \ 3 : w(1) += spread \ 3 : w(2) += spread - 2 * (spread \ 3)
        End If
        Dim xR As Integer = rightEdge
        ' Each column's right edge is the previous column's right edge minus that column's width
        ' and gapAtoms.
        Dim xKod As Integer = xR - w(0) - gapAtoms
        Dim xLeft As Integer = xKod - w(1) - gapAtoms
        Dim yBot As Integer = y + rh + rowGap
        ' Atoms 6 and 5 stack in the right column, atoms 3 and 4 in the middle column, atoms 0 and
        ' 1 sit side by side on the left top row, and atom 2 takes the left bottom row at the full
        ' left width.
        PlaceTotalsAtom(_totalsAtoms(6), xR, y, w(0), rh, s)
        PlaceTotalsAtom(_totalsAtoms(5), xR, yBot, w(0), rh, s)
        PlaceTotalsAtom(_totalsAtoms(3), xKod, y, w(1), rh, s)
        PlaceTotalsAtom(_totalsAtoms(4), xKod, yBot, w(1), rh, s)
        ' Slack is the left column's width beyond what atoms 0 and 1 need side by side. Half goes
        ' to atom 0 and the rest to atom 1, so a slack of 7 gives 3 and 4.
        Dim slack As Integer = w(2) - (_totalsAtoms(0).Width + gapAtoms + _totalsAtoms(1).Width)
        Dim unitW As Integer = _totalsAtoms(0).Width + slack \ 2
        Dim cntW As Integer = _totalsAtoms(1).Width + slack - slack \ 2
        PlaceTotalsAtom(_totalsAtoms(0), xLeft, y, unitW, rh, s)
        ' Atom 1 is placed directly left of atom 0, separated by gapAtoms.
        PlaceTotalsAtom(_totalsAtoms(1), xLeft - unitW - gapAtoms, y, cntW, rh, s)
        PlaceTotalsAtom(_totalsAtoms(2), xLeft, yBot, w(2), rh, s)
    End Sub

    ''' <summary>
    ''' Resyncs the count summary whenever columns move or a saved layout is restored, then syncs
    ''' once right away. LayoutRestored is reached through the type name, so the Disposed lambda
    ''' unsubscribes it to keep the disposed form from still receiving it. Any failure is logged
    ''' instead of being thrown.
    ''' </summary>
    Private Sub InstallItemCountSummary()
        Try
            AddHandler GridView1.ColumnPositionChanged, AddressOf ItemCount_ColumnChanged
            AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf ItemCount_LayoutRestored
            AddHandler Me.Disposed, Sub() RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf ItemCount_LayoutRestored
            SyncItemCountSummary()
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.InstallItemCountSummary", "", Nothing)
        End Try
    End Sub
    Private Sub ItemCount_ColumnChanged(ByVal sender As Object, ByVal e As EventArgs)
        SyncItemCountSummary()
    End Sub
    Private Sub ItemCount_LayoutRestored(ByVal restoredView As Object)
        ' Layout restores are raised for any view, so only restores of this form's GridView1 on a
        ' live form are handled.
        If restoredView IsNot GridView1 OrElse IsDisposed OrElse Disposing Then Return
        SyncItemCountSummary()
    End Sub
    Private Sub SyncItemCountSummary()
        ' _itemCountSyncing turns away nested calls while summaries are being edited; it is reset
        ' in Finally so a failure cannot leave it stuck.
        If _itemCountSyncing OrElse GridView1 Is Nothing OrElse IsDisposed OrElse Disposing Then Return
        _itemCountSyncing = True
        Try
            ' The count goes on the row-index column when that column is visible, and on the item
            ' name column otherwise.
            Dim anchor As GridColumn = If(colGridIndex.Visible, colGridIndex, colItemName)
            For Each column As GridColumn In {colGridIndex, colItemName}
                ' Walks each collection backwards so that RemoveAt does not shift entries not yet
                ' visited; Count summaries are removed only from the column that is not the
                ' anchor.
                For index As Integer = column.Summary.Count - 1 To 0 Step -1
                    If column.Summary(index).SummaryType = SummaryItemType.Count AndAlso
                       Not Object.ReferenceEquals(column, anchor) Then
                        column.Summary.RemoveAt(index)
                    End If
                Next
            Next
            ' The index column shows just the number, while the item name column shows it with a
            ' text label.
            Dim format As String = If(Object.ReferenceEquals(anchor, colGridIndex), "{0:n0}", "عدد الأصناف: {0:n0}")
            ' An empty anchor gets a new Count summary. Otherwise only its first summary is
            ' examined, and its format is rewritten only when it is a Count with a different
            ' format.
            If anchor.Summary.Count = 0 Then
                anchor.Summary.Add(New GridColumnSummaryItem(SummaryItemType.Count, anchor.FieldName, format))
            Else
                Dim item As GridSummaryItem = anchor.Summary(0)
                If item.SummaryType = SummaryItemType.Count AndAlso
                   Not String.Equals(item.DisplayFormat, format, StringComparison.Ordinal) Then
                    item.DisplayFormat = format
                End If
            End If
        Finally
            _itemCountSyncing = False
        End Try
    End Sub

    ' هل يحق تشغيل مسار الترحيل الخلفي الآمن (اعتماد + طباعة بلا حجب) الآن.
    Private Function ApproveNoWaitEligible(Optional ByVal printAlwaysRequested As Boolean = False) As Boolean
        ' Each check returns False at the first failure, leaving the caller on normal blocking
        ' posting. Checks that need the connection string run only after it is known to be
        ' non-blank.
        If Not VelratoPostingPerformanceSwitches.ApproveNoWait Then Return False
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse
           String.IsNullOrWhiteSpace(OBJ.SQLconn.ConnectionString) Then Return False
        If Not UsesAtomicSalesPosting Then Return False
        If IsIntegratedExpenseDocument Then Return False
        If FormType_Number = 14 OrElse OBJ.ToDec(HasMarbleDetails.Text, Nothing) = 1 Then Return False
        If Sheet_Fatora_Resturant = 1 AndAlso Not Me.MinimizeBox Then Return False
        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        ' آخر ترحيلات ناجحة بعد تصفير الطابور فقط: تُحرس بمهلة احترازية؛ عند تجاوزها يجري الترحيل تقليديًا
        ' ليُرصد خطأ الطباعة أو يُمسح الكاش الحارس عند مقيس متروك قبل تحذير تمادٍ خفيف.
        If VelratoInvoiceApprovalLedger.PendingCount(connectionString) >= 3 Then Return False
        If VelratoInvoiceApprovalLedger.HasUnacknowledgedFailure(connectionString) Then Return False
        ' عند الطباعة بعد الاعتماد مع «الحفظ و تحميل جديد» يُترك الترحيل تقليدياً.
        If (printAlwaysRequested OrElse Sheet_PrintAfterSave = 1) AndAlso Sheet_NewAfterSave = 1 Then Return False
        ' حارس المفاتيح على مستوى الشبكة: عملية بحجز مفتاح صارم مشترك تبقى تقليدية لئلا يُخالف الترحيل الخلفي أمرًا صارمًا (MST-01).
        If Not SilaPostingLocks.KeyedAvailable(connectionString) Then Return False
        Return True
    End Function

    ' يسجل الترحيل المؤقت كمهمة طابور خلفية ويجدول متابعتها على نفس سلسلة الواجهة.
    Private Function TryBeginApproveNoWaitPosting(ByVal printRequested As Boolean, ByVal clickStamp As Long,
                                                ByVal display As FatoraJournalContext) As Boolean
        ' The ledger entry needs a positive invoice id and a save task that is still running; an
        ' already-finished task leaves nothing to track, and False lets the caller post normally.
        Dim atomicInvoiceId As Long = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim atomicSheet As Long = CLng(DocumentType_Sheet)
        Dim pendingTask As Task(Of String) = GetPendingSaveQaidTask(atomicInvoiceId, atomicSheet)
        If atomicInvoiceId <= 0 OrElse pendingTask Is Nothing OrElse pendingTask.IsCompleted Then Return False
        If Not ApproveNoWaitEligible(printRequested) Then Return False
        ' The displayed document number falls back to FatoraID when DocumentNo is blank.
        Dim entry As SilaInvoiceApprovalEntry = VelratoInvoiceApprovalLedger.Register(
            OBJ.SQLconn.ConnectionString, atomicInvoiceId, atomicSheet, CLng(FormType_Number),
            If(DocumentNo.Text.Trim = "", FatoraID.Text, DocumentNo.Text),
            LblTitel.Text, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), pendingTask, printRequested)
        If entry Is Nothing Then Return False
        If _approveNoWaitUiScheduler Is Nothing Then
            ' Captured from the calling thread on first use, so this must first run on the UI
            ' thread. OnApproveNoWaitPostingCompleted then runs there.
            _approveNoWaitUiScheduler = TaskScheduler.FromCurrentSynchronizationContext()
        End If
        ' The on-screen display context is stored under the entry id while holding the lock, so
        ' the completion handler can tell which invoice was showing at the time of the click.
        SyncLock ApproveNoWaitDisplayLock
            _approveNoWaitDisplays(entry.Id) = display
        End SyncLock
        ' TaskContinuationOptions.None runs the continuation whether the task succeeds, faults or
        ' is cancelled. ContinueWith passes a plain Task, so it is cast back to Task(Of String) to
        ' read the result.
        pendingTask.ContinueWith(
            Sub(completed As Task)
                OnApproveNoWaitPostingCompleted(entry, CType(completed, Task(Of String)))
            End Sub, CancellationToken.None, TaskContinuationOptions.None, _approveNoWaitUiScheduler)
        ' Records how many milliseconds passed between the click and the screen being freed, along
        ' with the invoice and sheet ids.
        SilaWorkspacePerformanceTrace.Write("invoice.approve.click", NameOf(FrmFatora),
            "freeMs=" & ApproveNoWaitElapsedMs(clickStamp).ToString(Globalization.CultureInfo.InvariantCulture) &
            ";invoice=" & atomicInvoiceId.ToString(Globalization.CultureInfo.InvariantCulture) &
            ";sheet=" & atomicSheet.ToString(Globalization.CultureInfo.InvariantCulture))
        Return True
    End Function

    ' إنشاء فاتورة جديدة على الشاشة الحالية أثناء ترحيل مؤقت غير حاجب: يُسجَّل وعد الترحيل الجاري لهذه
    ' الدورة فقط ثم يُمسح بعد الإنشاء.
    Private Sub OpenNewInvoiceLeavingLedgeredPosting()
        ' With no running save task, this simply opens a new invoice. Otherwise the task is
        ' exposed in _ledgeredPostingNewInvoiceTask only while BtnNewFatore_Click runs, and
        ' Finally clears it even if that click throws.
        Dim pendingTask As Task(Of String) = GetPendingSaveQaidTask(CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet))
        If pendingTask Is Nothing OrElse pendingTask.IsCompleted Then
            BtnNewFatore_Click(Nothing, Nothing)
            Return
        End If
        _ledgeredPostingNewInvoiceTask = pendingTask
        Try
            BtnNewFatore_Click(Nothing, Nothing)
        Finally
            _ledgeredPostingNewInvoiceTask = Nothing
        End Try
    End Sub

    ' تفريغ حالة «مشغول» التي يكتبها الترحيل المؤقت لبطاقة لم تعد معروضة؛ إن ظلّت البطاقة نفسها معروضة
    ' فلا تفريغ هنا. يجري التفريغ باتصاله الخاص لا باتصال الشاشة.
    Private Sub ClearLedgeredInvoiceBusy(ByVal entry As SilaInvoiceApprovalEntry, ByVal display As FatoraJournalContext)
        ' Clearing is skipped while the same invoice is still displayed on a live form.
        If display IsNot Nothing AndAlso Not IsDisposed AndAlso Not Disposing AndAlso
           IsInvoiceDisplayIdentityCurrent(display) Then
            Return
        End If
        Try
            ' Uses a separate connection built from the entry's own connection string, so clearing
            ' does not depend on the form's connection. The ids are passed as BigInt parameters.
            Using wrk As New SqlClient.SqlConnection(entry.ConnectionString)
                wrk.Open()
                Using cmd As New SqlClient.SqlCommand(
                    "UPDATE TblFatora SET FatoraBusy=0 WHERE FatoraID=@fatora AND DocumentType=@sheet", wrk)
                    cmd.Parameters.Add("@fatora", SqlDbType.BigInt).Value = entry.FatoraID
                    cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = entry.Sheet
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' A failure here is logged and does not reach the caller.
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.ClearLedgeredInvoiceBusy", "", Nothing)
        End Try
    End Sub

    ' يجدول كنس بقايا معزولات الترحيل على الخيط الخلفي دون أي ضغط على الواجهة. يُنفَّذ مرة واحدة لكل
    ' اتصال خلال حياة البرنامج.
    Private Sub QueueApprovalLeftoverScan()
        ' Without a usable connection string, no scan is queued.
        Dim connectionString As String = If(OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing, "",
                                            OBJ.SQLconn.ConnectionString)
        If String.IsNullOrWhiteSpace(connectionString) Then Return
        SyncLock ApprovalLeftoverScanned
            ' HashSet.Add returns False for a string already present, so a repeat call for the
            ' same connection string stops here.
            If Not ApprovalLeftoverScanned.Add(connectionString) Then Return
        End SyncLock
        ' The UI context and the server and database names are read on the calling thread before
        ' the work moves to the thread pool.
        Dim ui As SynchronizationContext = VelratoInvoiceApprovalLedger.UiContext
        Dim builder As New SqlClient.SqlConnectionStringBuilder(connectionString)
        Dim server As String = Convert.ToString(builder.DataSource, Globalization.CultureInfo.InvariantCulture)
        Dim database As String = Convert.ToString(builder.InitialCatalog, Globalization.CultureInfo.InvariantCulture)
        Task.Run(Sub() ScanApprovalLeftovers(ui, server, database, connectionString))
    End Sub

    Private Sub ScanApprovalLeftovers(ByVal ui As SynchronizationContext, ByVal server As String,
                                      ByVal database As String, ByVal source As String)
        Try
            Dim leftovers As IList(Of SilaInvoiceApprovalLeftover) = VelratoInvoiceApprovalLedger.ReadLeftovers(server, database)
            If leftovers.Count = 0 Then Return
            ' Builds one OR clause per leftover with numbered parameters; two leftovers give
            ' (FatoraID=@i0 AND DocumentType=@s0) OR (FatoraID=@i1 AND DocumentType=@s1).
            Dim sql As New System.Text.StringBuilder(
                "SELECT FatoraID, DocumentType, ISNULL(DocumentWait,1) AS DocumentWait FROM TblFatora WHERE ")
            For index As Integer = 0 To leftovers.Count - 1
                If index > 0 Then sql.Append(" OR ")
                sql.Append("(FatoraID=@i").Append(index.ToString(Globalization.CultureInfo.InvariantCulture)).
                    Append(" AND DocumentType=@s").Append(index.ToString(Globalization.CultureInfo.InvariantCulture)).
                    Append(")")
            Next
            Dim scan As New List(Of SilaInvoiceApprovalLeftover)
            Using wrk As New SqlClient.SqlConnection(source)
                wrk.Open()
                Using cmd As New SqlClient.SqlCommand(sql.ToString(), wrk)
                    For index As Integer = 0 To leftovers.Count - 1
                        cmd.Parameters.Add("@i" & index.ToString(Globalization.CultureInfo.InvariantCulture), SqlDbType.BigInt).Value = leftovers(index).FatoraID
                        cmd.Parameters.Add("@s" & index.ToString(Globalization.CultureInfo.InvariantCulture), SqlDbType.BigInt).Value = leftovers(index).Sheet
                    Next
                    Using result As New DataTable
                        Using reader As New SqlClient.SqlDataAdapter(cmd)
                            reader.Fill(result)
                        End Using
                        For Each item As SilaInvoiceApprovalLeftover In leftovers
                            ' Numbers are formatted with the invariant culture so the
                            ' DataTable.Select filter parses regardless of the user's locale.
                            Dim rows() As DataRow = result.Select(
                                "FatoraID=" & item.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture) &
                                " AND DocumentType=" & item.Sheet.ToString(Globalization.CultureInfo.InvariantCulture))
                            ' A leftover is kept for reporting only if its row exists and
                            ' DocumentWait is 1, which includes a NULL turned into 1 by the
                            ' ISNULL. A missing row or any other value deletes its trace instead.
                            If Not (rows.Length > 0 AndAlso
                               Convert.ToDecimal(rows(0)("DocumentWait"), Globalization.CultureInfo.InvariantCulture) = 1D) Then
                                ' ترحيل ناجح لم يُنظف غيابيًا في حلقته: يُستكمل التنظيف؛ لا تأكيد محتمل له لئلا يختلط بترحيل حي مماثل
                                VelratoInvoiceApprovalLedger.DeleteLeftoverTrace(item.TracePath)
                            Else
                                scan.Add(item)
                            End If
                        Next
                    End Using
                End Using
            End Using
            If scan.Count = 0 OrElse ui Is Nothing Then Return
            ' The report is posted to the UI context without waiting; nothing is posted if there
            ' is no context or nothing left to report.
            ui.Post(Sub() FrmApprovalAlert.ReportLeftoverDrafts(scan), Nothing)
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmFatora.ScanApprovalLeftovers", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a fixed message for a null or cancelled task and the innermost exception message for a
    ''' faulted one. Otherwise it returns the trimmed result, with a null result becoming an empty
    ''' string.
    ''' </summary>
    Private Shared Function ApproveNoWaitOutcomeText(ByVal completed As Task(Of String)) As String
        If completed Is Nothing Then Return "لم تكتمل عملية ترحيل الفاتورة."
        If completed.IsCanceled Then Return "أُلغيت عملية ترحيل الفاتورة."
        If completed.IsFaulted AndAlso completed.Exception IsNot Nothing Then
            Return completed.Exception.GetBaseException().Message
        End If
        Return If(completed.Result, "").Trim
    End Function

    Private Shared Function ApproveNoWaitElapsedMs(ByVal stamp As Long) As Long
        If stamp <= 0 Then Return 0
        ' Converts the Stopwatch tick difference to milliseconds; with a Frequency of 10,000,000
        ' and a difference of 25,000,000 ticks the result is 2500. A stamp of zero or less returns
        ' 0.
        Return CLng((Stopwatch.GetTimestamp() - stamp) * 1000.0R / Stopwatch.Frequency)
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' When reference mode refuses the screen, the form is closed before the base OnLoad, so
        ' Load handlers never run. The flag then makes the following overrides skip their base
        ' calls, so the Shown, Activated, FormClosing and FormClosed handlers do not run either.
        If SilaReferenceMode.Active AndAlso SilaReferenceMode.RefuseScreen(Me) Then
            _referenceRefused = True
            Close()
            Return
        End If
        MyBase.OnLoad(e)
    End Sub
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        If Not _referenceRefused Then MyBase.OnShown(e)
    End Sub
    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        If Not _referenceRefused Then MyBase.OnActivated(e)
    End Sub
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If Not _referenceRefused Then MyBase.OnFormClosing(e)
    End Sub
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If Not _referenceRefused Then MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Returns an empty string at once; the balance arrives later through the asynchronous refresh.
    ''' </summary>
    Private Function InvoiceBranchBalanceText() As String
        RefreshInvoiceBranchBalanceAsync()
        Return ""
    End Function
    Private Sub AttachInvoiceBalanceScope(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MyBase.Load
        ' The flag stops a second subscription if Load fires again; DetachInvoiceBalanceScope
        ' removes the subscription on Disposed.
        If Not _branchBalanceHooksAttached Then
            AddHandler SilaBranchSession.WorkBranchChanged, AddressOf InvoiceWorkBranchChanged
            _branchBalanceHooksAttached = True
        End If
    End Sub
    Private Sub DetachInvoiceBalanceScope(ByVal sender As Object, ByVal e As EventArgs) _
        Handles Me.Disposed
        If _branchBalanceHooksAttached Then
            RemoveHandler SilaBranchSession.WorkBranchChanged, AddressOf InvoiceWorkBranchChanged
            _branchBalanceHooksAttached = False
        End If
    End Sub
    Private Sub InvoiceWorkBranchChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Ignored on a disposed form or one without a handle, since BeginInvoke needs a handle.
        ' Calls from other threads are re-queued onto the UI thread.
        If IsDisposed OrElse Disposing OrElse Not IsHandleCreated Then Return
        If InvokeRequired Then
            BeginInvoke(New Action(Of Object, EventArgs)(AddressOf InvoiceWorkBranchChanged), sender, e)
            Return
        End If
        ' Bumps the refresh version and clears the cached balance and both displays. A new refresh
        ' starts only when a branch id above zero is current.
        _branchBalanceRefreshVersion += 1
        _branchAccountBalance = Nothing
        TreeMelsavel.Text = ""
        InvoiceBalanceScopeLabel.Text = ""
        If TelvaBexModule.CurrentBranchID > 0 Then RefreshInvoiceBranchBalanceAsync()
    End Sub
    Private Function InvoiceBusinessBalance() As Decimal
        ' Account, currency and system currency ids come from the form's text boxes and fields;
        ' OBJ.ToDec parses the text values.
        Return SilaInventoryAtomicOperations.ReadAccountBalance(OBJ.SQLconn.ConnectionString,
                          CLng(OBJ.ToDec(TreeID.Text, Nothing)), CLng(OBJ.ToDec(CurrID.Text, Nothing)), CLng(SysCurrID))
    End Function
    ''' <summary>
    ''' Each picker editor is given an open-search action and a clear action, and both do nothing
    ''' unless the matching search button is enabled and CanUseItemPicker allows it.
    ''' </summary>
    Private Sub EnsureItemPickerEditors()
        VelratoItemPickerEditorSupport.Attach(ItemName,
            Sub()
                If BtnSearchItem.Enabled AndAlso CanUseItemPicker() Then
                    BtnSearchItemButton_Click(BtnSearchItem, EventArgs.Empty)
                End If
            End Sub,
            Sub()
                If BtnSearchItem.Enabled AndAlso CanUseItemPicker() Then ClearItemDetails(False)
            End Sub)
        VelratoItemPickerEditorSupport.Attach(EntajItemName,
            Sub()
                If BtnEntajSearchItem.Enabled AndAlso CanUseItemPicker() Then
                    BtnEntajSearchItem_Click(BtnEntajSearchItem, EventArgs.Empty)
                End If
            End Sub,
            Sub()
                If BtnEntajSearchItem.Enabled AndAlso CanUseItemPicker() Then
                    ClearProductionItemPickerInputs()
                End If
            End Sub)
    End Sub
    Private Sub ClearProductionItemPickerInputs()
        ' The previous SkipEvent value is saved and restored in Finally, so events stay suppressed
        ' while the production fields are blanked and an outer caller's setting survives. Focus
        ' returns to EntajItemName afterwards.
        Dim wasSkipping As Boolean = CBool(SkipEvent)
        SkipEvent = True
        Try
            For Each editor As DevExpress.XtraEditors.BaseEdit In New DevExpress.XtraEditors.BaseEdit() {EntajIDNumber,
                                                                   EntajItemID, EntajItemName,
                                                                   EntajItemType, EntajUnitID,
                                                                   EntajUnitName, EntajUnitKmia,
                                                                   EntajFatoraKmia, EntajKmia,
                                                                   EntajCurrSar, EntajSum}
                editor.EditValue = Nothing
            Next
        Finally
            SkipEvent = wasSkipping
        End Try
        EntajItemName.Select()
    End Sub
    Private Function CanUseItemPicker() As Boolean
        ' Blocks the picker while the form is disposing, while the initial load is pending, while
        ' FormLoadOk is set, or while an item entry is pending.
        Return Not IsDisposed AndAlso Not Disposing AndAlso
            Not InvoiceInitialLoadPending AndAlso Not FormLoadOk AndAlso
            Not HasPendingItemEntry()
    End Function
    Private Sub ShowAccountRequiredReason()
        Dim reason As String
        ' The first matching condition decides the message: the sheet set to credit only, then no
        ' user row, then the cash-invoice permission off, and otherwise no cash box assigned.
        If Sheet_FatoraNaqdyAjel = 2 Then
            reason = "هذا الدفتر مضبوط للفواتير الآجلة فقط."
        ElseIf IsNothing(UserDr) Then
            reason = "هذا المستخدم لا يملك خزينة للفاتورة النقدية."
        ElseIf OBJ.ToDec(UserDr("AllowFatoraNaqdy"), Nothing) = 0 Then
            reason = "مجموعة صلاحيات هذا المستخدم لا تملك «السماح بالفاتورة النقدية»."
        Else
            reason = "لا توجد خزينة محددة لهذا المستخدم في بطاقته."
        End If
        XtraMessageBox.Show("لا يمكن إكمال الفاتورة بدون اسم حساب: " & reason &
                            vbCrLf & "اختر اسم الحساب، أو عدّل الصلاحية من شاشة الصلاحيات.",
                            "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
    Private Function InvoiceApproveAllowed() As Boolean
        ' When the catalog has an Approve key for this form type, the evaluator decides, and
        ' _approveCheckTransient records a denial that the decision marks as transient. Otherwise
        ' a legacy field is checked and the flag is cleared.
        If SilaPermissionCatalog.DocumentPermissionKey(CLng(FormType_Number), "Approve") <> String.Empty Then
            Dim decision As VelratoPermissionDecision = SilaPermissionEvaluator.EvaluateDocumentDecision(CLng(FormType_Number), "Approve", True)
            _approveCheckTransient = Not decision.ExecuteAllowed AndAlso decision.Transient
            Return decision.ExecuteAllowed
        End If
        ' Form types 1, 3, 5, 15 and 17 are checked against one legacy field, and every other type
        ' against another.
        Dim isPayOrCollect As Boolean = (FormType_Number = 1 OrElse FormType_Number = 3 OrElse
                                         FormType_Number = 5 OrElse FormType_Number = 17 OrElse
                                         FormType_Number = 15)
        _approveCheckTransient = False
        Return SilaPermissionEvaluator.CanExecuteLegacyField(If(isPayOrCollect, "CanFatoraPayDon", "CanFatoraShraDon"), True)
    End Function
    Private Function DocumentLockAllowed(ByVal lockAction As String) As Boolean
        Return SilaPermissionEvaluator.CanLockDocument(VelratoDocumentStateAction.DocumentLockKey(CLng(FormType_Number), lockAction))
    End Function
    Private Sub ShowDocumentLockLabel(ByVal noEditPermission As Boolean)
        ' Remembers whether the label means missing edit permission or a locked document, since
        ' the same label shows either text.
        _documentLabelForNoEdit = noEditPermission
        DonDocumentLable.Text = If(noEditPermission, "بلا صلاحية تعديل !!", "مستند مقفـل !!")
        DonDocumentLable.ToolTip = If(noEditPermission,
            "لا تملك صلاحية تعديل هذا النوع من المستندات؛ المستند نفسه غير مقفل.",
            "المستند مقفل بعد المراجعة؛ يفتحه من يملك «قفل وفتح» لهذا النوع.")
        DonDocumentLable.Visible = True
    End Sub
    Private Sub ShowApprovalNotAllowedOnce()
        ' The flag limits this message to once per form instance.
        If Not _approvalNotAllowedShown Then
            _approvalNotAllowedShown = True
            XtraMessageBox.Show("مجموعة صلاحيات هذا المستخدم لا تملك «اعتماد» هذا النوع من المستندات، فيُحفظ المستند معلقًا ويعتمده مستخدم مخوّل.",
                        "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Returns the initial-load task itself, so callers can await it or test whether it has
    ''' finished.
    ''' </summary>
    Friend Function WaitForInvoiceInitialLoadAsync() As Task(Of Boolean)
        Return InvoiceInitialLoadTask
    End Function
    Friend Function HasPendingInvoiceInitialLoad() As Boolean
        Return InvoiceInitialLoadPending
    End Function
End Class
