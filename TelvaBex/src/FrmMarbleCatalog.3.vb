' Edits a catalog of services and their per-technician wage rates in two linked DevExpress grids.
' Configure stores the catalog, applies the category and wage visibility options, captures the
' workspace scope and calls BindCatalog. BindCatalog rebuilds the services, rates and technicians
' DataTables from the catalog and binds them to the grids. Moving focus in the services grid
' refilters the rates view to that service and refreshes the buttons. Loading and saving go
' through the delegate properties, while each table row carries its own save state, error text and
' edit flags. Programmatic table changes are wrapped in _binding so that the grid event handlers
' ignore them.
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmMarbleCatalog
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Catalog I/O is injected as delegates, and each one receives a cancellation token. The form
    ''' itself never reaches the database.
    ''' </summary>
    Public Property LoadCatalogAsync As Func(Of Threading.CancellationToken, Task(Of VelratoMarbleCatalog))
    Public Property SaveServiceLightAsync As Func(Of VelratoMarbleServiceDefinition, Boolean, Threading.CancellationToken, Task(Of VelratoMarbleCatalogChange))
    Public Property SaveTechnicianRateLightAsync As Func(Of VelratoMarbleTechnicianRate, Threading.CancellationToken, Task(Of VelratoMarbleCatalogChange))
    Public Property DeleteTechnicianRateAsync As Func(Of Long, Long, Threading.CancellationToken, Task(Of VelratoMarbleCatalogChange))
    Public Property RemoveServiceAsync As Func(Of Long, Threading.CancellationToken, Task(Of VelratoMarbleCatalogChange))
    Public Property CopyTechnicianRatesAsync As Func(Of Long, Long, Threading.CancellationToken, Task(Of VelratoMarbleCatalogChange))
    Public Property ReadServiceItemCardAsync As Func(Of Long, Threading.CancellationToken, Task(Of VelratoMarbleServiceDefinition))
    Public Property ListServiceItemsAsync As Func(Of Threading.CancellationToken, Task(Of Long()))
    ''' <summary>
    ''' Receives the candidate service item IDs and returns the one the user picked.
    ''' </summary>
    Public Property PickServiceItemAsync As Func(Of Long(), Task(Of Long))
    Public Property ReportError As Action(Of Exception)
    Public Property DocumentTypeSheet As Long
    Public Property InitialServiceItemID As Long
    ''' <summary>
    ''' Defaults to AskYesNo and can be replaced, for example to answer confirmations without
    ''' showing a dialog.
    ''' </summary>
    Public Property Confirm As Func(Of String, String, Boolean) = AddressOf AskYesNo

    Public ReadOnly Property CurrentCatalog As VelratoMarbleCatalog
        Get
            Return _catalog
        End Get
    End Property
    Public ReadOnly Property ChangedInSession As Boolean
        Get
            Return _changed
        End Get
    End Property
    ''' <summary>وصل سعر إلى قاعدة البيانات خلال هذه الجلسة — حتى لو صحّح المستخدم السعر بعدها.</summary>
    Public ReadOnly Property PriceWrittenInSession As Boolean
        Get
            Return _priceWritten
        End Get
    End Property
    ''' <summary>
    ''' Never Nothing. Configure swaps in an empty catalog when it is given Nothing.
    ''' </summary>
    Private _catalog As New VelratoMarbleCatalog
    Private _categoryReady As Boolean = True
    ''' <summary>
    ''' Cancelling this source makes IsCurrentContext return False, so late async work can detect
    ''' that the form is finished.
    ''' </summary>
    Private _lifetime As New Threading.CancellationTokenSource
    ''' <summary>
    ''' Workspace scope captured in Configure. A different scope later means the data on screen
    ''' belongs to another workspace.
    ''' </summary>
    Private _scope As String = ""
    Private _services As DataTable = NewServicesTable()
    Private _rates As DataTable = NewRatesTable()
    Private _technicians As DataTable = NewTechniciansTable()
    Private ReadOnly _queue As New List(Of SaveJob)
    Private ReadOnly _idleWaiters As New List(Of TaskCompletionSource(Of Boolean))
    Private _lastSide As Integer = 1

    ''' <summary>
    ''' True while a save job is running or any job is still queued.
    ''' </summary>
    Friend ReadOnly Property IsSaving As Boolean
        Get
            Return _pumping OrElse _queue.Count > 0
        End Get
    End Property
    ''' <summary>
    ''' The new-item row has no DataRow yet, so its category edit is held here until the row is
    ''' committed.
    ''' </summary>
    Private _pendingCategory As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Configure(catalog As VelratoMarbleCatalog, showWages As Boolean)
        Configure(catalog, showWages, True)
    End Sub
    ''' <summary>
    ''' _allowWages must be set before BindCatalog, because BindCatalog blanks the wage text when
    ''' wages are hidden. Hiding wages also makes the rates grid read-only and removes its new-item
    ''' row.
    ''' </summary>
    Public Sub Configure(catalog As VelratoMarbleCatalog, showWages As Boolean, categoryReady As Boolean)
        _catalog = If(catalog, New VelratoMarbleCatalog)
        _categoryReady = categoryReady
        colCategory.Visible = categoryReady
        colCategory.OptionsColumn.AllowEdit = categoryReady
        colCategory.OptionsColumn.ReadOnly = Not categoryReady
        colCategory.OptionsColumn.ShowInCustomizationForm = categoryReady
        ' Captured before binding so that IsCurrentContext compares later scope reads against the
        ' scope this data was loaded under.
        _scope = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        _allowWages = showWages
        colRateText.Visible = showWages
        colWageUnit.Visible = showWages
        colRateText.OptionsColumn.ShowInCustomizationForm = showWages
        colWageUnit.OptionsColumn.ShowInCustomizationForm = showWages
        GridViewRates.OptionsBehavior.Editable = showWages
        GridViewRates.OptionsView.NewItemRowPosition =
            If(showWages, NewItemRowPosition.Top, NewItemRowPosition.None)
        BtnNewRate.Visible = showWages
        BtnCopyRates.Visible = showWages
        BindCatalog()
        UpdateCommandStates()
    End Sub
    ''' <summary>
    ''' False once the form is disposing or disposed, once _lifetime is cancelled, or once the
    ''' workspace scope has changed since Configure.
    ''' </summary>
    Private Function IsCurrentContext() As Boolean
        Return Not IsDisposed AndAlso Not Disposing AndAlso
            Not _lifetime.IsCancellationRequested AndAlso
            _scope = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
    End Function
    ''' <summary>
    ''' SaveState, SaveError, EditSeq and the Edited flags are UI-only tracking columns with no
    ''' catalog counterpart. A SaveState of 2 marks a row whose save failed.
    ''' </summary>
    Private Shared Function NewServicesTable() As DataTable
        Dim t As New DataTable("Services")
        t.Columns.Add("ServiceItemID", GetType(Long))
        t.Columns.Add("ServiceName", GetType(String)).DefaultValue = ""
        t.Columns.Add("SalesUnit", GetType(Integer)).DefaultValue = 0
        t.Columns.Add("SellingPrice", GetType(Decimal)).DefaultValue = 0D
        t.Columns.Add("Category", GetType(String)).DefaultValue = ""
        t.Columns.Add("CategoryText", GetType(String)).DefaultValue = ""
        t.Columns.Add("Enabled", GetType(Boolean)).DefaultValue = True
        t.Columns.Add("SaveState", GetType(Integer)).DefaultValue = 0
        t.Columns.Add("SaveError", GetType(String)).DefaultValue = ""
        t.Columns.Add("EditSeq", GetType(Integer)).DefaultValue = 0
        t.Columns.Add("PriceEdited", GetType(Boolean)).DefaultValue = False
        t.Columns.Add("CategoryEdited", GetType(Boolean)).DefaultValue = False
        t.Columns.Add("AddedAt", GetType(Date))
        Return t
    End Function
    Private Shared Function NewRatesTable() As DataTable
        Dim t As New DataTable("Rates")
        t.Columns.Add("ServiceItemID", GetType(Long))
        t.Columns.Add("TechnicianTreeID", GetType(Long))
        t.Columns.Add("WageRateText", GetType(String)).DefaultValue = ""
        t.Columns.Add("WageUnit", GetType(Integer)).DefaultValue = 0
        ' WageUnitStored keeps the catalog unit even when WageUnit is shown as null.
        t.Columns.Add("WageUnitStored", GetType(Integer)).DefaultValue = 0
        t.Columns.Add("Enabled", GetType(Boolean)).DefaultValue = True
        t.Columns.Add("SaveState", GetType(Integer)).DefaultValue = 0
        t.Columns.Add("SaveError", GetType(String)).DefaultValue = ""
        t.Columns.Add("EditSeq", GetType(Integer)).DefaultValue = 0
        Return t
    End Function
    Private Shared Function NewTechniciansTable() As DataTable
        Dim t As New DataTable("Technicians")
        t.Columns.Add("TechnicianTreeID", GetType(Long))
        t.Columns.Add("TechnicianName", GetType(String))
        Return t
    End Function
    ''' <summary>
    ''' Returns 0 for Nothing, DBNull or unparsable text. It tries the current culture first and
    ''' falls back to the invariant culture, so text written with either culture's separators can
    ''' still be read.
    ''' </summary>
    Private Shared Function Dec(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        If TypeOf value Is Decimal Then Return CDec(value)
        Dim d As Decimal
        If Decimal.TryParse(Convert.ToString(value, Globalization.CultureInfo.CurrentCulture),
                            Globalization.NumberStyles.Number,
                            Globalization.CultureInfo.CurrentCulture, d) OrElse
            Decimal.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture),
                             Globalization.NumberStyles.Number,
                             Globalization.CultureInfo.InvariantCulture, d) Then Return d
        Return 0D
    End Function
    ''' <summary>
    ''' Convert.ToInt64 rounds a Decimal to the nearest even integer, so 2.5 becomes 2 and 3.5
    ''' becomes 4. A value outside Long range throws.
    ''' </summary>
    Private Shared Function Lng(value As Object) As Long
        Return Convert.ToInt64(Dec(value))
    End Function
    Private Shared Function Txt(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return Convert.ToString(value, Globalization.CultureInfo.CurrentCulture)
    End Function
    ''' <summary>
    ''' Rebuilds every table from scratch rather than patching rows, so any unsaved tracking state
    ''' in the old rows is discarded. The focused service ID and the scroll position are remembered
    ''' first and restored afterwards.
    ''' </summary>
    Private Sub BindCatalog()
        Dim selectedID = FocusedServiceID()
        Dim top = GridViewServices.TopRowIndex
        _binding = True
        Try
            _services = NewServicesTable()
            _rates = NewRatesTable()
            _technicians = NewTechniciansTable()
            For Each service In _catalog.Services
                ' Values are positional and must follow the column order of NewServicesTable. The
                ' tracking columns start clean as 0, "", 0, False and False.
                _services.Rows.Add(service.ServiceItemID, service.ServiceName, CInt(service.SalesUnit),
                                   service.SellingPrice, If(service.Category, "").Trim(),
                                   service.EffectiveCategory, service.Enabled, 0, "", 0, False, False,
                                   If(service.AddedAt.HasValue, DirectCast(service.AddedAt.Value, Object), DBNull.Value))
            Next
            Dim seen As New HashSet(Of Long)
            For Each rate As VelratoMarbleTechnicianRate In _catalog.TechnicianRates
                Dim unit = CInt(rate.WageUnit)
                ' The unit is displayed only for wages of kind Value. For other kinds WageUnit is
                ' DBNull, while WageUnitStored still holds the unit.
                Dim hasSellingWage = rate.WageKind = SilaMarbleRateKind.Value
                _rates.Rows.Add(rate.ServiceItemID, rate.TechnicianTreeID,
                                If(_allowWages, VelratoMarbleMath.RateText(rate.WageKind, rate.WageRate), ""),
                                If(hasSellingWage, DirectCast(unit, Object), DBNull.Value), unit,
                                rate.Enabled, 0, "", 0)
                ' A technician who appears in several rates is added once, under the name from its
                ' first rate.
                If seen.Add(rate.TechnicianTreeID) Then
                    _technicians.Rows.Add(rate.TechnicianTreeID, rate.TechnicianName)
                End If
            Next
            ' The view starts filtered to ServiceItemID 0. ShowRatesOfFocusedService sets the real
            ' filter once focus is restored.
            _ratesView = New DataView(_rates) With {.RowFilter = "ServiceItemID = 0"}
            GridViewServices.BeginDataUpdate()
            Try
                GridControlServices.DataSource = _services
            Finally
                GridViewServices.EndDataUpdate()
            End Try
            TechnicianLookup.DataSource = _technicians
            TechnicianReadOnlyLookup.DataSource = _technicians
            GridControlRates.DataSource = _ratesView
        Finally
            _binding = False
        End Try
        ' Integer.MinValue equals DevExpress's invalid row handle, which LocateByValue returns
        ' when the ID is gone. In that case focus falls back to the first row, and it is left
        ' unset when the grid is empty.
        Dim handle As Integer = If(selectedID > 0,
                                   GridViewServices.LocateByValue("ServiceItemID", selectedID),
                                   Integer.MinValue)
        If handle = Integer.MinValue AndAlso GridViewServices.DataRowCount > 0 Then handle = 0
        If handle <> Integer.MinValue Then GridViewServices.FocusedRowHandle = handle
        GridViewServices.TopRowIndex = Math.Max(0, top)
        ' Called explicitly because ServicesFocusedRowChanged returns early while _binding is set.
        ShowRatesOfFocusedService()
        ShowCountStatus()
    End Sub
    Private Function FocusedServiceRow() As DataRow
        Dim handle = GridViewServices.FocusedRowHandle
        Return If(handle < 0, Nothing, GridViewServices.GetDataRow(handle))
    End Function
    Private Function FocusedServiceID() As Long
        Dim row = FocusedServiceRow()
        Return If(row Is Nothing, 0, Lng(row("ServiceItemID")))
    End Function
    Private Function FocusedRateRow() As DataRow
        Dim handle = GridViewRates.FocusedRowHandle
        Return If(handle < 0, Nothing, GridViewRates.GetDataRow(handle))
    End Function
    Private Sub ShowRatesOfFocusedService()
        If _ratesView Is Nothing Then Return
        Dim serviceRow = FocusedServiceRow()
        Dim serviceID = If(serviceRow Is Nothing, 0L, Lng(serviceRow("ServiceItemID")))
        ' The ID is formatted with the invariant culture so the DataView expression always gets
        ' plain digits. With no focused service the filter becomes "ServiceItemID = 0".
        _ratesView.RowFilter = "ServiceItemID = " & serviceID.ToString(Globalization.CultureInfo.InvariantCulture)
        GroupRates.Text = If(serviceRow Is Nothing, "فنيو المصنعية: اختر مصنعية أولًا",
                             "فنيو المصنعية: " & Txt(serviceRow("ServiceName")))
        UpdateCommandStates()
    End Sub
    ''' <summary>
    ''' Adding or copying rates needs a focused service row, since the new rates belong to that
    ''' service.
    ''' </summary>
    Private Sub UpdateCommandStates()
        Dim hasService = FocusedServiceRow() IsNot Nothing
        BtnNewRate.Enabled = hasService
        BtnCopyRates.Enabled = hasService
        BtnDelete.Enabled = True
    End Sub
    Private Sub SetStatus(text As String)
        StatusLabel.Text = text
    End Sub

    Private Sub ShowCountStatus()
        SetStatus("المصنعيات: " & _services.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub
    ''' <summary>
    ''' Checks both tables for a row whose SaveState is 2.
    ''' </summary>
    Private Function AnyFailedRows() As Boolean
        Return _services.Rows.Cast(Of DataRow)().Any(Function(r) Lng(r("SaveState")) = 2) OrElse
               _rates.Rows.Cast(Of DataRow)().Any(Function(r) Lng(r("SaveState")) = 2)
    End Function
    ''' <summary>
    ''' Ignored during binding, because BindCatalog refreshes the rates itself. Focusing a failed
    ''' row puts its saved error into the status bar.
    ''' </summary>
    Private Sub ServicesFocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) _
        Handles GridViewServices.FocusedRowChanged
        If _binding Then Return
        ShowRatesOfFocusedService()

        Dim row = FocusedServiceRow()
        If row IsNot Nothing AndAlso Lng(row("SaveState")) = 2 Then
            SetStatus("تعذر حفظ «" & Txt(row("ServiceName")) & "»: " & Txt(row("SaveError")) & " — F10 لإعادة المحاولة.")
        End If
    End Sub
    ''' <summary>
    ''' Clears the pending values so that edits from an abandoned new row do not carry over into the
    ''' next one.
    ''' </summary>
    Private Sub ServicesInitNewRow(sender As Object, e As InitNewRowEventArgs) Handles GridViewServices.InitNewRow
        _pendingPriceEdited = False
        _pendingCategoryEdited = False
        _pendingCategory = ""
    End Sub
    ''' <summary>
    ''' A service name can only be typed into the new-item row. Existing rows cancel the editor and
    ''' are shown through ServiceNameTextRepository instead.
    ''' </summary>
    Private Sub ServicesShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles GridViewServices.ShowingEditor
        If GridViewServices.FocusedColumn Is colServiceName AndAlso
            GridViewServices.FocusedRowHandle <> GridControl.NewItemRowHandle Then e.Cancel = True
    End Sub
    Private Sub ServicesCustomRowCellEdit(sender As Object, e As CustomRowCellEditEventArgs) _
        Handles GridViewServices.CustomRowCellEdit
        If e.Column Is colServiceName AndAlso e.RowHandle <>
            GridControl.NewItemRowHandle Then e.RepositoryItem = ServiceNameTextRepository
    End Sub
    Private Sub RatesCustomRowCellEdit(sender As Object, e As CustomRowCellEditEventArgs) _
        Handles GridViewRates.CustomRowCellEdit
        ' Existing rate rows get the read-only lookup, so the technician can be chosen only when a
        ' rate is created.
        If e.Column Is colTechnicianName AndAlso e.RowHandle <>
            GridControl.NewItemRowHandle Then _
            e.RepositoryItem = TechnicianReadOnlyLookup
    End Sub
    ''' <summary>
    ''' Only price and category edits are tracked here. Edits in the new-item row go to the pending
    ''' fields because that row has no DataRow yet.
    ''' </summary>
    Private Sub ServicesCellValueChanged(sender As Object, e As CellValueChangedEventArgs) _
        Handles GridViewServices.CellValueChanged
        If _binding Then Return
        Dim pending = e.RowHandle = GridControl.NewItemRowHandle
        Dim row = If(pending, Nothing, GridViewServices.GetDataRow(e.RowHandle))
        If e.Column Is colSellingPrice Then
            If pending Then _pendingPriceEdited = True : Return
            If row IsNot Nothing Then row("PriceEdited") = True
        ElseIf e.Column Is colCategory Then
            Dim c = Txt(e.Value).Trim()
            ' Category is trimmed and capped at 40 characters. A 45-character entry keeps its
            ' first 40.
            If c.Length > 40 Then c = c.Substring(0, 40)
            If pending Then
                _pendingCategory = c
                _pendingCategoryEdited = True
            ElseIf row IsNot Nothing Then
                ' Writing to the row raises further change events, and the _binding flag keeps
                ' this handler from reacting to its own writes. CategoryText is recomputed from
                ' the new category and the service name.
                _binding = True
                Try
                    row("Category") = c
                    row("CategoryEdited") = True
                    row("CategoryText") = SilaMarbleCategories.Effective(c, Txt(row("ServiceName")))
                Finally
                    _binding = False
                End Try
            End If
        End If
    End Sub
    Private Sub ServicesRowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles GridViewServices.RowCellStyle
        If e.Column Is colCategory AndAlso e.RowHandle >= 0 Then
            Dim row = GridViewServices.GetDataRow(e.RowHandle)
            ' Greys only an empty or whitespace category. A DBNull category keeps its normal
            ' color.
            If row IsNot Nothing AndAlso Not row.IsNull("Category") AndAlso
               String.IsNullOrWhiteSpace(Txt(row("Category"))) Then
                e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.DisabledTextColor
                e.Appearance.Options.UseForeColor = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Both grids share TintFailedRow, so failed rows are styled the same way in each.
    ''' </summary>
    Private Sub ServicesRowStyle(sender As Object, e As RowStyleEventArgs) Handles GridViewServices.RowStyle
        TintFailedRow(GridViewServices, e)
    End Sub
    Private Sub RatesRowStyle(sender As Object, e As RowStyleEventArgs) Handles GridViewRates.RowStyle
        TintFailedRow(GridViewRates, e)
    End Sub
End Class
