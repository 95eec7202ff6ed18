' Drives the result chart, the saved-report library, the ready-made report list and the parameter
' panel of the studio form. RebuildChart turns `resultTable` into chart series. The library
' methods filter the `reports` JSON list into a DataTable for LibraryGrid, and map the focused
' grid row back to its JObject by `report_id`. The ready-report methods list `sources` by
' position, and DefinitionFromSource builds a starter report definition from one source.
' BindLibraryRows and RefreshLibraryButtons return without doing anything while `loading` is set,
' and the button states depend on `busy`, `context` and the loaded `reportId`.
Imports System.Globalization
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core

Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

#Region "حالة الشاشة"

    ' مكتبة التقارير

    ' التقارير الجاهزة

    ' منتقي المعاملات المرن

#End Region

#Region "المخطط البياني"

    ''' <summary>
    ''' Series are cleared first so each call starts from an empty chart. Hints go into `notes` and
    ''' are shown in Finally, so an early Return still shows why nothing was drawn.
    ''' </summary>
    Private Sub RebuildChart()
        ResultChart.Series.Clear()
        Dim notes = New List(Of String)()

        Try
            If resultTable Is Nothing Then
                Return
            End If

            Dim categoryKey As String = TryCast(ChartCategoryBox.EditValue, String)
            ' Checked values that are not columns of the current result are dropped and the
            ' checked order is kept, so selections left over from an earlier result cannot break
            ' the lookups below.
            Dim valueKeys = ChartValuesBox.Properties.Items.GetCheckedValues() _
                .Select(Function(value) CStr(value)) _
                .Where(Function(key) resultTable.Columns.Contains(key)) _
                .ToList()
            ' Index 2 is pie, index 1 is line, and any other index, including -1, falls back to
            ' bar.
            Dim pie As Boolean = ChartTypeBox.SelectedIndex = 2
            If String.IsNullOrEmpty(categoryKey) OrElse Not resultTable.Columns.Contains(categoryKey) OrElse valueKeys.Count = 0 Then
                notes.Add(If(ChartValuesBox.Properties.Items.Count = 0,
                    "لا توجد أعمدة رقمية تُرسم في هذه النتيجة.",
                    "اختر التصنيف وعمودًا رقميًا واحدًا على الأقل."))
                Return
            End If

            ' If 10 columns are checked, only the first 8 become series and a note says so.
            If valueKeys.Count > 8 Then
                valueKeys = valueKeys.Take(8).ToList()
                notes.Add("يُرسم أول ثمانية أعمدة فقط.")
            End If

            ' This runs after the cap of 8, so a pie chart keeps only the first checked column.
            If pie AndAlso valueKeys.Count > 1 Then
                valueKeys = valueKeys.Take(1).ToList()
                notes.Add("الرسم الدائري يعرض عمودًا واحدًا: «" & resultTable.Columns(valueKeys(0)).Caption & "».")
            End If

            If resultTable.Rows.Count > ChartRowCap Then
                notes.Add("يعرض الرسم أول 200 صف من النتيجة.")
            End If

            Dim view = If(pie,
                ViewType.Pie,
                If(ChartTypeBox.SelectedIndex = 1, ViewType.Line, ViewType.Bar))
            ' The rows are taken once and shared by every series, so all series cover the same
            ' first ChartRowCap rows.
            Dim rows = resultTable.AsEnumerable().Take(ChartRowCap).ToList()
            For Each valueKey In valueKeys
                Dim chartSeries = New Series(resultTable.Columns(valueKey).Caption, view) With {
                    .ArgumentScaleType = ScaleType.Qualitative
                }
                For Each row In rows
                    ' A null value skips the point instead of plotting zero. A null category still
                    ' plots under "—" through ArgumentText.
                    If Not IsDBNull(row(valueKey)) Then _
                        chartSeries.Points.Add(New SeriesPoint(ArgumentText(row(categoryKey)),
                            Convert.ToDouble(row(valueKey), CultureInfo.InvariantCulture)))
                Next
                If pie Then
                    ' VP is each point's share of the series total. The appended U+200F
                    ' right-to-left mark keeps the percent at the right end in Arabic text.
                    chartSeries.Label.TextPattern = "{A}: {VP:0%}" & ChrW(&H200F)
                    chartSeries.LegendTextPattern = "{A}"
                    chartSeries.LabelsVisibility = DevExpress.Utils.DefaultBoolean.True
                Else
                    chartSeries.Label.TextPattern = "{V:#,##0.##}"
                    ' Value labels show only for a single series with at most 12 points, so 13
                    ' rows or a second column hides them.
                    chartSeries.LabelsVisibility = If(valueKeys.Count = 1 AndAlso rows.Count <= 12,
                        DevExpress.Utils.DefaultBoolean.True,
                        DevExpress.Utils.DefaultBoolean.False)
                End If
                ResultChart.Series.Add(chartSeries)
            Next

            ' Only bar and line charts get an XYDiagram. A pie diagram makes TryCast return
            ' Nothing, so the axis setup is skipped. The X axis is reversed and the Y axis moved
            ' to the far side so the chart reads right to left.
            Dim rtlDiagram = TryCast(ResultChart.Diagram, XYDiagram)
            If rtlDiagram IsNot Nothing Then
                rtlDiagram.AxisX.Reverse = True
                rtlDiagram.AxisY.Alignment = AxisAlignment.Far
                rtlDiagram.AxisX.Label.ResolveOverlappingOptions.AllowRotate = True
                rtlDiagram.AxisX.Label.ResolveOverlappingOptions.AllowStagger = True
                rtlDiagram.AxisX.Label.ResolveOverlappingOptions.AllowHide = True
                rtlDiagram.AxisY.Label.TextPattern = "{V:#,##0.##}"
            End If
            ' The legend only adds information when there are several series or pie slices, so it
            ' stays hidden for a single bar or line series.
            ResultChart.Legend.Visibility = If(pie OrElse valueKeys.Count > 1,
                DevExpress.Utils.DefaultBoolean.True,
                DevExpress.Utils.DefaultBoolean.False)
        Finally
            ChartNoteLabel.Text = String.Join(" ", notes)
            ChartNoteLabel.Visible = notes.Count > 0
        End Try
    End Sub

    ''' <summary>
    ''' Builds the category text. Dates use yyyy-MM-dd, and decimals drop trailing zeros up to three
    ''' places, so 12.5000 becomes "12.5". Other values use the current culture, and null or blank
    ''' values become "—".
    ''' </summary>
    Private Shared Function ArgumentText(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return "—"
        End If
        If TypeOf value Is DateTime Then
            Return CDate(value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If
        If TypeOf value Is Decimal Then
            Return CDec(value).ToString("0.###", CultureInfo.InvariantCulture)
        End If
        Dim shownText = Convert.ToString(value, CultureInfo.CurrentCulture)
        Return If(String.IsNullOrWhiteSpace(shownText), "—", shownText)
    End Function

#End Region

#Region "المكتبة"

    Private Function FindSource(kind As String, key As String) As JObject
        ' Matches on both `source_kind` and `dataset_id`, returns the first hit, or Nothing when
        ' no source matches.
        Return sources.FirstOrDefault(Function(item) CStr(item("source_kind")) = kind AndAlso CStr(item("dataset_id")) = key)
    End Function

    ''' <summary>
    ''' Item1, "kind:key", is the value the source filter compares with `librarySources`, and Item2
    ''' is the shown title. Reports whose source is not in `sources` all fall under "other".
    ''' </summary>
    Private Function LibrarySource(entry As JObject) As Tuple(Of String, String)
        Dim kind = entry.Value(Of String)("source_kind")
        Dim key = entry.Value(Of String)("source_key")
        Dim source = FindSource(kind, key)
        If source IsNot Nothing Then
            Return Tuple.Create(kind & ":" & key, CStr(source("title")))
        End If
        Return Tuple.Create("other", "مصدر آخر")
    End Function

    Friend Sub BindLibraryRows()
        ' Stops re-entry while the filter controls are being filled, and stops work during the
        ' form's loading phase.
        If libraryBinding OrElse loading Then Return
        ' An out-of-range or -1 index is treated as "all".
        Dim selectedSource = If(LibrarySourceBox.SelectedIndex >= 0 AndAlso LibrarySourceBox.SelectedIndex < librarySources.Count,
            librarySources(LibrarySourceBox.SelectedIndex), "all")
        Dim searchText = LibrarySearchBox.Text.Trim()
        ' A new table is built on every call and replaces the grid's data source, so no earlier
        ' rows remain.
        libraryRows = New DataTable("library")
        libraryRows.Columns.Add("report_id", GetType(Long))
        libraryRows.Columns.Add("title", GetType(String))
        libraryRows.Columns.Add("revision", GetType(Integer))
        libraryRows.Columns.Add("source", GetType(String))
        libraryRows.Columns.Add("scope", GetType(String))
        libraryRows.Columns.Add("favourite", GetType(Boolean))
        For Each item In reports
            Dim title = If(CStr(item("title")), "")
            Dim source = LibrarySource(item)
            Dim favourite As Boolean = item.Value(Of Boolean?)("is_favourite").GetValueOrDefault()
            ' An empty search matches every title. Otherwise the title must contain the text,
            ' ignoring case under the current culture.
            If searchText <> "" AndAlso title.IndexOf(searchText, StringComparison.CurrentCultureIgnoreCase) < 0 Then Continue For
            If selectedSource <> "all" AndAlso selectedSource <> source.Item1 Then Continue For
            If LibraryFavouritesOnly.Checked AndAlso Not favourite Then Continue For
            Dim scope = If(CStr(item("scope")), "")
            ' `scope` "me" and "shared" get their own labels and every other value counts as
            ' company-wide. A missing `revision` shows as 0.
            libraryRows.Rows.Add(item.Value(Of Long)("report_id"), title,
                item.Value(Of Integer?)("revision").GetValueOrDefault(), source.Item2,
                If(scope = "me", "تقاريري", If(scope = "shared", "مشاركة معي", "للشركة")), favourite)
        Next
        LibraryGrid.DataSource = libraryRows
        RefreshLibraryButtons()
    End Sub

    ''' <summary>
    ''' Maps the focused grid row back to the full report object by `report_id`. It returns Nothing
    ''' when no row is focused or the report is no longer in `reports`.
    ''' </summary>
    Friend Function SelectedLibraryReport() As JObject
        Dim focusedRow = LibraryView.GetFocusedDataRow()
        If focusedRow Is Nothing Then
            Return Nothing
        End If
        Dim selectedId = Convert.ToInt64(focusedRow("report_id"), CultureInfo.InvariantCulture)
        Return reports.FirstOrDefault(Function(item) item.Value(Of Long)("report_id") = selectedId)
    End Function

    Private Sub LibraryFiltersChanged(sender As Object, e As EventArgs) _
        Handles LibrarySearchBox.TextChanged, LibrarySourceBox.SelectedIndexChanged, LibraryFavouritesOnly.CheckedChanged
        BindLibraryRows()
    End Sub

    Private Sub LibrarySelectionChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles LibraryView.FocusedRowChanged
        RefreshLibraryButtons()
    End Sub

    ''' <summary>
    ''' Refresh only needs the form to be idle with a context. Open and Favourite also need a
    ''' selected library row. Share, Restore and the revision list depend on the loaded report
    ''' (`reportId` &gt; 0), not on the library selection, and Restore also needs a chosen revision.
    ''' </summary>
    Private Sub RefreshLibraryButtons()
        If loading OrElse LibraryView Is Nothing Then Return
        Dim report = SelectedLibraryReport()
        Dim free = Not busy AndAlso context IsNot Nothing
        LibraryRefreshButton.Enabled = free
        LibraryOpenButton.Enabled = free AndAlso report IsNot Nothing
        FavouriteButton.Enabled = free AndAlso report IsNot Nothing
        FavouriteButton.Text = If(report IsNot Nothing AndAlso report.Value(Of Boolean?)("is_favourite").GetValueOrDefault(),
            "إزالة المفضلة", "مفضلة")
        ShareButton.Enabled = free AndAlso reportId > 0
        RestoreButton.Enabled = free AndAlso reportId > 0 AndAlso RevisionsBox.SelectedItem IsNot Nothing
        RevisionsBox.Enabled = free AndAlso reportId > 0
    End Sub

    ''' <summary>
    ''' Expects a "report" object in the saved response. Without one, the identity and revision list
    ''' are left unchanged. A missing "revisions" array leaves the box empty, and otherwise the
    ''' first revision is preselected.
    ''' </summary>
    Private Sub ReadIdentity(saved As JObject)
        Dim current = TryCast(saved("report"), JObject)
        If current Is Nothing Then
            Return
        End If
        reportId = current.Value(Of Long)("report_id")
        revision = current.Value(Of Long)("revision")
        RevisionsBox.Properties.Items.Clear()
        For Each item As JToken In If(TryCast(saved("revisions"), JArray), New JArray())
            RevisionsBox.Properties.Items.Add(CStr(item("revision")))
        Next
        If RevisionsBox.Properties.Items.Count > 0 Then
            RevisionsBox.SelectedIndex = 0
        End If
        RefreshLibraryButtons()
    End Sub

#End Region

#Region "التقارير الجاهزة"

    ''' <summary>
    ''' The "index" column keeps each row's position in `sources`, so SelectedReadySource can find
    ''' the source again after the grid groups or sorts rows.
    ''' </summary>
    Private Sub BindReadyReports()
        readyRows = New DataTable("ready")
        readyRows.Columns.Add("index", GetType(Integer))
        readyRows.Columns.Add("group", GetType(String))
        readyRows.Columns.Add("title", GetType(String))
        readyRows.Columns.Add("note", GetType(String))
        For index = 0 To sources.Count - 1
            readyRows.Rows.Add(index, CStr(sources(index)("group")),
                CStr(sources(index)("title")), If(CStr(sources(index)("note")), ""))
        Next
        ReadyGrid.DataSource = readyRows
        ReadyView.ExpandAllGroups()
    End Sub

    Private Function SelectedReadySource() As JObject
        ' A negative handle means no row is focused or a group row is focused.
        If ReadyView.FocusedRowHandle < 0 Then
            Return Nothing
        End If
        Dim row = ReadyView.GetFocusedDataRow()
        If row Is Nothing Then
            Return Nothing
        End If
        Dim index = Convert.ToInt32(row("index"), CultureInfo.InvariantCulture)
        ' The bounds check returns Nothing if `sources` has shrunk since the grid was bound.
        Return If(index >= 0 AndAlso index < sources.Count, sources(index), Nothing)
    End Function

    ''' <summary>
    ''' Dimensions come before measures, and both arrays must be present for the casts. Catalog
    ''' sources keep up to 40 fields. Other sources keep up to 8 and leave out "currency_name",
    ''' falling back to the first 8 if that leaves none, as when "currency_name" is the only field.
    ''' </summary>
    Private Shared Function DefinitionFromSource(source As JObject) As JObject
        Dim kind As String = CStr(source("source_kind"))
        Dim columns As New JArray()
        Dim fields = DirectCast(source("dimensions"), JArray).Concat(DirectCast(source("measures"), JArray)) _
            .OfType(Of JObject)().ToList()
        Dim chosen As List(Of JObject)
        If kind = "catalog" Then
            chosen = fields.Take(40).ToList()
        Else
            Dim hasCurrencyName = fields.Any(Function(field) CStr(field("key")) = "currency_name")
            chosen = fields.Where(Function(field) Not hasCurrencyName OrElse CStr(field("key")) <> "currency_name").Take(8).ToList()
            If chosen.Count = 0 Then
                chosen = fields.Take(8).ToList()
            End If
        End If
        For Each field In chosen
            columns.Add(New JObject(New JProperty("key", CStr(field("key"))), New JProperty("caption", CStr(field("caption")))))
        Next
        ' Both kinds take the id from `dataset_id`, but catalog definitions store it under
        ' "report_key".
        Dim result As New JObject(
            New JProperty("kind", kind),
            New JProperty(If(kind = "catalog", "report_key", "dataset_id"), CStr(source("dataset_id"))),
            New JProperty("params", New JObject()))
        ' A year-to-date period is added only when the source declares a matching pair of date
        ' parameters.
        Dim period = DatePair(source)
        If period IsNot Nothing Then
            result("period") = New JObject(
            New JProperty("preset", "year_to_date"),
            New JProperty("from_key", period.Item1),
            New JProperty("to_key", period.Item2))
        End If
        Return New JObject(
            New JProperty("v", 1),
            New JProperty("title", CStr(source("title"))),
            New JProperty("source", result),
            New JProperty("columns", columns))
    End Function

    ''' <summary>
    ''' Looks only at params typed "date". The date_from/date_to pair wins over from/to, and a pair
    ''' counts only when both of its keys are present.
    ''' </summary>
    Private Shared Function DatePair(source As JObject) As Tuple(Of String, String)
        Dim keys = If(TryCast(source("params"), JArray), New JArray()).OfType(Of JObject)() _
            .Where(Function(item) CStr(item("type")) = "date").Select(Function(item) CStr(item("key"))).ToList()
        If keys.Contains("date_from") AndAlso keys.Contains("date_to") Then
            Return Tuple.Create("date_from", "date_to")
        End If
        If keys.Contains("from") AndAlso keys.Contains("to") Then
            Return Tuple.Create("from", "to")
        End If
        Return Nothing
    End Function

#End Region

#Region "معاملات واضحة ومرنة"

    ''' <summary>
    ''' ParamPickerEdit needs at least two buttons: index 0 picks by name and index 1 clears the
    ''' choice.
    ''' </summary>
    Private Sub InitializeParameters()
        parameterRows = New DataTable("parameters")
        parameterRows.Columns.Add("key", GetType(String))
        parameterRows.Columns.Add("caption", GetType(String))
        parameterRows.Columns.Add("value", GetType(String))
        parameterRows.Columns.Add("kind", GetType(String))
        parameterRows.Columns.Add("required", GetType(Boolean))
        parameterRows.Columns.Add("original", GetType(String))
        ParamsGrid.DataSource = parameterRows
        ParamPickerEdit.Buttons(0).ToolTip = "اختيار بالاسم"
        ParamPickerEdit.Buttons(1).ToolTip = "إزالة الاختيار"
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive match against a fixed list of key names.
    ''' </summary>
    Private Shared Function NamedParameter(key As String) As Boolean
        Return {"account_id", "tree_id", "customer_id", "supplier_id", "account", "currency_id", "curr_id",
            "currency", "branch_id", "branch", "tree_cost_id", "cost_center_id", "cost_id", "project_id",
            "period_id", "issue_id"}.Contains(key)
    End Function

    ''' <summary>
    ''' Several keys share one label, for example account_id, tree_id and account. Unknown keys use
    ''' the caption, or the key itself when the caption is blank.
    ''' </summary>
    Private Shared Function ParameterLabel(key As String, fallback As String) As String
        Select Case key
            Case "account_id", "tree_id", "account" : Return "الحساب"
            Case "customer_id" : Return "العميل"
            Case "supplier_id" : Return "المورد"
            Case "currency_id", "curr_id", "currency" : Return "عملة العرض"
            Case "branch_id", "branch" : Return "الفرع"
            Case "tree_cost_id", "cost_center_id", "cost_id" : Return "مركز التكلفة"
            Case "project_id" : Return "المشروع"
            Case "period_id" : Return "الفترة المالية"
            Case "issue_id" : Return "الإصدار المالي"
            Case Else : Return If(String.IsNullOrWhiteSpace(fallback), key, fallback)
        End Select
    End Function

    ''' <summary>
    ''' The rows are cleared but the table object is kept, so ParamsGrid stays bound to it. The
    ''' period keys are reset together with the parameter source.
    ''' </summary>
    Private Sub HideParameters()
        parameterSource = Nothing
        periodFromKey = ""
        periodToKey = ""
        If parameterRows IsNot Nothing Then
            parameterRows.Rows.Clear()
        End If
        ParametersGroup.Visible = False
        parametersShown = False
    End Sub

#End Region

End Class
