' Part of the marble editor form: it takes a list of editor lines, keeps its own working copy of
' each line's draft, and shows them in a lines grid with dimensions, area and per-line operation
' totals. ConfigureLines must run first, since it sets the catalog, scope, visibility flags, the
' current and opened lines, and the grids that the other members read. ResultDrafts then returns
' the copies for lines that changed or were opened. The list _lines and the _current line are
' shared by all members, and _binding marks when the grid's data source is being replaced.
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmMarbleEditor
    Inherits DevExpress.XtraEditors.XtraForm

#Region "متغيرات الحالة"

    ' مجموعات قص هذا الصنف — صف لكل بند؛ كلها تُعاد مجمعةً عند التأكيد.

#End Region

    ' نطاق شركة الجلسة.

    Public ReadOnly Property ResultDrafts As List(Of VelratoMarbleGroupDraft)
        Get
            ' Only changed lines and the line opened first are returned, each as a fresh copy so
            ' the caller never shares the working draft.
            Dim result As New List(Of VelratoMarbleGroupDraft)()
            For Each line In _lines
                If line.Changed OrElse line Is _opened Then
                    Dim d = CloneDraft(line.Draft)
                    ' Operations without a service (ServiceItemID of zero or less) are removed
                    ' from the copy and never returned.
                    d.Operations.RemoveAll(Function(x) x.ServiceItemID <= 0)
                    ' البند الحالي يُعاد قصُّه من واجهة التحرير، وغيره يُنقل قصُّه القائم.
                    d.CutWage = If(line Is _current, BuildCutWage(), CloneCut(line.Draft.CutWage))
                    result.Add(d)
                End If
            Next
            Return result
        End Get
    End Property

#Region "القص (كامل المرحلة الرابعة: القص + المصنعيات + التسعير + دوران المجموعات)"

    Friend ReadOnly Property CurrentLineID As Long
        Get
            ' Returns 0 when no line is current, before ConfigureLines has run.
            Return If(_current Is Nothing, 0L, _current.Source.LineID)
        End Get
    End Property
    ' عدد البنود الحالي.
    Friend ReadOnly Property LineCount As Integer
        Get
            Return _lines.Count
        End Get
    End Property
    ' لون الصف النشط: نسبة خفيفة من لون النجاح فوق خلفية النافذة.
    Friend ReadOnly Property CurrentLineTint As Color
        Get
            ' The 0.1F weight gives a tint that is mostly window colour with a tenth of the
            ' success colour.
            Return VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.1F)
        End Get
    End Property

#End Region

    Public Sub ConfigureLines(lines As IList(Of VelratoMarbleEditorLine), currentLineID As Long,
                              catalog As VelratoMarbleCatalog, showWages As Boolean)
        ' A null or empty list and a null catalog both throw before any form state is changed.
        If lines Is Nothing OrElse lines.Count = 0 Then
            Throw New ArgumentException("لا توجد بنود للعرض.", NameOf(lines))
        End If
        If catalog Is Nothing Then Throw New ArgumentNullException(NameOf(catalog))

        _catalog = catalog
        _scope = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        _showWages = showWages
        _showSalePrices = SilaMarbleRuntime.CanViewSalePrices()
        ' Sale price columns are shown and offered in the customization form only when the runtime
        ' allows viewing sale prices. The price column stays read-only unless changing service
        ' prices is allowed.
        colSellingPrice.Visible = _showSalePrices
        colSellingAmount.Visible = _showSalePrices
        colSellingPrice.OptionsColumn.ShowInCustomizationForm = _showSalePrices
        colSellingAmount.OptionsColumn.ShowInCustomizationForm = _showSalePrices
        colSellingPrice.OptionsColumn.ReadOnly = Not SilaMarbleRuntime.CanChangeServicePrice()
        colLineOpsAmount.Visible = _showSalePrices
        ' Wage columns and the technician lookup's second column follow the showWages argument,
        ' not a runtime permission.
        colWageRate.Visible = showWages
        colWageUnit.Visible = showWages
        colWageAmount.Visible = showWages
        colWageRate.OptionsColumn.ShowInCustomizationForm = showWages
        colWageUnit.OptionsColumn.ShowInCustomizationForm = showWages
        colWageAmount.OptionsColumn.ShowInCustomizationForm = showWages
        TechnicianLookup.Columns(1).Visible = showWages

        ' State from any earlier call is cleared, so the form can be reconfigured with a new set
        ' of lines.
        _lines.Clear()
        _touched.Clear()
        _applied.Clear()
        _applyNote = ""
        Dim order = 0
        For Each ln In lines
            If ln Is Nothing OrElse ln.Draft Is Nothing Then
                Throw New ArgumentException("بند بلا بيانات.", NameOf(lines))
            End If
            ' Each line keeps its source object and a CloneDraft result to edit, plus an order
            ' index counted from 0 in input order.
            _lines.Add(New LineState(ln, CloneDraft(ln.Draft), order))
            order += 1
        Next

        ' البند المفتوح أولاً: يُحدَّد بالبند الحالي.
        _current = _lines.FirstOrDefault(Function(s) s.Source.LineID = currentLineID)
        ' If no line matches currentLineID, for example when 0 is passed, the first line becomes
        ' current. The opened line is recorded here so ResultDrafts still returns it even if
        ' unchanged.
        If _current Is Nothing Then _current = _lines(0)
        _opened = _current

        _draft = _current.Draft
        _cutConfigured = False
        _cutActive = False
        _cutTouched = False
        PanelCutWage.Visible = False
        ' Applying to other lines needs at least two lines, so the button is hidden for a single
        ' line.
        BtnApplyToLines.Visible = _lines.Count > 1
        BtnApplyToLines.ToolTip = "نسخ صف المصنعية المحدد أو القص إلى البنود المعلَّمة بعلامة صح، كلٌّ بمقاساته"
        TakeSnapshots()
        ApplyItemName(lines)

        FillServiceLookup()
        FillLinesRows()
        EnsureTrailingRow(False)
        RefreshOperationRows()
        RefreshGeometry()
        ' Dirty flags and each line's Changed flag are cleared after all the fill and refresh
        ' steps, so the form starts clean whatever those steps set.
        _dirty = False
        _notesDirty = False
        For Each line In _lines
            line.Changed = False
        Next
    End Sub

    ' اسم الصنف يُعرَض في العنوان وفوق الصفوف.
    Private Sub ApplyItemName(lines As IList(Of VelratoMarbleEditorLine))
        Dim name = ""
        For Each ln In lines
            ' The first line with a non-blank name wins, trimmed. Null lines are skipped here,
            ' though ConfigureLines rejects them earlier.
            If ln IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ln.ItemName) Then
                name = ln.ItemName.Trim()
                Exit For
            End If
        Next

        ' With no usable name, all three captions fall back to the default texts.
        If name.Length = 0 Then
            Text = DefaultTitleText
            HeaderLabel.Text = DefaultTitleText
            GroupLines.Text = DefaultLinesCaption
            Return
        End If

        Text = "مقاسات ومصنعيات الرخام — " & name
        HeaderLabel.Text = "مقاسات ومصنعيات الرخام — " & name
        GroupLines.Text = "قطع الصنف: " & name
    End Sub

    ' جدول الصفوف: الطول/العرض/القطع وعدد المصنعيات ومبلغها.
    Private Function LineRowsTable() As DataTable
        ' FillLineRow writes to these column names, so a rename here must match there.
        Dim table As New DataTable()
        With table.Columns
            .Add("LineKey", GetType(Integer))
            .Add("RowNumber", GetType(Integer))
            .Add("LengthCm", GetType(Decimal))
            .Add("WidthCm", GetType(Decimal))
            .Add("PieceCount", GetType(Decimal))
            .Add("ThicknessCm", GetType(Decimal))
            .Add("AreaText", GetType(String))
            .Add("ParcelReference", GetType(String))
            .Add("OpsCount", GetType(Integer))
            .Add("OpsAmount", GetType(Decimal))
        End With
        Return table
    End Function

    Private Sub FillLineRow(row As DataRow, line As LineState)
        Dim d As VelratoMarbleGroupDraft = line.Draft
        row("LineKey") = line.Key
        row("RowNumber") = line.Source.RowNumber
        row("LengthCm") = d.LengthCm
        row("WidthCm") = d.WidthCm
        row("PieceCount") = d.PieceCount
        row("ThicknessCm") = d.ThicknessCm
        ' Area text is shown only when the dimensions validate and length and width are both above
        ' zero; otherwise a dash is shown. The format keeps up to three decimals, so an area of
        ' 2.5 shows as "2.5".
        row("AreaText") = If(ValidateDraftDimensions(d, False) AndAlso d.LengthCm > 0 AndAlso d.WidthCm > 0,
                             VelratoMarbleMath.Area(d.LengthCm, d.WidthCm, d.PieceCount).ToString("0.###", CultureInfo.CurrentCulture), "—")
        row("ParcelReference") = If(d.ParcelReference, "")
        Dim n = 0
        Dim amount = 0D
        For Each op In d.Operations
            ' Rows without a service are left out of both the count and the amount. For example, a
            ' quantity of 3 at a price of 40 adds 120.
            If op.ServiceItemID <= 0 Then Continue For
            n += 1
            amount += SafeQuantityFor(d, op.SalesUnit, op.Edges, op.ManualSalesQuantity) * op.SellingPrice
        Next
        row("OpsCount") = n
        ' إجمالي سعر المصنعيات على البند الواحد.
        row("OpsAmount") = If(_showSalePrices, amount, 0D)
    End Sub

    Private Sub FillLinesRows()
        ' Returns quietly if the lines grid has not been created yet.
        If GridControlLines Is Nothing Then Return

        Dim table = LineRowsTable()
        For Each line In _lines
            Dim row = table.NewRow()
            FillLineRow(row, line)
            table.Rows.Add(row)
        Next

        ' _binding is set while the data source is swapped and is reset in Finally even if binding
        ' throws.
        _binding = True
        Try
            GridViewLines.BeginDataUpdate()
            GridControlLines.DataSource = table
            Dim old = _lineRows
            _lineRows = table
            ' The old table is disposed only after the grid points at the new one, so the grid is
            ' never bound to a disposed table.
            If old IsNot Nothing Then old.Dispose()
            GridViewLines.ClearSelection()
        Finally
            GridViewLines.EndDataUpdate()
            _binding = False
        End Try
        ApplyLinesHeight()
        SyncLinesFocus()
    End Sub

    ' حارس ضد ظهور العنوان الخام لعمود الاختيار.
    Private Sub LinesCustomDrawColumnHeader(sender As Object, e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles GridViewLines.CustomDrawColumnHeader
        If e.Column Is Nothing OrElse e.Info Is Nothing Then Return
        ' The caption is blanked for columns whose field name starts with "DX$" or whose caption
        ' is "Selection" in any letter case.
        If e.Column.FieldName.StartsWith("DX$", StringComparison.Ordinal) OrElse
           String.Equals(e.Column.Caption, "Selection", StringComparison.OrdinalIgnoreCase) Then
            CType(e.Info, DevExpress.Utils.Drawing.HeaderObjectInfoArgs).Caption = String.Empty
        End If
    End Sub

End Class
