' Turns a raw result DataTable and an optional JSON column layout into a typed presentation table,
' then binds that table to the result grid, the pivot grid and the chart option editors.
' BuildPresentationTable picks the columns and their kinds, and ColumnKind demotes a number or
' date column to text when any value fails to convert. The grid, pivot and chart binders all use
' IsMeasureColumn, so Decimal columns with measure-like names become footer totals, summed pivot
' data fields and chart values. The shared fields resultTable and totalsJson must be set before
' these binders run; ShowEmptyResult clears both and rebinds every view empty. Grid footer totals
' come from totalsJson through EngineTotal and the custom summary event, and the chartBinding flag
' stops chart rebuilds while BindChart fills its editors.
Imports System.Drawing
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraEditors

Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Collects (key, caption, declared type) tuples in the JSON order. A declared column is kept
    ''' only if its key is non-empty and exists in output, and the first entry for a key wins. A
    ''' blank caption falls back to the key, and a missing type falls back to "text".
    ''' </summary>
    Private Shared Function BuildPresentationTable(output As DataTable, columns As JArray) As DataTable
        Dim table As New DataTable("studio_result")
        Dim layout As New List(Of Tuple(Of String, String, String))()
        If columns IsNot Nothing Then
            For Each column As JObject In columns.OfType(Of JObject)()
                Dim key As String = If(CType(column("key"), String), "")
                If key <> "" AndAlso output.Columns.Contains(key) AndAlso Not layout.Any(Function(entry) entry.Item1 = key) Then
                    layout.Add(Tuple.Create(key, If(String.IsNullOrWhiteSpace(CType(column("caption"), String)), key, CType(column("caption"), String)), If(CType(column("type"), String), "text")))
                End If
            Next
        End If

        ' Runs when columns is Nothing, empty, or names no usable key: every source column is
        ' shown in source order, with its kind inferred from its CLR type.
        If layout.Count = 0 Then
            For Each sourceColumn As DataColumn In output.Columns
                layout.Add(Tuple.Create(sourceColumn.ColumnName,
                    If(String.IsNullOrWhiteSpace(sourceColumn.Caption), sourceColumn.ColumnName, sourceColumn.Caption),
                    If(IsNumericType(sourceColumn.DataType), "number", If(sourceColumn.DataType Is GetType(DateTime), "date", "text"))))
            Next
        End If

        Dim kinds As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For Each entry As Tuple(Of String, String, String) In layout
            ' The kind that ColumnKind settles on picks the target type: number becomes Decimal,
            ' date becomes DateTime, and anything else becomes String.
            Dim kind As String = ColumnKind(output, entry.Item1, entry.Item3)
            kinds(entry.Item1) = kind
            table.Columns.Add(entry.Item1, If(kind = "number", GetType(Decimal), If(kind = "date", GetType(DateTime), GetType(String)))).Caption = entry.Item2
        Next

        For Each sourceRow As DataRow In output.Rows
            Dim row As DataRow = table.NewRow()
            For Each column As DataColumn In table.Columns
                Dim value As Object = sourceRow(column.ColumnName)
                ' Null and DBNull leave the cell as DBNull. ColumnKind has already checked each
                ' non-null value with the same converter, so the number and date conversions below
                ' succeed for this column.
                If value Is Nothing OrElse IsDBNull(value) Then Continue For
                Select Case kinds(column.ColumnName)
                    Case "number"
                        Dim number As Decimal
                        If TryDecimal(value, number) Then row(column) = number
                    Case "date"
                        Dim moment As DateTime
                        If TryDate(value, moment) Then row(column) = moment
                    Case Else
                        ' Text cells are written with the invariant culture, so 1.5 stays "1.5"
                        ' under any UI culture. DateTime values become "yyyy-MM-dd", which drops
                        ' any time part.
                        row(column) = If(TypeOf value Is DateTime, CDate(value).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), Convert.ToString(value, CultureInfo.InvariantCulture))
                End Select
            Next
            table.Rows.Add(row)
        Next
        Return table
    End Function

    ''' <summary>
    ''' A declared "number" or "date" is taken as the candidate; any other declared value falls back
    ''' to the CLR type. So a column declared "text" but typed Int32 still becomes "number". Every
    ''' non-null value is then tested: a number column holding "12", "3.5", "n/a" fails on "n/a" and
    ''' returns "text". A column of only nulls keeps its candidate kind.
    ''' </summary>
    Private Shared Function ColumnKind(output As DataTable, key As String, declared As String) As String
        Dim column As DataColumn = output.Columns(key)
        Dim kind As String = If(declared = "number" OrElse declared = "date", declared,
            If(IsNumericType(column.DataType), "number", If(column.DataType Is GetType(DateTime), "date", "text")))
        If kind = "text" Then Return "text"
        For Each row As DataRow In output.Rows
            Dim value As Object = row(column)
            If value Is Nothing OrElse IsDBNull(value) Then Continue For
            Dim number As Decimal
            If kind = "number" AndAlso Not TryDecimal(value, number) Then Return "text"
            Dim moment As DateTime
            If kind = "date" AndAlso Not TryDate(value, moment) Then Return "text"
        Next
        Return kind
    End Function

    Private Shared Function IsNumericType(type As Type) As Boolean
        Dim code As TypeCode = Type.GetTypeCode(type)
        ' In the TypeCode enum, SByte through Decimal are the eleven integer and floating types.
        ' Boolean and Char sit below SByte and DateTime sits above Decimal, so all three are
        ' excluded.
        Return code >= TypeCode.SByte AndAlso code <= TypeCode.Decimal
    End Function

    Private Shared Function TryDecimal(value As Object, ByRef number As Decimal) As Boolean
        ' Boolean is rejected because Convert.ToDecimal would turn True into 1.
        If TypeOf value Is Boolean OrElse TypeOf value Is DateTime Then Return False
        If TypeOf value Is String Then
            ' Float style allows a sign, a decimal point and an exponent but no group separators,
            ' so "1.5e3" gives 1500 while "1,500" fails.
            Return Decimal.TryParse(CStr(value), NumberStyles.Float, CultureInfo.InvariantCulture, number)
        End If
        Try
            number = Convert.ToDecimal(value, CultureInfo.InvariantCulture)
            Return True
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            Return False
        End Try
    End Function

    Private Shared Function TryDate(value As Object, ByRef moment As DateTime) As Boolean
        If TypeOf value Is DateTime Then
            moment = CDate(value)
            Return True
        End If
        ' Only these two exact string layouts count as dates. A string with fractional seconds or
        ' a zone suffix fails, which makes ColumnKind demote the whole column to text.
        Return TypeOf value Is String AndAlso DateTime.TryParseExact(CStr(value), {"yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, moment)
    End Function

    ''' <summary>
    ''' The first pattern is case-insensitive and matches a whole name or a suffix after an
    ''' underscore, such as "customer_id" or "YEAR". The second is case-sensitive and catches
    ''' camel-case suffixes such as "orderId" or "invoiceNo". "Paid" passes both and counts as a
    ''' measure.
    ''' </summary>
    Friend Shared Function IsMeasureName(name As String) As Boolean
        If String.IsNullOrEmpty(name) Then Return False
        If Regex.IsMatch(name, "(^|_)(id|no|num|number|year|code|level)$", RegexOptions.IgnoreCase) Then Return False
        Return Not Regex.IsMatch(name, "[a-z](ID|Id|No|Num|Number|Code)$")
    End Function

    Private Shared Function IsMeasureColumn(column As DataColumn) As Boolean
        ' Only Decimal columns qualify, which are the columns BuildPresentationTable typed as
        ' number.
        Return column IsNot Nothing AndAlso column.DataType Is GetType(Decimal) AndAlso IsMeasureName(column.ColumnName)
    End Function

    ''' <summary>
    ''' Clears the data source and columns before rebinding, so PopulateColumns builds fresh columns
    ''' that match the current resultTable schema and carry no summaries from an earlier result.
    ''' Expects resultTable to be set.
    ''' </summary>
    Private Sub BindResultGrid(showTotals As Boolean)
        ResultGrid.BeginUpdate()
        Try
            ResultGrid.DataSource = Nothing
            ResultView.Columns.Clear()
            ResultGrid.DataSource = resultTable
            ResultView.PopulateColumns()

            Dim hasTotals As Boolean = False
            For Each gridColumn As DevExpress.XtraGrid.Columns.GridColumn In ResultView.Columns
                Dim source = resultTable.Columns(gridColumn.FieldName)
                gridColumn.Caption = source.Caption
                gridColumn.MinWidth = 90
                If source.DataType Is GetType(Decimal) Then
                    gridColumn.DisplayFormat.FormatType = FormatType.Numeric
                    ' Measures get group separators; other decimals such as years or codes do not,
                    ' so 2024 shows as "2024" rather than "2,024".
                    gridColumn.DisplayFormat.FormatString = If(IsMeasureColumn(source), "#,##0.###", "0.###")
                ElseIf source.DataType Is GetType(DateTime) Then
                    gridColumn.DisplayFormat.FormatType = FormatType.DateTime
                    gridColumn.DisplayFormat.FormatString = "yyyy-MM-dd"
                End If

                ' Engine totals win over the grid computing anything client-side.
                Dim total As Decimal
                ' A Custom summary item is added only where EngineTotal finds a numeric total, so
                ' a key that is missing or not numeric gets no footer cell. ResultTotals supplies
                ' the value, and this holds for any column type.
                If showTotals AndAlso EngineTotal(gridColumn.FieldName, total) Then
                    gridColumn.Summary.Add(New GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Custom, gridColumn.FieldName, "{0:#,##0.###}"))
                    hasTotals = True
                End If
            Next
            SilaGridAlignment.CenterAllColumns(ResultView)
            ResultView.OptionsView.ShowFooter = hasTotals
            ' Up to eight columns share the width. Wider results scroll horizontally and are
            ' best-fitted on at most ChartRowCap rows, which limits the measuring cost.
            ResultView.OptionsView.ColumnAutoWidth = ResultView.Columns.Count <= 8
            If Not ResultView.OptionsView.ColumnAutoWidth Then
                ResultView.BestFitMaxRowCount = ChartRowCap
                ResultView.BestFitColumns()
            End If
        Finally
            ResultGrid.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' A missing key, a JSON null, or an object or array token (for which TryCast gives Nothing)
    ''' all return False. String values such as "1200.5" still parse through TryDecimal.
    ''' </summary>
    Private Function EngineTotal(key As String, ByRef total As Decimal) As Boolean
        Dim value As JValue = TryCast(If(totalsJson Is Nothing, Nothing, totalsJson(key)), JValue)
        If value Is Nothing OrElse value.Type = JTokenType.Null OrElse value.Value Is Nothing Then Return False
        Return TryDecimal(value.Value, total)
    End Function

    Private Sub ResultTotals(sender As Object, e As DevExpress.Data.CustomSummaryEventArgs) Handles ResultView.CustomSummaryCalculate
        ' Only the Finalize stage sets a value, and the Start and Calculate stages are ignored, so
        ' the grid never adds up rows itself.
        If e.SummaryProcess <> DevExpress.Data.CustomSummaryProcess.Finalize Then Return
        Dim item = TryCast(e.Item, GridColumnSummaryItem)
        Dim total As Decimal
        If item IsNot Nothing AndAlso EngineTotal(item.FieldName, total) Then e.TotalValue = total
    End Sub

    Private Sub SetBadge(text As String)
        BadgeLabel.Text = If(text, "")
        BadgeLabel.Visible = Not String.IsNullOrEmpty(text)
        If String.IsNullOrEmpty(text) Then Return
        Try
            ' The official badge gets the success colour, the free badge gets the warning colour,
            ' and any other text gets the primary colour. Each is blended 22% from the window
            ' colour toward that accent. The empty Catch leaves the text shown if theming fails.
            Dim accent As Color = If(text = BadgeOfficial, VelratoWorkspaceThemeHelper.SuccessColor,
                If(text = BadgeFree, VelratoWorkspaceThemeHelper.WarningColor, VelratoWorkspaceThemeHelper.PrimaryColor))
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(BadgeLabel,
                VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, accent, 0.22F))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Whitespace-only text counts as absent. The header grows from 36 to 62 pixels to fit the
    ''' extra label.
    ''' </summary>
    Friend Sub SetReconciliation(text As String)
        Dim visible As Boolean = Not String.IsNullOrWhiteSpace(text)
        ReconciliationLabel.Text = If(visible, text.Trim(), "")
        ReconciliationLabel.Visible = visible
        ResultHeader.Height = If(visible, 62, 36)
    End Sub

    ''' <summary>
    ''' The fields are cleared first because BindPivot and BindChart read resultTable; with it
    ''' Nothing they leave an empty pivot and empty chart choices.
    ''' </summary>
    Private Sub ShowEmptyResult()
        resultTable = Nothing
        totalsJson = Nothing
        ResultGrid.DataSource = Nothing
        ResultView.Columns.Clear()
        ResultGrid.Visible = False
        EmptyHintLabel.Visible = True
        ResultTitleLabel.Text = "النتيجة"
        SetBadge("")
        SetReconciliation(Nothing)
        BindPivot()
        BindChart(Nothing)
        ExplainBox.Text = ""
        BindQuery(Nothing)
        HideParameters()
        DeliveryGroup.Visible = False
    End Sub

    ''' <summary>
    ''' Reads definition.source.sql. The query tab is shown only when that text is non-empty and
    ''' freeQueryAvailable is set, and nothing changes when the visibility already matches.
    ''' </summary>
    Private Sub BindQuery(definition As JObject)
        Dim source = TryCast(If(definition Is Nothing, Nothing, definition("source")), JObject)
        Dim text As String = If(If(source Is Nothing, Nothing, CType(source("sql"), String)), "").Trim()
        QueryBox.Text = text
        Dim available As Boolean = text <> "" AndAlso freeQueryAvailable
        If QueryPage.PageVisible = available Then Return
        ' Moves the selection off the query tab before hiding it, so the selection never rests on
        ' a hidden page.
        If Not available AndAlso Tabs.SelectedTabPage Is QueryPage Then Tabs.SelectedTabPage = ResultPage
        Tabs.BeginUpdate()
        Try
            QueryPage.PageVisible = available
        Finally
            Tabs.EndUpdate()
        End Try
    End Sub

    Private Sub QueryCopyClicked(sender As Object, e As EventArgs) Handles QueryCopyButton.Click
        If QueryBox.Text = "" Then Return
        Try
            Clipboard.SetText(QueryBox.Text)
            Status("نُسخ نص الاستعلام.")
        Catch ex As Exception
            ' Clipboard.SetText can throw when another process holds the clipboard; the failure is
            ' reported in the status line rather than raised.
            Status("لم يُنسخ النص. أعد المحاولة.")
        End Try
    End Sub

    Private Sub QuerySaveClicked(sender As Object, e As EventArgs) Handles QuerySaveButton.Click
        If QueryBox.Text = "" Then Return
        Try
            Using dialog As New XtraSaveFileDialog()
                dialog.Filter = "ملف استعلام (*.sql)|*.sql|ملف نصي (*.txt)|*.txt"
                dialog.FileName = "VelratoStudioQuery.sql"
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                ' UTF8Encoding(True) writes a byte-order mark, so editors read the non-ASCII text
                ' as UTF-8.
                IO.File.WriteAllText(dialog.FileName, QueryBox.Text, New System.Text.UTF8Encoding(True))
                Status("حُفظ نص الاستعلام في الملف.")
            End Using
        Catch ex As Exception
            Status("لم يُحفظ الملف. اختر مكانًا آخر ثم أعد المحاولة.")
        End Try
    End Sub

    ''' <summary>
    ''' Every field starts in the filter area, and ApplyPivotAutoLayout then places it. The
    ''' "PivotField_" prefix gives each field a distinct control name. The early Return still passes
    ''' through Finally, so EndUpdate always runs.
    ''' </summary>
    Private Sub BindPivot()
        VelratoStudioPivotLocalizer.Install()
        ResultPivot.BeginUpdate()
        Try
            ResultPivot.DataSource = Nothing
            ResultPivot.Fields.Clear()
            If resultTable Is Nothing Then Return

            For Each sourceColumn As DataColumn In resultTable.Columns
                Dim field As New PivotGridField(sourceColumn.ColumnName, PivotArea.FilterArea)
                field.Name = "PivotField_" & sourceColumn.ColumnName
                field.Caption = sourceColumn.Caption
                field.Appearance.Header.TextOptions.HAlignment = HorzAlignment.Center
                field.Appearance.Header.Options.UseTextOptions = True
                field.Appearance.Value.TextOptions.HAlignment = HorzAlignment.Center
                field.Appearance.Value.Options.UseTextOptions = True
                field.Appearance.Cell.TextOptions.HAlignment = HorzAlignment.Center
                field.Appearance.Cell.Options.UseTextOptions = True
                If sourceColumn.DataType Is GetType(DateTime) Then
                    field.ValueFormat.FormatType = FormatType.DateTime
                    field.ValueFormat.FormatString = "yyyy-MM-dd"
                End If
                ResultPivot.Fields.Add(field)
            Next

            ResultPivot.DataSource = resultTable
            ApplyPivotAutoLayout()
        Finally
            ResultPivot.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Measure columns go to the data area, summed and kept in column order. The first non-measure
    ''' column becomes the only row field, and the rest become filters. For region (text), year,
    ''' sales and cost, region is the row field, year is a filter because IsMeasureName rejects its
    ''' name, and sales and cost are data fields 0 and 1.
    ''' </summary>
    Private Sub ApplyPivotAutoLayout()
        If resultTable Is Nothing Then Return
        Dim rowAssigned As Boolean = False
        Dim dataIndex As Integer = 0
        Dim filterIndex As Integer = 0
        For Each field As PivotGridField In ResultPivot.Fields
            Dim sourceColumn = resultTable.Columns(field.FieldName)
            field.Visible = True
            If IsMeasureColumn(sourceColumn) Then
                field.Area = PivotArea.DataArea
                field.AreaIndex = dataIndex
                dataIndex += 1
                field.SummaryType = DevExpress.Data.PivotGrid.PivotSummaryType.Sum
                field.CellFormat.FormatType = FormatType.Numeric
                field.CellFormat.FormatString = "#,##0.###"
                field.Width = 140
            ElseIf Not rowAssigned Then
                field.Area = PivotArea.RowArea
                field.AreaIndex = 0
                field.Width = 220
                rowAssigned = True
            Else
                field.Area = PivotArea.FilterArea
                field.AreaIndex = filterIndex
                filterIndex += 1
                field.Width = 140
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reapplies the automatic layout and drops any field moves the user made.
    ''' </summary>
    Private Sub PivotResetClicked(sender As Object, e As EventArgs) Handles PivotResetButton.Click
        If resultTable Is Nothing Then
            Status("لا توجد نتيجة بعد.")
            Return
        End If
        ResultPivot.BeginUpdate()
        Try
            ApplyPivotAutoLayout()
        Finally
            ResultPivot.EndUpdate()
        End Try
        Status("رجع الجدول المحوري إلى ترتيبه التلقائي.")
    End Sub

    ''' <summary>
    ''' Measure columns fill the values checklist and all other columns fill the category lookup.
    ''' The chart JSON supplies type, category_key and value_keys, and each falls back when missing
    ''' or invalid.
    ''' </summary>
    Private Sub BindChart(chart As JObject)
        chartBinding = True
        Try
            Dim categories As New DataTable("chart_categories")
            categories.Columns.Add("key", GetType(String))
            categories.Columns.Add("caption", GetType(String))
            ChartValuesBox.Properties.Items.Clear()
            Dim measures As New List(Of String)()
            If resultTable IsNot Nothing Then
                For Each sourceColumn As DataColumn In resultTable.Columns
                    If IsMeasureColumn(sourceColumn) Then
                        measures.Add(sourceColumn.ColumnName)
                        ChartValuesBox.Properties.Items.Add(sourceColumn.ColumnName, sourceColumn.Caption, CheckState.Unchecked, True)
                    Else
                        categories.Rows.Add(sourceColumn.ColumnName, sourceColumn.Caption)
                    End If
                Next
            End If
            ChartCategoryBox.Properties.DataSource = categories

            Dim chartType As String = "bar"
            Dim categoryKey As String = Nothing
            Dim valueKeys As New List(Of String)()
            If chart IsNot Nothing Then
                chartType = If(CType(chart("type"), String), "bar")
                categoryKey = CType(chart("category_key"), String)
                valueKeys.AddRange(If(TryCast(chart("value_keys"), JArray), New JArray()).Where(Function(item) item.Type = JTokenType.String).Select(Function(item) CType(item, String)))
            End If
            ' An unknown or missing category key falls back to the first non-measure column, or to
            ' Nothing when every column is a measure.
            If categoryKey Is Nothing OrElse Not categories.AsEnumerable().Any(Function(row) CStr(row("key")) = categoryKey) Then
                categoryKey = If(categories.Rows.Count = 0, Nothing, CStr(categories.Rows(0)("key")))
            End If
            ' Value keys are limited to existing measures, with duplicates removed, and capped at
            ' eight. With measures sales and cost, ["cost","bogus","cost"] gives ["cost"], and an
            ' empty list falls back to ["sales"].
            valueKeys = valueKeys.Where(Function(key) measures.Contains(key)).Distinct().Take(8).ToList()
            If valueKeys.Count = 0 AndAlso measures.Count > 0 Then valueKeys.Add(measures(0))

            ' An unknown chart type gives IndexOf -1, which Math.Max turns into the first entry.
            ChartTypeBox.SelectedIndex = Math.Max(0, Array.IndexOf(ChartTypes, chartType))
            ChartCategoryBox.EditValue = categoryKey
            For Each item As DevExpress.XtraEditors.Controls.CheckedListBoxItem In ChartValuesBox.Properties.Items
                item.CheckState = If(valueKeys.Contains(CStr(item.Value)), CheckState.Checked, CheckState.Unchecked)
            Next
            ChartValuesBox.RefreshEditValue()
        Finally
            ' The flag is cleared before the single RebuildChart call, so the editor changes above
            ' raise no rebuilds of their own.
            chartBinding = False
        End Try
        RebuildChart()
    End Sub

    ''' <summary>
    ''' Rebuilds are skipped while the form is loading or while BindChart is setting the editors.
    ''' </summary>
    Private Sub ChartOptionChanged(sender As Object, e As EventArgs) Handles ChartTypeBox.SelectedIndexChanged, ChartCategoryBox.EditValueChanged, ChartValuesBox.EditValueChanged
        If Not loading AndAlso Not chartBinding Then RebuildChart()
    End Sub

End Class
