' Drives the shift analysis form's refresh and unlock buttons and fills its summary panel, either
' for one shift or for a scope of several. Both buttons reload the shift selector when it is
' flagged and resolve the selection into ActiveShiftIDs. They then point SelectedShiftID and the
' single-shift context at a shift before FillShiftSummary and BuildTabs run. FillShiftSummary
' reads the shared CurrentShiftRow, ActiveShiftRows and the totals from BuildShiftCloseTotalsData,
' and uses the helper functions below for captions and date text. Closing-side figures stay blank
' while any shift in view is still open.
Imports DevExpress.XtraEditors

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Rebuilds the whole view. The selector is reloaded first only when flagged, so the resolved
    ''' selection reflects current data.
    ''' </summary>
    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs)
        If ShiftSelectorNeedsReload Then PopulateShiftSelector()
        If Not ResolveShiftSelection() Then Return

        ' An empty resolved scope stops here with an information message, before any context or
        ' summary is touched.
        If ActiveShiftIDs.Count = 0 Then
            XtraMessageBox.Show("لا توجد وردية للعرض", "تحليل وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Even when several shifts are active, the first ID becomes the single-shift context.
        ' FillShiftSummary later decides whether to show that shift or aggregate the whole scope.
        SelectedShiftID = ActiveShiftIDs(0)
        ' If the context cannot be set, CurrentShiftRow cannot be relied on, so FillShiftSummary
        ' and BuildTabs are skipped.
        If Not SetSingleShiftContext(SelectedShiftID) Then
            XtraMessageBox.Show("لم يتم العثور على الوردية", "تحليل وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The summary must be filled before the tabs are built, matching the order in which the
        ' context was prepared.
        FillShiftSummary()
        BuildTabs()
    End Sub

    ''' <summary>
    ''' Reopens one closed shift and then refreshes the form so the summary shows its new open
    ''' state.
    ''' </summary>
    Private Sub BtnUnlock_Click(sender As Object, e As EventArgs)
        ' The permission check runs before any selector reload or dialog, so a refused user sees
        ' nothing else from this handler.
        If Not SilaShiftService.CanCurrentUserUnlockShift(True) Then Return
        If ShiftSelectorNeedsReload Then PopulateShiftSelector()
        If Not ResolveShiftSelection() Then Return

        ' Unlocking acts on exactly one shift. Both zero and multiple selections are refused with
        ' the same message.
        If ActiveShiftIDs.Count <> 1 Then
            XtraMessageBox.Show("اختر وردية واحدة فقط لإلغاء قفلها.", "إلغاء قفل وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim shiftIDToUnlock As Long = ActiveShiftIDs(0)
        ' An ID of 0 is treated as no real shift. The multi-shift summary also writes 0 into
        ' ShiftID.
        If shiftIDToUnlock = 0 Then
            XtraMessageBox.Show("الرجاء اختيار وردية صحيحة.", "إلغاء قفل وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Only an explicit Yes continues. Closing the dialog or answering No both return without
        ' changes.
        If XtraMessageBox.Show("سيتم إلغاء قفل الوردية وفتح مستنداتها للتعديل، ثم يمكنك إقفالها من جديد." & vbCrLf &
                               "هل تريد المتابعة؟", "إلغاء قفل وردية", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
            Return
        End If

        Dim resultMessage As String = ""
        ' ReopenShift reports through resultMessage. On failure that text is shown as a warning,
        ' and on success a non-blank text replaces the default confirmation.
        If Not SilaShiftService.ReopenShift(shiftIDToUnlock, resultMessage) Then
            XtraMessageBox.Show(resultMessage, "إلغاء قفل وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If resultMessage.Trim <> "" Then
            XtraMessageBox.Show(resultMessage, "إلغاء قفل وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            XtraMessageBox.Show("تم إلغاء قفل الوردية بنجاح، ويمكن الدخول إليها وتعديل مستنداتها ثم إقفالها من جديد.", "إلغاء قفل وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' The unlocked shift is stored as SelectedShiftID and the selector is rebuilt before the
        ' refresh handler is reused, so the view reloads around the reopened shift.
        SelectedShiftID = shiftIDToUnlock
        ShiftSelectorNeedsReload = True
        PopulateShiftSelector()
        BtnRefresh_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Writes the summary text boxes from either scope-wide aggregates or the single
    ''' CurrentShiftRow, plus its per-account rows.
    ''' </summary>
    Private Sub FillShiftSummary()
        ' Multi-shift branch: the header fields come from the distinct-value and scope helpers
        ' instead of one row, and the notes are cleared.
        If IsMultiShiftScope() Then
            Dim scopeTotals = BuildShiftCloseTotalsData()
            Dim scopeHasOpenShift As Boolean = ActiveScopeHasOpenShift()

            ' 0 marks the ID box as not referring to any single shift.
            ShiftID.Text = "0"
            TxtShiftNo.Text = GetShiftScopeCaption()
            TxtUser.Text = GetDistinctShiftColumnText("UserName")
            TxtKhazena.Text = GetDistinctShiftColumnText("KhazenaName")
            TxtCardKhazena.Text = "متعدد"
            TxtOpenDate.Text = GetShiftScopeDateText()
            TxtCloseDate.Text = If(scopeHasOpenShift, "توجد وردية مفتوحة", "متعدد")

            TxtOpeningCash.Text = OBJ.ToDec(scopeTotals.OpeningCash, "n3")
            TxtOpeningBank.Text = OBJ.ToDec(scopeTotals.OpeningBank, "n3")
            TxtOperatingDebit.Text = OBJ.ToDec(scopeTotals.CashOperatingDebit, "n3")
            TxtOperatingCredit.Text = OBJ.ToDec(scopeTotals.CashOperatingCredit, "n3")
            TxtExpectedBeforeSettlement.Text = OBJ.ToDec(scopeTotals.CashBookBalance, "n3")
            TxtSettlementDelivered.Text = OBJ.ToDec(scopeTotals.BankOperatingDebit, "n3")
            TxtSettlementReceived.Text = OBJ.ToDec(scopeTotals.BankOperatingCredit, "n3")
            TxtBankBookBalance.Text = OBJ.ToDec(scopeTotals.BankBookBalance, "n3")
            ' Settlement and actual figures are left blank if any shift in the scope is still
            ' open, while the opening and operating totals are always shown.
            TxtSettlementRemaining.Text = If(scopeHasOpenShift, "", OBJ.ToDec(scopeTotals.BankRemainingAfterSettlement, "n3"))
            TxtExpectedCash.Text = If(scopeHasOpenShift, "", OBJ.ToDec(scopeTotals.BankActualBeforeSettlement, "n3"))
            TxtActualBeforeSettlement.Text = If(scopeHasOpenShift, "", OBJ.ToDec(scopeTotals.CashActualBeforeSettlement, "n3"))
            TxtDifferenceBeforeSettlement.Text = If(scopeHasOpenShift, "", OBJ.ToDec(scopeTotals.CashDifferenceBeforeSettlement, "n3"))
            TxtActualCash.Text = If(scopeHasOpenShift, "", OBJ.ToDec(scopeTotals.CashRemainingAfterSettlement, "n3"))
            TxtDifference.Text = If(scopeHasOpenShift, "", OBJ.ToDec(scopeTotals.BankDifferenceBeforeSettlement, "n3"))
            ' The colour is set even when the text is blank. A zero difference is green and
            ' anything else red, e.g. 0.000 green and -1.250 red.
            TxtDifferenceBeforeSettlement.Properties.Appearance.ForeColor = If(OBJ.ToDec(scopeTotals.CashDifferenceBeforeSettlement) = 0, System.Drawing.Color.Green, System.Drawing.Color.Red)
            TxtDifference.Properties.Appearance.ForeColor = If(OBJ.ToDec(scopeTotals.BankDifferenceBeforeSettlement) = 0, System.Drawing.Color.Green, System.Drawing.Color.Red)

            TxtOpenNote.Text = ""
            TxtCloseNote.Text = ""
            Return
        End If

        ' Single-shift branch: these form-level fields are refreshed from the current row before
        ' the totals are built, as later code reads them.
        CurrentKhazenaID = OBJ.ToDec(CurrentShiftRow("KhazenaID"))
        CurrentCardKhazenaID = GetShiftCardKhazenaID()
        CurrentCardKhazenaName = GetTreeDisplayName(CurrentCardKhazenaID)
        Dim totals = BuildShiftCloseTotalsData()
        ' A ShiftStatus of 0 means the shift is open, which blanks the closing figures and the
        ' close date.
        Dim isOpen = OBJ.ToDec(CurrentShiftRow("ShiftStatus")) = 0
        Dim shiftAccountRows = SilaShiftService.GetShiftAccountCloseRows(SelectedShiftID)
        Dim currentKhazenaCount As Integer = 0
        Dim currentBankCount As Integer = 0
        Dim currentKhazenaDisplay As String = Convert.ToString(CurrentShiftRow("KhazenaName"))
        Dim currentCardDisplay As String = CurrentCardKhazenaName
        ' Counts the shift's account rows by type, and each row overwrites the display name. With
        ' one Bank row its TreeName is shown; with two the count exceeds 1 and the multi caption
        ' is used instead. With no rows the header defaults stay.
        If shiftAccountRows IsNot Nothing Then
            For Each accountRow As DataRow In shiftAccountRows.Rows
                If Convert.ToString(accountRow("AccountType")) = "Bank" Then
                    currentBankCount += 1
                    currentCardDisplay = Convert.ToString(accountRow("TreeName"))
                Else
                    currentKhazenaCount += 1
                    currentKhazenaDisplay = Convert.ToString(accountRow("TreeName"))
                End If
            Next
        End If

        ShiftID.Text = OBJ.ToDec(SelectedShiftID).ToString
        ' ShiftNo is used only when the column exists and is not blank. Otherwise the numeric ID
        ' is shown.
        If CurrentShiftRow.Table.Columns.Contains("ShiftNo") AndAlso Convert.ToString(CurrentShiftRow("ShiftNo")).Trim <> "" Then
            TxtShiftNo.Text = Convert.ToString(CurrentShiftRow("ShiftNo")).Trim
        Else
            TxtShiftNo.Text = OBJ.ToDec(SelectedShiftID).ToString
        End If
        TxtUser.Text = Convert.ToString(CurrentShiftRow("UserName"))
        TxtKhazena.Text = If(currentKhazenaCount > 1, "متعدد", currentKhazenaDisplay)
        TxtCardKhazena.Text = If(currentBankCount > 1, "متعدد", currentCardDisplay)
        TxtOpenDate.Text = FormatShiftDateTime(CurrentShiftRow("OpenDate"), CurrentShiftRow("OpenTime"))
        ' An open shift shows a fixed open caption rather than a close date and time.
        TxtCloseDate.Text = If(isOpen, "مفتوحة", FormatShiftDateTime(CurrentShiftRow("CloseDate"), CurrentShiftRow("CloseTime")))

        TxtOpeningCash.Text = OBJ.ToDec(totals.OpeningCash, "n3")
        TxtOpeningBank.Text = OBJ.ToDec(totals.OpeningBank, "n3")
        TxtOperatingDebit.Text = OBJ.ToDec(totals.CashOperatingDebit, "n3")
        TxtOperatingCredit.Text = OBJ.ToDec(totals.CashOperatingCredit, "n3")
        TxtExpectedBeforeSettlement.Text = OBJ.ToDec(totals.CashBookBalance, "n3")
        TxtSettlementDelivered.Text = OBJ.ToDec(totals.BankOperatingDebit, "n3")
        TxtSettlementReceived.Text = OBJ.ToDec(totals.BankOperatingCredit, "n3")
        TxtBankBookBalance.Text = OBJ.ToDec(totals.BankBookBalance, "n3")
        TxtSettlementRemaining.Text = If(isOpen, "", OBJ.ToDec(totals.BankRemainingAfterSettlement, "n3"))
        TxtExpectedCash.Text = If(isOpen, "", OBJ.ToDec(totals.BankActualBeforeSettlement, "n3"))
        TxtActualBeforeSettlement.Text = If(isOpen, "", OBJ.ToDec(totals.CashActualBeforeSettlement, "n3"))
        TxtDifferenceBeforeSettlement.Text = If(isOpen, "", OBJ.ToDec(totals.CashDifferenceBeforeSettlement, "n3"))
        TxtActualCash.Text = If(isOpen, "", OBJ.ToDec(totals.CashRemainingAfterSettlement, "n3"))
        TxtDifference.Text = If(isOpen, "", OBJ.ToDec(totals.BankDifferenceBeforeSettlement, "n3"))
        TxtDifferenceBeforeSettlement.Properties.Appearance.ForeColor = If(OBJ.ToDec(totals.CashDifferenceBeforeSettlement) = 0, System.Drawing.Color.Green, System.Drawing.Color.Red)
        TxtDifference.Properties.Appearance.ForeColor = If(OBJ.ToDec(totals.BankDifferenceBeforeSettlement) = 0, System.Drawing.Color.Green, System.Drawing.Color.Red)

        TxtOpenNote.Text = Convert.ToString(CurrentShiftRow("OpenNote"))
        TxtCloseNote.Text = Convert.ToString(CurrentShiftRow("CloseNote"))
    End Sub

    ''' <summary>
    ''' True as soon as any row in the active scope has ShiftStatus 0. A missing table counts as no
    ''' open shift.
    ''' </summary>
    Private Function ActiveScopeHasOpenShift() As Boolean
        If ActiveShiftRows Is Nothing Then Return False
        For Each row As DataRow In ActiveShiftRows.Rows
            If OBJ.ToDec(row("ShiftStatus")) = 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds the shift number caption. One shift gives its ShiftNo or ID, and several give a
    ''' count, e.g. 3 IDs in all-shift scope produce the all-shifts caption with (3).
    ''' </summary>
    Private Function GetShiftScopeCaption() As String
        If ActiveShiftIDs Is Nothing OrElse ActiveShiftIDs.Count = 0 Then Return ""
        If ActiveShiftIDs.Count = 1 Then
            If CurrentShiftRow IsNot Nothing AndAlso CurrentShiftRow.Table.Columns.Contains("ShiftNo") Then
                Dim shiftNo = Convert.ToString(CurrentShiftRow("ShiftNo")).Trim
                If shiftNo <> "" Then Return shiftNo
            End If
            Return ActiveShiftIDs(0).ToString
        End If

        If IsAllShiftScope Then
            Return "كل الورديات (" & ActiveShiftIDs.Count & ")"
        End If

        Return "ورديات مختارة (" & ActiveShiftIDs.Count & ")"
    End Function

    ''' <summary>
    ''' Collapses a column across the active rows. Blank or missing data gives empty text, one
    ''' distinct value gives that value, and several give a count caption.
    ''' </summary>
    Private Function GetDistinctShiftColumnText(columnName As String) As String
        If ActiveShiftRows Is Nothing OrElse Not ActiveShiftRows.Columns.Contains(columnName) Then Return ""
        ' Values are trimmed before Distinct, so " X", "X" and "" reduce to the single value "X".
        Dim values = ActiveShiftRows.AsEnumerable().
            Select(Function(row) Convert.ToString(row(columnName)).Trim()).
            Where(Function(value) value <> "").
            Distinct().
            ToList()
        If values.Count = 0 Then Return ""
        If values.Count = 1 Then Return values(0)
        Return "متعدد (" & values.Count & ")"
    End Function

    ''' <summary>
    ''' For the all-shift scope with both date pickers set, the range comes from the pickers.
    ''' Otherwise it is the earliest to latest OpenDate among the active rows.
    ''' </summary>
    Private Function GetShiftScopeDateText() As String
        If IsAllShiftScope AndAlso ShiftFromDate IsNot Nothing AndAlso ShiftToDate IsNot Nothing AndAlso
           ShiftFromDate.EditValue IsNot Nothing AndAlso ShiftToDate.EditValue IsNot Nothing Then
            Return Format(CDate(ShiftFromDate.EditValue), "yyyy/MM/dd") & " - " & Format(CDate(ShiftToDate.EditValue), "yyyy/MM/dd")
        End If

        ' Null OpenDate values are skipped, and only the date part is kept, so several shifts on
        ' one day give the same date on both sides.
        If ActiveShiftRows Is Nothing OrElse ActiveShiftRows.Rows.Count = 0 OrElse Not ActiveShiftRows.Columns.Contains("OpenDate") Then Return ""
        Dim dates = ActiveShiftRows.AsEnumerable().
            Where(Function(r) Not IsDBNull(r("OpenDate"))).
            Select(Function(r) CDate(r("OpenDate")).Date).
            ToList()
        If dates.Count = 0 Then Return ""
        Return Format(dates.Min(), "yyyy/MM/dd") & " - " & Format(dates.Max(), "yyyy/MM/dd")
    End Function

    ''' <summary>
    ''' Joins a formatted date and time. A part that cannot be parsed is shown as raw text, and a
    ''' blank part is dropped by the final Trim.
    ''' </summary>
    Private Function FormatShiftDateTime(dateValue As Object, timeValue As Object) As String
        Dim datePart As String = ""
        Dim timePart As String = ""
        If dateValue IsNot Nothing AndAlso Not IsDBNull(dateValue) AndAlso Convert.ToString(dateValue).Trim <> "" Then
            Try
                datePart = Format(CDate(dateValue), "yyyy/MM/dd")
            Catch
                datePart = Convert.ToString(dateValue)
            End Try
        End If
        ' TimeSpan text is normalised to hh:mm:ss, e.g. "7:05" becomes 07:05:00. Input such as
        ' "25:00" throws, so the raw text is kept.
        If timeValue IsNot Nothing AndAlso Not IsDBNull(timeValue) AndAlso Convert.ToString(timeValue).Trim <> "" Then
            Try
                timePart = TimeSpan.Parse(Convert.ToString(timeValue)).ToString("hh\:mm\:ss")
            Catch
                timePart = Convert.ToString(timeValue)
            End Try
        End If
        Return (datePart & " " & timePart).Trim
    End Function

    ''' <summary>
    ''' Produces an hh:mm:ss time string. Null, DBNull, blank or unparseable input all fall back to
    ''' 00:00:00, so the result always has that shape.
    ''' </summary>
    Private Function FormatShiftTimeForSql(timeValue As Object) As String
        Try
            If timeValue Is Nothing OrElse IsDBNull(timeValue) OrElse Convert.ToString(timeValue).Trim = "" Then Return "00:00:00"
            Return TimeSpan.Parse(Convert.ToString(timeValue)).ToString("hh\:mm\:ss")
        Catch
            Return "00:00:00"
        End Try
    End Function

End Class
