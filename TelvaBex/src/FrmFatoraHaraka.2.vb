' Adds a bulk manufacturing-demand command to the results grid's context menu and builds the
' report's filter drawer, statistics footer and number formatting the first time they are needed.
' The load handler turns on checkbox multi-selection only when the manufacturing module is
' available and the demand may be displayed. The popup handler and the command both read the
' selected rows through SelectedManufacturingDemandInvoices. A confirmed preview opens the created
' document and re-runs the search. The workspace members store a document type, select it and
' refresh the report.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Utils.Menu

Partial Public Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs once on load. If either gate fails, the grid keeps its default selection settings and
    ''' _manufacturingSelectionMode stays unchanged.
    ''' </summary>
    Private Sub InitializeManufacturingDemandCommands(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not VelratoModuleAccessService.ManufacturingActivityAvailable() Then Return
        If Not VelratoManufacturingDemandService.CanDisplay() Then Return

        GridView1.OptionsSelection.MultiSelect = True
        GridView1.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CheckBoxRowSelect
        _manufacturingSelectionMode = True
        VelratoManufacturingDemandGridSupport.ApplySelectionAppearance(GridView1)
    End Sub

    ''' <summary>
    ''' The grid can hand over a reused menu, so items tagged by an earlier showing are removed
    ''' first, and the command is never added twice.
    ''' </summary>
    Private Sub ManufacturingDemandPopup(sender As Object, e As PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        If e.Menu IsNot Nothing Then
            ' Runs from the last index down so that RemoveAt does not shift items that are still
            ' to be checked.
            For index As Integer = e.Menu.Items.Count - 1 To 0 Step -1
                If Object.Equals(e.Menu.Items(index).Tag, ManufacturingDemandCommandTag) Then
                    e.Menu.Items.RemoveAt(index)
                End If
            Next
        End If

        ' The cleanup above runs before these gates, so a command left from an earlier showing is
        ' removed even when the command is now unavailable.
        If Not VelratoModuleAccessService.ManufacturingActivityAvailable() Then Return
        If Not VelratoManufacturingDemandService.CanDisplay() Then Return
        If e.MenuType <> DevExpress.XtraGrid.Views.Grid.GridMenuType.Row AndAlso e.MenuType <> DevExpress.XtraGrid.Views.Grid.GridMenuType.Column Then Return

        Dim hit As GridHitInfo = e.HitInfo
        ' Right-clicking a data row that is not checked selects it, so the enabled state below
        ' counts that row. Negative handles, such as group rows, are ignored, and selection is
        ' left alone while a report query runs.
        If Not _reportQueryRunning AndAlso hit IsNot Nothing AndAlso hit.RowHandle >= 0 Then
            If Not GridView1.IsRowSelected(hit.RowHandle) Then
                GridView1.SelectRow(hit.RowHandle)
            End If
        End If

        ' With no items of its own, the grid may pass no menu, so one is created and e.Allow is
        ' set so that it still shows.
        If e.Menu Is Nothing Then
            e.Menu = New DevExpress.XtraGrid.Menu.GridViewMenu(GridView1)
            e.Allow = True
        End If

        ' A separator is drawn only when other items come before the command.
        Dim hasChildItems As Boolean = e.Menu.Items.Count > 0
        Dim item As New DXMenuItem(
            "إنشاء مذكرة تصنيع مجمعة",
            AddressOf CreateManufacturingDemand) With {
            .Tag = ManufacturingDemandCommandTag,
            .BeginGroup = hasChildItems,
            .Enabled = Not _reportQueryRunning AndAlso VelratoManufacturingDemandService.CanCreate() AndAlso SelectedManufacturingDemandInvoices().Count > 0
        }
        e.Menu.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Builds one key per selected data row whose FatoraID and DocumentType both parse as
    ''' invariant-culture integers greater than zero. For example, FatoraID "12" with DocumentType
    ''' "3" gives the key (3, 12). FatoraID "0", a null, or a missing column skips the row. Keys are
    ''' not deduplicated.
    ''' </summary>
    Private Function SelectedManufacturingDemandInvoices() As List(Of VelratoManufacturingDemandInvoiceKey)
        Dim result As New List(Of VelratoManufacturingDemandInvoiceKey)()
        Dim selectedHandles() As Integer = GridView1.GetSelectedRows()
        For Each rowHandle As Integer In selectedHandles
            If rowHandle < 0 Then Continue For

            Dim row As DataRow = GridView1.GetDataRow(rowHandle)
            Dim invoiceID As Long
            Dim documentType As Long
            If row IsNot Nothing AndAlso row.Table.Columns.Contains("FatoraID") AndAlso row.Table.Columns.Contains("DocumentType") AndAlso Not row.IsNull("FatoraID") AndAlso Not row.IsNull("DocumentType") AndAlso Long.TryParse(Convert.ToString(row("FatoraID"), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, invoiceID) AndAlso invoiceID > 0 AndAlso Long.TryParse(Convert.ToString(row("DocumentType"), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, documentType) AndAlso documentType > 0 Then
                result.Add(New VelratoManufacturingDemandInvoiceKey With {.DocumentType = documentType, .FatoraID = invoiceID})
            End If
        Next
        Return result
    End Function

    Private Sub CreateManufacturingDemand(sender As Object, e As EventArgs)
        ' The gates are checked again because the menu item can be clicked after the state it was
        ' built under has changed.
        If _reportQueryRunning Then Return
        If Not VelratoModuleAccessService.ManufacturingActivityAvailable() OrElse Not VelratoManufacturingDemandService.CanCreate() Then Return

        Try
            Dim invoices As List(Of VelratoManufacturingDemandInvoiceKey) = SelectedManufacturingDemandInvoices()
            If invoices.Count = 0 Then
                ' Throwing sends the empty-selection case through the same error dialog as any
                ' other failure.
                Throw New InvalidOperationException("حدد فواتير مبيعات معتمدة أولاً.")
            End If

            Dim createdAt As Date? = Nothing
            ' Uses only the date part of the upper date filter. A null or DBNull editor value
            ' leaves createdAt as Nothing.
            If ToDate.EditValue IsNot Nothing AndAlso ToDate.EditValue IsNot DBNull.Value Then
                createdAt = Convert.ToDateTime(ToDate.EditValue).Date
            End If

            Dim created As Boolean = False
            Using preview As New FrmManufacturingDemandPreview(
                TelvaBexModule.OBJ.SQLconn.ConnectionString,
                Nothing,
                invoices,
                createdAt
            )
                Dim result As DialogResult = preview.ShowDialog(Me)
                ' Ignore means the preview found nothing to produce. Its note is shown on the
                ' label and no document is opened.
                If result = DialogResult.Ignore Then
                    ShowManufacturingNote(preview.NothingToProduceNote)
                    Return
                End If
                If result <> DialogResult.OK Then Return

                ' The new form is shown modeless, with this form as its owner, and receives the
                ' sheet and invoice IDs returned by the preview.
                Dim newForm As New FrmFatora()
                newForm.DocumentType_Sheet = preview.CreatedSheetID
                newForm.SelectedFatoraID = preview.CreatedInvoiceID
                newForm.FormType_Number = 14
                newForm.MinimizeBox = False
                newForm.Show(Me)
                created = True
            End Using

            ' Re-runs the search only when a result set is already bound, so a form that has never
            ' searched does not query on its own.
            If created AndAlso Not GridControl1.DataSource Is Nothing Then
                BtnSearch_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmFatoraHaraka.CreateManufacturingDemand",
                Me,
                ex.Message,
                MessageBoxIcon.Exclamation,
                ""
            )
        End Try
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string, and the label is hidden whenever the text is blank.
    ''' </summary>
    Private Sub ShowManufacturingNote(text As String)
        If LblLastManufactured IsNot Nothing Then
            LblLastManufactured.Text = If(text, String.Empty)
            LblLastManufactured.Visible = Not String.IsNullOrWhiteSpace(LblLastManufactured.Text)
        End If
    End Sub

    ''' <summary>
    ''' Builds each presenter lazily, at most once. It is safe to call repeatedly from Shown, the
    ''' filter button and Escape handling.
    ''' </summary>
    Private Sub EnsureReportPresentation()
        If _reportFilterPresentation Is Nothing Then
            _reportFilterPresentation = New SilaReportFilterPresentation(
                ReportFilterRoot,
                ReportDrawerRoot,
                ReportAdvancedSummary,
                ReportFilterDrawer,
                BtnReportFilters,
                BtnPinReportFilters,
                ReportDrawerLayout,
                BtnSearch,
                Nothing
            )
        End If

        If _reportFooterPresenter Is Nothing Then
            _reportFooterPresenter = New VelratoInventoryReportFooterPresenter(GridView1, ReportStatisticsHost)
            _reportFooterPresenter.Attach(colDocumentDateTime)
            Dim connectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
            Dim reportNumbers As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(connectionString)
            ' The number-format snapshot is taken once. The predicate lets the footer check that
            ' the snapshot still matches the current connection string.
            _reportFooterPresenter.ConfigureCapturedNumbers(reportNumbers, Function() reportNumbers.BelongsTo(TelvaBexModule.OBJ.SQLconn.ConnectionString))
            ' Applies amount formatting to the listed grid columns. It receives both the captured
            ' connection string and a function that returns the live one.
            _reportNumberGrid = VelratoNumberDisplayHooks.AttachGridCaptured(
                Me,
                GridView1,
                connectionString,
                Function() TelvaBexModule.OBJ.SQLconn.ConnectionString,
                New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal) From {
                    {"FatoraTotal", VelratoNumberKind.Amount},
                    {"FatoraAlkhasm", VelratoNumberKind.Amount},
                    {"FatoraAlsafy", VelratoNumberKind.Amount},
                    {"MandobQema", VelratoNumberKind.Amount},
                    {"FatoraRebah", VelratoNumberKind.Amount},
                    {"FatoraAlmadfo", VelratoNumberKind.Amount},
                    {"FatoraAlbaqy", VelratoNumberKind.Amount}
                },
                reportNumbers,
                Nothing,
                Nothing)
        End If
    End Sub

    Private Sub ReportPresentation_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        EnsureReportPresentation()
    End Sub

    Private Sub BtnReportFilters_Click(sender As Object, e As EventArgs) Handles BtnReportFilters.Click
        EnsureReportPresentation()
        _reportFilterPresentation.ToggleDrawer()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Escape closes the filter drawer only when the active editor has no open dropdown, so the
        ' first Escape closes the dropdown instead. When the drawer closes, the key is consumed.
        If keyData = Keys.Escape AndAlso ReportFilterDrawer.Visible Then
            Dim popupEditor As PopupBaseEdit = TryCast(ActiveControl, PopupBaseEdit)
            If popupEditor Is Nothing OrElse Not popupEditor.IsPopupOpen Then
                EnsureReportPresentation()
                If _reportFilterPresentation.TryCloseDrawer() Then Return True
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Public Property WorkspaceDocumentType As Integer

    ''' <summary>
    ''' Always clears the sheet selection, while letting the caller choose whether to refresh.
    ''' </summary>
    Public Sub ApplyWorkspaceDocumentType(ByVal documentType As Integer, Optional ByVal refreshData As Boolean = True)
        ApplyWorkspaceDocumentContext(documentType, True, refreshData)
    End Sub

    Public Sub ApplyWorkspaceDocumentContext(ByVal documentType As Integer, Optional ByVal clearSheet As Boolean = True, Optional ByVal refreshData As Boolean = True)
        ' The type is stored before the checks, so it is kept even if the form is disposing or the
        ' type list has not been filled yet.
        WorkspaceDocumentType = documentType
        If IsDisposed OrElse Disposing OrElse
           DocumentTypeName.Properties.Items.Count = 0 Then Return

        ' The search is triggered only if SelectWorkspaceDocumentType reports a change, which
        ' avoids a redundant query for the same type.
        Dim changed As Boolean = SelectWorkspaceDocumentType()
        If clearSheet Then ClearWorkspaceSheetSelection()
        If refreshData Then
            If changed Then
                BtnSearch.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties both sheet fields so that a sheet chosen for the previous document type does not
    ''' carry over.
    ''' </summary>
    Private Sub ClearWorkspaceSheetSelection()
        SheetID.Text = String.Empty
        SheetName.Text = String.Empty
    End Sub
End Class
