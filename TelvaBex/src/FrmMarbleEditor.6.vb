' Hosts a marble-group editor in which a maintainer or user assigns finishing services, edge
' selections, technicians and wage rates to a draft's operations, and sees sale and wage totals as
' they change. Each operation on the draft is mirrored into a DataTable row keyed by its
' OperationID Guid. Edits flow from the grid, the edge drawing or the service search into the
' operation, and then back into that row through UpdateRowDerived. The shared _binding flag is set
' around every programmatic grid or drawing update, so that the change handlers ignore their own
' echoes. UpdateStatus runs after each change and rebuilds the totals line.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmMarbleEditor
    Inherits XtraForm

    ''' <summary>
    ''' Starts as a new instance rather than Nothing, so the service and rate lookups can run before
    ''' a catalog is supplied.
    ''' </summary>
    Private _catalog As New VelratoMarbleCatalog
    Private _cutOptions As New List(Of VelratoMarbleCutWageOption)

    ''' <summary>
    ''' Text appended to wage captions and the estimated-wage total; it does not affect any amount.
    ''' </summary>
    Public Property BaseCurrencyName As String = "العملة الأساسية"

    ''' <summary>
    ''' Divisor context for wage previews; a value of zero or below makes PreviewWageBase return 0
    ''' instead of calculating.
    ''' </summary>
    Public Property DocumentExchangeRate As Decimal = 1D

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Single-draft entry point, delegating with an empty item name.
    ''' </summary>
    Public Sub Configure(draft As VelratoMarbleGroupDraft,
                         catalog As VelratoMarbleCatalog,
                         showWages As Boolean)
        Configure(draft, catalog, showWages, "")
    End Sub

    Public Sub Configure(draft As VelratoMarbleGroupDraft,
                         catalog As VelratoMarbleCatalog,
                         showWages As Boolean,
                         itemName As String)
        If draft Is Nothing Then Throw New ArgumentNullException(NameOf(draft))
        Dim lineID As Long = If(draft.MaterialLineID IsNot Nothing, CLng(draft.MaterialLineID),
                                If(draft.DirectServiceLineID, 0L))
        Dim lineList As New List(Of VelratoMarbleEditorLine) From {
            New VelratoMarbleEditorLine With {.Draft = draft, .LineID = lineID, .RowNumber = 1, .ItemName = If(itemName, "")}}
        ConfigureLines(lineList, lineID, catalog, showWages)
    End Sub

    ''' <summary>
    ''' Builds the service dropdown source, with one row per service ID.
    ''' </summary>
    Private Sub FillServiceLookup()
        Dim table As New DataTable
        table.Columns.Add("ServiceItemID", GetType(Long))
        table.Columns.Add("ServiceName", GetType(String))
        table.Columns.Add("UnitText", GetType(String))
        ' The HashSet makes the first occurrence of an ID win, so catalog names take precedence
        ' over names stored on operations.
        Dim seen As New HashSet(Of Long)
        ' Only enabled catalog services are offered here; a duplicated enabled ID yields a single
        ' row.
        For Each item In _catalog.Services.Where(Function(x) x.Enabled)
            If seen.Add(item.ServiceItemID) Then
                table.Rows.Add(item.ServiceItemID, item.ServiceName, VelratoMarbleMath.UnitName(item.SalesUnit))
            End If
        Next
        ' Services already booked on the group's lines stay visible even after
        ' disablement, so existing operations remain editable.
        For Each line In _lines
            For Each op In line.Draft.Operations
                ' ServiceItemID 0 marks an operation with no service chosen yet, so it adds
                ' nothing to the lookup.
                If op.ServiceItemID > 0 AndAlso seen.Add(op.ServiceItemID) Then
                    table.Rows.Add(op.ServiceItemID, op.ServiceName, VelratoMarbleMath.UnitName(op.SalesUnit))
                End If
            Next
        Next
        ServiceLookup.DataSource = table
    End Sub

    ' Primes the editor with the direct service line itself: the item only
    ' lives as a service line and has no material line.
    Public Sub PrimeDirectService(itemID As Long, price As Decimal, quantity As Decimal)
        ' Allowed only for a draft with no material line and a positive direct service line ID;
        ' anything else throws before the draft is touched.
        If _draft.MaterialLineID IsNot Nothing OrElse
           _draft.DirectServiceLineID Is Nothing OrElse _draft.DirectServiceLineID <= 0 Then
            Throw New InvalidOperationException("سطر المصنعية المباشر غير محدد.")
        End If
        ' A price of zero is accepted, but the quantity must be strictly positive.
        If itemID <= 0 OrElse price < 0 OrElse quantity <= 0 Then
            Throw New ArgumentException("الصنف أو كمية المصنعية أو سعرها غير صالح.")
        End If
        Dim service = _catalog.Services.FirstOrDefault(Function(x) x.Enabled AndAlso x.ServiceItemID = itemID)
        If service Is Nothing Then
            Throw New InvalidOperationException("الصنف غير معرّف كمصنعية رخام مفعّلة.")
        End If
        ' Repeat calls are harmless: once an operation points at the direct line, the method
        ' returns after validation without adding a second one.
        If _draft.Operations.Any(Function(x) x.InvoiceLineID = _draft.DirectServiceLineID.Value) Then Return

        Dim op As New VelratoMarbleOperationDraft With {
            .InvoiceLineID = _draft.DirectServiceLineID.Value,
            .ServiceItemID = service.ServiceItemID,
            .ServiceName = service.ServiceName,
            .SalesUnit = service.SalesUnit,
            .SellingPrice = price,
            .ManualSalesQuantity = quantity,
            .Edges = SilaMarbleEdges.None}
        ' Note that _draft.Operations is changed in place; the operation starts with no edges and
        ' with the given price as its manual sales quantity's partner.
        _draft.Operations.Add(op)
        _primedDirectService = True

        Dim rates = EligibleRates(itemID)
        ' A technician is filled in automatically only when exactly one rate exists for the
        ' service; with zero or several rates the choice is left to the user.
        If rates.Count = 1 Then ApplyTechnician(op, rates(0))

        RefreshOperationRows()
    End Sub

    ''' <summary>
    ''' Editor events are attached at load, and the status line is then drawn once for the initial
    ''' draft.
    ''' </summary>
    Private Sub FrmMarbleEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        WireGridEditors()
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' Repository editors are shared by every cell of their column, so one handler per repository
    ''' covers all rows.
    ''' </summary>
    Private Sub WireGridEditors()
        AddHandler ServiceLookup.ButtonClick, AddressOf ServiceButtonClick
        AddHandler ServiceLookup.Closed, AddressOf LookupClosed
        AddHandler TechnicianLookup.Closed, AddressOf LookupClosed
        AddHandler ServiceLookup.KeyDown, AddressOf EditorKeyDown
        AddHandler QuantityRepository.KeyDown, AddressOf EditorKeyDown
        AddHandler PriceRepository.KeyDown, AddressOf EditorKeyDown
        AddHandler TechnicianLookup.KeyDown, AddressOf EditorKeyDown
        AddHandler QuantityRepository.KeyPress, AddressOf DecimalCellKeyPress
        AddHandler PriceRepository.KeyPress, AddressOf DecimalCellKeyPress
        AddHandler LineDimRepository.KeyPress, AddressOf DecimalCellKeyPress
        AddHandler LineCountRepository.KeyPress, AddressOf CountCellKeyPress
        AddHandler LineDimRepository.KeyDown, AddressOf LinesEditorKeyDown
        AddHandler LineCountRepository.KeyDown, AddressOf LinesEditorKeyDown
        AddHandler LineParcelRepository.KeyDown, AddressOf LinesEditorKeyDown
    End Sub

    Private Sub DecimalCellKeyPress(sender As Object, e As KeyPressEventArgs)
        CalcKey(sender, e, 3)
    End Sub

    ''' <summary>
    ''' Returns every rate for the service, with no enabled filter, in catalog order.
    ''' </summary>
    Private Function EligibleRates(serviceID As Long) As List(Of VelratoMarbleTechnicianRate)
        Return _catalog.TechnicianRates.Where(Function(x) x.ServiceItemID = serviceID).ToList
    End Function

    ' Wage estimate in the base currency for the preview column and running
    ' totals; percent rates apply to the net service amount, or to the priced
    ' sales of the operation when no net amount is available.
    Private Function PreviewWageBase(operation As VelratoMarbleOperationDraft, grossDocument As Decimal) As Decimal
        If Not _showWages Then Return 0D
        If DocumentExchangeRate <= 0 Then Return 0D

        ' The wage quantity uses the wage unit, not the sales unit, so an operation can be sold
        ' per square metre and paid per linear metre.
        Dim quantity = SafeQuantity(operation.WageUnit, operation.Edges, operation.ManualWageQuantity)
        Dim basisDocument As Decimal = 0D
        If operation.WageKind = SilaMarbleRateKind.Percent Then
            basisDocument = If(NetServiceAmountPreview?.Invoke(operation), grossDocument)
            If IsReturnDocument AndAlso NetServiceAmountPreview Is Nothing Then basisDocument = -basisDocument
        End If
        Return VelratoMarbleMath.CalculateWageAmounts(operation.WageKind, operation.WageRate, quantity,
                                                   basisDocument, DocumentExchangeRate,
                                                   If(IsReturnDocument, -1D, 1D)).BaseAmount
    End Function

    ''' <summary>
    ''' Percent rates read as the rate of the net service amount; other kinds read as the rate in
    ''' the base currency per wage unit.
    ''' </summary>
    Private Function WageRateCaption(operation As VelratoMarbleOperationDraft) As String
        Dim rate = VelratoMarbleMath.RateText(operation.WageKind, operation.WageRate)
        If operation.WageKind = SilaMarbleRateKind.Percent Then Return rate & " من صافي المصنعية"
        Return rate & " " & BaseCurrencyName & " / " & VelratoMarbleMath.UnitName(operation.WageUnit)
    End Function

    ''' <summary>
    ''' Builds an independent draft: its Operations list holds new operation objects carrying the
    ''' same OperationIDs, so rows keyed by those Guids still resolve against the copy.
    ''' </summary>
    Private Shared Function CloneDraft(source As VelratoMarbleGroupDraft) As VelratoMarbleGroupDraft
        Dim copy As New VelratoMarbleGroupDraft With {
            .GroupID = source.GroupID, .FatoraID = source.FatoraID, .SheetID = source.SheetID,
            .MaterialLineID = source.MaterialLineID, .DirectServiceLineID = source.DirectServiceLineID,
            .LengthCm = source.LengthCm, .WidthCm = source.WidthCm, .ThicknessCm = source.ThicknessCm, .PieceCount = source.PieceCount,
            .ParcelReference = source.ParcelReference, .SourceBarcodeID = source.SourceBarcodeID,
            .ExpectedVersion = source.ExpectedVersion, .CutWage = CloneCut(source.CutWage),
            .KeepsLineQuantity = source.KeepsLineQuantity, .SketchMarkup = source.SketchMarkup}
        For Each operation In source.Operations
            copy.Operations.Add(New VelratoMarbleOperationDraft With {
                .OperationID = operation.OperationID, .InvoiceLineID = operation.InvoiceLineID,
                .ServiceItemID = operation.ServiceItemID, .ServiceName = operation.ServiceName,
                .SalesUnit = operation.SalesUnit, .Edges = operation.Edges,
                .ManualSalesQuantity = operation.ManualSalesQuantity, .SellingPrice = operation.SellingPrice,
                .TechnicianTreeID = operation.TechnicianTreeID, .TechnicianName = operation.TechnicianName,
                .WageUnit = operation.WageUnit, .WageKind = operation.WageKind, .WageRate = operation.WageRate,
                .ManualWageQuantity = operation.ManualWageQuantity, .Category = operation.Category,
                .ReplacesInvoiceLineID = operation.ReplacesInvoiceLineID, .SketchMarkup = operation.SketchMarkup})
        Next
        Return copy
    End Function

    ''' <summary>
    ''' Parses with the current culture first and then the invariant culture. Unparseable or empty
    ''' text yields 0 rather than an error.
    ''' </summary>
    Private Shared Function Number(text As String) As Decimal
        Dim value As Decimal
        If Decimal.TryParse(text, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, value) OrElse
           Decimal.TryParse(text, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, value) Then Return value
        Return 0D
    End Function

    Private Function ReadDimensions(Optional showError As Boolean = False) As Boolean
        Return ValidateDraftDimensions(_draft, showError)
    End Function

    ''' <summary>
    ''' Returns False instead of throwing for bad dimensions. Only ArgumentException is converted;
    ''' when showError is set it also reports the message in the error dialog.
    ''' </summary>
    Private Function ValidateDraftDimensions(draft As VelratoMarbleGroupDraft, Optional showError As Boolean = False) As Boolean
        Try
            ' For a line that keeps its quantity and has no dimensions, only the piece count is
            ' checked. It must be a whole number from 1 to 1,000,000; for example, 2.5 fails
            ' because Truncate gives 2.
            If draft.KeepsLineQuantity AndAlso draft.LengthCm = 0D AndAlso draft.WidthCm = 0D Then
                If draft.PieceCount <= 0 OrElse draft.PieceCount <> Decimal.Truncate(draft.PieceCount) OrElse draft.PieceCount > 1000000D Then Throw New ArgumentException("عدد القطع أو المقاسات غير صحيح.")
            ElseIf draft.MaterialLineID IsNot Nothing OrElse draft.LengthCm > 0D OrElse draft.WidthCm > 0D Then
                VelratoMarbleMath.ValidateDimensions(draft.LengthCm, draft.WidthCm, draft.PieceCount)
            ElseIf draft.LengthCm < 0D OrElse draft.WidthCm < 0D OrElse draft.PieceCount <= 0 OrElse draft.PieceCount <> Decimal.Truncate(draft.PieceCount) OrElse draft.PieceCount > 1000000D Then
                Throw New ArgumentException("عدد القطع أو المقاسات غير صحيح.")
            End If
            ' Thickness is checked in every branch.
            If draft.ThicknessCm < 0D Then Throw New ArgumentException("السمك لا يكون سالبًا.")
            Return True
        Catch ex As ArgumentException
            If showError Then FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmMarbleEditor.ReadDimensions", Me, ex.Message, MessageBoxIcon.Information, "")
            Return False
        End Try
    End Function

    ' Quantity actually bound into rows; tolerant of invalid transient input so a
    ' half-typed value never blocks grid refreshes.
    Private Function SafeQuantity(unit As SilaMarbleUnit, edges As SilaMarbleEdges, Optional manual As Decimal? = Nothing) As Decimal
        Return SafeQuantityFor(_draft, unit, edges, manual)
    End Function

    ''' <summary>
    ''' Invalid dimensions fall back to the manual quantity, or to 0, instead of raising.
    ''' </summary>
    Private Function SafeQuantityFor(draft As VelratoMarbleGroupDraft, unit As SilaMarbleUnit, edges As SilaMarbleEdges, Optional manual As Decimal? = Nothing) As Decimal
        If Not ValidateDraftDimensions(draft) Then Return If(manual, 0D)
        ' Piece, square-metre and linear-metre units with no manual quantity need both length and
        ' width above zero; otherwise the quantity is 0.
        If manual Is Nothing AndAlso (unit = SilaMarbleUnit.Piece OrElse unit = SilaMarbleUnit.SquareMeter OrElse unit = SilaMarbleUnit.LinearMeter) AndAlso (draft.LengthCm <= 0D OrElse draft.WidthCm <= 0D) Then Return 0D
        Return VelratoMarbleMath.Quantity(unit, draft, edges, manual)
    End Function

    Private Sub RefreshGeometry()
        ' Skipped while rows are being rebound, to avoid recomputing from a half-applied state.
        If _binding Then Return
        Dim valid = ReadDimensions()
        ' Piece area stays 0 unless the dimensions are valid and both length and width are
        ' positive.
        _pieceArea = If(valid AndAlso _draft.LengthCm > 0D AndAlso _draft.WidthCm > 0D,
                               VelratoMarbleMath.Area(_draft.LengthCm, _draft.WidthCm, _draft.PieceCount), 0D)
        ' The drawing receives the raw dimensions even when invalid, so it tracks what was typed.
        EdgeDrawing.LengthCm = _draft.LengthCm
        EdgeDrawing.WidthCm = _draft.WidthCm
        EdgeDrawing.PieceCount = _draft.PieceCount
        RecomputeAllRows()
        RefreshCurrentLineRow()
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' Empty schema for the operations grid. Enums are stored as Integer and the Guid OperationID
    ''' is the only link back to the draft.
    ''' </summary>
    Private Function OperationRows() As DataTable
        Dim rows As New DataTable
        rows.Columns.Add("OperationID", GetType(Guid))
        rows.Columns.Add("ServiceItemID", GetType(Long))
        rows.Columns.Add("ServiceName", GetType(String))
        rows.Columns.Add("Edges", GetType(Integer))
        rows.Columns.Add("EdgesText", GetType(String))
        rows.Columns.Add("SalesUnit", GetType(Integer))
        rows.Columns.Add("Quantity", GetType(Decimal))
        rows.Columns.Add("SellingPrice", GetType(Decimal))
        rows.Columns.Add("SellingAmount", GetType(Decimal))
        rows.Columns.Add("TechnicianTreeID", GetType(Long))
        rows.Columns.Add("WageUnit", GetType(Integer))
        rows.Columns.Add("WageRateText", GetType(String))
        rows.Columns.Add("WageAmount", GetType(Decimal))
        Return rows
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing row, a null ID, or an ID no longer in the draft, so callers
    ''' must check before use.
    ''' </summary>
    Private Function OperationForRow(row As DataRow) As VelratoMarbleOperationDraft
        If row Is Nothing OrElse row.IsNull("OperationID") Then Return Nothing
        Dim id = CType(row("OperationID"), Guid)
        Return _draft.Operations.FirstOrDefault(Function(x) x.OperationID = id)
    End Function

    Private Function FocusedOperation() As VelratoMarbleOperationDraft
        Return OperationForRow(GridViewOperations.GetFocusedDataRow)
    End Function

    ''' <summary>
    ''' Recomputes every derived cell of a row from its operation. For example, 2.5 square metres at
    ''' a price of 40 gives a SellingAmount of 100.
    ''' </summary>
    Private Sub UpdateRowDerived(row As DataRow, operation As VelratoMarbleOperationDraft)
        Dim quantity = SafeQuantity(operation.SalesUnit, operation.Edges, operation.ManualSalesQuantity)
        Dim sellingAmount = quantity * operation.SellingPrice
        row("ServiceItemID") = operation.ServiceItemID
        row("ServiceName") = operation.ServiceName
        row("Edges") = CInt(operation.Edges)
        row("EdgesText") = VelratoMarbleMath.EdgeText(operation.Edges)
        row("Quantity") = quantity
        ' Unit cells are DBNull until a service is chosen, so the lookup shows blank rather than a
        ' default unit.
        row("SalesUnit") = If(operation.ServiceItemID > 0L, DirectCast(CInt(operation.SalesUnit), Object), DBNull.Value)
        ' Hidden prices display as 0, but sellingAmount keeps the real value and still feeds the
        ' wage preview.
        row("SellingPrice") = If(_showSalePrices, operation.SellingPrice, 0D)
        row("SellingAmount") = If(_showSalePrices, sellingAmount, 0D)
        row("TechnicianTreeID") = If(operation.TechnicianTreeID > 0, DirectCast(operation.TechnicianTreeID, Object), DBNull.Value)
        row("WageUnit") = If(operation.ServiceItemID > 0L, DirectCast(CInt(operation.WageUnit), Object), DBNull.Value)
        row("WageRateText") = If(_showWages, WageRateCaption(operation), "")
        row("WageAmount") = If(_showWages, PreviewWageBase(operation, sellingAmount), 0D)
    End Sub

    Private Sub FillRowFromOperation(row As DataRow, operation As VelratoMarbleOperationDraft)
        row("OperationID") = operation.OperationID
        UpdateRowDerived(row, operation)
    End Sub

    ''' <summary>
    ''' Rebuilds all rows from the draft and rebinds them. It is needed after operations are added
    ''' or removed, whereas RecomputeAllRows only updates existing rows.
    ''' </summary>
    Private Sub RefreshOperationRows()
        If GridControlOperations Is Nothing Then Return
        Dim operations = OperationRows()
        For Each operation In _draft.Operations
            Dim row = operations.NewRow()
            FillRowFromOperation(row, operation)
            operations.Rows.Add(row)
        Next
        ' _binding suppresses the focus and column handlers that rebinding would otherwise
        ' trigger.
        _binding = True
        Try
            GridViewOperations.BeginDataUpdate()
            GridControlOperations.DataSource = operations
            ' The previous table is disposed only after the grid has switched to the new one.
            Dim disposedOperations = _rows
            _rows = operations
            disposedOperations?.Dispose()
        Finally
            GridViewOperations.EndDataUpdate()
            _binding = False
        End Try
        ' Focus may have moved during rebinding, so the edge drawing and status are reloaded
        ' afterwards.
        LoadFocusedRowEdges()
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' In-place update after geometry changes. Rows whose operation has vanished are left
    ''' untouched.
    ''' </summary>
    Private Sub RecomputeAllRows()
        If _binding OrElse _rows Is Nothing Then Return
        _binding = True
        Try
            For Each row As DataRow In _rows.Rows
                Dim operation = OperationForRow(row)
                If operation IsNot Nothing Then UpdateRowDerived(row, operation)
            Next
        Finally
            _binding = False
        End Try
    End Sub

    ''' <summary>
    ''' Cheaper single-row variant used after an edit to the focused operation.
    ''' </summary>
    Private Sub UpdateFocusedRowDerived()
        Dim row = GridViewOperations.GetFocusedDataRow
        Dim operation = OperationForRow(row)
        If row Is Nothing OrElse operation Is Nothing Then Return
        _binding = True
        Try
            UpdateRowDerived(row, operation)
        Finally
            _binding = False
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole status line. The cut panel and current line row are refreshed first, so
    ''' the cut preview added below is current.
    ''' </summary>
    Private Sub UpdateStatus()
        If StatusLabel Is Nothing Then Return
        RefreshCutPanel()
        RefreshCurrentLineRow()
        Dim parts As New List(Of String)
        If _applyNote <> "" Then parts.Add(_applyNote)
        Dim grossDocument As Decimal = 0D
        Dim wageDocument As Decimal = 0D
        For Each operation In _draft.Operations
            ' Gross is summed even when sale prices are hidden, because the wage preview needs it.
            Dim gross = SafeQuantity(operation.SalesUnit, operation.Edges, operation.ManualSalesQuantity) * operation.SellingPrice
            grossDocument += gross
            If _showWages Then wageDocument += PreviewWageBase(operation, gross)
        Next
        ' The cut's own wage preview is added alongside the operations.
        If _showWages AndAlso _cutActive Then wageDocument += _cutPreviewBase
        If _showSalePrices Then parts.Add("المصنعيات : " & grossDocument.ToString("n3"))
        If _showWages Then parts.Add("أجور تقديرية : " & wageDocument.ToString("n3") & " " & BaseCurrencyName)
        ' The edge digit legend replaces the typing hint only while the edges column is focused
        ' inside the grid.
        If GridViewOperations IsNot Nothing AndAlso GridViewOperations.FocusedColumn Is colEdges AndAlso GridControlOperations.ContainsFocus Then
            parts.Add(EdgeDigitLegend)
        Else
            parts.Add("اكتب أول حروف المصنعية ثم Enter — Enter على سطر فارغ يعني تأكيد — Insert سطر جديد")
        End If
        ' RefreshSketchView also redraws the sketch; its return value is the count of unmatched
        ' notes.
        Dim unmatchedNotes = RefreshSketchView()
        If unmatchedNotes > 0 Then parts.Add("ملاحظات الرسم: " & unmatchedNotes.ToString(Globalization.CultureInfo.InvariantCulture))
        StatusLabel.Text = String.Join("  —  ", parts)
    End Sub

    Private Sub OperationsFocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) _
        Handles GridViewOperations.FocusedRowChanged
        If _binding Then Return
        ' Navigating the grid ends any apply feedback.
        _applyNote = ""
        ' The row being left is applied to the checked lines before the new row's edges are
        ' loaded, using the previous row handle.
        ApplyLeftRowToCheckedLines(e.PrevFocusedRowHandle)
        LoadFocusedRowEdges()
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' Pushes the focused operation's edges, or the cut's edges, into the drawing. _binding stops
    ''' EdgeSelectionChanged from writing them back.
    ''' </summary>
    Private Sub LoadFocusedRowEdges()
        Dim operation = FocusedOperation()
        _binding = True
        Try
            ' While a cut is targeted the drawing shows the cut's edges.
            EdgeDrawing.SelectedEdges = If(_cutTargeted, _cutEdges,
                                           If(operation Is Nothing, SilaMarbleEdges.None, operation.Edges))
        Finally
            _binding = False
        End Try
        RefreshSketchView()
    End Sub

    Private Sub OperationsFocusedColumnChanged(sender As Object, e As EventArgs) _
        Handles GridViewOperations.FocusedColumnChanged
        If _binding Then Return
        UpdateStatus()
    End Sub

    Private Sub EdgeSelectionChanged(sender As Object, e As EventArgs) Handles EdgeDrawing.EdgesChanged
        If _binding Then Return
        ' When the cut is targeted and its edge box is visible, drawing changes go to the cut and
        ' leave operations alone.
        If _cutTargeted AndAlso CutEdgesBox.Visible Then
            SetCutEdges(EdgeDrawing.SelectedEdges)
            Return
        End If
        ' The form is marked dirty even when no operation is focused.
        _dirty = True
        Dim operation = FocusedOperation()
        If operation IsNot Nothing Then
            ' The OperationID is recorded in _touched before the edges change.
            _touched.Add(operation.OperationID)
            operation.Edges = EdgeDrawing.SelectedEdges
            UpdateFocusedRowDerived()
            UpdateStatus()
        End If
    End Sub

    Private Sub PresetClick(sender As Object, e As EventArgs) _
        Handles BtnLengthOne.Click, BtnLengthTwo.Click, BtnWidthOne.Click, BtnWidthTwo.Click,
                BtnLengthWidth.Click, BtnLengthTwoWidths.Click, BtnAllEdges.Click, BtnClearEdges.Click
        ' Each preset's edge mask is the button's Tag, converted to an integer and cast to the
        ' edges flags; a Tag that cannot convert throws here.
        EdgeDrawing.SelectedEdges = CType(Convert.ToInt32(DirectCast(sender, SimpleButton).Tag, Globalization.CultureInfo.InvariantCulture), SilaMarbleEdges)
    End Sub

    Private Sub ServiceButtonClick(sender As Object, e As ButtonPressedEventArgs)
        ' Only the ellipsis button opens the search; other buttons are ignored.
        If e.Button.Kind = ButtonPredefines.Ellipsis Then ChooseService()
    End Sub

    Private Sub ChooseService()
        ' _lookupOpen blocks a second search while one is open, and the Finally block resets it
        ' even on error.
        If _lookupOpen Then Return
        _lookupOpen = True
        Try
            Using search As New FrmSearchItem With {.DocumentType_Sheet = DocumentTypeSheet}
                ' The search is restricted to distinct IDs of enabled services.
                search.AllowedItemIDs = _catalog.Services.Where(Function(x) x.Enabled) _
                    .Select(Function(x) x.ServiceItemID).Distinct.ToArray
                search.ItemID = 0 : search.RememberStateKey = "FrmMarbleEditor" : search.ShowDialog(Me)

                ' This match checks Enabled, so a disabled entry listed under the same ID is
                ' never applied.
                Dim service = _catalog.Services.FirstOrDefault(Function(x) x.Enabled AndAlso x.ServiceItemID = search.ItemID)
                ' An ItemID of 0 means the search closed without a pick.
                If search.ItemID = 0 Then Return
                If service Is Nothing Then
                    XtraMessageBox.Show(Me, "هذا الصنف غير معرّف كمصنعية رخام. عرّفه من إعداد المصنعيات أولًا.", "المصنعيات", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
                ApplyServiceToFocusedRow(service)
                ' Move the cell afterwards from a clean message cycle so the
                ' still-closing editor cannot swallow the move.
                If IsHandleCreated Then BeginInvoke(CType(AddressOf AfterServiceChosen, MethodInvoker))
            End Using
        Finally
            _lookupOpen = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs later through BeginInvoke, by which time the form may be closing, hence the disposal
    ''' check. Any active editor is closed before focus advances, so the move is not lost.
    ''' </summary>
    Private Sub AfterServiceChosen()
        If IsDisposed OrElse Disposing Then Return
        If GridViewOperations.ActiveEditor IsNot Nothing Then GridViewOperations.HideEditor()
        AdvanceFromFocusedCell()
    End Sub

End Class
