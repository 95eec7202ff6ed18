''' <summary>
''' Lets the user pick one of five fixed-asset reports, set the filters that report uses, and show
''' its DataTable in a grid that can be printed or double-clicked. Load runs the access and schema
''' checks first, then fills the report list, sets default dates, clears the asset lookup, applies
''' filter availability and shows the first report. ShowReport checks the date range, dispatches on
''' the selected report text to the report service, and rebinds the grid. Double-clicking a row
''' opens either the asset card or the entry named by the row. The lazily created _shell is shared
''' by Load and the command-key handling.
''' </summary>
Public Class FrmFixedAssetReports
    Private Const PermissionName As String = "BarFixedAssetReports"
    ''' <summary>
    ''' These five texts are the combo items and also the keys that ApplyReportFilterAvailability,
    ''' IsReportDateRangeValid and ShowReport compare against, so changing one text changes which
    ''' report runs.
    ''' </summary>
    Private Const ReportSummary As String = "الإجمالي"
    Private Const ReportCard As String = "بطاقة أصل"
    Private Const ReportStored As String = "أصول بالمخزن"
    Private Const ReportDisposal As String = "بيع واستبعاد"
    Private Const ReportReconciliation As String = "مطابقة القيود"
    ''' <summary>
    ''' Created once by EnsureReportShell; ProcessCmdKey calls that first, so it is never Nothing
    ''' there even if keys arrive before Load finishes.
    ''' </summary>
    Private _shell As SilaReportShellBinder

    Private Sub FrmFixedAssetReports_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' On denial the handler simply stops; unlike the schema check below, it does not call
        ' Close here.
        If Not FendaTraedAssetUiSupport.CheckFixedAssetFormAccess(Me, PermissionName, True) Then
            Return
        End If
        If Not FendaTraedAssetService.EnsureFixedAssetSchemaReady(True) Then
            Close()
            Return
        End If
        ' The list must be filled before the filters are applied, so that
        ' ApplyReportFilterAvailability reads the default summary report rather than empty text.
        FillReports()
        ' Defaults to 1 January of the current year through today, which is a valid range for the
        ' date-checked reports.
        FromDate.EditValue = New Date(Date.Today.Year, 1, 1)
        ToDate.EditValue = Date.Today
        FendaTraedAssetUiSupport.ClearLookupEditor(FixedAssetID, FixedAssetName)
        ApplyReportFilterAvailability()
        EnsureReportShell()
        ShowReport()
    End Sub

    ''' <summary>
    ''' Safe to call repeatedly, because it builds the binder only on the first call.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(
                Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary,
                ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters,
                ReportDrawerLayout, ReportFilterLayout, BtnShow, PanelControl1,
                Nothing, Nothing, Nothing, Nothing)
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()
        ' The shell gets the first chance at each command key; True stops the base form from also
        ' handling it.
        If _shell.HandleCommandKey(keyData, ActiveControl) Then
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub FillReports()
        ' Clearing first keeps the items from being added twice if this runs again.
        ReportType.Properties.Items.Clear()
        ReportType.Properties.Items.AddRange(New Object() {ReportSummary, ReportCard, ReportStored, ReportDisposal, ReportReconciliation})
        ReportType.SelectedItem = ReportSummary
    End Sub

    Private Sub ReportType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ReportType.SelectedIndexChanged
        ApplyReportFilterAvailability()
    End Sub

    ''' <summary>
    ''' Summary and disposal use both dates, reconciliation uses only the end date, the card report
    ''' uses the asset lookup, and the stored report uses no filter. Only the name editor and its
    ''' label are toggled, never FixedAssetID itself.
    ''' </summary>
    Private Sub ApplyReportFilterAvailability()
        Dim reportName = FendaTraedAssetUiSupport.ComboText(ReportType)
        Dim usesDateRange = reportName = ReportSummary OrElse reportName = ReportDisposal
        Dim usesAssetCard = reportName = ReportCard
        FromDate.Enabled = usesDateRange
        lblFromDate.Enabled = usesDateRange
        ToDate.Enabled = usesDateRange OrElse reportName = ReportReconciliation
        lblToDate.Enabled = ToDate.Enabled
        FixedAssetName.Enabled = usesAssetCard
        lblFixedAssetID.Enabled = usesAssetCard
    End Sub

    ''' <summary>
    ''' Reports that ignore the start date always pass. Empty dates fall back to today, and times
    ''' are dropped, so a start of 10 March with an end of 1 March fails, while the same day with
    ''' different times passes.
    ''' </summary>
    Private Function IsReportDateRangeValid(reportName As String) As Boolean
        If reportName <> ReportSummary AndAlso reportName <> ReportDisposal Then
            Return True
        End If

        Return FendaTraedAssetUiSupport.DateValue(FromDate, Date.Today).Date <= FendaTraedAssetUiSupport.DateValue(ToDate, Date.Today).Date
    End Function

    Private Sub BtnShow_Click(sender As Object, e As EventArgs) Handles BtnShow.Click
        ShowReport()
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        ShowReport()
    End Sub

    Private Sub ShowReport()
        Dim reportName = FendaTraedAssetUiSupport.ComboText(ReportType)
        ' Validation runs before any query, so an invalid range leaves the previous grid contents
        ' in place.
        If Not IsReportDateRangeValid(reportName) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("يجب أن يكون تاريخ البداية قبل تاريخ النهاية أو مساويًا له.", "تقارير الأصول الثابتة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            FromDate.Select()
            Return
        End If
        Dim table As DataTable = Nothing
        If reportName = ReportSummary Then
            table = FendaTraedAssetReportService.GetSummaryReport(FendaTraedAssetUiSupport.DateValue(FromDate, Date.Today), FendaTraedAssetUiSupport.DateValue(ToDate, Date.Today))
        ElseIf reportName = ReportCard Then
            table = FendaTraedAssetReportService.GetAssetCardReport(FendaTraedAssetUiSupport.LongValue(FixedAssetID))
        ElseIf reportName = ReportStored Then
            table = FendaTraedAssetReportService.GetStoredAssetsReport()
        ElseIf reportName = ReportDisposal Then
            table = FendaTraedAssetReportService.GetDisposalReport(FendaTraedAssetUiSupport.DateValue(FromDate, Date.Today), FendaTraedAssetUiSupport.DateValue(ToDate, Date.Today))
        ElseIf reportName = ReportReconciliation Then
            ' The reconciliation report takes only the end date as its single cutoff.
            table = FendaTraedAssetReportService.GetReconciliationReport(FendaTraedAssetUiSupport.DateValue(ToDate, Date.Today))
        End If
        ' If the report name matches none of the constants, table is still Nothing when it is
        ' bound. Each report has its own columns, and the view makes them from the table only when
        ' it holds none.
        GridView1.Columns.Clear()
        FendaTraedAssetUiSupport.BindGrid(GridControl1, GridView1, table)
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        FendaTraedAssetUiSupport.PrintGrid(GridControl1, Me.Text)
    End Sub

    Private Sub FixedAssetName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FixedAssetName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' The delete button is routed through the KeyDown handler as a synthetic Delete key,
            ' so clearing the lookup follows the same path as pressing the key.
            FixedAssetName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        PickAsset()
    End Sub

    Private Sub FixedAssetName_KeyDown(sender As Object, e As KeyEventArgs) Handles FixedAssetName.KeyDown
        FendaTraedAssetUiSupport.HandleLookupEditorKeyDown(FixedAssetID, FixedAssetName, e, AddressOf PickAsset)
    End Sub

    Private Sub FixedAssetName_Click(sender As Object, e As EventArgs) Handles FixedAssetName.Click
        FendaTraedAssetUiSupport.HandleLookupEditorClick(FixedAssetName, AddressOf PickAsset)
    End Sub

    Private Sub PickAsset()
        FendaTraedAssetUiSupport.SelectLookupNameInto(
            FixedAssetID,
            FixedAssetName,
            FendaTraedAssetUiSupport.AssetLookupSql(),
            FendaTraedAssetUiSupport.FixedAssetLookupKind.Asset,
            "بحث الأصول")
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' Priority: if the focused column is an entry-number column and the row has a nonzero
        ' entry id, the entry opens. Otherwise a nonzero asset id opens the card, and only then
        ' does the entry id open its entry. A row that has both ids therefore opens the asset
        ' unless the entry column was clicked.
        If Not FendaTraedAssetUiSupport.IsGridRowDoubleClick(sender, e) Then Return
        Dim fieldName = If(GridView1.FocusedColumn Is Nothing, "", GridView1.FocusedColumn.FieldName)
        If fieldName = "QaidID" OrElse fieldName = "رقم القيد" Then
            Dim qaidId = FocusedLong("QaidID", "رقم القيد")
            If qaidId <> 0 Then
                OpenQaid(qaidId, FocusedLong("QaidDocumentType"), FocusedLong("QaidDocumentID"))
                Return
            End If
        End If
        Dim assetId = FocusedLong("FixedAssetID", "رقم الأصل")
        If assetId <> 0 Then
            OpenAsset(assetId)
            Return
        End If
        Dim qaidIdByData = FocusedLong("QaidID", "رقم القيد")
        If qaidIdByData <> 0 Then
            OpenQaid(qaidIdByData, FocusedLong("QaidDocumentType"), FocusedLong("QaidDocumentID"))
        End If
    End Sub

    ''' <summary>
    ''' Returns the first nonzero value among the given field names, so one call covers a report's
    ''' English or alternate column name. Because zero also means missing, an id of 0 is treated as
    ''' no id.
    ''' </summary>
    Private Function FocusedLong(ParamArray fieldNames() As String) As Long
        For Each fieldName In fieldNames
            Dim value = FendaTraedAssetService.ToLong(FendaTraedAssetUiSupport.FocusedValue(GridView1, fieldName))
            If value <> 0 Then Return value
        Next
        Return 0
    End Function

    Private Sub OpenAsset(assetId As Long)
        ' The display name is tried from three possible columns and then from the lookup by id,
        ' since each report names the column differently.
        Dim assetName = FendaTraedAssetUiSupport.FocusedValue(GridView1, "FixedAssetName")
        If assetName.Trim = "" Then assetName = FendaTraedAssetUiSupport.FocusedValue(GridView1, "AssetName")
        If assetName.Trim = "" Then assetName = FendaTraedAssetUiSupport.FocusedValue(GridView1, "اسم الأصل")
        If assetName.Trim = "" Then assetName = FendaTraedAssetUiSupport.LookupDisplay(FendaTraedAssetUiSupport.FixedAssetLookupKind.Asset, assetId, 0)
        ' The asset filter is set to the opened asset before the modal card shows, so a later card
        ' report targets it.
        FendaTraedAssetUiSupport.SetLookupEditor(FixedAssetID, FixedAssetName, assetId, assetName)
        ' Using disposes the card when its dialog closes.
        Using card As New FrmFixedAssetCard()
            card.OpenAsset(assetId)
            card.ShowDialog()
        End Using
    End Sub

    Private Sub OpenQaid(qaidId As Long, qaidDocumentType As Long, qaidDocumentId As Long)
        ' The caption passed here is the title for that shared opener.
        FendaTraedAssetUiSupport.OpenFixedAssetQaid(qaidId, qaidDocumentType, qaidDocumentId, "تقارير الأصول")
    End Sub

End Class
