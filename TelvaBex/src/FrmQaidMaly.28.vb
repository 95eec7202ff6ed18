' Handles line ordering, entry-mode setup and column visibility for the journal form's quick-grid
' mode. The up and down toolbar items move the focused persisted line within the line book. Saving
' writes the whole order through the SQL writer, then renumbers each row and accepts it as
' persisted. Moving and saving both refuse to run while an in-cell editor is open, drafts are
' started, or any persisted line is dirty or awaiting reconcile. Initialization creates the book,
' state coordinator, writer and save services, retrying once on failure, and then applies the
' layout. Column layout combines captured designer defaults with a per-user set of optional
' columns that is loaded once and rewritten when stored under the older "v1:" prefix.
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True only when the book reports that the line actually moved. The direction goes
    ''' straight to MoveLine; the toolbar passes -1 for up and 1 for down.
    ''' </summary>
    Friend Function QaidQuickMoveFocusedLine(direction As Integer) As Boolean
        ' Moves are refused when editing is not allowed, when an in-cell editor is open, or when
        ' the entry coordinator is in any state other than Idle or Editing, for example while a
        ' line is being saved.
        If Not QaidQuickCanEdit() OrElse
           _qaidQuickBook Is Nothing OrElse
           Not GridView1.ActiveEditor Is Nothing OrElse
           (_qaidQuickState.State <> VelratoQaidEntryState.Idle AndAlso
            _qaidQuickState.State <> VelratoQaidEntryState.Editing) Then
            Return False
        End If

        Dim draft = QaidQuickCurrentLine()
        ' A missing current line also counts as pending, so MoveLine never receives Nothing. Any
        ' unsaved draft or unreconciled persisted line blocks the move, so the order can only
        ' change over lines that are already stored.
        Dim hasPendingLine = draft Is Nothing OrElse
            draft.IsDirty OrElse draft.RequiresReconcile OrElse _qaidQuickBook.StartedDrafts.Count > 0 OrElse
            _qaidQuickBook.PersistedLines.Any(Function(item) item.IsDirty OrElse item.RequiresReconcile)
        If hasPendingLine Then Return False

        Dim old = _qaidQuickLoading
        ' The loading flag is held True during the reorder, refresh and refocus. Finally restores
        ' the previous value instead of False, so a caller that had already set the flag keeps it.
        _qaidQuickLoading = True
        Try
            If Not _qaidQuickBook.MoveLine(draft, direction) Then Return False
            SaveStatus.ReportEdited()
            ' Sorting is cleared so the grid shows rows in the book's order; a sorted column would
            ' otherwise hide the move.
            GridView1.ClearSorting()
            Interlocked.Increment(_qaidQuickFocusVersion)
            GridView1.RefreshData()
            ' The row is found again by ClientKey after the refresh because row handles follow the
            ' new order. A negative handle means the row was not found, and focus is then left
            ' where it is.
            Dim handle = QaidQuickFindRowHandle(draft.ClientKey)
            If handle >= 0 Then
                GridView1.FocusedRowHandle = handle
                GridView1.MakeRowVisible(handle)
            End If
            Return True
        Finally
            _qaidQuickLoading = old
        End Try
    End Function

    Private Sub QaidQuickPrepareOrderMenu()
        ' The order items appear only in quick-grid mode, outside BarQaidTaswya mode, and only
        ' once a book exists. Edit rights are needed on top of that to enable them.
        Dim visible = QaidQuickGridEnabled AndAlso
            Not BarQaidTaswya AndAlso
            Not _qaidQuickBook Is Nothing
        For Each item As BarItem In {BarOrderUp, BarOrderDown, BarOrderSave}
            item.Visibility = If(visible, BarItemVisibility.Always, BarItemVisibility.Never)
            item.Enabled = visible AndAlso QaidQuickCanEdit()
        Next

        If Not visible Then Return
        Dim rows = _qaidQuickBook.PersistedLines
        Dim currentLine = QaidQuickCurrentLine()
        Dim index = rows.IndexOf(currentLine)
        ' This flag is True when nothing is pending: editing is allowed, no editor is open, no
        ' drafts are started, and every persisted row is clean and reconciled.
        Dim hasPendingLine = QaidQuickCanEdit() AndAlso
            GridView1.ActiveEditor Is Nothing AndAlso
            _qaidQuickBook.StartedDrafts.Count = 0 AndAlso
            rows.All(Function(item) Not item.IsDirty AndAlso Not item.RequiresReconcile)
        Dim canMove = hasPendingLine

        ' Example: with 3 persisted rows, index 0 enables only Down, index 2 enables only Up, and
        ' index 1 enables both. A current line that is not among the persisted rows gives -1,
        ' which disables both.
        BarOrderUp.Enabled = canMove AndAlso index > 0
        BarOrderDown.Enabled = canMove AndAlso index >= 0 AndAlso index < rows.Count - 1
        ' Save depends only on edit rights and an unsaved order. Pending lines are checked again
        ' inside QaidQuickSaveOrder, which then fails with LINE_ORDER_UNSAVED_LINES.
        BarOrderSave.Enabled = QaidQuickCanEdit() AndAlso
            _qaidQuickBook.OrderDirty
    End Sub

    ''' <summary>
    ''' Returns True when there is nothing to save (not quick mode, no book, or order not dirty) or
    ''' when the order was written. With manageState False, the call skips taking and releasing the
    ''' SavingLine state.
    ''' </summary>
    Friend Function QaidQuickSaveOrder(showMessage As Boolean,
                                       Optional manageState As Boolean = True) As Boolean
        If Not QaidQuickGridEnabled OrElse _qaidQuickBook Is Nothing OrElse
           Not _qaidQuickBook.OrderDirty Then Return True

        Dim result As VelratoQaidLineSaveResult = Nothing
        Dim sqlWriteStarted = False
        Dim stateStarted = False
        Try
            Dim canSave = QaidQuickCanEdit() AndAlso
                GridView1.ActiveEditor Is Nothing AndAlso
                _qaidQuickBook.StartedDrafts.Count <= 0 AndAlso
                Not _qaidQuickBook.PersistedLines.Any(Function(line) line.IsDirty OrElse line.RequiresReconcile)
            If Not canSave Then
                ' Setting result before returning lets the Finally block show the matching message
                ' when showMessage is True.
                result = VelratoQaidLineSaveResult.Failure("", "", "LINE_ORDER_UNSAVED_LINES")
                Return False
            End If

            If manageState Then
                ' If the coordinator cannot enter SavingLine, the call returns False with result
                ' still Nothing, so no message is shown.
                stateStarted = _qaidQuickState.TryBegin(VelratoQaidEntryState.SavingLine)
                If Not stateStarted Then Return False
            End If

            Dim header As SilaJournalHeaderEdit = Nothing
            Dim headerError = ""
            ' The pending header edit is captured first and passed to SaveLineOrder together with
            ' the rows. A capture error aborts the save before anything is written.
            If Not QaidTryCapturePendingHeader(header, headerError) Then
                result = VelratoQaidLineSaveResult.Failure("", "", headerError)
                Return False
            End If

            Dim rows = _qaidQuickBook.PersistedLines
            ' The token from BeginOperation is handed back to ReportSaved so the status can close
            ' that operation.
            Dim toucher = SaveStatus.BeginOperation()
            result = _qaidQuickWriter.SaveLineOrder(rows, header)
            If result.Status <> SilaQaidLineSaveStatus.Saved Then
                QaidRecordNativeSaveFailure(result.ErrorCode)
                Return False
            End If
            ' This flag is set only after the writer reports Saved. Any exception after this point
            ' means the database may hold the new order while memory does not. In that case Catch
            ' marks the form for reload and reports COMMIT_OUTCOME_UNKNOWN instead of
            ' LINE_ORDER_FAILED.
            sqlWriteStarted = True
            SaveStatus.ReportSaved(toucher, "تم حفظ ترتيب الأسطر")

            ' Renumbers rows from 1 in list order, matching what was just written. With three
            ' rows, the first gets order 1 and the third gets 3, and each row is then accepted as
            ' persisted.
            For index As Integer = 0 To rows.Count - 1
                rows(index).VelratoLineOrder = index + 1
                rows(index).AcceptPersisted()
            Next
            _qaidQuickBook.AcceptSavedOrder()
            QaidRefreshCommandSnapshotAfterKnownSave()
            GridView1.RefreshData()
            Return True
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmQaidMaly.SaveLineOrder", "", Nothing)
            If sqlWriteStarted Then _qaidKnownSaveNeedsReload = True
            result = VelratoQaidLineSaveResult.Failure("", "", If(sqlWriteStarted,
                                                               "COMMIT_OUTCOME_UNKNOWN",
                                                               "LINE_ORDER_FAILED"))
            Return False
        Finally
            ' The state is released only if this call took it. A message appears only for a
            ' non-Saved result, so early returns that left result as Nothing stay silent.
            If stateStarted Then _qaidQuickState.Complete()
            If showMessage AndAlso Not result Is Nothing AndAlso
               result.Status <> SilaQaidLineSaveStatus.Saved Then
                XtraMessageBox.Show(SilaQaidSaveFeedback.MessageFor(result), "ترتيب الأسطر",
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True without asking when no unsaved order exists. Once the user answers Yes, the
    ''' approval is remembered and later calls skip the prompt. A No answer stores False, so the
    ''' question is asked again next time. The default button is No.
    ''' </summary>
    Private Function QaidQuickConfirmDiscardOrder() As Boolean
        If Not QaidQuickGridEnabled OrElse _qaidQuickBook Is Nothing OrElse
           Not _qaidQuickBook.OrderDirty Then Return True
        If _qaidOrderDiscardApproved Then Return True

        _qaidOrderDiscardApproved = XtraMessageBox.Show("لم يُحفظ ترتيب الأسطر. هل تريد تجاهله ومتابعة فتح المستند؟", "ترتيب الأسطر",
                                                        MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation,
                                                        MessageBoxDefaultButton.Button2) = DialogResult.Yes
        Return _qaidOrderDiscardApproved
    End Function

    Private Function QaidQuickAllowOrderReload() As Boolean
        Return QaidQuickConfirmDiscardOrder()
    End Function

    Private Sub BarOrderUp_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarOrderUp.ItemClick
        QaidQuickMoveFocusedLine(-1)
    End Sub

    Private Sub BarOrderDown_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarOrderDown.ItemClick
        QaidQuickMoveFocusedLine(1)
    End Sub

    Private Sub BarOrderSave_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarOrderSave.ItemClick
        QaidQuickSaveOrder(True, True)
    End Sub

    Friend ReadOnly Property QaidQuickGridEnabled As Boolean
        Get
            Return _qaidQuickGridEnabled
        End Get
    End Property

    Friend Sub QaidQuickInitializeMode()
        ' Quick-grid mode needs the resolved mode to be QuickGrid and MardodPayShra to be False.
        _qaidQuickGridEnabled = VelratoQaidQuickGridMode.Resolve() = VelratoQaidEntryMode.QuickGrid AndAlso Not MardodPayShra
        _qaidQuickInitFailed = False
        If _qaidQuickGridEnabled Then
            ' Makes up to two attempts, and each attempt recreates every service. Success clears
            ' the failure flag and leaves the loop. If both attempts throw, _qaidQuickInitFailed
            ' stays True for QaidQuickInitFailedClose to act on.
            For attempt As Integer = 1 To 2
                Try
                    _qaidQuickBook = New VelratoQaidLineBook()
                    _qaidQuickState = New VelratoQaidEntryCoordinator()
                    Dim connectionString As String = VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)
                    _qaidQuickWriter = New SilaQaidLineSqlWriter(connectionString, CLng(DocumentType_Sheet))
                    _qaidQuickSaver = New SilaQaidLineSaveCoordinator(_qaidQuickWriter)
                    _qaidQuickFirstLineCommitter = New SilaQaidFirstLineCommitService(connectionString)
                    _qaidQuickInitFailed = False
                    Exit For
                Catch
                    _qaidQuickInitFailed = True
                    VelratoQaidWorkflowDiagnostics.Write("QUICK_INIT_FAILED", 0L, "ATTEMPT_" & attempt.ToString())
                End Try
            Next
        End If
        ' The layout is applied whether or not quick mode or its initialization succeeded.
        QaidQuickApplyModeLayout()
    End Sub

    Friend Function QaidQuickInitFailedClose() As Boolean
        ' Shows the message and closes the form only when initialization failed, and returns True
        ' in that case.
        If Not _qaidQuickInitFailed Then Return False
        XtraMessageBox.Show("تعذر تجهيز شاشة القيود الآن. الرجاء إعادة فتح الشاشة.", "رسـالة",
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Close()
        Return True
    End Function

    Friend Sub QaidQuickApplyModeLayout()
        If _qaidQuickGridEnabled Then
            ' In BarQaidTaswya mode the top panel grows to show the single-row group; otherwise
            ' the panel is shortened and the group is hidden.
            If BarQaidTaswya Then
                PanelTop.Height = 276
                GroupQaidRow.Visible = True
            Else
                PanelTop.Height = 115
                GroupQaidRow.Visible = False
            End If
            GridControl1.TabStop = True
            GridView1.OptionsBehavior.Editable = QaidQuickCanEdit()
            GridView1.OptionsBehavior.ReadOnly = Not QaidQuickCanEdit()
            GridView1.OptionsBehavior.AllowAddRows = DefaultBoolean.False
            GridView1.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
            GridView1.OptionsView.NewItemRowPosition = NewItemRowPosition.None
            ' Sorting is turned off and any existing sort is cleared, because in quick mode the
            ' row order is the saved line order that the move commands change.
            GridView1.OptionsCustomization.AllowSort = False
            If GridView1.SortInfo.Count > 0 Then GridView1.ClearSorting()
            QaidQuickApplyCurrencyColumns()
            For Each column As GridColumn In GridView1.Columns
                ' Column editability comes from QaidQuickCanEditColumn. The grid-wide Editable and
                ' ReadOnly flags still follow QaidQuickCanEdit.
                Dim canEdit = QaidQuickCanEditColumn(column)
                column.OptionsColumn.AllowEdit = canEdit
                column.OptionsColumn.ReadOnly = Not canEdit
            Next
            QaidApplyUserColumns()
            Return
        End If

        ' In classic mode the grid is display-only: every column is read-only, sorting is allowed,
        ' and the grid leaves the tab order.
        PanelTop.Height = 280
        GroupQaidRow.Visible = True
        GridControl1.TabStop = False
        GridView1.OptionsBehavior.Editable = False
        GridView1.OptionsBehavior.ReadOnly = True
        GridView1.OptionsBehavior.AllowAddRows = DefaultBoolean.False
        GridView1.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
        GridView1.OptionsView.NewItemRowPosition = NewItemRowPosition.None
        For Each column As GridColumn In GridView1.Columns
            column.OptionsColumn.AllowEdit = False
            column.OptionsColumn.ReadOnly = True
        Next
        GridView1.OptionsCustomization.AllowSort = True
        QaidApplyUserColumns()
    End Sub

    Private Function QaidCostCenterMandatory() As Boolean
        Try
            ' A cost center is mandatory when the EnterTreeCost setting equals 1 and the user
            ' cannot change it. Changing needs form access to cost centers and, when a user row
            ' exists, a nonzero ChangeTreeCost. Any exception treats it as not mandatory.
            Dim settingMandatory As Boolean = (TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("EnterTreeCost"), Nothing) = 1)
            Dim canChange As Boolean = GlobalVariables.FormAccess("مراكز التكلفة", False)
            If TelvaBexModule.UserDr IsNot Nothing Then
                canChange = canChange AndAlso (TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("ChangeTreeCost"), Nothing) <> 0)
            End If
            Return settingMandatory AndAlso Not canChange
        Catch
            Return False
        End Try
    End Function

    Private Function QaidColumnAvailable(column As GridColumn) As Boolean
        ' Work-order, cost-center and project columns depend on their feature checks. Every other
        ' column counts as available, and an exception also counts as available.
        Try
            If column Is colGarmetraAmalName OrElse column Is colGarmetraAmalHarakaType Then Return SilaReportDimensions.WorkOrdersVisible()
            If column Is colTreeCostName Then Return SilaReportDimensions.CostCentersVisible()
            If column Is colProjectName OrElse column Is colProjectItemName Then
                Return SilaDimensionUi.ProjectsEnabled()
            End If
            Return True
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Builds the columns the user may toggle. The cost-center column is left out when it is
    ''' mandatory, and the line date is always included. Project is included only when projects are
    ''' enabled and not required. Project item is included only when items are ready and the
    ''' sub-ledger layout is inactive.
    ''' </summary>
    Friend Function QaidOptionalColumns() As List(Of GridColumn)
        Dim list As New List(Of GridColumn)
        If Not QaidCostCenterMandatory() AndAlso QaidColumnAvailable(colTreeCostName) Then
            list.Add(colTreeCostName)
        End If
        If QaidColumnAvailable(colGarmetraAmalName) Then list.Add(colGarmetraAmalName)
        If QaidColumnAvailable(colGarmetraAmalHarakaType) Then list.Add(colGarmetraAmalHarakaType)
        list.Add(colLineDate)
        If SilaDimensionUi.ProjectsEnabled() Then
            If Not VelratoProjectSettings.IsRequiredCached() Then
                list.Add(colProjectName)
            End If
            If SilaDimensionUi.ProjectItemsReady() AndAlso
               Not QaidSubLedgerLayoutActive() Then
                list.Add(colProjectItemName)
            End If
        End If
        Return list
    End Function

    Private Sub QaidCaptureColumnDefaults()
        _qaidDefaultColumns = New Dictionary(Of String, Integer)(StringComparer.Ordinal)
        For Each column As GridColumn In {colTreeParentName, colTreeCostName, colGarmetraAmalName, colGarmetraAmalHarakaType, colProjectName, colProjectItemName, colLineDate}
            ' Stores each column's designer visible index, or -1 when hidden, keyed by its Name
            ' with ordinal comparison.
            _qaidDefaultColumns(column.Name) = If(column.Visible, column.VisibleIndex, -1)
        Next
    End Sub

    Private Sub QaidLoadColumnPrefs()
        ' The loaded flag is set first, so a failed load is not retried on every apply. An
        ' exception leaves the optional set as Nothing, and the designer defaults then apply.
        _qaidColumnPrefsLoaded = True
        _qaidPrefsNeedMigration = False
        Try
            Dim values = VelratoUserScreenOptionService.Load(VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing),
                                                          MedicalClinicalSql.UserNo(), "FrmQaidMaly")
            Dim raw As String = Nothing
            If values IsNot Nothing AndAlso values.TryGetValue("QuickGrid.OptionalColumns", raw) Then
                _qaidVisibleOptional = QaidParseColumns(raw)
                _qaidPrefsNeedMigration = (_qaidVisibleOptional IsNot Nothing AndAlso
                                           raw.StartsWith("v1:", StringComparison.Ordinal))
            End If
        Catch
            _qaidVisibleOptional = Nothing
        End Try

        ' A v1 value is saved again under the v2 prefix with names sorted ordinally. For example,
        ' "v1:colLineDate, colProjectName" becomes the v2 prefix followed by
        ' "colLineDate,colProjectName".
        If _qaidPrefsNeedMigration AndAlso _qaidVisibleOptional IsNot Nothing Then
            _qaidPrefsNeedMigration = False
            QaidSaveColumnPrefs(QaidColumnsValuePrefixV2 & String.Join(",", _qaidVisibleOptional.OrderBy(Function(name) name,
                                                                                                        StringComparer.Ordinal)))
        End If
    End Sub

    Private Shared Function QaidParseColumns(value As String) As HashSet(Of String)
        ' Returns Nothing for a null value or an unknown prefix, which callers treat as having no
        ' saved preference. Names are trimmed and empty entries dropped, so "v1: a, ,b" yields
        ' {"a","b"}.
        If value Is Nothing Then Return Nothing
        Dim prefix As String = Nothing
        If value.StartsWith(QaidColumnsValuePrefixV2, StringComparison.Ordinal) Then
            prefix = QaidColumnsValuePrefixV2
        ElseIf value.StartsWith("v1:", StringComparison.Ordinal) Then
            prefix = "v1:"
        End If
        If prefix Is Nothing Then Return Nothing
        Dim parts = value.Substring(prefix.Length).Split(","c)
        Return New HashSet(Of String)(parts.Select(Function(name) name.Trim()).Where(Function(name) name.Length > 0),
                                      StringComparer.Ordinal)
    End Function

    Friend Sub QaidApplyUserColumns()
        ' The guard stops a nested call while an apply is running, and skips the work while the
        ' form is being disposed.
        If _qaidApplyingColumns OrElse IsDisposed OrElse Disposing Then Exit Sub
        _qaidApplyingColumns = True
        Try
            If _qaidDefaultColumns Is Nothing Then QaidCaptureColumnDefaults()
            If Not _qaidColumnPrefsLoaded Then QaidLoadColumnPrefs()

            colTreeParentName.Caption = SilaSubLedgerDisplay.ParentCaption()
            GridView1.BeginUpdate()
            Try
                ' With saved preferences, each optional column is shown or hidden to match the
                ' set. Without them, only the work-order column is forced visible, and only when
                ' it is available.
                If _qaidVisibleOptional IsNot Nothing Then
                    For Each column In QaidOptionalColumns()
                        Dim shouldShow = _qaidVisibleOptional.Contains(column.Name)
                        If column.Visible <> shouldShow Then
                            If shouldShow Then QaidShowColumn(column) Else column.Visible = False
                        End If
                    Next
                ElseIf QaidColumnAvailable(colGarmetraAmalName) AndAlso Not colGarmetraAmalName.Visible Then
                    QaidShowColumn(colGarmetraAmalName)
                End If
                colLineOptions.Visible = _qaidQuickGridEnabled AndAlso Not BarQaidTaswya
                colLineOptions.OptionsColumn.AllowEdit = False
                colLineOptions.ShowButtonMode = ShowButtonModeEnum.ShowAlways
                ' Setting VisibleIndex to the column count places the options column after every
                ' other column.
                If colLineOptions.Visible Then colLineOptions.VisibleIndex = GridView1.Columns.Count
                ' The parent-name column is always hidden here. Unavailable dimension columns are
                ' hidden even when the saved preferences list them. QaidApplySubLedgerLayout runs
                ' after both steps.
                For Each column In {colTreeParentName, colTreeCostName, colGarmetraAmalName, colGarmetraAmalHarakaType, colProjectName, colProjectItemName}
                    If column Is colTreeParentName OrElse Not QaidColumnAvailable(column) Then column.Visible = False
                Next
                QaidApplySubLedgerLayout()
            Finally
                GridView1.EndUpdate()
            End Try

            ' Currency columns are reapplied after EndUpdate, and only in quick-grid mode.
            If _qaidQuickGridEnabled Then QaidQuickApplyCurrencyColumns()
        Finally
            _qaidApplyingColumns = False
        End Try
    End Sub

    Friend Function QaidSubLedgerLayoutActive() As Boolean
        ' The sub-ledger layout applies only in quick-grid mode with the party link service
        ' active.
        Return _qaidQuickGridEnabled AndAlso
               VelratoPartyLinkService.Active()
    End Function

    Private Function QaidSubLedgerManagedColumns() As GridColumn()
        Return {colGridIndex, colTreeParentName, colTreeName,
                colPartyName, colTreeCostName, colGarmetraAmalName,
                colGarmetraAmalHarakaType,
                colCurrma, colCurrda, colCurrName, colCurrSarf,
                colma, colda, colNote, colLineDate,
                colProjectName, colProjectItemName}
    End Function

End Class
