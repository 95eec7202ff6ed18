' A picker dialog that lists documents matching the user's filters and returns the chosen row's
' IDs in QaidID and QaidMalyID. Changing the dates, search type, waiting-only toggle, cost centre,
' project or branch calls FillGrid, which runs the query asynchronously and loads the result into
' the grid. SkipEvent silences those calls while Load sets the starting values, and Load then
' starts a single load. A version counter and a cancellation token make sure that only the newest
' of several overlapping loads reaches the grid. Enter or double-click sets both IDs before
' closing, and Escape sets both to 0.
Imports System.Data.SqlClient

Public Class FrmSearchQaid
    ''' <summary>
    ''' When True, FillGrid builds its SQL with BuildDocumentSearchQuery instead of
    ''' BuildSearchQuery, passing the same arguments.
    ''' </summary>
    Public Property IncludeDeletedDocuments As Boolean
    ''' <summary>
    ''' Kept as Object and converted with OBJ.ToDec only when FillGrid builds the query.
    ''' </summary>
    Public Property DocumentType_Number As Object = 0
    ''' <summary>
    ''' Filled from the focused row on Enter or double-click, and reset to 0 on Escape.
    ''' </summary>
    Public Property QaidID As Long
    Public Property QaidMalyID As Long

    ''' <summary>
    ''' Set to True while Load assigns the filter controls, so the change handlers that call
    ''' FillGrid return at once.
    ''' </summary>
    Private SkipEvent As Object = False
    ''' <summary>
    ''' Belongs to the load in flight. Each FillGrid cancels and replaces it, and FormClosing
    ''' cancels it.
    ''' </summary>
    Private _fillGridCts As System.Threading.CancellationTokenSource
    ''' <summary>
    ''' Raised by each FillGrid call. A finished load applies its rows only if the version it
    ''' captured still equals this value.
    ''' </summary>
    Private _fillGridRequestVersion As Integer
    Private Const LargeSearchGridRowAutoHeightLimit As Integer = 200

    Private Sub ApplyGridRowHeight(data As DataTable)
        ' Auto row height costs more on large grids, so it turns off above the limit. With 150
        ' rows it stays on, with 201 it turns off, and with no table it is on.
        GridView1.OptionsView.RowAutoHeight = If(data Is Nothing OrElse data.Rows.Count <= LargeSearchGridRowAutoHeightLimit, True, False)
    End Sub

    Private Sub FrmSearchQaid_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling here stops the pending query, so the awaiting FillGrid exits instead of
        ' touching the closed form's controls.
        If _fillGridCts IsNot Nothing Then
            _fillGridCts.Cancel()
            _fillGridCts.Dispose()
            _fillGridCts = Nothing
        End If
    End Sub

    Private Sub FrmSearchQaid_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If VelratoDocumentNumbering.CompanyUsesPrefixes() Then
            colQaidID.Visible = False
        End If
        GridView1.OptionsView.RowAutoHeight = True

        ' Every column gets a memo editor and no-wrap cell text. ColumnByName finds the same
        ' column again by its name.
        For Each ColGrid As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            With GridView1.Columns.ColumnByName(ColGrid.Name)
                .AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
                Dim memo As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
                .ColumnEdit = memo
            End With
        Next
        With GridView1.Columns.ColumnByName(colDocumentDate.Name)
            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            .DisplayFormat.FormatString = SysDateFormat
        End With

        ' From here to the reset below, setting TreeCostID, the dates and QaidSaarchType raises
        ' handlers that would each reload. They return early instead, and the last line of Load
        ' does the one load.
        SkipEvent = True


        ' Fills in the user's own cost-centre filter when it is not 0, and looks up its name with
        ' a query.
        If IsNothing(UserDr) = False AndAlso SilaBranchSession.UserCostCentreFilter() <> 0 Then
            TreeCostID.Text = CStr(SilaBranchSession.UserCostCentreFilter())
            TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & CStr(SilaBranchSession.UserCostCentreFilter()), "TreeCostName")
        End If

        ' The cost-centre picker is disabled when the form-access check fails or the user row's
        ' ChangeTreeCost is 0.
        If GlobalVariables.FormAccess("مراكز التكلفة", False) = False OrElse (IsNothing(UserDr) = False AndAlso UserDr("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If

        SilaReportDimensions.WireCostCenterFilter(TreeCostID, TreeCostName, LabelControl27)
        SilaDimensionUi.WireProjectFilter(ProjectID, ProjectName, LabelProject)
        SilaDimensionUi.WireBranchFilter(BranchID, BranchName, LabelBranch, True)

        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date

        ' With no user row, or ShowAllDocument = 1, the search type starts at index 1 and can be
        ' changed. Otherwise it is locked at index 0, which FillGrid passes to the query builder
        ' as True.
        If IsNothing(UserDr) = True OrElse UserDr("ShowAllDocument") = 1 Then
            QaidSaarchType.Enabled = True
            QaidSaarchType.SelectedIndex = 1
        Else
            QaidSaarchType.Enabled = False
            QaidSaarchType.SelectedIndex = 0
        End If

        ' Cleared so that a value set before the form opened is not returned unless a row is
        ' picked.
        QaidMalyID = 0

        SkipEvent = False

        FillGrid()
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' Both IDs are parsed from the cells' display text. A QaidNo of 0 means no usable row,
            ' and the form stays open.
            Dim QaidNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colQaidID), Nothing)
            Dim QaidMalyNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colQaidMalyID), Nothing)
            If QaidNo = 0 Then Exit Sub

            QaidID = QaidNo
            QaidMalyID = QaidMalyNo
            Me.Close()
        Catch
            VelratoQaidWorkflowDiagnostics.Write("SEARCH_SELECT_FAILED", 0, "GRID_SELECTION_EXCEPTION")
        End Try
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        Try
            ' A call with e = Nothing skips the key test and is handled like Enter.
            If Not IsNothing(e) Then
                If e.KeyCode <> Keys.Enter Then
                    Exit Sub
                End If
            End If

            If GridView1.RowCount = 0 Then Exit Sub

            Dim QaidNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colQaidID), Nothing)
            Dim QaidMalyNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colQaidMalyID), Nothing)

            If QaidNo = 0 Then Exit Sub

            QaidID = QaidNo
            QaidMalyID = QaidMalyNo
            Me.Close()
        Catch
            VelratoQaidWorkflowDiagnostics.Write("SEARCH_SELECT_FAILED", 0, "GRID_SELECTION_EXCEPTION")
        End Try
    End Sub

    Private Sub FrmSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Up or Down moves focus to the grid. Escape clears both IDs before closing, so the result
        ' reads as nothing chosen.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then GridControl1.Select()
        If e.KeyCode = Keys.Escape Then
            QaidID = 0
            QaidMalyID = 0
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Handles both date editors, so changing either bound reloads the grid.
    ''' </summary>
    Private Sub FromDate_EditValueChanged(sender As Object, e As EventArgs) Handles ToDate.EditValueChanged, FromDate.EditValueChanged
        FillGrid()
    End Sub

    Private Sub QaidSaarchType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles QaidSaarchType.SelectedIndexChanged
        FillGrid()
    End Sub

    Private Sub ChWaitQaidOnly_Toggled(sender As Object, e As EventArgs) Handles ChWaitQaidOnly.Toggled
        FillGrid()
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        ' Rows whose DocumentWait is 1 get a half-transparent orange second back colour. Other
        ' rows copy BackColor, so no gradient remains on them.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub

        If SilaGridCellValue.Number(GridView1, e.RowHandle, colDocumentWait) = 1 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.Orange)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub

    Private Sub TreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        ' The delete button clears the filter through the Delete-key path. It is marked first so
        ' that the Click that follows is consumed in TreeCostName_Click and does not open the
        ' picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If TreeCostName.ReadOnly = True Then Exit Sub

        Dim SearchName = TreeCostName.Text.Trim

        Dim Fr As New FrmTreeCost
        Fr.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        Fr.ShowDialog()

        ' A ReturnedNo of 0 means nothing was picked, so the current filter stays. Setting
        ' TreeCostID.Text raises TreeCostID_TextChanged, which reloads the grid.
        If Not Fr.ReturnedNo = 0 Then
            TreeCostID.Text = CStr(Fr.ReturnedNo)
            TreeCostName.Text = Fr.ReturnedName
            TreeCostName.Text.Trim()
        End If
        Fr.Dispose()
    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        ' Enter on empty text, Up or Down opens the picker. Back or Delete clears both name and ID
        ' unless the editor is in plain text mode, and clearing the ID reloads the grid unfiltered
        ' by cost centre.
        If (e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then

            TreeCostName_ButtonClick(Nothing, Nothing)

        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName.Text = ""
            TreeCostID.Text = ""
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeCostName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub

        TreeCostName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The branch, project and cost-centre ID fields are filled by the wiring helpers or the
    ''' picker, and any change to them reloads the grid.
    ''' </summary>
    Private Sub BranchID_TextChanged(sender As Object, e As EventArgs) Handles BranchID.TextChanged
        FillGrid()
    End Sub

    Private Sub ProjectID_TextChanged(sender As Object, e As EventArgs) Handles ProjectID.TextChanged
        FillGrid()
    End Sub

    Private Sub TreeCostID_TextChanged(sender As Object, e As EventArgs) Handles TreeCostID.TextChanged
        FillGrid()
    End Sub

    Private Sub GridView1_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseWheel
        ' Each wheel step moves the focus one row instead of scrolling. A Delta of 120 on row 5
        ' focuses row 4, a negative Delta focuses row 6, and the ends are clamped. Handled stops
        ' the grid's default scroll.
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim currentRow As Integer = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If currentRow > 0 Then
                    GridView1.FocusedRowHandle = currentRow - 1
                End If
            Else
                If currentRow < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = currentRow + 1
                End If
            End If
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    ' ============================================================
    '  تحميل الشبكة — غير متزامن لمنع تجميد الواجهة
    ' ============================================================
    Public Async Sub FillGrid()
        ' Returns at once while Load is still assigning the initial filters.
        If SkipEvent = True Then Exit Sub

        ' The dates are passed only when both editors hold a value. If either is empty, both go to
        ' the query as Nothing.
        Dim FromDateNull As Date? = Nothing
        Dim ToDateNull As Date? = Nothing
        If FromDate.EditValue IsNot Nothing AndAlso ToDate.EditValue IsNot Nothing Then
            FromDateNull = Convert.ToDateTime(FromDate.EditValue)
            ToDateNull = Convert.ToDateTime(ToDate.EditValue)
        End If

        ' The version is captured before the await, so the later check can tell whether a newer
        ' call started in the meantime.
        Dim requestVersion As Integer = System.Threading.Interlocked.Increment(_fillGridRequestVersion)

        ' Cancels the previous request, so its query stops and its continuation exits without
        ' touching the grid.
        If _fillGridCts IsNot Nothing Then
            _fillGridCts.Cancel()
            _fillGridCts.Dispose()
        End If
        _fillGridCts = New System.Threading.CancellationTokenSource()
        Dim ct As System.Threading.CancellationToken = _fillGridCts.Token

        Try
            ' Both builders get the same filters. Search-type index 0 is passed as a Boolean, and
            ' empty IDs are converted through OBJ.ToDec or SilaDimensionTags.ToId.
            Dim SqlStr As String = If(IncludeDeletedDocuments _
                    , VelratoQaidDocumentWorkflow.BuildDocumentSearchQuery(
                        OBJ.ToDec(DocumentType_Number, Nothing),
                        OBJ.ToDec(User, Nothing),
                        QaidSaarchType.SelectedIndex = 0,
                        FromDateNull,
                        ToDateNull,
                        ChWaitQaidOnly.IsOn,
                        OBJ.ToDec(TreeCostID.Text, Nothing),
                        SilaDimensionTags.ToId(ProjectID.Text),
                        SilaDimensionTags.ToId(BranchID.Text)
                    ),
                    VelratoQaidDocumentWorkflow.BuildSearchQuery(
                        OBJ.ToDec(DocumentType_Number, Nothing),
                        OBJ.ToDec(User, Nothing),
                        QaidSaarchType.SelectedIndex = 0,
                        FromDateNull,
                        ToDateNull,
                        ChWaitQaidOnly.IsOn,
                        OBJ.ToDec(TreeCostID.Text, Nothing),
                        SilaDimensionTags.ToId(ProjectID.Text),
                        SilaDimensionTags.ToId(BranchID.Text)
                    ))

            ' The await resumes on the UI thread because the form's synchronization context is in
            ' place, so the grid can be updated directly afterwards.
            Dim data As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(SqlStr, 30, ct)

            ' إذا تم استدعاء FillGrid مرة أخرى أثناء الانتظار أو الفورم أُغلق، نتجاهل هذه النتيجة.
            If ct.IsCancellationRequested OrElse requestVersion <> _fillGridRequestVersion OrElse Me.IsDisposed Then Exit Sub

            ' Batches the row-height change and the new data source into one repaint. The Finally
            ' block keeps the grid from being left locked if the assignment throws.
            GridControl1.BeginUpdate()
            GridView1.BeginDataUpdate()
            Try
                ApplyGridRowHeight(data)
                GridControl1.DataSource = data
            Finally
                GridView1.EndDataUpdate()
                GridControl1.EndUpdate()
            End Try
        Catch ex As OperationCanceledException
            ' تم إلغاء الإستعلام بسبب إغلاق الفورم أو استدعاء FillGrid جديدة — لا حاجة لأي رسالة
            Exit Sub
        Catch ex As Exception
            ' Failures caused by cancellation are dropped silently. Any other failure is logged
            ' with a fixed code and shown as a retry message.
            If ct.IsCancellationRequested OrElse VelratoQaidDocumentWorkflow.IsCancellationError(ex) Then Exit Sub
            VelratoQaidWorkflowDiagnostics.Write("SEARCH_FAILED", 0, "SEARCH_LOAD_EXCEPTION")
            DevExpress.XtraEditors.XtraMessageBox.Show(
                "تعذر تحميل قائمة القيود الآن. الرجاء إعادة المحاولة.",
                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End Try

        ' Reached only after a successful load. It focuses the auto-filter row and opens its
        ' editor so the user can type a filter right away.
        GridControl1.Select()
        GridView1.FocusedRowHandle = DevExpress.XtraGrid.GridControl.AutoFilterRowHandle
        GridView1.ShowEditor()
    End Sub
End Class
