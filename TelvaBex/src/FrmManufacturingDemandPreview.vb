' Previews manufacturing demand for a set of sale movements and invoices, and lets the user choose
' a book, a raw store, dates, a mode and an allocation before a draft is created. The
' parameterized constructor normalizes the selection and sets the defaults. The first time the
' form becomes visible, DemandLoad fills the book and store lookups, picks the first book and
' builds a preview through ReloadPreview. If that preview has nothing to produce, SetVisibleCore
' keeps the window hidden and the caller reads NothingToProduceNote instead. The _filling and
' _busy flags keep the change handlers from reacting to programmatic edits or reloading
' mid-operation.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmManufacturingDemandPreview
    Inherits XtraForm

    Private ReadOnly _connectionString As String
    ''' <summary>
    ''' Holds the cleaned movement IDs and invoice keys that every preview reload works from.
    ''' </summary>
    Private ReadOnly _selection As VelratoManufacturingDemandSelection

    ''' <summary>
    ''' Backed by _createdInvoiceID, which keeps its Long default of 0 until assigned.
    ''' </summary>
    Public ReadOnly Property CreatedInvoiceID As Long
        Get
            Return _createdInvoiceID
        End Get
    End Property

    Public ReadOnly Property CreatedSheetID As Long
        Get
            Return _createdSheetID
        End Get
    End Property

    ''' <summary>
    ''' The most recent allocation preview.
    ''' Nothing when no preview was produced.
    ''' </summary>
    Public ReadOnly Property CurrentPreview As VelratoManufacturingDemandPreviewResult
        Get
            Return _preview
        End Get
    End Property

    Private _preview As VelratoManufacturingDemandPreviewResult
    Private _returnTable As DataTable
    Private _busy As Boolean
    ''' <summary>
    ''' True while lookups or grids are being filled by code, so the user-edit handlers ignore those
    ''' changes.
    ''' </summary>
    Private _filling As Boolean
    ''' <summary>
    ''' Set only by user edits of the production date, so a default date can tell itself apart from
    ''' a chosen one.
    ''' </summary>
    Private _dateTouched As Boolean
    Private _returnEditsPending As Boolean
    Private _previewError As String
    Private _storePolicyNote As String
    Private _createdInvoiceID As Long
    Private _createdSheetID As Long
    ''' <summary>
    ''' Starts as an empty string so callers reading NothingToProduceNote never get Nothing.
    ''' </summary>
    Private _nothingToProduceNote As String = ""
    Private _initialLoadDone As Boolean
    ''' <summary>
    ''' Set by DemandLoad when the preview has nothing to produce; SetVisibleCore then refuses to
    ''' show the form.
    ''' </summary>
    Private _closeBeforeShow As Boolean

    Public ReadOnly Property NothingToProduceNote As String
        Get
            Return _nothingToProduceNote
        End Get
    End Property

    ''' <summary>
    ''' The designer controls are copied into private fields before UpdateModeHint and the
    ''' AddHandler calls, because both read those fields.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _book = ManufacturingDemandBook
        _rawStore = ManufacturingDemandRawStore
        _productionDate = ManufacturingDemandProductionDate
        _cutoffDate = ManufacturingDemandCutoffDate
        _mode = ManufacturingDemandMode
        _allocationMode = ManufacturingDemandAllocationMode
        _refresh = ManufacturingDemandRefresh
        _create = ManufacturingDemandCreateDraft
        _cancel = ManufacturingDemandCancel
        _resolve = ManufacturingDemandApplyReturnMap
        _addReturnInvoice = ManufacturingDemandAddReturnSource
        _status = ManufacturingDemandStatus
        _skipNote = ManufacturingDemandSkipNote
        _modeHint = ManufacturingDemandModeHint
        _tabs = ManufacturingDemandTabs
        _products = ManufacturingDemandProductsGrid
        _productsView = ManufacturingDemandProductsView
        _returns = ManufacturingDemandReturnsGrid
        _returnsView = ManufacturingDemandReturnsView
        _storeEditor = ManufacturingDemandStoreEditor
        _unitEditor = ManufacturingDemandUnitEditor
        UpdateModeHint()
        AddHandler _refresh.Click, AddressOf RefreshPreview
        AddHandler _mode.SelectedIndexChanged, AddressOf ModeChanged
        AddHandler _cutoffDate.EditValueChanged, AddressOf CutoffChanged
        AddHandler _allocationMode.SelectedIndexChanged, AddressOf AllocationChanged
        ' A production date change counts as a user choice only outside _filling, but the status
        ' is refreshed either way.
        AddHandler _productionDate.EditValueChanged, Sub(sender, args)
                                                           If Not _filling Then
                                                               _dateTouched = True
                                                           End If
                                                           UpdateStatus()
                                                       End Sub
        AddHandler _book.EditValueChanged, AddressOf BookChanged
        AddHandler _rawStore.EditValueChanged, Sub(sender, args) UpdateStatus()
        AddHandler _productsView.ShowingEditor, AddressOf ProductShowingEditor
        AddHandler _productsView.CustomColumnDisplayText, AddressOf ProductDisplayText
        AddHandler _productsView.RowCellStyle, AddressOf ProductCellStyle
        AddHandler _productsView.CellValueChanged, AddressOf ProductChanged
        AddHandler _returnsView.ShowingEditor, AddressOf ReturnShowingEditor
        ' A return-grid edit only marks edits pending and refreshes the status; the maps take
        ' effect on the next reload.
        AddHandler _returnsView.CellValueChanged, Sub(sender, args)
                                                      If Not _filling Then
                                                          _returnEditsPending = True
                                                          UpdateStatus()
                                                      End If
                                                  End Sub
        AddHandler _resolve.Click, AddressOf ApplyReturnMaps
        AddHandler _addReturnInvoice.Click, AddressOf AddReturnSourceInvoice
        AddHandler _create.Click, AddressOf CreateDraft
    End Sub

    Public Sub New(connectionString As String, movementIDs As IEnumerable(Of Long),
                   Optional selectedInvoices As IEnumerable(Of VelratoManufacturingDemandInvoiceKey) = Nothing,
                   Optional cutoffDate As Date? = Nothing)
        Me.New()
        _connectionString = connectionString
        ' A Nothing argument becomes an empty list, and movement IDs keep only distinct positive
        ' values, so {5, 0, 5, -2, 7} becomes {5, 7}.
        _selection = New VelratoManufacturingDemandSelection With {
            .MovementIDs = If(movementIDs, Enumerable.Empty(Of Long)()).Where(Function(id) id > 0).Distinct().ToList(),
            .Invoices = If(selectedInvoices, Enumerable.Empty(Of VelratoManufacturingDemandInvoiceKey)()).ToList()
        }
        ' With no cutoff given, the cutoff is today's date with the time stripped.
        _cutoffDate.EditValue = If(cutoffDate.HasValue, cutoffDate.Value.Date, Date.Today)
        ' These assignments fire ModeChanged and AllocationChanged, but both return early because
        ' no preview exists yet.
        _mode.SelectedIndex = 0
        _allocationMode.SelectedIndex = 0
    End Sub

    Protected Overrides Sub SetVisibleCore(value As Boolean)
        ' The load runs once, on first show, outside the designer, and only when a connection
        ' string was given; the designer-only constructor leaves it Nothing, so no load happens.
        If value AndAlso Not _initialLoadDone AndAlso Not DesignMode AndAlso _connectionString IsNot Nothing Then
            _initialLoadDone = True
            DemandLoad(Me, EventArgs.Empty)
        End If
        ' A nothing-to-produce predictive check completes before the window appears, so
        ' the caller gets one calm answer instead of a review form holding a disabled draft.
        If value AndAlso _closeBeforeShow Then
            ' Setting DialogResult on a modally shown form ends ShowDialog, and forcing value to
            ' False means the base class never displays the window.
            DialogResult = DialogResult.Ignore
            value = False
        End If
        MyBase.SetVisibleCore(value)
    End Sub

    Private Sub DemandLoad(sender As Object, args As EventArgs)
        If DesignMode OrElse _connectionString Is Nothing Then Return
        Try
            ' Assigning the book's EditValue below would otherwise run BookChanged, which resets
            ' the raw store and updates the status.
            _filling = True
            Dim books = VelratoManufacturingDemandService.LoadBooks(_connectionString)
            _book.Properties.DataSource = books
            Dim stores = VelratoManufacturingDemandService.LoadStores(_connectionString)
            _storeEditor.DataSource = stores
            _rawStore.Properties.DataSource = stores
            If books.Rows.Count > 0 Then
                _book.EditValue = books.Rows(0)("SheetID")
                ' The first book's raw store is applied only when its ID is positive, so a book
                ' with RawStoreID 0 leaves the store lookup empty.
                If Convert.ToInt64(books.Rows(0)("RawStoreID")) > 0 Then _rawStore.EditValue = books.Rows(0)("RawStoreID")
            End If
        Catch ex As Exception
            ' A load failure is shown in the status label instead of being thrown, and the preview
            ' reload below still runs.
            _status.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmManufacturingDemandPreview.DemandShown", ex.Message)
        Finally
            _filling = False
        End Try
        ' The first reload passes no return maps, because none have been entered yet.
        ReloadPreview(Nothing)
        ' All selected movements were already manufactured or are not approved sales,
        ' so there is nothing new to produce. Close the window calmly instead of showing
        ' a hollow review; the caller reads NothingToProduceNote instead of a draft.
        If _preview IsNot Nothing AndAlso _previewError Is Nothing AndAlso _preview.NothingToProduce Then
            ' Trim drops the trailing space when SkippedSummary is empty.
            _nothingToProduceNote = ("كل الحركات المحددة مصنّعة سابقًا أو ليست مبيعات معتمدة؛ لا يوجد جديد للتصنيع. " & _preview.SkippedSummary).Trim()
            _closeBeforeShow = True
        End If
    End Sub

    Private Sub BookChanged(sender As Object, args As EventArgs)
        If _filling Then Return
        Dim row = SelectedBookRow()
        ' Switching the manufacturing book adopts its own default raw store.
        If row Is Nothing OrElse Convert.ToInt64(row("RawStoreID")) <= 0 Then
            _rawStore.EditValue = Nothing
        Else
            _rawStore.EditValue = row("RawStoreID")
        End If
        ApplyBookStorePolicy()
        UpdateStatus()
    End Sub

    Private Function SelectedBookRow() As DataRow
        Dim selected = _book.GetSelectedDataRow()
        ' The lookup can hand back a DataRowView or a DataRow; anything else yields Nothing.
        Return If(TypeOf selected Is DataRowView, DirectCast(selected, DataRowView).Row, TryCast(selected, DataRow))
    End Function

    Private Sub ApplyBookStorePolicy()
        Dim book = SelectedBookRow()
        If book Is Nothing Then Return
        ' The target store is the book's OutputStoreID, or its RawStoreID when that is not
        ' positive, so OutputStoreID 0 with RawStoreID 12 gives 12.
        Dim page = Convert.ToInt64(book("OutputStoreID"), Globalization.CultureInfo.InvariantCulture)
        If page <= 0 Then page = Convert.ToInt64(book("RawStoreID"), Globalization.CultureInfo.InvariantCulture)
        ' The result of this call with zero IDs decides whether both store editors become
        ' read-only.
        Dim canChangeStore = SilaManufacturingBatchService.CanUseOutputStore(0, 0)
        _rawStore.Properties.ReadOnly = Not canChangeStore
        _storeEditor.ReadOnly = Not canChangeStore
        ' The note is cleared on every call and set again only if some preview row is rewritten.
        _storePolicyNote = Nothing
        If _preview IsNot Nothing Then
            For Each line In _preview.Rows
                ' Each row whose store is not allowed with the book's store is moved to it; when
                ' the book has no positive store, rows are left alone.
                If page > 0 AndAlso Not SilaManufacturingBatchService.CanUseOutputStore(page, line.StoreID) Then
                    line.StoreID = page
                    _storePolicyNote = "مخزن المصدر للمبيعات مستقل عن مخزن الناتج؛ استُخدم مخزن دفتر التصنيع لعدم وجود صلاحية تغيير المخزن."
                End If
            Next
            _productsView.RefreshData()
        End If
    End Sub


    Private Sub RefreshPreview(sender As Object, args As EventArgs)
        ' A manual refresh keeps the return maps currently entered in the grid.
        ReloadPreview(CollectReturnMaps())
    End Sub

    Private Sub ModeChanged(sender As Object, args As EventArgs)
        UpdateModeHint()
        ' Unlike a cutoff change, a mode change reloads without the return maps.
        If _preview Is Nothing OrElse _filling OrElse _busy Then Exit Sub
        ReloadPreview(Nothing)
    End Sub

    Private Sub UpdateModeHint()
        ' Index 1 selects the cutoff-driven shortfall text; any other index, including -1, shows
        ' the net-sales text.
        _modeHint.Text = If(_mode.SelectedIndex = 1,
                            "ينشئ هذا الإجراء مسودة تغطي العجز الفعلي حتى التاريخ المحدد، بعد طرح الإنتاج المحجوز. تاريخ الإنتاج الافتراضي هو تاريخ نهاية النطاق.",
                            "ينشئ هذا الإجراء مسودة من صافي المبيعات المحددة بعد المردودات والإنتاج السابق والمحجوز. تاريخ الإنتاج الافتراضي أول يوم بيع، بترتيب يسبق أول حركة مصدر ويحفظ المشتريات الأسبق.")
    End Sub

    Private Sub CutoffChanged(sender As Object, args As EventArgs)
        If _preview Is Nothing OrElse _filling OrElse _busy Then Exit Sub
        ' A cutoff change reloads while keeping the entered return maps.
        ReloadPreview(CollectReturnMaps())
    End Sub

    Private Sub AllocationChanged(sender As Object, args As EventArgs)
        If _preview Is Nothing Then Exit Sub
        ' An index of -1 (no selection) is clamped to 0 before the cast to the allocation enum.
        _preview.AllocationMode = CType(Math.Max(0, _allocationMode.SelectedIndex), SilaInvoiceExpenseAllocationMode)
        ' The overhead percent column is shown only for percentage allocation; changing allocation
        ' does not reload, it only updates the status.
        _productsView.Columns("OverheadPercent").Visible = _preview.AllocationMode = SilaInvoiceExpenseAllocationMode.ByPercentage
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' These control fields are all assigned in the parameterless constructor from the
    ''' designer-generated members.
    ''' </summary>
    Private _rawStore As LookUpEdit
    Private _book As LookUpEdit
    Private _productionDate As DateEdit
    Private _cutoffDate As DateEdit
    Private _mode As ComboBoxEdit
    Private _allocationMode As ComboBoxEdit
    Private _refresh As SimpleButton
    Private _create As SimpleButton
    Private _cancel As SimpleButton
    Private _resolve As SimpleButton
    Private _addReturnInvoice As SimpleButton
    Private _status As LabelControl
    Private _skipNote As LabelControl
    Private _modeHint As LabelControl
    Private _tabs As XtraTabControl
    Private _products As GridControl
    Private _productsView As GridView
    Private _returns As GridControl
    Private _returnsView As GridView
    Private _storeEditor As RepositoryItemLookUpEdit
    Private _unitEditor As RepositoryItemLookUpEdit

    Private components As System.ComponentModel.IContainer

End Class
