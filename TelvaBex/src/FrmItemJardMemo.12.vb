' Handles the context-switching actions of an inventory-count memo form: restoring a deleted memo
' session as a draft, stepping to the previous or next session of the current sheet, switching to
' another sheet, and picking or clearing the store. The handlers share the form's field state,
' such as SessionID, SheetID, StoreID, CurrentSessionStatus, NewWorkspacePreviousSessionID and
' SkipAutomaticDraftOpen. Navigation and sheet switching first call ConfirmDiscardUnsavedSideEntry
' and FlushSavesAsync, and stop if either returns False. Service lookups run through Task.Run, and
' the result is then loaded by OpenSessionAsync, TryOpenLatestDraftAsync or ReloadRowsAsync.
Imports System.Drawing.Text
Imports System.Globalization
Imports System.Text.Json.Serialization
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.MVVM
Imports DevExpress.Utils.StoredProcedure
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSplashScreen
Imports Newtonsoft.Json
Imports PrivaFen
Imports ZaldaTor.Core
Imports TelvaBex.TelvaBexModule
Imports Tesseract

Partial Public Class FrmItemJardMemo
    Inherits XtraForm

    Private Async Sub BtnRestoreSession_Click(sender As Object, e As EventArgs) Handles BtnRestoreSession.Click
        Try
            Dim memoSessionID As Long = OBJ.ToDec(SessionID.Text, Nothing)
            ' A restore runs only when a session is loaded (non-zero ID), that session is marked
            ' deleted, and the user may run the Edit action; otherwise the click does nothing.
            If memoSessionID = 0 OrElse Not CurrentSessionDeleted OrElse Not CanRunMemoAction("Edit") Then Return

            SetBusy(True, "جارٍ استرجاع المذكرة…")
            Try
                ' Finally clears the busy state even if RestoreDeletedSession throws; the Catch clears it
                ' again for failures in the later steps.
                Await Task.Run(Sub() SilaItemJardMemoService.RestoreDeletedSession(memoSessionID))
            Finally
                SetBusy(False, Nothing)
            End Try
            ' The history entry is written only after the restore succeeds, and the session is
            ' then reopened so the form shows its restored draft state.
            SetUserHistory(0, OBJ.ToDec(ShiftID.Text, Nothing), "استرجاع مذكرة جرد", "استرجاع مذكرة جرد رقم [" & memoSessionID & "] كمسودة عند الساعة " & Now())
            Await OpenSessionAsync(memoSessionID)
            SetStatus("تم استرجاع المذكرة رقم " & memoSessionID.ToString(CultureInfo.CurrentCulture) & " كمسودة.")
        Catch ex As Exception
            SetBusy(False, Nothing)
            SetStatus("تعذر الاسترجاع: " & ShortReason(ex))
        End Try
    End Sub


    ''' <summary>
    ''' moveNext picks the direction. With no session open, next goes to the sheet's first session
    ''' and previous goes to its latest; with a session open, the service finds the adjacent one.
    ''' </summary>
    Private Async Sub NavigateSession(moveNext As Boolean)
        Try
            If Not ConfirmDiscardUnsavedSideEntry() Then Return
            If Not Await FlushSavesAsync() Then Return
            Dim currentSessionID As Long = OBJ.ToDec(SessionID.Text, Nothing)
            Dim currentSheetID As Long = OBJ.ToDec(SheetID.Text, Nothing)
            If currentSheetID = 0 Then Return

            Dim targetSessionID As Long
            If currentSessionID = 0 Then
                ' The remembered session ID is cleared whenever navigation starts from an empty
                ' workspace; it is set again only when navigation runs past the end.
                NewWorkspacePreviousSessionID = 0
                targetSessionID = Await Task.Run(Function() If(moveNext, SilaItemJardMemoService.FindFirstSession(currentSheetID), SilaItemJardMemoService.FindLatestSession(currentSheetID, 0)))
            Else
                targetSessionID = Await Task.Run(Function() SilaItemJardMemoService.FindAdjacentSession(currentSessionID, moveNext))
            End If
            ' The form may have been closed while the lookup ran, and touching its controls after
            ' that would act on a disposed form.
            If IsDisposed Then Return
            If targetSessionID > 0 Then
                Await OpenSessionAsync(targetSessionID)
            ElseIf currentSessionID = 0 Then
                SetStatus("لا توجد مذكرات في هذا الدفتر بعد.")
            Else
                ' The lookup returned no positive ID from an open session, so the form drops to an
                ' empty workspace. It keeps the ID it came from, and SkipAutomaticDraftOpen stops
                ' a draft from being reopened automatically.
                NewWorkspacePreviousSessionID = currentSessionID
                SkipAutomaticDraftOpen = True
                ResetWorkspace()
                UpdateFormState()
                Await ReloadRowsAsync()
                Txt_Barcode.Select()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardMemo.NavigateSession", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub


    Private Async Sub SwitchSheet()
        Try
            If _noBook Then Return
            ' Approved or cancelled sessions block a sheet switch; the status comparison ignores
            ' case.
            If String.Equals(CurrentSessionStatus, "Approved", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(CurrentSessionStatus, "Cancelled", StringComparison.OrdinalIgnoreCase) Then Return

            Dim availableSheets = VelratoInvoiceStartupCache.GetSheetsByFormType(
                FormType_Number,
                VelratoInvoiceStartupCache.BuildSheetUserFilter())

            ' A switch is only possible when at least two allowed sheets exist.
            If availableSheets Is Nothing OrElse availableSheets.Rows.Count <= 1 Then
                SetStatus("لا يوجد دفتر مذكرة جرد آخر مسموح لك.")
                Return
            End If
            Dim selectedSheetID = SelectMemoSheet()
            ' Zero means nothing was picked, and picking the current sheet is a no-op.
            If selectedSheetID = 0 OrElse selectedSheetID = OBJ.ToDec(SheetID.Text, Nothing) Then Return
            If Not ConfirmDiscardUnsavedSideEntry() Then Return
            ' The draft ID is captured before ResetWorkspace runs, so it can still be reported in
            ' the final status message.
            Dim draftSessionID As Long = 0
            If OBJ.ToDec(SessionID.Text, Nothing) <> 0 AndAlso String.Equals(CurrentSessionStatus, "Draft", StringComparison.OrdinalIgnoreCase) Then
                draftSessionID = OBJ.ToDec(SessionID.Text, Nothing)
            End If
            If Not Await FlushSavesAsync() Then Return
            ResetWorkspace()
            ' The automatic draft open is re-enabled before TryOpenLatestDraftAsync runs for the
            ' new sheet.
            SkipAutomaticDraftOpen = False
            ' If the sheet cannot be loaded, the workspace stays reset.
            If Not LoadSheetIntoFields(selectedSheetID, False) Then Return
            KeepStoreAndCostOrDefaults()
            UpdateFormState()
            Await TryOpenLatestDraftAsync()
            ShowEmptyItemGroupsWarning()
            If draftSessionID <> 0 Then SetStatus("المسودة رقم " & draftSessionID.ToString(CultureInfo.CurrentCulture) & " محفوظة.")
            Txt_Barcode.Select()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardMemo.LblTitel_DoubleClick", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    Private Async Sub StoreName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles StoreName.ButtonClick
        ' The combo's delete button goes through the same clearing path as the Delete key.
        ' StoreName_KeyDown is an Async Sub, so this call is not awaited.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        If Not StoreName.Enabled Then Return
        Dim Frm As New FrmSearch
        ' The search lists stores limited by the branch-scope condition, and WHERE 1=1 gives the
        ' appended condition a clause to attach to.
        Dim DSML = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore WHERE 1=1" & VelratoBranchScope.SheetCondition("BranchID")
        Frm.Query = DSML
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخزن"
        Frm.ShowDialog()
        ' A ReturnedNo of 0 means no store was chosen.
        If Frm.ReturnedNo = 0 Then Return
        ' The unsaved-entry check comes after the dialog, so declining it leaves the previous
        ' store in place.
        If Not ConfirmDiscardUnsavedSideEntry() Then
            Return
        End If
        StoreID.Text = Frm.ReturnedNo
        StoreName.Text = Frm.ReturnedName
        ClearItemFields()
        Try
            ' After a store change, the latest draft is looked up again for the new store.
            Await TryOpenLatestDraftAsync()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardMemo.StoreName_ButtonClick", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    Private Async Sub StoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles StoreName.KeyDown
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            ' Enter and the arrow keys open the store picker with Nothing for both arguments.
            StoreName_ButtonClick(Nothing, Nothing) : Exit Sub
        End If
        ' TextEditStyle is converted to Boolean here, so clearing happens only when its value is
        ' non-zero. Clearing the store and session IDs detaches the form from the open session
        ' before the rows reload.
        If (e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete) AndAlso StoreName.Properties.TextEditStyle Then
            StoreID.Text = ""
            StoreName.Text = ""
            SessionID.Text = ""
            ClearItemFields()
            Await ReloadRowsAsync()
        End If
    End Sub

End Class
