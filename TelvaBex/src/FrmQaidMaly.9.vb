' Handles keyboard actions in the journal-entry grid, the back-dated time for cash settlement,
' change tracking for text editors, and posting, unposting and restoring the entry. Grid edits set
' QaidGridInternalUpdate around direct row changes and then clear or keep the row snapshot. In
' settlement date mode, SaveTime shows only HH:mm. Just before a form-bound save it is swapped for
' the last tick of that minute, and it is put back afterwards. The same minute gives the cutoff
' for the account balance query. Tarhel runs branch and permission checks, then header validation,
' then the posting-state change, and only after that updates history, balances, controls and the
' grid.
Imports ZaldaTor.Core
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Npgsql
Imports System.ComponentModel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmQaidMaly
    Inherits XtraForm

#Region "Qaid Grid Shortcuts"
    ''' <summary>
    ''' Returns True when the key has been consumed. A key already marked handled or suppressed
    ''' counts as consumed. Handlers run in a fixed order: shortcut, lookup, Shift+Enter on the
    ''' note, Enter, and Delete last, so the first one that claims the key wins.
    ''' </summary>
    Private Function QaidGridHandleKeyDown(ByVal e As KeyEventArgs) As Boolean
        If IsNothing(e) Then Return False
        If e.Handled OrElse e.SuppressKeyPress Then Return True
        If QaidGridHandleShortcut(e) Then Return True
        If QaidGridHandleLookupKey(e) Then Return True
        If QaidGridHandleNoteShiftEnter(e) Then Return True
        If QaidGridHandleEnterKey(e) Then Return True
        If e.KeyCode = Keys.Delete Then
            ' Delete is only taken over on a row that can be edited. Otherwise False lets the grid
            ' handle the key normally.
            If Not QaidGridIsEditTargetRow(GridView1.FocusedRowHandle) Then Return False
            ' لا تعترض Delete عندما يكون محرر في عمود نصي آخر داخل نفس الصف.
            If Not IsNothing(GridView1.ActiveEditor) AndAlso Not QaidGridIsLookupColumn(GridView1.FocusedColumn) Then
                Return False
            End If
            ' A row whose IDNumber is 0 is removed straight from the bound table. Any other row
            ' goes through DeleteQaidRow(0).
            Dim deletedRow As DataRow = QaidGridGetDataRow(GridView1.FocusedRowHandle)
            If Not IsNothing(deletedRow) AndAlso QaidGridLong(deletedRow, "IDNumber") = 0 Then
                ' The internal-update flag stays raised only while the row is removed and the grid
                ' refreshed. Finally clears it and drops the snapshot even if Delete throws.
                QaidGridInternalUpdate = True
                Try
                    deletedRow.Delete()
                    GridView1.RefreshData()
                Finally
                    QaidGridInternalUpdate = False
                    QaidGridClearSnapshot()
                End Try
            Else
                Call DeleteQaidRow(0)
            End If
            ' Both flags are set so the key press does not also reach the grid's own Delete
            ' handling.
            e.Handled = True
            e.SuppressKeyPress = True
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Commits any pending editor value and makes sure a focused data row exists. It then captures
    ''' a snapshot of that row and resets the ID and name fields that belong to the chosen lookup
    ''' column. A column that cannot be edited, or a missing row, leaves everything unchanged.
    ''' </summary>
    Private Sub QaidGridClearLookup(ByVal column As GridColumn)
        If Not QaidGridCanEditColumn(column) Then Return
        QaidGridPostEditorValue()
        Dim qaidRow As DataRow = QaidGridEnsureFocusedDataRow()
        If IsNothing(qaidRow) Then Return
        Dim targetHandle As Integer = GridView1.FocusedRowHandle
        QaidGridCaptureSnapshot(targetHandle)
        QaidGridInternalUpdate = True
        Try
            If column.Name = colTreeName.Name Then
                QaidGridSetField(qaidRow, "TreeID", 0)
                QaidGridSetField(qaidRow, "TreeName", "")
                QaidGridSetField(qaidRow, "TreeParentName", "")
            ElseIf column.Name = colTreeCostName.Name Then
                QaidGridSetField(qaidRow, "TreeCostID", 0)
                QaidGridSetField(qaidRow, "TreeCostName", "")
            ElseIf column.Name = colCurrName.Name Then
                ' A read-only currency editor means the currency cannot be cleared. The snapshot
                ' just taken is dropped and the row is left as it was.
                If CurrName.ReadOnly Then
                    QaidGridClearSnapshot()
                    Return
                End If
                QaidGridSetField(qaidRow, "CurrID", 0)
                QaidGridSetField(qaidRow, "CurrSarf", 0D)
                QaidGridSetField(qaidRow, "CurrName", "")
                ' After the currency is blanked, the row gets the default currency, so it does not
                ' keep CurrID 0.
                QaidGridEnsureDefaultCurrency(qaidRow)
            ElseIf column.Name = colGarmetraAmalName.Name Then
                QaidGridSetField(qaidRow, "GarmetraAmalID", 0)
                QaidGridSetField(qaidRow, "GarmetraAmalName", "")
                QaidGridSetField(qaidRow, "GarmetraAmalState", 0)
                ' The transaction type is set to DBNull, not 0, unlike the ID and state fields
                ' above.
                QaidGridSetField(qaidRow, "GarmetraAmalHarakaType", DBNull.Value)
            End If
            GridView1.RefreshData()
        Finally
            QaidGridInternalUpdate = False
        End Try
        ' The currency row is normalized against CurrSarf and the totals are recomputed after the
        ' internal-update flag is cleared. This work is outside the guarded block.
        If column.Name = colCurrName.Name Then
            QaidGridNormalizeRow(targetHandle, colCurrSarf.Name, Nothing)
            QaidGridRefreshTotalsFromRows()
        End If
    End Sub
#End Region

    Private Function IsQaidTaswyaDateMode() As Boolean
        ' Date mode needs both the settlement bar flag and the checked value-by-date box.
        Return BarQaidTaswya AndAlso ChKhazenaQemaDate.Checked
    End Function

    ''' <summary>
    ''' Tries the exact invariant time formats first, then an invariant general parse, then a
    ''' current-culture parse. NoCurrentDateDefault leaves the date part at its minimum, so only the
    ''' hour and minute matter to callers. Nothing, empty or blank input returns False. For example,
    ''' "9:05" matches "H:mm" and gives 09:05.
    ''' </summary>
    Private Function TryParseQaidTaswyaSaveTime(ByVal Value As String, ByRef SelectedTime As Date) As Boolean
        Dim inputTime As String = (If(Value, String.Empty)).Trim()
        If inputTime = "" Then Return False

        Dim timeFormats As String() = {"H:mm", "HH:mm", "H:mm:ss", "HH:mm:ss", "H:mm:ss.FFFFFFF", "HH:mm:ss.FFFFFFF"}
        If Date.TryParseExact(inputTime, timeFormats, CultureInfo.InvariantCulture, Globalization.DateTimeStyles.NoCurrentDateDefault, SelectedTime) Then Return True
        If Date.TryParse(inputTime, CultureInfo.InvariantCulture, Globalization.DateTimeStyles.NoCurrentDateDefault, SelectedTime) Then Return True
        Return Date.TryParse(inputTime, SelectedTime)
    End Function

    ''' <summary>
    ''' Raises SkipQaidTaswyaSaveTimeChanged around the write so code that checks that flag can tell
    ''' this write from user input. Finally resets the flag even if the assignment throws.
    ''' </summary>
    Private Sub SetQaidTaswyaSaveTimeText(ByVal Value As String)
        Try
            SkipQaidTaswyaSaveTimeChanged = True
            SaveTime.Text = Value
        Finally
            SkipQaidTaswyaSaveTimeChanged = False
        End Try
    End Sub

    ''' <summary>
    ''' Takes the day from DocumentDate when it holds a valid date, otherwise today. Takes the hour
    ''' and minute from SaveTime, otherwise the current time. Seconds are dropped, so "14:37:52"
    ''' yields that day at 14:37:00.
    ''' </summary>
    Private Function GetQaidTaswyaMinuteStart() As Date
        Dim selectedDay As Date = Now.Date
        If Not IsNothing(DocumentDate.EditValue) AndAlso Not IsDBNull(DocumentDate.EditValue) AndAlso IsDate(DocumentDate.EditValue) Then
            selectedDay = CDate(DocumentDate.EditValue).Date
        End If
        Dim selectedTime As Date
        If Not TryParseQaidTaswyaSaveTime(SaveTime.Text, selectedTime) Then selectedTime = Now
        Return selectedDay.AddHours(selectedTime.Hour).AddMinutes(selectedTime.Minute)
    End Function

    Private Sub NormalizeQaidTaswyaSaveTime()
        If Not IsQaidTaswyaDateMode() Then Return
        Dim displayTime As String = GetQaidTaswyaMinuteStart().ToString("HH:mm", CultureInfo.InvariantCulture)
        ' Writes only when the trimmed text differs, so a value that is already normalized is not
        ' rewritten.
        If SaveTime.Text.Trim <> displayTime Then SetQaidTaswyaSaveTimeText(displayTime)
    End Sub

    ''' <summary>
    ''' Returns the last tick of the selected minute. For example, 14:37 becomes 14:37:59.9999999,
    ''' so records saved anywhere in that minute fall at or before it.
    ''' </summary>
    Private Function GetQaidTaswyaDateTime() As Date
        NormalizeQaidTaswyaSaveTime()
        Dim selectedDateTime As Date = GetQaidTaswyaMinuteStart()
        selectedDateTime = selectedDateTime.AddMinutes(1)
        selectedDateTime = selectedDateTime.AddTicks(-1)
        Return selectedDateTime
    End Function

    Private Function GetQaidTaswyaSaveTimeText() As String
        If Not IsQaidTaswyaDateMode() Then Return SaveTime.Text.Trim
        ' Outside date mode the trimmed text is returned as typed. In date mode it is the
        ' full-precision end of the minute, for example "14:37:59.9999999".
        Return GetQaidTaswyaDateTime().ToString("HH:mm:ss.fffffff", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns True only in date mode. It then hands back the HH:mm text shown to the user and
    ''' replaces SaveTime with the full-precision value, so the form-bound save stores the end of
    ''' the minute. Any caller that gets True must call RestoreQaidTaswyaSaveTimeDisplay afterwards,
    ''' as the two save wrappers below do in Finally.
    ''' </summary>
    Private Function BeginQaidTaswyaSaveTimeStorage(ByRef DisplaySaveTime As String) As Boolean
        If Not IsQaidTaswyaDateMode() Then Return False
        NormalizeQaidTaswyaSaveTime()
        DisplaySaveTime = SaveTime.Text.Trim
        SetQaidTaswyaSaveTimeText(GetQaidTaswyaSaveTimeText())
        Return True
    End Function

    Private Sub RestoreQaidTaswyaSaveTimeDisplay(ByVal DisplaySaveTime As String)
        If Not IsQaidTaswyaDateMode() Then Return
        Dim selectedTime As Date
        ' Puts back the user's HH:mm text. If the saved text does not parse, the field is
        ' normalized from DocumentDate and the current SaveTime instead.
        If TryParseQaidTaswyaSaveTime(DisplaySaveTime, selectedTime) Then
            SetQaidTaswyaSaveTimeText(selectedTime.ToString("HH:mm", CultureInfo.InvariantCulture))
        Else
            NormalizeQaidTaswyaSaveTime()
        End If
    End Sub

    Private Function AddNewTblQaidNoByForm() As String
        Dim displaySaveTime As String = ""
        ' Swaps SaveTime to storage form before the form's values are written as a new TblQaidNo
        ' row. Finally restores the short display even if the add throws.
        Dim timeStorageActive As Boolean = BeginQaidTaswyaSaveTimeStorage(displaySaveTime)
        Try
            Return OBJ.AddNewRowByTableName("TblQaidNo", Me, False, Nothing)
        Finally
            If timeStorageActive Then RestoreQaidTaswyaSaveTimeDisplay(displaySaveTime)
        End Try
    End Function

    Private Function UpdateTblQaidNoByForm(Optional ByVal UpdateQuery As String = "") As String
        Dim displaySaveTime As String = ""
        Dim timeStorageActive As Boolean = BeginQaidTaswyaSaveTimeStorage(displaySaveTime)
        ' With no query given, the row to update is selected by the current QaidID.
        If UpdateQuery.Trim() = "" Then
            UpdateQuery = "SELECT * FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text)
        End If
        Try
            Dim result As String = OBJ.UpdateRowByQuery(UpdateQuery, Me)
            ' An empty or blank result counts as success, and only then is the command snapshot
            ' refreshed.
            If String.IsNullOrWhiteSpace(result) Then
                Call QaidRefreshCommandSnapshotAfterKnownSave()
            End If
            Return result
        Finally
            If timeStorageActive Then RestoreQaidTaswyaSaveTimeDisplay(displaySaveTime)
        End Try
    End Function

    Private Function GetQaidTaswyaPeriodText() As String
        If Not IsQaidTaswyaDateMode() Then Return ""
        ' Formats the minute start, for example "… 14:37". Outside date mode it returns an empty
        ' string, and so does the retro note below.
        Return GetQaidTaswyaMinuteStart().ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture())
    End Function

    Private Function GetQaidTaswyaRetroNote() As String
        If Not IsQaidTaswyaDateMode() Then Return ""
        Return "تمت تسوية الخزينة بتاريخ رجعي حتى الفترة: " & GetQaidTaswyaPeriodText()
    End Function

    ''' <summary>
    ''' TreeID 0 returns 0 without a query. Outside date mode the stored TreeMelsavel is read. In
    ''' date mode it sums ma minus da over journal lines whose line and header are neither waiting
    ''' (DocumentWait 1) nor deleted (Del 1), and whose document moment is before the cutoff.
    ''' </summary>
    Private Function GetQaidTaswyaTreeMelsavelUntil(ByVal SelectedTreeID As Long) As Decimal
        If SelectedTreeID = 0 Then Return 0D
        If Not IsQaidTaswyaDateMode() Then
            Return OBJ.ToDec(OBJ.GetValue("SELECT TreeMelsavel FROM TblTree WHERE TreeID=" & SelectedTreeID, "TreeMelsavel"))
        End If

        ' End of minute plus one tick is the start of the next minute, so 14:37 gives "<
        ' 14:38:00.0000000" and every moment inside 14:37 is included.
        Dim selectedDateTime As Date = GetQaidTaswyaDateTime().AddTicks(1)
        ' Builds each document's moment from DocumentDate plus the whole seconds of SaveTime plus
        ' its nanoseconds. A null SaveTime counts as midnight.
        Dim qaidTimeSort As String = "DATEADD(NANOSECOND, DATEPART(NANOSECOND, ISNULL(b.SaveTime, CAST('00:00:00' AS time))), DATEADD(SECOND, DATEDIFF(SECOND, CAST('00:00:00' AS time), ISNULL(b.SaveTime, CAST('00:00:00' AS time))), CAST(b.DocumentDate AS datetime2(7))))"
        Dim sql As String = "SELECT SUM(a.ma-a.da) AS TreeMelsavel FROM TblQaid a JOIN TblQaidNo b ON a.QaidID=b.QaidID WHERE a.TreeID=" & SelectedTreeID & " AND a.DocumentWait<>1 AND a.Del<>1 AND b.DocumentWait<>1 AND b.Del<>1 AND " & qaidTimeSort & " < CAST('" & selectedDateTime.ToString("yyyy-MM-dd HH:mm:ss.fffffff", CultureInfo.InvariantCulture()) & "' AS datetime2(7))"
        ' For an entry already saved, its own lines are left out of the sum, so the balance shown
        ' does not include the settlement being edited.
        If OBJ.ToDec(QaidID.Text) <> 0 Then
            sql &= " AND a.QaidID<>" & OBJ.ToDec(QaidID.Text)
        End If
        Return OBJ.ToDec(OBJ.GetValue(sql, "TreeMelsavel"))
    End Function

    Private Sub RefreshQaidTaswyaMelsavel(Optional ByVal SelectedTreeName As String = "")
        If Not BarQaidTaswya Then Return
        ' Falls back to the form's TreeID when no settlement account is set. It leaves the method
        ' if that is also 0.
        If TreeID_QaidTaswya = 0 Then TreeID_QaidTaswya = OBJ.ToDec(TreeID.Text)
        If TreeID_QaidTaswya = 0 Then Return
        If IsNothing(SelectedTreeName) Then SelectedTreeName = ""
        If SelectedTreeName.Trim() = "" Then
            SelectedTreeName = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & TreeID_QaidTaswya, "TreeName")
            If IsNothing(SelectedTreeName) Then SelectedTreeName = ""
        End If

        Dim Melsavel As Decimal
        ' The balance shown is cut off at the selected minute only in date mode. Otherwise it is
        ' the account's stored current balance.
        If IsQaidTaswyaDateMode() Then
            Melsavel = GetQaidTaswyaTreeMelsavelUntil(TreeID_QaidTaswya)
        Else
            Melsavel = OBJ.ToDec(OBJ.GetValue("SELECT TreeMelsavel FROM TblTree WHERE TreeID=" & TreeID_QaidTaswya, "TreeMelsavel"))
        End If
        If IsQaidTaswyaDateMode() Then
            TxtUserKhazenaQema.Text = "القيـمة حتى: " & GetQaidTaswyaPeriodText() & " : " & OBJ.ToDec(Melsavel, "n3") & " " & SysCurrName & "."
        Else
            TxtUserKhazenaQema.Text = "القيـمة : " & OBJ.ToDec(Melsavel, "n3") & " " & SysCurrName & "."
        End If
        ' Tag and the label hold the value formatted to three decimals. UserKhazenaMelsavel holds the
        ' unformatted value.
        TxtUserKhazenaQema.Tag = OBJ.ToDec(Melsavel, "n3")
        UserKhazenaMelsavel.Text = OBJ.ToDec(Melsavel)
        LabelSettlementBookValue.Text = OBJ.ToDec(Melsavel, "n3")
        LabelSettlementBookValue.ToolTip = TxtUserKhazenaQema.Text
        QaidSettlementRefreshDifference()
        ' Both note fields are overwritten only when an account name is known, either passed in or
        ' looked up.
        If SelectedTreeName.Trim() <> "" Then
            If IsQaidTaswyaDateMode() Then
                QaidNote.Text = "تسوية حسـاب: " & SelectedTreeName & " حتي تاريخ: " & GetQaidTaswyaPeriodText()
                Note.Text = "تسوية حسـاب: " & SelectedTreeName & " - " & GetQaidTaswyaRetroNote()
            Else
                QaidNote.Text = "تسوية حسـاب: " & SelectedTreeName & " حتي تاريخ: " & DocumentDate.EditValue
                Note.Text = "تسوية حسـاب: " & SelectedTreeName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Walks the control tree recursively and attaches SetIsDirty to the EditValueChanged event of
    ''' each TextEdit whose Tag is not "SkipDirtyEvent". Each call adds the handlers again, so
    ''' calling it twice on the same tree gives each editor two subscriptions. On Error Resume Next
    ''' lets the loop go on past a control that raises an error.
    ''' </summary>
    Private Sub AddDirtyEvent(ByVal Controls As Control)
        Dim NextControl As System.Collections.IEnumerator
        NextControl = Controls.Controls.GetEnumerator()
        While NextControl.MoveNext
            Dim ChildControl As Control = CType(NextControl.Current, Control)
            On Error Resume Next
            If TypeOf ChildControl Is TextEdit And ChildControl.Tag <> "SkipDirtyEvent" Then
                Dim TextEdit_ As TextEdit = ChildControl
                AddHandler TextEdit_.EditValueChanged, AddressOf SetIsDirty
            End If
            If ChildControl.Controls.Count > 0 Then
                Call AddDirtyEvent(ChildControl)
            End If
        End While
    End Sub

    Private Sub SetIsDirty(ByVal sender As Object, ByVal e As EventArgs)
        ' SkipSetIsDirty lets programmatic value loads change editors without marking the form as
        ' changed.
        If SkipSetIsDirty Then Exit Sub
        is_Dirty = True
    End Sub
    ''' <summary>
    ''' TempDocumentWait 0 posts the entry and 1 unposts it; 1 with draftLineSave is checked as a
    ''' draft edit instead. Any other value takes the restore path, which is checked as Edit.
    ''' Source-linked entries and seeded or answered branch documents stop here before any
    ''' permission check.
    ''' </summary>
    Sub Tarhel(ByVal TempDocumentWait As Integer, Optional ByVal draftLineSave As Boolean = False)
        If QaidIsSourceLinkedDocument() Then Exit Sub


        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Journal, OBJ.ToDec(QaidID.Text), 0) Then
            Exit Sub
        End If
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Journal, OBJ.ToDec(QaidID.Text), 0) Then
            Exit Sub
        End If
        Dim preserveUnpostedDraftDate As Boolean = False
        Dim capturedDocumentWait As Integer = -1
        Dim requiredAction As String
        Select Case TempDocumentWait
            Case 0
                requiredAction = "Approve"
            Case 1
                requiredAction = If(draftLineSave, "EditDraft", "Cancel")
            Case Else
                requiredAction = "Edit"
        End Select
        If Not SilaPermissionEvaluator.CanExecuteResource("accounting.journal", requiredAction, True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية تنفيذ هذا الإجراء على القيد المالي.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If OBJ.ToDec(QaidID.Text) > 0 Then
            Dim quickRestoreBlocker As String = ""
            Dim quickRestoreDetail As String = ""
            ' Only an entry that already has an ID is revalidated against its stored header, and
            ' this also captures its DocumentWait. An empty blocker message means stop without
            ' showing a message.
            If Not QaidQuickRestoreAndValidateHeaderIdentity(quickRestoreBlocker, False, quickRestoreDetail, capturedDocumentWait) Then
                If quickRestoreBlocker.Trim = "" Then
                    Exit Sub
                End If
                XtraMessageBox.Show(quickRestoreBlocker, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If
        ' True only for a draft-line save that unposts an entry whose header was already unposted.
        ' In that case balances are not recomputed below. For a new entry capturedDocumentWait
        ' stays -1, so this is False.
        preserveUnpostedDraftDate = draftLineSave AndAlso TempDocumentWait = 1 AndAlso capturedDocumentWait = 1

        ' Del is remembered so it can be put back if the posting-state change fails. It becomes
        ' "0" only after success.
        Dim TempDel As String = Del.Text
        If OBJ.ToDec(IsQaidLast.Text) = 0 Then IsQaidLast.Text = 0
        If OBJ.ToDec(ShiftID.Text) = 0 Then ShiftID.Text = 0
        DocumentID.Text = OBJ.ToDec(QaidMalyID.Text)

        ' Only posting targets state 0. Unposting and restoring both target state 1, and the last
        ' argument is False only for restore (2).
        Dim targetPostingState As Integer = If(TempDocumentWait = 0, 0, 1)
        Dim postingFailureMessage As String
        Dim postingFailureCode As String
        If TempDocumentWait = 0 Then
            postingFailureMessage = "تعذر ترحيل القيد. لم تتغير بياناته، الرجاء إعادة المحاولة."
            postingFailureCode = "POST_FAILED"
        ElseIf TempDocumentWait = 1 Then
            postingFailureMessage = "تعذر إلغاء ترحيل القيد. لم تتغير بياناته، الرجاء إعادة المحاولة."
            postingFailureCode = "UNPOST_FAILED"
        Else
            postingFailureMessage = "تعذر استرجاع القيد. لم تتغير بياناته، الرجاء إعادة المحاولة."
            postingFailureCode = "RESTORE_FAILED"
        End If
        If Not QaidTrySetPostingStateWithHeader(targetPostingState, postingFailureMessage, postingFailureCode, TempDocumentWait <> 2) Then
            Del.Text = TempDel
            Exit Sub
        End If
        Del.Text = "0"

        ' Posting writes user history, recomputes account balances and currency cost, clears the
        ' dirty flag, and locks the grid, date and note.
        If TempDocumentWait = 0 Then
            Dim HistoryNameTrahel As String = "ترحيل القيد المالي [ " & QaidNote.Text.Trim & " ]  رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text) & " ]  عند الساعة:  " & Now & "  "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "ترحيل قيد", HistoryNameTrahel)
            SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text))
            CalcCurrCost(OBJ.ToDec(CurrID.Text))
            is_Dirty = False
            DocumentWait.Text = "0"
            TarhelQaidLable.Visible = True
            BtnQaidDon.Text = "تعليق"
            BtnDelete.Enabled = QaidCanOfferDelete()
            GroupQaidRow.Enabled = False
            KhazenaMelsavelAlbaky.Enabled = False
            DocumentDate.ReadOnly = True
            QaidNote.ReadOnly = True
            BtnPrev.Enabled = True
            BtnNext.Enabled = True
        ElseIf TempDocumentWait = 1 Then
            Dim HistoryNameTrahel As String = "إلغاء ترحيل القيد المالي [ " & QaidNote.Text.Trim & " ]  رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text) & " ]  عند الساعة:  " & Now & "  "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "إلغاء ترحيل قيد", HistoryNameTrahel)
            If Not preserveUnpostedDraftDate Then
                SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text))
            End If
            DocumentWait.Text = "1"
            TarhelQaidLable.Visible = False
            BtnQaidDon.Text = "ترحيل"
            BtnQaidDon.Enabled = True
            BtnDelete.Enabled = True
            GroupQaidRow.Enabled = True
            KhazenaMelsavelAlbaky.Enabled = True
            DocumentDate.ReadOnly = False
            QaidNote.ReadOnly = False
            BtnPrev.Enabled = True
            BtnNext.Enabled = True
        ElseIf TempDocumentWait = 2 Then
            Dim HistoryNameTrahel As String = "إسترجاع القيد المالي [ " & QaidNote.Text.Trim & " ]  رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text) & " ]  عند الساعة:  " & Now & "  "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "إسترجاع قيد", HistoryNameTrahel)
            SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text))
            DocumentWait.Text = "1"
            TarhelQaidLable.Visible = False
            BtnQaidDon.Text = "ترحيل"
            BtnQaidDon.Enabled = True
            BtnDelete.Enabled = True
            GroupQaidRow.Enabled = True
            KhazenaMelsavelAlbaky.Enabled = True
            DocumentDate.ReadOnly = False
            QaidNote.ReadOnly = False
            BtnPrev.Enabled = True
            BtnNext.Enabled = True
        End If

        ' After any successful change the deleted label is hidden, the settlement balance is
        ' refreshed in settlement mode, access rules are reapplied, and the grid is reloaded.
        DeletedDocumentLable.Visible = False
        If BarQaidTaswya Then Call RefreshQaidTaswyaMelsavel("")
        QaidApplyLoadedDocumentAccessState()

        Call FillGrid(-1, False)

    End Sub




End Class
