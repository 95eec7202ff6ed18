' Drives the inventory count memo entry form: Enter and arrow-key navigation between item fields,
' lookups for the item category and description, and the toolbar and menu commands for the memo.
' Memo actions gate on CanRunMemoAction, and editing goes through EnsureSession, which accepts an
' existing Draft session or creates one once a sheet, a store and, when required, a cost centre
' are set. ApplySessionHeader copies a stored session row into the header fields and shared state
' inside a loading scope. That state includes CurrentSessionStatus, SelectedItemCategoryID and the
' document fields. SessionID navigation relies on _sessionShownText, which holds the last number
' shown, and the flag _sessionTyped.
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Views.BandedGrid.ViewInfo
Imports Bunifu.Framework.UI

Imports Telegram.Bot.Types
Imports ExcelDataReader
Imports ZaldaTorCore

Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    ' ==========================================================================
    ' 1. GLOBAL SETTING VARIABLES
    ' ==========================================================================
    ' These control loading state and remember the active saved session.

#Region "DevExpress Navigation"

    ''' <summary>
    ''' On Enter, the cost is normalised through CalcQema and formatted to six decimals, and the
    ''' preview is refreshed. Focus then goes to SlahiaDate when the current item needs one and it
    ''' is still blank. Otherwise it goes to the physical quantity with its text selected, so typing
    ''' replaces it.
    ''' </summary>
    Private Sub ItemCost_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemCost.KeyDown
        ' Enter is used here as the normal "go to next field" action
        ' for this form.
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            ' Normalising before UpdateQuickPreview means the preview is computed from the
            ' formatted value, not the raw typed text.
            ItemCost.Text = OBJ.ToDec(CalcQema(ItemCost.Text), "0.000000")
            UpdateQuickPreview()
            If CurrentItemHasSlahia AndAlso SlahiaDate.Text.Trim = "" Then
                SlahiaDate.Select()
                Exit Sub
            End If
            PhysicalKmia.Select()
            PhysicalKmia.SelectAll()
        End If
    End Sub

    Private Sub ItemCost_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ItemCost.KeyPress
        ' Key filtering is handed to OBJ.AllowDicemal with the edited TextEdit and an argument of
        ' 3, while the Enter handler above formats to six decimal places.
        OBJ.AllowDicemal(DirectCast(sender, TextEdit), e, 3)
    End Sub

    Private Sub ItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            ItemCategory.Select()
        End If
    End Sub

    ''' <summary>
    ''' The delete button clears the category, and 0 in SelectedItemCategoryID means "no category".
    ''' Otherwise the tree selector opens on the current category, and the fields change only when a
    ''' choice is confirmed, so cancelling keeps the previous category.
    ''' </summary>
    Private Sub ItemCategory_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemCategory.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ItemCategory.Text = ""
            SelectedItemCategoryID = 0
            Return
        End If
        ' A zero ID becomes Nothing, so the selector opens with no preselection rather than
        ' looking for category 0.
        Dim currentCategoryID As Long? = If(SelectedItemCategoryID > 0, CType(SelectedItemCategoryID, Long?), Nothing)
        Dim selection = FrmItemCategoryTreeSelector.SelectCategory(Me, OBJ.SQLconn.ConnectionString, currentCategoryID, True, "JardMemo", False, 0L)
        If selection.WasSelected Then
            ItemCategory.Text = selection.DisplayPath
            SelectedItemCategoryID = selection.CategoryID
        End If
    End Sub

    ''' <summary>
    ''' Lists each distinct non-empty description of non-deleted items. When a category is chosen,
    ''' the closure view limits the list to items in that category or any of its descendants.
    ''' </summary>
    Private Sub ItemAlwasf_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemAlwasf.ButtonClick
        Dim SearchFrm As New FrmSearch
        Dim categoryWhere As String = If(SelectedItemCategoryID > 0,
                                        " AND EXISTS(SELECT 1 FROM ViewItemCategoryClosure scope WHERE scope.AncestorCategoryID=@JardDescriptionCategoryID AND scope.DescendantCategoryID=TblItem.ItemCategoryID)",
                                        "")
        ' ISNULL(Del,0) counts a null Del as not deleted. DISTINCT collapses repeats because i and
        ' no are constants, so only ItemAlwasf varies.
        SearchFrm.Query = "SELECT DISTINCT i=0, no=0, ItemAlwasf AS name FROM TblItem WHERE ISNULL(Del,0)<>1" & categoryWhere & " AND ISNULL(ItemAlwasf,N'')<>N'' ORDER BY ItemAlwasf"
        ' The parameter is added only when categoryWhere references it, so the clause and the
        ' parameter must change together or the query fails.
        If SelectedItemCategoryID > 0 Then
            SearchFrm.QueryParameters = {New SqlParameter("@JardDescriptionCategoryID", SqlDbType.BigInt) With {.Value = SelectedItemCategoryID}}
        End If
        SearchFrm.GridView1.Columns.ColumnByName("colName").Caption = "الوصف"
        SearchFrm.ShowDialog()
        ' A blank return, as after cancelling, leaves the current text in place, and focus moves
        ' on to the cost either way.
        If SearchFrm.ReturnedName.Trim <> "" Then
            ItemAlwasf.Text = SearchFrm.ReturnedName.Trim
        End If
        ItemCost.Select()
    End Sub

    Private Sub ItemAlwasf_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemAlwasf.KeyDown
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            e.SuppressKeyPress = True
            ' Up and Down open the lookup instead of moving the caret, and Nothing is safe for
            ' both arguments because the click handler reads neither.
            ItemAlwasf_ButtonClick(Nothing, Nothing)
            Return
        End If
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            ItemCost.Select()
        End If
    End Sub

    ''' <summary>
    ''' A nonzero SessionID is accepted only when its status is Draft, compared without case, and
    ''' any other status warns and returns False. For example, session 15 with status "Approved" is
    ''' refused. With no session, a new one is created.
    ''' </summary>
    Private Function EnsureSession() As Boolean
        If OBJ.ToDec(SessionID.Text) <> 0 Then
            If String.Equals(CurrentSessionStatus, "Draft", StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
            XtraMessageBox.Show("المذكرة الحالية ليست مسودة ولا يمكن تعديلها.", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return CreateNewSession()
    End Function

    ''' <summary>
    ''' Checks run in order: sheet, then store, then cost centre. A missing store or cost centre
    ''' opens its picker and still returns False, whatever is picked, so the calling action stops
    ''' and has to be repeated.
    ''' </summary>
    Private Function CreateNewSession() As Boolean
        If OBJ.ToDec(SheetID.Text) = 0 Then
            XtraMessageBox.Show("اختر دفتر الجرد أولاً", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        If OBJ.ToDec(StoreID.Text) = 0 Then
            SetStatus("اختر المخزن.")
            StoreName_ButtonClick(Nothing, Nothing)
            Return False
        End If
        ' A cost centre is demanded only when the settings row has an EnterTreeCost column whose
        ' value is 1.
        If ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("EnterTreeCost") AndAlso OBJ.ToDec(ProgDr("EnterTreeCost")) = 1 AndAlso OBJ.ToDec(TreeCostID.Text) = 0 Then
            XtraMessageBox.Show("مركز التكلفة مطلوب في إعدادات النظام", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            TreeCostName_ButtonClick(Nothing, Nothing)
            Return False
        End If
        ' A classification level goes to the service only when labels are enabled, and Nothing is
        ' passed otherwise.
        Dim newSessionID As Long = SilaItemJardMemoService.CreateSessionWithClassification(OBJ.ToDec(SheetID.Text), OBJ.ToDec(StoreID.Text), OBJ.ToDec(TreeCostID.Text), OBJ.ToDec(ShiftID.Text), "", If(SilaDocumentClassification.LabelEnabled, CType(ClassificationEditor.Level, SilaDocumentClassificationLevel?), Nothing))
        SavedClassification = ClassificationEditor.Level
        SessionID.Text = newSessionID.ToString
        ' Position counters and cached document, voucher and warning fields are reset so nothing
        ' carries over from a previously shown session. The date is today's local date in
        ' invariant yyyy-MM-dd form.
        _positionNo = 0
        _positionTotal = 0
        CurrentSessionStatus = "Draft"
        CurrentFatoraID = 0
        CurrentDocumentNo = ""
        CurrentQaidID = 0
        CurrentApprovedWithWarning = False
        CurrentApprovalWarningText = ""
        CurrentSessionDateText = Date.Today.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        UpdateFormState()
        Return True
    End Function

    Private Function CanUnapproveMovement() As Boolean
        ' With no logged-in user or no user row, permission is granted without consulting the
        ' evaluator.
        If OBJ.ToDec(User) = 0 OrElse UserDr Is Nothing OrElse UserDr.Table Is Nothing Then
            Return True
        End If
        ' The flag is True when the user row lacks the ChDeleteHaraka column or holds 1 in it. It
        ' is passed to the evaluator as the third argument for the Delete action.
        Dim allowed As Boolean = Not UserDr.Table.Columns.Contains("ChDeleteHaraka") OrElse OBJ.ToDec(UserDr("ChDeleteHaraka")) = 1
        Return SilaPermissionEvaluator.CanExecuteResource("inventory.countmemo", "Delete", allowed)
    End Function

    Private Function CanRunMemoAction(action As String) As Boolean
        If SilaPermissionEvaluator.CanExecuteResource("inventory.countmemo", action, True) Then
            Return True
        End If
        ' The message names approval only for "Approve", and every other action is described as
        ' editing.
        Dim actionName As String = If(String.Equals(action, "Approve", StringComparison.OrdinalIgnoreCase), "اعتماد مذكرة الجرد", "تعديل مذكرة الجرد")
        XtraMessageBox.Show("عذرًا... ليست لديك صلاحية " & actionName & ".", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    ''' <summary>
    ''' Loads a stored session row into the form. Optional columns are tested with Columns.Contains,
    ''' so rows from queries without them still load, with Normal, 0, False or "" as defaults.
    ''' </summary>
    Private Function ApplySessionHeader(row As DataRow) As Boolean
        ' Pending classification edits are flushed before Level is overwritten from the row.
        ClassificationEditor.FlushPending()
        Using SaveStatus.BeginLoading()
            SilaDeletedDocumentUi.Apply(Me, False)
            SavedClassification = If(row.Table.Columns.Contains("DocumentClassification"), SilaDocumentClassification.Parse(row("DocumentClassification")), SilaDocumentClassificationLevel.Normal)
            ClassificationEditor.Level = SavedClassification
            ' If the sheet cannot be loaded, the method returns before SessionID or any other
            ' header field changes, and ReportLoaded is skipped.
            If Not LoadSheetIntoFields(OBJ.ToDec(row("SheetID")), False) Then Return False
            SessionID.Text = OBJ.ToDec(row("JardSessionID")).ToString
            _positionNo = If(row.Table.Columns.Contains("PositionNo"), OBJ.ToDec(row("PositionNo")), 0)
            _positionTotal = If(row.Table.Columns.Contains("PositionTotal"), OBJ.ToDec(row("PositionTotal")), 0)
            TblFatoraNo = Convert.ToString(row("TblNoName")).Trim()
            DocumentType_Sheet = OBJ.ToDec(SheetID.Text)
            StoreID.Text = OBJ.ToDec(row("StoreID")).ToString
            StoreName.Text = Convert.ToString(row("StoreName")).Trim
            TreeCostID.Text = OBJ.ToDec(row("TreeCostID")).ToString
            TreeCostName.Text = Convert.ToString(row("TreeCostName")).Trim
            ShiftID.Text = OBJ.ToDec(row("ShiftID")).ToString
            CurrentSessionDeleted = OBJ.ToDec(row("Del")) = 1
            ' A row with Del = 1 always shows as Cancelled, whatever its stored SessionStatus.
            CurrentSessionStatus = If(CurrentSessionDeleted, "Cancelled", Convert.ToString(row("SessionStatus")).Trim())
            DeletedDocumentLable.Visible = CurrentSessionDeleted
            CurrentFatoraID = OBJ.ToDec(row("FatoraID"))
            CurrentDocumentNo = Convert.ToString(row("DocumentNo")).Trim()
            CurrentQaidID = OBJ.ToDec(row("QaidID"))
            CurrentApprovedWithWarning = row.Table.Columns.Contains("ApprovedWithWarning") AndAlso OBJ.ToDec(row("ApprovedWithWarning")) = 1
            CurrentApprovalWarningText = If(row.Table.Columns.Contains("ApprovalWarningText"), Convert.ToString(row("ApprovalWarningText")).Trim(), "")
            ' The approval date is preferred only for Approved sessions, and every other status
            ' shows the save date.
            CurrentSessionDateText = SessionDateText(row, String.Equals(CurrentSessionStatus, "Approved", StringComparison.OrdinalIgnoreCase))
            ' Opening an existing session from the search box is an explicit
            ' user action. Do not let the automatic Draft opener answer with
            ' the same archived session.
            SkipAutomaticDraftOpen = True
            NewWorkspacePreviousSessionID = 0
            ClearItemFields()
            UpdateFormState()
        End Using
        ' ReportLoaded runs after the Using block has ended the loading scope.
        SaveStatus.ReportLoaded()
        Return True
    End Function

    ''' <summary>
    ''' Picks ApprovalDate when approved and not null, and SaveDate otherwise. For example, an
    ''' approved row with a null ApprovalDate shows its SaveDate. A missing or null chosen column,
    ''' or a value that fails conversion, gives "".
    ''' </summary>
    Private Shared Function SessionDateText(row As DataRow, approved As Boolean) As String
        Dim column = If(approved AndAlso row.Table.Columns.Contains("ApprovalDate") AndAlso Not row.IsNull("ApprovalDate"), "ApprovalDate", "SaveDate")
        If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return ""
        Try
            Return Convert.ToDateTime(row(column), Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Catch
            Return ""
        End Try
    End Function

    Private Sub BtnOpenSession_Click(sender As Object, e As EventArgs) Handles BtnOpenSession.Click
        OpenSessionSearch()
    End Sub

    Private Sub BtnSearchSession_Click(sender As Object, e As EventArgs) Handles BtnSearchSession.Click
        OpenSessionSearch()
    End Sub

    ''' <summary>
    ''' Any typed number is discarded first, so navigation starts from the number last shown. A
    ''' button whose Tag is exactly "Prev" goes backward, and every other button, untagged ones
    ''' included, goes forward.
    ''' </summary>
    Private Sub SessionID_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SessionID.ButtonClick
        RevertSessionNumber()
        NavigateSession(Not String.Equals(Convert.ToString(e.Button.Tag), "Prev", StringComparison.Ordinal))
    End Sub

    Private Sub RevertSessionNumber()
        _sessionTyped = False
        ' _sessionTyped is cleared before the text is restored, so the TextChanged handler records
        ' the restored text as the shown value.
        If SessionID.Text <> _sessionShownText Then SessionID.Text = _sessionShownText
    End Sub

    Private Sub SessionID_TextChanged(sender As Object, e As EventArgs) Handles SessionID.TextChanged
        ' While _sessionTyped is set, changes are treated as typing and do not replace the
        ' remembered number.
        If _sessionTyped Then Return
        _sessionShownText = SessionID.Text
    End Sub

    Private Sub SessionID_DoubleClick(sender As Object, e As EventArgs) Handles SessionID.DoubleClick
        Dim input = XtraInputBox.Show("الـرجـاء إدخـال رقـم الـمـذكـرة...", "الـبـحـث عـن الـمـذكـرة", "")
        ' A cancelled or blank prompt does nothing, and the trimmed input is parsed with
        ' OBJ.ToDec.
        If input Is Nothing OrElse input.Trim() = "" Then Return
        OpenTypedSession(OBJ.ToDec(input.Trim()))
    End Sub

    Private Sub ApplySessionBoxState()
        ' The session box always stays read-only. Numbers change through the buttons, the
        ' double-click prompt or code, and the buttons are enabled only once a sheet is chosen.
        SessionID.Properties.ReadOnly = True
        Dim sheetChosen As Boolean = OBJ.ToDec(SheetID.Text) <> 0
        For Each btn As DevExpress.XtraEditors.Controls.EditorButton In SessionID.Properties.Buttons
            btn.Enabled = sheetChosen
        Next
    End Sub

    Private Sub LblTitel_DoubleClick(sender As Object, e As EventArgs) Handles LblTitel.DoubleClick
        SwitchSheet()
    End Sub

    Private Sub SheetName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SheetName.ButtonClick
        SwitchSheet()
    End Sub

    Private Sub JardItemFilterGroup_EditValueChanged(sender As Object, e As EventArgs) Handles JardItemFilterGroup.EditValueChanged
        If JardFilterController Is Nothing Then Return
        ' The controller is told of the change even during loading, but the grid is refiltered
        ' only after loading ends.
        JardFilterController.GroupChanged()
        If IsLoading Then Return
        ApplyDimensionFilters()
    End Sub

    Private Sub JardItemFilterGroup_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles JardItemFilterGroup.ButtonClick
        If JardFilterController Is Nothing Then Return
        JardFilterController.HandleGroupButtonClick(e)
    End Sub

    Private Sub JardItemFilterClassification_EditValueChanged(sender As Object, e As EventArgs) Handles JardItemFilterClassification.EditValueChanged
        If JardFilterController Is Nothing Then Return
        JardFilterController.ClassificationChanged()
        If IsLoading Then Return
        ApplyDimensionFilters()
    End Sub

    Private Sub JardItemFilterClassification_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles JardItemFilterClassification.ButtonClick
        If JardFilterController Is Nothing Then Return
        JardFilterController.HandleClassificationButtonClick(e)
    End Sub

    Private Sub ApplyDimensionFilters()
        ' Sticky keys are cleared before the grid refilters, and counts and footer are recomputed
        ' afterwards so they match the new filter.
        _stickyKeys.Clear()
        GridView1.RefreshData()
        RefreshCountsAndFooter()
    End Sub

    Private Sub BtnPasteExcel_Click(sender As Object, e As EventArgs) Handles BtnPasteExcel.Click
        If Not CanRunMemoAction("Edit") Then Return
        ' Edit permission is checked first. PasteExcelAsync is called without awaiting, so this
        ' handler returns before the paste finishes.
        PasteExcelAsync()
    End Sub

    Private Sub BtnApprove_Click(sender As Object, e As EventArgs) Handles BtnApprove.Click
        If Not CanRunMemoAction("Approve") Then Return

        RunApprove()
    End Sub

    Private Sub SetBusy(busy As Boolean, statusText As String)
        ' _busy is assigned before UpdateCommandState runs, and passing Nothing as statusText
        ' keeps the current status message.
        _busy = busy
        If statusText IsNot Nothing Then SetStatus(statusText)
        UseWaitCursor = busy
        UpdateCommandState()
    End Sub

    Private Sub BtnAutoUncounted_Click(sender As Object, e As EventArgs) Handles BtnAutoUncounted.Click
        ' The three auto-fill buttons share RunAutoFill and differ only in the mode string
        ' ("Uncounted", "Negative", "Zero") and the confirmation text.
        RunAutoFill("Uncounted", "هل تريد تصفير كل الأصناف غير المجردة في هذه المسودة؟")
    End Sub

    Private Sub BtnAutoNegative_Click(sender As Object, e As EventArgs) Handles BtnAutoNegative.Click
        RunAutoFill("Negative", "هل تريد تصفير الأرصدة السالبة غير المجردة؟")
    End Sub

    Private Sub BtnAutoZero_Click(sender As Object, e As EventArgs) Handles BtnAutoZero.Click
        RunAutoFill("Zero", "هل تريد تعليم أرصدة الصفر غير المجردة كمطابقة؟")
    End Sub

    Private Sub AutoUncountedItem_Click(sender As Object, e As EventArgs) Handles AutoUncountedItem.Click
        ' The menu items act only when the matching button is enabled, so menu and toolbar follow
        ' the same enablement.
        If BtnAutoUncounted.Enabled Then BtnAutoUncounted.PerformClick()
    End Sub

    Private Sub AutoNegativeItem_Click(sender As Object, e As EventArgs) Handles AutoNegativeItem.Click
        If BtnAutoNegative.Enabled Then BtnAutoNegative.PerformClick()
    End Sub

    Private Sub AutoZeroItem_Click(sender As Object, e As EventArgs) Handles AutoZeroItem.Click
        If BtnAutoZero.Enabled Then BtnAutoZero.PerformClick()
    End Sub

    Private Sub RunAutoFill(mode As String, confirmText As String)
        If Not CanRunMemoAction("Edit") Then Return

        ' Edit permission is checked before the async work starts, and the confirmation text is
        ' passed through unchanged.
        RunAutoFillAsync(mode, confirmText)
    End Sub

    Private Sub BtnValueAudit_Click(sender As Object, e As EventArgs) Handles BtnValueAudit.Click
        ' A SecurityValue result of 0 for BarItemJardValueCorrection blocks the audit form, with
        ' 0L as the default argument.
        If SecurityValue("BarItemJardValueCorrection", 0L) = 0 Then
            XtraMessageBox.Show("ليست لديك صلاحية مراجعة وتصحيح قيم الجرد.", "تدقيق قيم الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Using frm As New FrmItemJardValueAudit
            frm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub BtnDeleteLine_Click(sender As Object, e As EventArgs) Handles BtnDeleteLine.Click
        If Not CanRunMemoAction("Edit") Then Return

        DeleteFocusedLine()
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            Dim view = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            ' Negative handles, such as group rows, are ignored.
            If view Is Nothing OrElse view.FocusedRowHandle < 0 Then Return

            ' If user double-clicked directly on the counting cell, do not steal focus
            ' from inline editing.
            If view.FocusedColumn Is G_PhysicalKmia AndAlso _canEditCounts Then Return

            ' Copies the focused row into the entry fields, then puts the caret in the quantity
            ' field. Any exception from this path is swallowed without a message.
            LoadGridRowToEntry(view)
            PhysicalKmia.Select()
            PhysicalKmia.SelectAll()
        Catch
        End Try
    End Sub

    Private Function BuildReadinessText(result As SilaItemJardMemoReadinessResult) As String
        ' Builds three lines joined by vbCrLf: overall counts, shortage and surplus with values to
        ' three decimals, then the count of each problem category.
        Return "الإجمالي: " & result.TotalCount & " | مجرود: " & result.CountedCount & " | غير مجرود: " & result.UncountedCount & vbCrLf &
               "عجز: " & result.ShortageCount & " بقيمة " & result.TotalShortageValue.ToString("0.000") & " | زيادة: " & result.SurplusCount & " بقيمة " & result.TotalSurplusValue.ToString("0.000") & " | مطابق: " & result.MatchedCount & vbCrLf &
               "حركة بعد العد: " & result.BalanceChangedCount & " | تكلفة صفر: " & result.ZeroCostCount & " | تكلفة سالبة: " & result.NegativeCostCount & " | فروق بلا قيمة: " & result.ZeroValueAdjustmentCount & " | صلاحية ناقصة: " & result.MissingExpiryCount & " | رصيد صلاحية غير موزع: " & result.ExpiryAllocationErrorCount & " | كمية سالبة: " & result.NegativePhysicalCount & " | معامل وحدة غير صالح: " & result.InvalidUnitFactorCount & " | اختلاف رصيد الحركات: " & result.LedgerBalanceErrorCount & " | جرد مرحّل سالب: " & result.NegativeRolledPhysicalCount & " | غير مسموح بالدفتر: " & result.InvalidSheetItemCount
    End Function

    ''' <summary>
    ''' Only nonzero problem counts produce a line, and "" comes back when there are none. For
    ''' example, ZeroCostCount = 2 with the other counts 0 gives the single line for zero cost.
    ''' </summary>
    Private Function BuildAccountingWarningText(result As SilaItemJardMemoReadinessResult) As String
        Dim lines As New List(Of String)()
        If result.ZeroCostCount > 0 Then lines.Add("تكلفة صفرية: " & result.ZeroCostCount)
        If result.ZeroValueAdjustmentCount > 0 Then lines.Add("فروق مخزنية ستُرحل بلا قيمة مالية: " & result.ZeroValueAdjustmentCount)
        If result.BalanceChangedCount > 0 Then lines.Add("سطور حدثت عليها حركة بعد العد وتم ترحيل عدها: " & result.BalanceChangedCount)
        If result.ExpiryAllocationErrorCount > 0 Then lines.Add("أصناف صلاحية بكمية غير موزعة على تواريخ صلاحية: " & result.ExpiryAllocationErrorCount)
        If result.NegativeRolledPhysicalCount > 0 Then lines.Add("أصناف خرج منها بعد العدّ أكثر مما عُدّ فسيصبح رصيدها بالسالب: " & result.NegativeRolledPhysicalCount)
        Return String.Join(vbCrLf, lines.ToArray())
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' The toolbar button and the memo menu item both print in Memo mode, and the sheet item
        ' prints in CountSheet mode.
        PrintMemo(SilaItemJardMemoPrintMode.Memo)
    End Sub

    Private Sub PrintMemoItem_Click(sender As Object, e As EventArgs) Handles PrintMemoItem.Click
        PrintMemo(SilaItemJardMemoPrintMode.Memo)
    End Sub

    Private Sub PrintSheetItem_Click(sender As Object, e As EventArgs) Handles PrintSheetItem.Click
        PrintMemo(SilaItemJardMemoPrintMode.CountSheet)
    End Sub

    Private Sub PrintGroupItem_CheckedChanged(sender As Object, e As EventArgs) Handles PrintGroupItem.CheckedChanged
        ' Stores the menu's check state for later printing.
        _printGroupByCategory = PrintGroupItem.Checked
    End Sub

    ''' <summary>
    ''' Clone copies only the schema. Rows are imported in grid order, and only those that pass the
    ''' grid's filter, so the active filter and sort apply to the print. Returns Nothing when no
    ''' rows are loaded.
    ''' </summary>
    Private Function VisibleRowsForPrint() As DataTable
        If _rows Is Nothing Then Return Nothing
        Dim copy As DataTable = _rows.Clone()
        ' Handles 0 to DataRowCount - 1 are the grid's data rows in their current sorted and
        ' filtered order.
        For i As Integer = 0 To GridView1.DataRowCount - 1
            Dim row As DataRow = GridView1.GetDataRow(i)
            ' Handles that give no DataRow are skipped.
            If row IsNot Nothing Then copy.ImportRow(row)
        Next
        ' When the filter hides every row, an empty table with the full schema is returned, not
        ' Nothing.
        Return copy
    End Function

#End Region

End Class
