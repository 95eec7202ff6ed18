' Runs the inventory count memo screen's keyboard shortcuts, its startup, draining of queued line
' saves, row-key lookups and memo book creation. On load the form checks access and permissions
' and loads the initial sheet. OpenInitialAsync then reads a session header or opens the default
' draft on a worker thread, applies the header on the UI thread and reloads the rows. Rows are
' matched by a key built from the item ID and a normalized date, which FocusRowByKey looks up in
' _rowIndex. BtnCreateBook_Click leaves the no-book state and then runs the same OpenInitialAsync
' path as Load; _busy, IsLoading and _noBook are shared across these handlers.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Item and unit chosen for a scan; UnitFactor starts at 1 rather than 0.
    ''' </summary>
    Private NotInheritable Class ScanTarget
        Public ItemID As Long
        Public UnitID As Long
        Public UnitName As String = ""
        Public UnitFactor As Decimal = 1D
    End Class

    ''' <summary>
    ''' One queued save. FullSave decides how FlushSavesSynchronously sends it: full requests go one
    ''' per chunk, and the rest are batched together.
    ''' </summary>
    Private NotInheritable Class SaveRequest
        Public Key As String = ""
        Public FullSave As Boolean
        Public ItemID As Long
        Public UnitID As Long
        Public UnitName As String = ""
        Public UnitFactor As Decimal = 1D
        Public Quantity As Decimal
        Public SlahiaText As String = ""
        Public ItemName As String = ""
        Public ItemAlwasf As String = ""
        Public ItemCost As Decimal
        Public DisplayName As String = ""
        Public Reveal As Boolean
    End Class

    ''' <summary>
    ''' Errors uses an ordinal comparer, so keys that differ only in letter case are kept as
    ''' separate entries.
    ''' </summary>
    Private NotInheritable Class SaveOutcome
        Public ReadOnly Saved As New List(Of String)
        Public ReadOnly Errors As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Public ReadOnly Warnings As New List(Of SilaItemJardMemoSaveWarning)
        Public Rows As DataTable
        Public RefreshFailed As Boolean
        Public SaveMilliseconds As Long
    End Class

    Private NotInheritable Class LoadRequest
        Public SessionID As Long
        Public Deleted As Boolean
        Public StoreID As Long
        Public TreeCostID As Long
        Public TreeCostName As String = ""
        Public SheetID As Long
        Public NeedLookups As Boolean
        Public ItemCodes As Dictionary(Of Long, String)
    End Class

    Private NotInheritable Class LoadResult
        Public Rows As DataTable
        Public Lookups As DataSet
        Public StoreID As Long
        Public Milliseconds As Long
    End Class

    ''' <summary>
    ''' Carries the worker-thread result of OpenInitialAsync back to the UI thread. NotFound is set
    ''' only when opening the default draft fails, and a null Header means there is nothing to
    ''' apply.
    ''' </summary>
    Private NotInheritable Class OpeningResult
        Public Header As DataRow
        Public NotFound As Boolean
    End Class

    Private Sub FrmItemJardMemo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Without a memo book, only a plain Escape close is honoured and every other shortcut is
        ' ignored.
        If _noBook Then
            If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then Me.Close()
            Exit Sub
        End If
        ' While a session number is being typed, Escape restores the shown number instead of
        ' closing, and the key press is swallowed.
        If e.KeyCode = Keys.Escape AndAlso _sessionTyped Then
            RevertSessionNumber()
            e.SuppressKeyPress = True
            e.Handled = True
            Exit Sub
        End If
        If e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F3 Then
            BtnSearchSession_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F4 Then
            ' The typed number is reverted before navigating, so navigation starts from the
            ' applied session rather than from half-typed text.
            RevertSessionNumber()
            NavigateSession(True)
        ElseIf e.KeyCode = Keys.F5 Then
            RevertSessionNumber()
            NavigateSession(False)
        ElseIf e.KeyCode = Keys.F10 Then
            BtnSaveLine_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then
            BtnPrint_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            ApproveThenPrintMemo()
        ElseIf e.KeyCode = Keys.F AndAlso e.Control Then
            GridView1.ShowFindPanel()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Delete AndAlso GridControl1.ContainsFocus AndAlso Not GridView1.IsEditing Then
            BtnDeleteLine_Click(Nothing, Nothing)
        ElseIf e.Control AndAlso e.KeyCode = Keys.Enter Then
            BtnApprove_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            Me.Close()
        End If
    End Sub

    Private Sub FlushSavesSynchronously()
        Try
            ' The timer is stopped first so it cannot fire while the queue is drained here. An
            ' open cell editor is posted so its value reaches the row before the flush.
            SaveTimer.Stop()
            If GridView1.IsEditing Then
                GridView1.PostEditor()
                GridView1.CloseEditor()
            End If
            Dim currentSessionID As Long = CLng(TelvaBexModule.OBJ.ToDec(SessionID.Text, Nothing))
            ' With no session, or nothing queued, the method exits before the queue is touched, so
            ' pending requests stay queued.
            If currentSessionID = 0 OrElse _saveQueue.Count = 0 Then Exit Sub
            ' The queue is copied and then cleared, so the loops below work on a snapshot.
            Dim pending As List(Of SaveRequest) = _saveQueue.ToList()
            _saveQueue.Clear()
            Dim detailed As List(Of SaveRequest) = pending.Where(Function(item) item.FullSave).ToList()
            Dim quick As List(Of SaveRequest) = pending.Where(Function(item) Not item.FullSave).ToList()

            ' Each full save is sent as its own chunk, while all quick saves go in a single chunk
            ' sent after them.
            For Each item As SaveRequest In detailed
                ExecuteSaveChunk(currentSessionID, New List(Of SaveRequest) From {item})
            Next
            If quick.Count > 0 Then ExecuteSaveChunk(currentSessionID, quick)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 for a null row, a missing column, DBNull or a value that cannot be converted, for
    ''' example "abc". A Decimal is returned as it is, and other values are converted with the
    ''' invariant culture.
    ''' </summary>
    Private Shared Function Dec(row As DataRow, field As String) As Decimal
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return 0D
        Dim value As Object = row(field)
        If TypeOf value Is Decimal Then Return CType(value, Decimal)
        Try
            Return Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Normalizes SlahiaDate to yyyy-MM-dd text. A DateTime is formatted directly, other values are
    ''' parsed with the invariant culture, and anything unparseable gives "".
    ''' </summary>
    Private Shared Function SlahiaTextOf(row As DataRow) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains("SlahiaDate") OrElse row.IsNull("SlahiaDate") Then Return ""
        Dim value As Object = row("SlahiaDate")
        If TypeOf value Is DateTime Then Return CType(value, DateTime).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Dim parsed As DateTime
        If DateTime.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsed) Then
            Return parsed.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Builds the row key as item number, a pipe, then the date part. The invariant culture is
    ''' tried first and the current culture second. A blank or unparseable date leaves the date part
    ''' empty, so MakeKey(42, "") gives "42|".
    ''' </summary>
    Private Shared Function MakeKey(itemNo As Long, slahiaText As String) As String
        Dim d As Date
        Dim datePart As String = ""
        If Not String.IsNullOrWhiteSpace(slahiaText) AndAlso
           Date.TryParse(slahiaText.Trim(), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
            datePart = d.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        ElseIf Not String.IsNullOrWhiteSpace(slahiaText) AndAlso Date.TryParse(slahiaText.Trim(), d) Then
            datePart = d.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End If
        Return itemNo.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & datePart
    End Function

    Private Shared Function RowKey(row As DataRow) As String
        ' ItemID goes through Dec, so a row without an ItemID maps to item 0.
        Return MakeKey(CLng(Dec(row, "ItemID")), SlahiaTextOf(row))
    End Function

    Private Function FocusedRowKey() As String
        Dim row As DataRow = GridView1.GetFocusedDataRow()
        ' Detached or deleted rows give "", because the field values of a deleted row cannot be
        ' read.
        If row Is Nothing OrElse row.RowState = DataRowState.Detached OrElse row.RowState = DataRowState.Deleted Then Return ""
        Return RowKey(row)
    End Function

    Private Sub FocusRowByKey(key As String)
        Dim row As DataRow = Nothing
        ' An unknown key, or no bound table, leaves focus unchanged.
        If _rows Is Nothing OrElse Not _rowIndex.TryGetValue(key, row) Then Exit Sub

        ' The table index is turned into a grid handle. Int32.MinValue is the grid's invalid
        ' handle, returned for example when the row is filtered out of view.
        Dim handle As Integer = GridView1.GetRowHandle(_rows.Rows.IndexOf(row))
        If handle <> System.Int32.MinValue Then
            GridView1.FocusedRowHandle = handle
            GridView1.MakeRowVisible(handle)
        End If
    End Sub

    Private Async Sub FrmItemJardMemo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        VelratoDocumentStateMark.Attach(Me, GridControl1, LblTitel, New Control() {DeletedDocumentLable})
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor,
            Function() New VelratoDocumentClassificationIdentity("countmemo", CLng(TelvaBexModule.OBJ.ToDec(SessionID.Text, Nothing)), 0),
            Function() If(CurrentSessionDeleted, "المستند محذوف.", ""),
            Sub(stored) SavedClassification = stored,
            New Control() {SessionID, SessionStatusName, DeletedDocumentLable})
        DraftCancelIcon = BtnCancelSession.ImageOptions.SvgImage
        SilaDocumentActionVisuals.ApplyIcon(BtnApprove, True, 22)
        SilaDocumentActionVisuals.ApplyIcon(BtnRestoreSession, False, 22)
        Try
            ' Lacking module access or the BarItemJardMemo permission closes the form before any
            ' data is loaded.
            If Not GlobalVariables.FormAccess("المخزون", False) Then
                Me.Close()
                Exit Sub
            End If
            If SecurityValue("BarItemJardMemo", 1) = 0 Then
                XtraMessageBox.Show("عذراً... ليست لديك الصلاحيات اللازمة.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.Close()
                Exit Sub
            End If
            ' IsLoading stays set during setup and is cleared both on success and in the Catch, so
            ' a failure does not leave the form stuck in loading mode.
            IsLoading = True
            _canViewAmounts = SilaInventoryWorkspaceDataService.CanCurrentUserViewAmounts()
            ApplyMoneyVisibility()
            ApplyEntryHighlight()
            ShowItemDetailsRow(True)
            ScanMode.SelectedIndex = 0

            JardFilterController = New SilaItemFilterDimensionFilterController(JardItemFilterGroup, JardItemFilterClassification, TelvaBexModule.OBJ.SQLconn.ConnectionString, True)
            JardFilterController.Refresh()

            ' The initial sheet is loaded only when no document was passed in, and failure to load
            ' it closes the form.
            If SelectedFatoraID = 0 AndAlso Not LoadInitialSheet() Then
                Me.Close()
                Exit Sub
            End If

            IsLoading = False
            UpdateFormState()
            UpdateFilterCaptions(Nothing)

            ' With no memo book the grid is bound empty and the asynchronous open is skipped.
            If _noBook Then
                BindRows(Nothing)
                SetStatus(NoBookSentence())
                Exit Sub
            End If

            SetStatus("جارٍ التحميل…")
            Dim opened As Boolean = Await OpenInitialAsync()
            ' The form may have been closed while the open was awaited, so nothing else is touched
            ' once it is disposed.
            If IsDisposed Then Exit Sub
            If Not opened Then
                Me.Close()
                Exit Sub
            End If

            ShowEmptyItemGroupsWarning()
            Txt_Barcode.Select()
        Catch ex As Exception
            IsLoading = False
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardMemo.FrmItemJardMemo_Load", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Async Function OpenInitialAsync() As Task(Of Boolean)
        Dim opening As New OpeningResult()
        Dim sheetID As Long = SelectedFatoraID
        Dim jardStatus As Long = DocumentType_Sheet
        ' Control values are read on the UI thread before Task.Run, because the worker must not
        ' touch controls.
        Dim requestedSheet As Long = CLng(TelvaBexModule.OBJ.ToDec(Me.SheetID.Text, Nothing))
        Dim requestedStore As Long = CLng(TelvaBexModule.OBJ.ToDec(StoreID.Text, Nothing))
        Dim skipAutomaticDraft As Boolean = SkipAutomaticDraftOpen

        opening = Await Task.Run(Function()
                                     Dim result As New OpeningResult()

                                     ' A sheet already in the field means its session header is
                                     ' read, with SelectedFatoraID and DocumentType_Sheet used as
                                     ' the lookup.
                                     If requestedSheet <> 0 Then
                                         result.Header = SilaItemJardMemoService.ReadSessionHeaderForScreen(SilaItemJardMemoService.FindSessionByFatoraForScreen(sheetID, jardStatus))
                                         Return result
                                     End If

                                     ' Skipping the draft returns an empty result: no header and
                                     ' no NotFound, so the rows are still reloaded.
                                     If skipAutomaticDraft Then Return result
                                     ' requestedSheet is always 0 at this point, so today's short
                                     ' date string is used.
                                     Dim dateToUse As Date = If(requestedSheet = 0, Date.Now.ToShortDateString, If(result.Header IsNot Nothing AndAlso Not IsDBNull(result.Header("DAT")), CDate(result.Header("DAT")).ToShortDateString, Date.Now.ToShortDateString))
                                     result.NotFound = Not SilaItemJardMemoService.OpenDefaultDraft(requestedStore, dateToUse, sheetID, jardStatus)
                                     ' The header is read again only when the draft call leaves a
                                     ' nonzero sheetID and a status other than DocumentType_Sheet.
                                     If Not result.NotFound AndAlso sheetID <> 0 AndAlso jardStatus <> DocumentType_Sheet Then
                                         result.Header = SilaItemJardMemoService.ReadSessionHeaderForScreen(SilaItemJardMemoService.FindSessionByFatoraForScreen(sheetID, DocumentType_Sheet))
                                     End If

                                     Return result
                                 End Function)

        If IsDisposed Then Return False
        If opening.NotFound Then
            XtraMessageBox.Show("لم يتم العثور على مسودة مذكرة الجرد المرتبطة بهذه الحركة.", "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' If ApplySessionHeader rejects the header, the open stops without reloading rows.
        If opening.Header IsNot Nothing AndAlso Not ApplySessionHeader(opening.Header) Then Return False
        UpdateFormState()
        Await ReloadRowsAsync()
        Return True
    End Function

    Private Async Sub BtnCreateBook_Click(sender As Object, e As EventArgs) Handles BtnCreateBook.Click
        ' A re-entry guard: it ignores clicks while busy or once a book already exists.
        If _busy OrElse Not _noBook Then Exit Sub
        Try
            _busy = True
            Dim result As SilaItemJardMemoService.MemoBookResult = Nothing
            Try
                result = SilaItemJardMemoService.CreateMemoBook(CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)))
            Finally
                ' _busy is cleared right after the create call, whether or not it throws, before
                ' any message box is shown.
                _busy = False
            End Try
            ' A null result or a failed result both stop here, showing the service message when
            ' there is one.
            If result Is Nothing OrElse Not result.Succeeded Then
                XtraMessageBox.Show(If(result Is Nothing, "تعذر إنشاء الدفتر.", result.Message),
                                    "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            VelratoReadOnlyDataLoader.ClearSessionCache()
            IsLoading = True
            Dim loaded As Boolean
            ' Fields are filled from the new sheet while IsLoading is set. If they cannot be
            ' filled, the form stays in no-book mode.
            Try
                loaded = LoadSheetIntoFields(result.SheetID, True)
            Finally
                IsLoading = False
            End Try
            If Not loaded Then
                SetStatus(NoBookSentence())
                Exit Sub
            End If

            ' The no-book state is left before the open, and the document buttons are made
            ' visible.
            _noBook = False
            SkipAutomaticDraftOpen = False
            For Each control As Control In New Control() {BtnNew, BtnOpenSession, BtnPrint, BtnPasteExcel, BtnAutoFill, BtnDeleteLine, BtnApprove}
                control.Visible = True
            Next
            UpdateFormState()

            SetStatus("جارٍ التحميل…")
            Await OpenInitialAsync()
            If IsDisposed Then Exit Sub

            ShowEmptyItemGroupsWarning()
            ' The status adds a prompt to choose a store when StoreID is still 0.
            SetStatus(result.Message & If(TelvaBexModule.OBJ.ToDec(StoreID.Text, Nothing) = 0, " اختر المخزن ثم امسح أول صنف.", " امسح أول صنف."))
            Txt_Barcode.Select()
        Catch ex As Exception
            _busy = False
            IsLoading = False
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardMemo.BtnCreateBook_Click", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

End Class
