' Manages the voucher lines held in _lines: user lines ordered by Seq, one computed header row for
' the main account, and a trailing blank line kept ready for entry. Each edit goes through
' MarkDirty, which keeps the blank line, rebuilds a draft with BuildDraft so RefreshHeaderRow can
' recompute totals and the header row, then schedules autosave. BuildDraft gathers the header
' fields and the non-blank lines, passing each line's single signed amount to both DebitOf and
' CreditOf. Grid handlers block editing of the header row and of non-editable documents, paint
' negative amounts red, and send account-cell typing and buttons to the account search dialog. The
' _loading flag stops changes made by the program from marking the voucher dirty.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFinancialVoucher
    Inherits DevExpress.XtraEditors.XtraForm

    ' آخر شرح عام وُزِّع على السطور.
    ' صلاحيات المستخدم على السند.

    ' خط غامق يُنشأ عند الحاجة لتمييز صف سطر العنوان في شبكة السطور.
    ' محرر حقل المبلغ المفتوح حاليًا + لونه الطبيعي، لتلوينه بالأحمر عند السالب الفوري.

#Region "Lines collection (signed amounts)"

    ''' <summary>
    ''' Returns 0 for a missing row or a DBNull field, so callers can treat "no id" and "zero id"
    ''' the same; other values go through Convert.ToInt64 and throw if they are not numeric.
    ''' </summary>
    Private Shared Function LongOf(ByVal row As DataRow, ByVal field As String) As Long
        If row Is Nothing OrElse IsDBNull(row(field)) Then Return 0L
        Return Convert.ToInt64(row(field), CultureInfo.InvariantCulture)
    End Function

    ' سطر بلا أي بيانات (فارغ أو بيانه يطابق الشرح العام فقط) —
    ' يُستبعد من الحفظ بصمت بدل ردّه رفضًا.
    Private Function IsBlankLine(ByVal row As DataRow) As Boolean
        ' A line stops being blank as soon as any of these is set: header flag, account, pending
        ' party, non-zero amount or cost centre. Only if none is set does the note decide.
        If IsHeaderRow(row) OrElse LongOf(row, "TreeID") <> 0 OrElse LongOf(row, "PendingPartyID") > 0 OrElse
           AmountOf(row, "Amount") <> Decimal.Zero OrElse LongOf(row, "TreeCostID") <> 0 Then Return False
        Dim textValue As String = CleanName(Convert.ToString(row("Note"), CultureInfo.InvariantCulture))
        ' A note equal to the general explanation still counts as blank, because NewLine pre-fills
        ' every new line with that text. A fresh row that only inherited "rent" is therefore
        ' dropped on save and not rejected.
        Return textValue = "" OrElse textValue = _explanation
    End Function

    ' نص الشرح العام منظَّفًا.
    Private Function Explanation() As String
        Return CleanName(NoteEditor.Text)
    End Function

    ' كل سطر لا يملك شرحاً خاصاً (فارغ) أو أن شرحه كان الشرح السابق ينال الشرح الجديد.
    Private Sub ApplyExplanationToLines()
        ' Does nothing unless the explanation really changed, so re-entering the same text leaves
        ' line notes untouched.
        Dim textValue As String = Explanation()
        If textValue = _explanation Then Return
        For Each row As DataRow In UserLines()
            Dim lineNote As String = CleanName(Convert.ToString(row("Note"), CultureInfo.InvariantCulture))
            ' Only notes that are empty or still hold the old explanation are overwritten. With
            ' old "rent" and new "rent May", a line reading "rent" becomes "rent May" and a line
            ' reading "fuel" keeps its own text.
            If lineNote = "" OrElse lineNote = _explanation Then row("Note") = textValue
        Next
        ' Updated after the loop so that the comparison above uses the previous value.
        _explanation = textValue
    End Sub

    ' كل أسطر المستخدم بترتيبها العرضي (#) — تشمل السطر الفارغ الأخير.
    Private Function UserLines() As List(Of DataRow)
        ' Excludes the header row and sorts by Seq. It returns a new list, so callers may remove
        ' rows from _lines while iterating it.
        Return _lines.Rows.Cast(Of DataRow)().
            Where(Function(r) Not IsHeaderRow(r)).
            OrderBy(Function(r) LongOf(r, "Seq")).ToList()
    End Function

    ' يحرّك السطر الحالي الحقيقي (ما عدا الترويسة والفارغ الافتراضي) لأعلى/أسفل.
    Friend Function MoveFocusedLine(ByVal direction As Integer) As Boolean
        ' Direction must be exactly +1 (down) or -1 (up); any other step is refused.
        If _loading OrElse _busy OrElse Not CanEditDocument() OrElse Math.Abs(direction) <> 1 Then Return False
        ' Pushes the value still being typed into the row first, so blank detection and ordering
        ' see it; if the value cannot be posted, the move is abandoned.
        If LinesView.ActiveEditor IsNot Nothing AndAlso
           Not LinesView.PostEditor() Then Return False
        LinesView.UpdateCurrentRow()
        Dim currentLine As DataRow = LinesView.GetFocusedDataRow()
        If currentLine Is Nothing OrElse IsHeaderRow(currentLine) OrElse IsBlankLine(currentLine) Then Return False

        ' Blank lines are left out of the movable set, so the trailing blank line keeps the
        ' highest Seq and always stays last.
        Dim movableLines As List(Of DataRow) = UserLines().Where(Function(line) Not IsBlankLine(line)).ToList()
        Dim index As Integer = movableLines.IndexOf(currentLine)
        Dim nextIndex As Integer = index + direction
        ' Example: with three movable lines, moving index 0 up gives nextIndex -1, and moving
        ' index 2 down gives 3; both are refused.
        If index < 0 OrElse nextIndex < 0 OrElse nextIndex >= movableLines.Count Then Return False
        ' The order changes by swapping the two Seq values, not by moving rows. _loading is raised
        ' so handlers that check it ignore the swap, and it is restored to its earlier value
        ' rather than False.
        Dim previousLoading As Boolean = _loading
        LinesView.BeginDataUpdate()
        Try
            _loading = True
            Dim orderValue As Object = currentLine("Seq")
            currentLine("Seq") = movableLines(nextIndex)("Seq")
            movableLines(nextIndex)("Seq") = orderValue
        Finally
            _loading = previousLoading
            LinesView.EndDataUpdate()
        End Try
        ' Called only after _loading is restored, because MarkDirty returns at once while _loading
        ' is true.
        MarkDirty()
        ' Refocuses the moved row in the same column so repeated Alt+arrow presses keep moving the
        ' same line.
        FocusLine(currentLine, LinesView.FocusedColumn)
        StatusLabel.Text = "تغيّر ترتيب السطر؛ احفظ السند لتثبيت الترتيب في العرض والطباعة."
        Return True
    End Function

    ' قائمة الصف تحت الفأرة: تحريك السطر شرط تحرير السند؛
    ' الطباعة لمستند غير محذوف وبصلاحية طباعة وبندٍ مختار.
    Private Sub LinesOrderPopup(ByVal sender As Object, ByVal e As PopupMenuShowingEventArgs) Handles LinesView.PopupMenuShowing
        ' Only clicks on an actual row get these items.
        If e.Menu Is Nothing OrElse Not e.HitInfo.InRow Then Return
        ' Focus moves to the clicked row first, because MoveFocusedLine always works on the
        ' focused row.
        LinesView.FocusedRowHandle = e.HitInfo.RowHandle
        Dim clickedLine As DataRow = LinesView.GetFocusedDataRow()
        If clickedLine Is Nothing OrElse IsHeaderRow(clickedLine) OrElse IsBlankLine(clickedLine) Then Return
        If CanEditDocument() Then
            Dim movableLines As List(Of DataRow) = UserLines().Where(Function(line) Not IsBlankLine(line)).ToList()
            Dim index As Integer = movableLines.IndexOf(clickedLine)
            ' The enabled states mirror the bounds check in MoveFocusedLine: the first movable
            ' line cannot go up and the last cannot go down.
            e.Menu.Items.Add(New DXMenuItem("تحريك السطر لأعلى  Alt+↑",
                Sub() MoveFocusedLine(-1)) With {
                .BeginGroup = True, .Enabled = index > 0})
            e.Menu.Items.Add(New DXMenuItem("تحريك السطر لأسفل  Alt+↓",
                Sub() MoveFocusedLine(1)) With {
                .Enabled = index >= 0 AndAlso index < movableLines.Count - 1})
        End If
        ' Printing needs a document that is not deleted, loaded rights with the print permission,
        ' and a selected sheet.
        If Not _isDeleted AndAlso _rights IsNot Nothing AndAlso Rights.Print AndAlso
           SelectedSheetId() > 0 Then
            Dim printItem As New DXMenuItem("طباعة البند", Sub() PrintVoucher()) With {.BeginGroup = True}
            printItem.SvgImage = BtnPrint.ImageOptions.SvgImage
            e.Menu.Items.Add(printItem)
        End If
    End Sub

    ''' <summary>
    ''' Seq comes from the incremented _sequence, so every new line sorts after the existing ones.
    ''' </summary>
    Private Function NewLine() As DataRow
        Dim row As DataRow = _lines.NewRow()
        _sequence += 1
        row("Seq") = _sequence
        row("IsHeader") = False
        row("TreeID") = 0L
        row("TreeName") = ""
        row("Amount") = DBNull.Value
        row("TreeCostID") = 0L
        row("CostName") = ""
        row("ProjectID") = 0L
        row("ProjectItemID") = 0L
        ' السطر الجديد يرث البيان/الشرح العام تلقائيًا (قابل للتعديل لاحقًا).
        row("Note") = _explanation
        _lines.Rows.Add(row)
        Return row
    End Function

    Private Sub EnsureTrailingBlankLine()
        Dim lines = UserLines()
        ' A blank line is added only when there are no lines or the last line by Seq has content,
        ' so repeated MarkDirty calls never pile up blank lines.
        If lines.Count = 0 OrElse Not IsBlankLine(lines(lines.Count - 1)) Then NewLine()
    End Sub

    ' السطور الفارغة تُحذف بصمت.
    Private Sub RemoveBlankLines()
        ' Iterates the separate list from UserLines, which allows removing rows from _lines during
        ' the loop.
        For Each row In UserLines()
            If IsBlankLine(row) Then _lines.Rows.Remove(row)
        Next
    End Sub

#End Region

#Region "Header data (main account + currency from the separate widget)"

    Private Function BuildDraft() As SilaFinancialTxnDraft
        ' The classification level is sent only when labels are enabled; otherwise it is Nothing.
        Dim draft As New SilaFinancialTxnDraft With {
            .DocumentClassification = If(SilaDocumentClassification.LabelEnabled() _
                                         , ClassificationEditor.Level _
                                         , CType(Nothing, SilaDocumentClassificationLevel?))
        }
        draft.SheetID = SelectedSheetId()
        draft.FinancialTxnID = _txnId
        ' An empty date falls back to today, and the time part is always dropped.
        draft.DocumentDate = If(DateEditor.EditValue Is Nothing OrElse IsDBNull(DateEditor.EditValue),
                                Date.Today,
                                Convert.ToDateTime(DateEditor.EditValue, CultureInfo.InvariantCulture).Date)
        draft.HeaderTreeID = MainAccountId()
        draft.HeaderTreeCostID = HeaderCostId()
        ' The editor's currency is used only when currency is licensed and a value is chosen;
        ' otherwise the base currency applies.
        draft.CurrID = If(_currencyLicensed AndAlso CurrencyEditor.EditValue Is Nothing = False _
                              AndAlso Not IsDBNull(CurrencyEditor.EditValue),
                          Convert.ToInt64(CurrencyEditor.EditValue, CultureInfo.InvariantCulture),
                          _baseCurrencyId)
        draft.Note = CleanName(NoteEditor.Text)
        draft.BranchID = DocumentBranchId()
        draft.SaveToken = _saveToken
        draft.ReminderDate = ReminderDateValue()
        draft.ReminderTime = ReminderTimeValue()
        draft.ReminderNote = ReminderNoteText()
        ' Lines go out in display (Seq) order, so the saved order matches what the user arranged.
        For Each row In UserLines()
            ' السطر الفارغ الافتراضي/الإضافة الفارغة المتروكة لا تُحسب عند الحفظ.
            If IsBlankLine(row) Then Continue For
            draft.Lines.Add(New SilaFinancialTxnLine() With {
                .TreeID = LongOf(row, "TreeID"),
                .TreeName = Convert.ToString(row("TreeName"), CultureInfo.InvariantCulture),
                .PendingPartyID = LongOf(row, "PendingPartyID"),
                .PendingControlTreeID = LongOf(row, "PendingControlTreeID"),
                .Debit = DebitOf(AmountOf(row, "Amount")),
                .Credit = CreditOf(AmountOf(row, "Amount")),
                .TreeCostID = LongOf(row, "TreeCostID"),
                .ProjectID = LongOf(row, "ProjectID"),
                .ProjectItemID = LongOf(row, "ProjectItemID"),
                .Note = CleanName(Convert.ToString(row("Note"), CultureInfo.InvariantCulture))
            })
        Next
        Return draft
    End Function

    ' التذكير الاختياري: النص يُؤخذ من Text أولًا ثم من EditValue.
    Private Function ReminderNoteText() As String
        ' Trimmed Text takes priority; EditValue is the fallback when Text is empty.
        Dim textValue As String = If(ReminderNote.Text, "").Trim()
        If textValue <> "" Then Return textValue
        Dim editValue = ReminderNote.EditValue
        If editValue Is Nothing OrElse IsDBNull(editValue) Then Return ""
        Return Convert.ToString(editValue, CultureInfo.InvariantCulture).Trim()
    End Function

    Private Function ReminderDateValue() As Date?
        If ReminderDate.EditValue Is Nothing OrElse IsDBNull(ReminderDate.EditValue) Then Return Nothing
        Dim value As Date = Convert.ToDateTime(ReminderDate.EditValue, CultureInfo.InvariantCulture)
        ' Date.MinValue is treated as "no reminder", like an empty editor.
        If value = Date.MinValue Then Return Nothing
        Return value.Date
    End Function

    Private Function ReminderTimeValue() As TimeSpan?
        If ReminderTime.EditValue Is Nothing OrElse IsDBNull(ReminderTime.EditValue) Then Return Nothing
        Dim value As TimeSpan
        ' Accepts either a TimeSpan or a Date (using its time of day); any other value type means
        ' no time.
        If TypeOf ReminderTime.EditValue Is TimeSpan Then
            value = CType(ReminderTime.EditValue, TimeSpan)
        ElseIf TypeOf ReminderTime.EditValue Is Date Then
            value = CType(ReminderTime.EditValue, Date).TimeOfDay
        Else
            Return Nothing
        End If
        ' Seconds are dropped, and exactly 00:00 counts as no time. Example: 14:05:37 becomes
        ' 14:05, while 00:00:20 becomes zero and returns Nothing.
        value = New TimeSpan(value.Hours, value.Minutes, 0)
        Return If(value = TimeSpan.Zero, CType(Nothing, TimeSpan?), value)
    End Function

    ' سطر الترويسة «الحساب الرئيسي» للعرض: يُضاف أو يُحدَّث عند وجود حساب رئيسي
    ' أو مبلغ، ويُزال خلاف ذلك؛ ثم يُحدَّث نص الإجماليات.
    Private Sub RefreshHeaderRow()
        ' Totals come from a fresh draft, so blank lines never count toward them.
        Dim totals As SilaFinancialTxnTotals = VelratoFinancialTxnService.ComputeTotals(BuildDraft())
        Dim existing As DataRow = _lines.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) IsHeaderRow(r))
        ' The header row disappears only when there is no main account and neither total is
        ' positive; otherwise it is created or updated in place.
        If MainAccountId() <= 0 AndAlso totals.Debit <= Decimal.Zero AndAlso totals.Credit <= Decimal.Zero Then
            If existing IsNot Nothing Then _lines.Rows.Remove(existing)
        Else
            If existing Is Nothing Then
                existing = _lines.NewRow()
                ' The header row's Seq is HeaderSeq; UserLines filters it out by IsHeaderRow, not
                ' by Seq.
                existing("Seq") = HeaderSeq
                existing("IsHeader") = True
                existing("TreeCostID") = 0L
                existing("ProjectID") = 0L
                existing("ProjectItemID") = 0L
                _lines.Rows.Add(existing)
            End If
            Dim mainName As String = If(MainAccountId() > 0, CleanName(MainAccountEditor.Text), "«الحساب الرئيسي»")
            existing("TreeID") = MainAccountId()
            existing("TreeName") = mainName & " (يُحسب تلقائيًا)"
            Dim signed As Decimal = SignedAmountOf(totals.Debit, totals.Credit)
            ' A zero net amount is stored as DBNull, so the header cell shows empty and not 0.
            existing("Amount") = If(signed <> Decimal.Zero, CType(signed, Object), DBNull.Value)
            existing("TreeCostID") = HeaderCostId()
            ' The cost name is shown only when cost centres are licensed.
            existing("CostName") = If(_costLicensed, CleanName(CostEditor.Text), "")
            existing("Note") = CleanName(NoteEditor.Text)
        End If
        TotalsLabel.Text = TotalsText(totals)
    End Sub

    Friend Shared Function TotalsText(ByVal totals As SilaFinancialTxnTotals) As String
        ' Uses three decimals with thousands separators in the invariant culture. Example: 1234.5
        ' shows as 1,234.500.
        Dim fmt = Function(value As Decimal) value.ToString("#,##0.000", CultureInfo.InvariantCulture)
        Return "إجمالي الخارج من الحساب الرئيسي: " & fmt(totals.Debit) &
               "     |     إجمالي الداخل إليه: " & fmt(totals.Credit)
    End Function

    ''' <summary>
    ''' Returns the first problem found, or an empty string when every line is acceptable.
    ''' </summary>
    Private Function AmountProblem() As String
        Dim lineNumber As Integer = 0
        For Each row In UserLines()
            ' السطر الافتراضي الأخير الفارغ لا يُعتبر بلا مبلغ؛ إنما لا يُحفظ.
            If IsBlankLine(row) Then Continue For
            lineNumber += 1
            ' سطر له حساب لا يُقبل بمبلغ صفر.
            If (LongOf(row, "TreeID") > 0 OrElse LongOf(row, "PendingPartyID") > 0) AndAlso AmountOf(row, "Amount") = Decimal.Zero Then
                Return "السطر " & lineNumber.ToString(CultureInfo.InvariantCulture) &
                       ": اكتب المبلغ بالسالب لما يخرج من الحساب الرئيسي وبالموجب لما يدخل إليه (لا يُقبل صفر)."
            End If
        Next
        Return ""
    End Function

#End Region

#Region "Data-aware smart UI"

    ' لا تحرير في سطر الترويسة ولا في مستند لا يقبل التعديل، ويُعرض سبب المنع.
    Private Sub LinesViewShowingEditor(ByVal sender As Object, ByVal e As CancelEventArgs) Handles LinesView.ShowingEditor
        Dim line As DataRow = LinesView.GetFocusedDataRow()
        ' يُمنَع تحرير المحارير أيضًا عندما لا يملك السند صلاحية تعديل (مقفل/مرحّل/…).
        e.Cancel = line Is Nothing OrElse IsHeaderRow(line) OrElse Not CanEditDocument()
        If e.Cancel Then VoucherShowLockedEditHint()
    End Sub

    ' يُظهر للمستخدم سبب منع التعديل في سطر الحالة: محذوف أو مقفل أو مرحّل.
    Private Sub VoucherShowLockedEditHint()
        ' New documents with no id yet show no hint.
        If _txnId <= 0 Then Return
        ' Checked in this order: deleted, locked, pending, posted. A pending document yields empty
        ' text, which leaves the status label unchanged.
        Dim textValue As String =
            If(_isDeleted, "المستند محذوف ولا يُعدَّل.",
            If(_isLocked, "المستند مقفل؛ افتح قفله من شارة «مقفل» ثم علّقه قبل تعديله.",
            If(_isPending, "", "المستند مرحّل؛ علّقه بزر «تعليق المستند» قبل تعديله.")))
        If textValue <> "" Then StatusLabel.Text = textValue
    End Sub

    ' محاولة التحرير المحجوبة في الشبكة تُظهر مبررها تلقائيًا بدل الصمت.
    Private Sub AttachVoucherLockedEditHints(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Hooked at form load so blocked grid attempts report the same reason as a cancelled
        ' editor.
        VelratoDocumentEditState.WatchGridAttempts(LinesGrid, AddressOf VoucherShowLockedEditHint)
    End Sub

    ' عند فتح محرّر عمود المبلغ يُتابَع نصه لتلوينه بالأحمر فور كتابة مبلغ سالب.
    Private Sub LinesViewShownEditor(ByVal sender As Object, ByVal e As EventArgs) Handles LinesView.ShownEditor
        ' Detaches from any previously tracked editor first, so handlers never stack on an editor.
        StopAmountInk()
        If LinesView.FocusedColumn IsNot Nothing AndAlso LinesView.FocusedColumn.FieldName = "Amount" Then
            ' 🔴 تنبيه بصري فوري بلون الخط الأحمر عند المبلغ السالب.
            _amountInkEditor = LinesView.ActiveEditor
            If _amountInkEditor IsNot Nothing Then
                _amountInkEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
                ' The normal colour is remembered so StopAmountInk can restore it.
                _amountNormalInk = VelratoWorkspaceThemeHelper.WindowTextColor
                AddHandler _amountInkEditor.TextChanged, AddressOf UpdateAmountInk
                AddHandler _amountInkEditor.EditValueChanged, AddressOf UpdateAmountInk
                ' Runs once right away, so an amount that is already negative opens in red.
                UpdateAmountInk(Nothing, EventArgs.Empty)
            End If
        End If
    End Sub

    Private Sub LinesViewHiddenEditor(ByVal sender As Object, ByVal e As EventArgs) Handles LinesView.HiddenEditor
        StopAmountInk()
    End Sub

    Private Sub StopAmountInk()
        If _amountInkEditor IsNot Nothing Then
            RemoveHandler _amountInkEditor.TextChanged, AddressOf UpdateAmountInk
            RemoveHandler _amountInkEditor.EditValueChanged, AddressOf UpdateAmountInk
            ' The colour is restored only when the editor still exists; the handlers are detached
            ' either way.
            If Not _amountInkEditor.IsDisposed Then _amountInkEditor.ForeColor = _amountNormalInk
            _amountInkEditor = Nothing
        End If
    End Sub

    ' 🎨 وإن كان السالب مكتوبًا كإشارة اختيارية فاللون الأحمر هو تنبيه السالب الفوري.
    Private Sub UpdateAmountInk(ByVal sender As Object, ByVal e As EventArgs)
        If _amountInkEditor Is Nothing OrElse _amountInkEditor.IsDisposed Then Return
        ' Removes ChrW(&H200E) characters and spaces before testing the sign.
        Dim textValue As String = _amountInkEditor.Text.Replace(ChrW(&H200E), "").Trim()
        Dim amount As Decimal, message As String = ""
        ' A leading or trailing minus counts as negative even before the expression is complete,
        ' so "-" or "100-" turns red while typing; otherwise the parsed value decides.
        Dim isNegative As Boolean = textValue.StartsWith("-", StringComparison.Ordinal) OrElse
                                    textValue.EndsWith("-", StringComparison.Ordinal) OrElse
                                    (TryAmountExpression(textValue, amount, message) AndAlso amount < Decimal.Zero)
        _amountInkEditor.ForeColor = If(isNegative, Color.Red, _amountNormalInk)
    End Sub

    ' تلوين خلية المبلغ أحمرًا فور كون المبلغ سالبًا.
    Private Sub LinesViewAmountStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) Handles LinesView.RowCellStyle
        ' AndAlso binds tighter than OrElse, so this returns for a missing column or for any
        ' column other than Amount and Direction.
        If e.Column Is Nothing OrElse e.Column.FieldName <> "Amount" AndAlso
           e.Column.FieldName <> "Direction" Then Return
        Dim row As DataRow = LinesView.GetDataRow(e.RowHandle)
        Dim isNegative As Boolean = row IsNot Nothing AndAlso AmountOf(row, "Amount") < Decimal.Zero
        ' غير السالب يُرسم بلون نص السطح الحالي (فاتح/داكن).
        e.Appearance.ForeColor = If(isNegative, Color.Red, VelratoWorkspaceThemeHelper.WindowTextColor)
        ' Without UseForeColor the assigned colour would not be applied.
        e.Appearance.Options.UseForeColor = True
    End Sub

    ' أي تغيير في خلية سطر عادي يُعلِّم السند متغيّرًا فورًا.
    Private Sub LinesViewCellValueChanged(ByVal sender As Object, ByVal e As CellValueChangedEventArgs) Handles LinesView.CellValueChanged
        ' Ignored during loading and for negative handles, which are not data rows; the header row
        ' is excluded just below.
        If _loading OrElse e.RowHandle < 0 Then Return
        Dim row As DataRow = LinesView.GetDataRow(e.RowHandle)
        If row IsNot Nothing AndAlso Not IsHeaderRow(row) Then MarkDirty()
    End Sub

    ''' <summary>
    ''' Order matters: the flag and change counter first, then the trailing blank line, then the
    ''' header row and totals, and only then autosave, so that autosave sees the refreshed state.
    ''' </summary>
    Private Sub MarkDirty()
        If _loading Then Return
        _dirty = True
        ' Increments on every call, so each change gets a distinct number.
        _changeSerial += 1
        EnsureTrailingBlankLine()
        RefreshHeaderRow()
        ScheduleAutoSave()
    End Sub

    ' صف «الحساب الرئيسي» (المخزَّن بقيمة ترتيب متطرف) يُعرض غامقًا مع تمييز لوني،
    ' على شكل سطر عنوان داخل جدول السطور.
    Private Sub LinesViewRowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles LinesView.RowStyle
        ' Non-header rows keep the default appearance.
        If e.RowHandle < 0 OrElse Not IsHeaderRow(LinesView.GetDataRow(e.RowHandle)) Then Return
        ' The bold font is created once on first use and reused for every header paint.
        If _boldRowFont Is Nothing Then _boldRowFont = New Font(LinesGrid.Font, FontStyle.Bold)
        e.Appearance.Font = _boldRowFont
        ' Background is the window colour blended 12% toward the success colour.
        e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(
            VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.12F)
        e.Appearance.Options.UseFont = True
        e.Appearance.Options.UseBackColor = True
    End Sub

#End Region

#Region "Account picker + auto category menu"

    Private Function FocusedLine() As DataRow
        Dim line As DataRow = LinesView.GetFocusedDataRow()
        ' The header row is reported as Nothing, so callers treat it like no selection and never
        ' change it.
        Return If(line Is Nothing OrElse IsHeaderRow(line), Nothing, line)
    End Function

    ' زر الحذف يمسح الحساب؛ زر الأيقونة يفتح قائمة الفئات؛ غيرهما يفتح نافذة البحث.
    Private Sub RepoAccountButton(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles RepoAccount.ButtonClick
        Dim line As DataRow = FocusedLine()
        If line Is Nothing OrElse Not CanEditDocument() Then Return
        ' The cell editor is closed before acting, so the line is changed outside the editor.
        LinesView.CloseEditor()
        ' Glyph opens the category menu, Delete clears the account (and any pending party link),
        ' and any other button opens the search dialog.
        Select Case e.Button.Kind
            Case DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph
                ShowCategoryMenu(line)
            Case DevExpress.XtraEditors.Controls.ButtonPredefines.Delete
                SetLineAccount(line, 0L, "")
            Case Else
                PickLineAccount(line, Nothing)
        End Select
    End Sub

    ' الكتابة المباشرة في خلية الحساب تفتح نافذة البحث وتُدخَل الحروف فيها
    Private Sub AccountTyping(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles LinesView.KeyPress, RepoAccount.KeyPress
        ' Only letters and digits in the account column start a search; other keys behave
        ' normally.
        If LinesView.FocusedColumn Is Nothing OrElse LinesView.FocusedColumn.FieldName <> "TreeName" OrElse
           Not Char.IsLetterOrDigit(e.KeyChar) Then Return
        Dim line As DataRow = FocusedLine()
        If line Is Nothing OrElse Not CanEditDocument() Then Return
        ' The key is consumed, and the dialog opens through BeginInvoke after key handling ends,
        ' with the typed character as the initial search text.
        e.Handled = True
        Dim fresh As String = e.KeyChar.ToString()
        BeginInvoke(New Action(Sub() PickLineAccount(line, fresh)))
    End Sub

    ''' <summary>
    ''' Returns True only when the line's account or party actually changed.
    ''' </summary>
    Friend Function PickLineAccount(ByVal row As DataRow, ByVal initialText As String) As Boolean
        Using picker As New FrmSearchTree
            picker.SubLedgerRole = VelratoSubLedgerPickRole.General
            picker.AllowParties = VelratoPartyLinkService.Active()
            picker.RequireLeafAccount = True
            picker.ChildOnly = True
            Dim bookRoot As Long = BookAccountSetting("EsalTreeID_da")
            ' When the setting gives a positive id, the search is limited to that account root.
            If bookRoot > 0 Then picker.BookAccountRoots = {bookRoot}
            Dim accountScope As String = AccountSearchContext(False)
            PrepareAccountSearch(picker, False, accountScope, initialText)
            picker.ShowDialog(Me)
            ' Aborts if the search was not confirmed, and checks editability again because the
            ' document state may change while the dialog is open.
            If Not RememberAccountSearch(picker, False, accountScope) OrElse Not CanEditDocument() Then Return False
            ' A party chosen without an account: SetLineAccount first clears the account and any
            ' old pending ids, then the new party and control account are stored.
            If picker.TreeID = 0 AndAlso picker.SelectedPartyID > 0 AndAlso
               picker.SelectedControlTreeID > 0 Then
                SetLineAccount(row, 0L, CleanName(picker.SelectedPartyName))
                row("PendingPartyID") = picker.SelectedPartyID
                row("PendingControlTreeID") = picker.SelectedControlTreeID
                Dim controlName As String = Convert.ToString(TelvaBexModule.OBJ.GetValue(
                    "SELECT TreeNum+N' - '+TreeName AS Name FROM dbo.TblTree WHERE TreeID=" &
                    CStr(picker.SelectedControlTreeID), "Name"), CultureInfo.InvariantCulture)
                ' The display name becomes the control account's number and name followed by the
                ' party name.
                row("TreeName") = controlName & " / " & picker.SelectedPartyName
                ' Called again because the MarkDirty inside SetLineAccount ran before the pending
                ' ids were set.
                MarkDirty()
                Return True
            End If
            If picker.TreeID = 0 Then Return False
            ' «الحساب الرئيسي» مولَّد تلقائيًا: لا يُختار يدويًا لسطر.
            If picker.TreeID = MainAccountId() Then
                StatusLabel.Text = "لا يُكتب سطر على «الحساب الرئيسي» نفسه؛ سطره يُحسب تلقائيًا في آخر الجدول."
                Return False
            End If
            SetLineAccount(row, picker.TreeID, CleanName(picker.TreeName))
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Always clears the pending party fields, so choosing a normal account drops an earlier party
    ''' link; passing 0 and "" empties the account.
    ''' </summary>
    Private Sub SetLineAccount(ByVal row As DataRow, ByVal treeId As Long, ByVal treeName As String)
        row("TreeID") = treeId
        row("PendingPartyID") = 0L
        row("PendingControlTreeID") = 0L
        row("TreeName") = treeName
        MarkDirty()
    End Sub

#End Region

End Class
