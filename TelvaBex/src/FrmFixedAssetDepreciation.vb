' Takes a month's depreciation through preview, post and review. Preview fills _previewTable and
' the lines grid, and only a non-empty preview enables posting. Changing the year or month, or
' opening a run or an asset history, drops the preview and disables posting again. Posting refuses
' a month already posted, hands the preview to the posting service, then reloads the runs grid and
' opens the new run. Run or asset requests made before the form has a handle are held in pending
' fields and replayed at the end of Load, after the runs grid is bound.
Imports DevExpress.XtraEditors

''' <summary>
''' Monthly depreciation of fixed assets: previews a month's lines, posts them as a run with its
''' journal entry, and lists the posted runs. OpenDepRun shows one run's lines; OpenAssetHistory
''' shows one asset's depreciation lines.
''' </summary>
Public Class FrmFixedAssetDepreciation
    Const PermissionName As String = "BarFixedAssetDepreciation"

    ''' <summary>
    ''' Requests stored by OpenDepRun and OpenAssetHistory before the handle exists. 0 means none is
    ''' waiting.
    ''' </summary>
    Private _pendingDepRunId As Long
    Private _pendingAssetId As Long
    ''' <summary>
    ''' Lines of the last preview. Nothing means there is nothing postable for the selected month.
    ''' </summary>
    Private _previewTable As DataTable

    Private Sub FrmFixedAssetDepreciation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not FendaTraedAssetUiSupport.CheckFixedAssetFormAccess(Me, PermissionName, True) Then Exit Sub
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(True) Then
            Me.Close()
            Exit Sub
        End If
        YearNo.Value = Date.Today.Year
        MonthNo.Value = Date.Today.Month
        LoadRuns()
        ' Runs are bound first so OpenDepRun can focus the matching run row. If both requests are
        ' pending, the asset history binds last and is what the lines grid shows.
        If _pendingDepRunId <> 0 Then OpenDepRun(_pendingDepRunId)
        If _pendingAssetId <> 0 Then OpenAssetHistory(_pendingAssetId)
    End Sub

    ''' <summary>Shows the lines of a posted run; before Load it is kept until the form opens.</summary>
    Public Sub OpenDepRun(depRunId As Long)
        If Not IsHandleCreated Then
            _pendingDepRunId = depRunId
            Return
        End If
        _pendingDepRunId = 0
        _previewTable = Nothing
        BtnPost.Enabled = False
        FendaTraedAssetUiSupport.BindGrid(GridControl1, GridView1, FendaTraedAssetService.DepreciationRunLinesTable(depRunId))
        ' A negative handle means the run is not in the runs grid, and the current focus is then
        ' left as it is.
        Dim handle = GridView2.LocateByValue("DepRunID", depRunId)
        If handle >= 0 Then GridView2.FocusedRowHandle = handle
    End Sub

    ''' <summary>Shows one asset's depreciation lines; before Load it is kept until the form opens.</summary>
    Public Sub OpenAssetHistory(assetId As Long)
        If Not IsHandleCreated Then
            _pendingAssetId = assetId
            Return
        End If
        _pendingAssetId = 0
        _previewTable = Nothing
        BtnPost.Enabled = False
        FendaTraedAssetUiSupport.BindGrid(GridControl1, GridView1, FendaTraedAssetService.DepreciationAssetLinesTable(assetId))
    End Sub

    Private Sub LoadRuns()
        FendaTraedAssetUiSupport.BindGrid(GridControl2, GridView2, FendaTraedAssetService.DepreciationRunsTable())
    End Sub

    Private Sub BtnPreview_Click(sender As Object, e As EventArgs) Handles BtnPreview.Click
        _previewTable = FendaTraedAssetService.DepreciationPreviewTable(CInt(YearNo.Value), CInt(MonthNo.Value))
        FendaTraedAssetUiSupport.BindGrid(GridControl1, GridView1, _previewTable)
        ' Only the month just previewed can be posted.
        BtnPost.Enabled = _previewTable IsNot Nothing AndAlso _previewTable.Rows.Count > 0
    End Sub

    Private Sub YearMonth_EditValueChanged(sender As Object, e As EventArgs) Handles YearNo.EditValueChanged, MonthNo.EditValueChanged
        _previewTable = Nothing
        BtnPost.Enabled = False
    End Sub

    Private Sub BtnPost_Click(sender As Object, e As EventArgs) Handles BtnPost.Click
        ' The previewed table itself is what gets posted, so the lines sent are the ones shown in
        ' the grid.
        If _previewTable Is Nothing Then Exit Sub
        Dim yearValue = CInt(YearNo.Value)
        Dim monthValue = CInt(MonthNo.Value)
        ' The month is checked again at post time, so a month already posted is refused before the
        ' posting service is called.
        If FendaTraedAssetService.HasPostedDepreciation(yearValue, monthValue) Then
            XtraMessageBox.Show("تم ترحيل إهلاك هذا الشهر من قبل", "إهلاك الأصول", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim res As FendaTraedAssetPostResult = FendaTraedAssetPostingService.PostDepreciation(yearValue, monthValue, DepNote.Text, _previewTable, FendaTraedAssetService.DepRunSourceManual)
        If Not res.Success Then
            FrmVelratoErrorDetails.ShowResultFailure("تعذر ترحيل الإهلاك. راجع البيانات ثم أعد المحاولة.", res.ErrorMessage, "FrmFixedAssetDepreciation.BtnPost_Click", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        XtraMessageBox.Show("تم ترحيل الإهلاك بقيد رقم: " & CStr(res.QaidID), "إهلاك الأصول", MessageBoxButtons.OK, MessageBoxIcon.Information)
        LoadRuns()
        ' Opening the new run also clears the preview and disables posting, so the same lines
        ' cannot be posted twice from this form.
        OpenDepRun(res.DepRunID)
    End Sub

    Private Sub GridView2_DoubleClick(sender As Object, e As EventArgs) Handles GridView2.DoubleClick
        If Not FendaTraedAssetUiSupport.IsGridRowDoubleClick(sender, e) Then Exit Sub
        Dim runId = FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView2, "DepRunID"))
        ' A run ID of 0 is skipped, so nothing is opened.
        If runId <> 0 Then OpenDepRun(runId)
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Prints whatever the lines grid holds now: a preview, a run's lines or an asset's
        ' history.
        FendaTraedAssetUiSupport.PrintGrid(GridControl1, Text)
    End Sub
End Class
