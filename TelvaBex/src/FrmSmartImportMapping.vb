' Lets the user map each column of a loaded source table to a field of an import profile, with a
' preview of the data. On load, the dropdown of target fields is built from the profile's visible
' columns, and a mapping table is bound to the grid. BindPlan then fills one mapping row per
' source column and rebuilds the preview from the current plan. It runs again whenever the
' first-row-header box produces a new plan through the Replan callback. The _binding flag makes
' event handlers ignore values set during that rebuild. OK accepts the grid only when no field is
' used twice and at least one column is mapped, then publishes the result through Mapping.
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmSmartImportMapping

    ''' <summary>
    ''' Number of data rows copied into the preview grid.
    ''' </summary>
    Private Const PreviewRows As Integer = 8
    ''' <summary>
    ''' Upper bound on distinct sample values kept per source column, for both the cycling button
    ''' and the tooltip.
    ''' </summary>
    Private Const SampleLimit As Integer = 50

    Private _plan As SilaImportLoadPlan
    Private ReadOnly _profile As SilaImportProfile
    ''' <summary>
    ''' _samples holds distinct cleaned values per source column index, and _sampleAt holds the
    ''' current cycling position per column.
    ''' </summary>
    Private ReadOnly _rows As New DataTable("Mapping"), _samples As New Dictionary(Of Integer, List(Of String)),
        _sampleAt As New Dictionary(Of Integer, Integer)
    Private _captions As Dictionary(Of String, String)          ' عنوان كل FieldName
    ''' <summary>
    ''' True while BindPlan runs, so the checkbox and cell-change handlers skip changes the code
    ''' makes itself.
    ''' </summary>
    Private _binding As Boolean

    Public Property Mapping As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Called with the wanted header state and returns a new plan, or Nothing to keep the current
    ''' one.
    ''' </summary>
    Public Property Replan As Func(Of Boolean, SilaImportLoadPlan)
    ''' <summary>
    ''' Optional selector of the plan's data row indexes; when it is Nothing, DefaultDataRows is
    ''' used.
    ''' </summary>
    Public Property DataRows As Func(Of SilaImportLoadPlan, List(Of Integer))

    Public ReadOnly Property Plan As SilaImportLoadPlan
        Get
            Return _plan
        End Get
    End Property

    Public ReadOnly Property RememberMapping As Boolean
        Get
            ' True only when the box is ticked and the current plan's detection found a header
            ' row.
            Return ChkRemember.Checked AndAlso _plan IsNot Nothing AndAlso _plan.Detection.HasHeader
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(plan As SilaImportLoadPlan, profile As SilaImportProfile)
        InitializeComponent()
        _plan = plan
        _profile = profile
    End Sub

    Private Sub FrmSmartImportMapping_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load

        ' A form built with the parameterless constructor has no plan or profile, so it stays
        ' empty.
        If _plan Is Nothing OrElse _profile Is Nothing Then Return

        ' ── مكونة «يقابل في سيلا» ──────────────────────────────────────────
        Dim targets As New DataTable("Targets")
        targets.Columns.Add("FieldName", GetType(String))
        targets.Columns.Add("Caption", GetType(String))
        ' The first choice has an empty FieldName, meaning ignore; BtnOk skips rows whose target
        ' is empty.
        targets.Rows.Add("", "— تجاهل —")
        ' Case-insensitive, so a detected target matches a profile field whatever its case; it
        ' also serves later to drop unknown targets and to look up preview captions.
        _captions = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each def As VelratoImportColumnDefinition In _profile.VisibleColumns()
            Dim group As String = If(def.OptionalGroup, "").Trim()
            ' The display text adds a star for required fields and the optional group after a
            ' dash, e.g. required "Qty" in group "Stock" shows as "Qty * — Stock".
            targets.Rows.Add(def.FieldName,
                def.Caption & If(def.Required, " *", "") &
                If(group <> "", " — " & group, ""))
            _captions(def.FieldName) = def.Caption
        Next

        RepTarget.DataSource = targets
        RepTarget.Columns.Clear()
        ' Only the Caption column is shown in the dropdown list.
        RepTarget.Columns.Add(New LookUpColumnInfo("Caption"))

        ' ── جدول الصفوف ────────────────────────────────────────────────────
        _rows.Columns.Add("SourceIndex", GetType(Integer))
        _rows.Columns.Add("SourceHeader", GetType(String))
        _rows.Columns.Add("Content", GetType(String))
        _rows.Columns.Add("Sample", GetType(String))
        _rows.Columns.Add("Target", GetType(String))
        GridControl1.DataSource = _rows

        ' Header toggling is enabled only if Replan was assigned before the form loaded.
        ChkFirstRowHeader.Enabled = (Replan IsNot Nothing)
        BindPlan()
    End Sub

    ''' <summary>ملء كل شيء من الخطة الحالية (تُستدعى مجددًا بعد تبديل وضع الترويسة).</summary>
    Private Sub BindPlan()
        _binding = True
        Try
            Dim d = _plan.Detection
            ' Setting Checked raises CheckedChanged; the handler returns because _binding is True,
            ' so no replan loops back here.
            ChkFirstRowHeader.Checked = d.HasHeader

            Dim dataRowIndexes = If(DataRows IsNot Nothing, DataRows.Invoke(_plan), DefaultDataRows())
            _samples.Clear() : _sampleAt.Clear() : _rows.Rows.Clear()

            For c As Integer = 0 To d.SourceColumnCount - 1
                ' Falls back to a numbered name when there is no header or the header cell is
                ' missing or blank, e.g. column index 2 becomes "العمود 3".
                Dim header As String = If(d.HasHeader AndAlso c < d.SourceHeaders.Length,
                                          SilaImportTextNormalizer.Clean(d.SourceHeaders(c)), "")
                If header = "" Then header = ColumnName(c)

                Dim values = ColumnValues(dataRowIndexes, c)
                ' Keeps the first 50 distinct values in row order, compared ordinally.
                _samples(c) = values.Distinct(StringComparer.Ordinal).Take(SampleLimit).ToList()
                _sampleAt(c) = 0

                Dim target As String = Nothing
                d.Map.TryGetValue(c, target)
                ' A detected target that is not a visible profile field is reset to ignore.
                If target IsNot Nothing AndAlso Not _captions.ContainsKey(target) Then target = ""

                _rows.Rows.Add(c, header, ContentText(values, dataRowIndexes.Count), SampleText(c),
                               If(target, ""))
            Next

            LblSkipped.Text = SkippedText(dataRowIndexes.Count)
            BindPreview(dataRowIndexes)
        Finally
            _binding = False
        End Try
    End Sub

    Private Function DefaultDataRows() As List(Of Integer)
        Dim rows As New List(Of Integer)
        ' Starts just after HeaderRowIndex and skips rows listed in SkipRows and blank rows.
        For i = _plan.Detection.HeaderRowIndex + 1 To _plan.Cells.Count - 1
            If _plan.SkipRows.Contains(i) Then Continue For
            If Not VelratoImportClipboardParser.IsBlankRow(_plan.Cells(i)) Then rows.Add(i)
        Next
        Return rows
    End Function

    Private Function ColumnValues(rowIndexes As List(Of Integer), column As Integer) As List(Of String)
        Dim values As New List(Of String)
        For Each r In rowIndexes
            Dim row = _plan.Cells(r)
            ' Rows shorter than the column index add nothing for that column.
            If column >= row.Length Then Continue For
            Dim v = SilaImportTextNormalizer.Clean(row(column))
            ' Empty cleaned cells are left out, so the content count is the number of filled
            ' cells.
            If v <> "" Then values.Add(v)
        Next
        Return values
    End Function

    Private Shared Function ColumnName(index As Integer) As String
        Return "العمود " & (index + 1).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>مخمّن بسيط لنوع المحتوى.</summary>
    Private Shared Function ContentText(values As List(Of String), total As Integer) As String
        If values.Count = 0 Then Return "فارغ"
        Dim nums = 0, dates = 0, yesNo = 0
        Dim d As Decimal
        Dim dt As Date
        Dim b As Boolean
        For Each v In values
            If VelratoImportValueParser.TryParseDecimal(v, d) Then
                nums += 1
            ElseIf VelratoImportValueParser.TryParseDate(v, "", dt) Then
                dates += 1
            ElseIf VelratoImportValueParser.TryParseYesNo(v, b) Then
                yesNo += 1
            End If
        Next
        Dim kind As String
        If nums = values.Count Then
            kind = "أرقام"
        ElseIf dates = values.Count Then
            kind = "تواريخ"
        ElseIf yesNo = values.Count Then
            kind = "نعم/لا"
        ElseIf nums + dates + yesNo = 0 Then
            kind = "نص"
        Else
            kind = "نص وأرقام"
        End If
        Return kind & " (" & values.Count.ToString(CultureInfo.InvariantCulture) &
            " من " & total.ToString(CultureInfo.InvariantCulture) & ")"
    End Function

    Private Function SampleText(column As Integer) As String
        Dim samples As List(Of String) = Nothing
        If Not _samples.TryGetValue(column, samples) OrElse samples.Count = 0 Then Return ""
        ' Mod makes the button wrap around: with 3 samples and a counter of 4, index 1 is shown.
        Dim index = _sampleAt(column) Mod samples.Count
        Return samples(index)
    End Function

    Private Function SkippedText(dataRowCount As Integer) As String
        Dim parts As New List(Of String) From {
            dataRowCount.ToString(CultureInfo.InvariantCulture) & " سطر بيانات"}
        If _plan.SkippedMergedRows > 0 Then
            parts.Add("تُخطّى " & _plan.SkippedMergedRows.ToString(CultureInfo.InvariantCulture) & " صف مدموج")
        End If
        If _plan.SkippedHeaderRows > 0 Then
            parts.Add("تُخطّى " & _plan.SkippedHeaderRows.ToString(CultureInfo.InvariantCulture) & " صف عناوين مكرر")
        End If
        Return String.Join("  •  ", parts.ToArray())
    End Function

    ' ═══ المعاينة ══════════════════════════════════════════════════════════

    Private Sub BindPreview(rowIndexes As List(Of Integer))
        Dim t As New DataTable("Preview")
        For c As Integer = 0 To _plan.Detection.SourceColumnCount - 1
            ' Preview columns are named C0, C1 and so on, which UpdatePreviewCaptions relies on to
            ' find them.
            t.Columns.Add("C" & c.ToString(CultureInfo.InvariantCulture), GetType(String))
        Next
        For Each r In rowIndexes.Take(PreviewRows)
            Dim values = _plan.Cells(r)
            Dim row = t.NewRow()
            For c As Integer = 0 To t.Columns.Count - 1
                ' Cells past the end of a short row are padded with empty text.
                row(c) = If(c < values.Length,
                            SilaImportTextNormalizer.Clean(values(c)), CObj(""))
            Next
            t.Rows.Add(row)
        Next

        ' The update batch covers clearing, rebinding and PopulateColumns, which creates one grid
        ' column per DataTable column.
        ViewPreview.BeginUpdate()
        Try
            ViewPreview.Columns.Clear()
            GridPreview.DataSource = t
            ViewPreview.PopulateColumns()
            For Each col As GridColumn In ViewPreview.Columns
                col.Width = 140
                col.MinWidth = 90
            Next
        Finally
            ViewPreview.EndUpdate()
        End Try

        ' Captions must be set after this point, because the columns were just recreated with
        ' default captions.
        UpdatePreviewCaptions()
    End Sub

    ''' <summary>عنوان كل عمود في المعاينة: ما في الملف ← ما يقابله في سيلا.</summary>
    Private Sub UpdatePreviewCaptions()
        For Each r As DataRow In _rows.Rows
            Dim sourceIndex = CInt(r("SourceIndex"))
            Dim col = ViewPreview.Columns.ColumnByFieldName(
                "C" & sourceIndex.ToString(CultureInfo.InvariantCulture))
            If col Is Nothing Then Continue For
            Dim target = Convert.ToString(r("Target"), CultureInfo.InvariantCulture)
            Dim capt As String = Nothing
            ' Two-line caption: the source header, then an arrow with the target caption, or the
            ' ignore marker when the row is unmapped.
            col.Caption = Convert.ToString(r("SourceHeader"), CultureInfo.InvariantCulture) & vbLf &
                If(target <> "" AndAlso _captions.TryGetValue(target, capt), "← " & capt, "(تجاهل)")
        Next
    End Sub

    ' ═══ التفاعل ══════════════════════════════════════════════════════════

    Private Sub ChkFirstRowHeader_CheckedChanged(sender As Object, e As EventArgs) _
        Handles ChkFirstRowHeader.CheckedChanged

        If _binding OrElse Replan Is Nothing OrElse _plan Is Nothing Then Return
        Dim newPlan = Replan.Invoke(ChkFirstRowHeader.Checked)
        If newPlan Is Nothing Then Return
        ' Rebinding rebuilds every mapping row from the new plan's detection map, so targets the
        ' user picked before the toggle are discarded and sample cycling restarts.
        _plan = newPlan
        BindPlan()
    End Sub

    Private Sub RepSample_ButtonClick(sender As Object, e As ButtonPressedEventArgs) _
        Handles RepSample.ButtonClick

        Dim r = GridView1.GetFocusedDataRow()
        If r Is Nothing Then Return
        Dim column = CInt(r("SourceIndex"))
        If Not _sampleAt.ContainsKey(column) Then Return
        ' Only the counter grows; SampleText wraps it into range.
        _sampleAt(column) += 1
        r("Sample") = SampleText(column)
        ' Closes the active button editor so the cell shows the new sample.
        GridView1.CloseEditor()
    End Sub

    Private Sub GridView1_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) _
        Handles GridView1.CellValueChanged

        ' Only changes in the target column affect the preview captions.
        If _binding OrElse e.Column IsNot colTarget Then Return
        UpdatePreviewCaptions()
    End Sub

    ''' <summary>تلميح منبثق يعرض أمثلة العمود.</summary>
    Private Sub ToolTipController1_GetActiveObjectInfo(sender As Object,
        e As ToolTipControllerGetActiveObjectInfoEventArgs) _
        Handles ToolTipController1.GetActiveObjectInfo

        If e.SelectedControl IsNot GridControl1 Then Return
        Dim hit = GridView1.CalcHitInfo(e.ControlMousePosition)
        ' The tooltip shows only over cells of the sample or content columns.
        If Not hit.InRowCell OrElse (hit.Column IsNot colSample AndAlso hit.Column IsNot colContent) Then
            Return
        End If
        Dim r = GridView1.GetDataRow(hit.RowHandle)
        If r Is Nothing Then Return
        Dim samples As List(Of String) = Nothing
        If Not _samples.TryGetValue(CInt(r("SourceIndex")), samples) OrElse samples.Count = 0 Then Return

        Dim text = "أمثلة من «" & Convert.ToString(r("SourceHeader"), CultureInfo.InvariantCulture) &
            "» (" & samples.Count.ToString(CultureInfo.InvariantCulture) & " قيمة مختلفة؛ زر السهم يعرض التالية):" &
            vbLf & String.Join(vbLf, samples.Take(8).ToArray())
        ' The object id combines row handle and field name, so moving to another cell yields a
        ' distinct tooltip.
        e.Info = New ToolTipControlInfo(hit.RowHandle.ToString(CultureInfo.InvariantCulture) & "|" & hit.Column.FieldName, text)
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        ' Commits a pending dropdown edit so the last choice is in _rows before it is read.
        GridView1.CloseEditor()
        GridView1.UpdateCurrentRow()

        ' إعادة بناء map ومنع الربط المزدوج (بيانات المستخدم مصدر الحقيقة) ────
        Dim seen As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim newMap As New Dictionary(Of Integer, String)
        For Each r As DataRow In _rows.Rows
            Dim target = Convert.ToString(r("Target"), CultureInfo.InvariantCulture)
            If target = "" Then Continue For
            Dim sourceHeader = Convert.ToString(r("SourceHeader"), CultureInfo.InvariantCulture)
            If seen.ContainsKey(target) Then
                XtraMessageBox.Show("لا يمكن ربط عمودين بنفس الحقل: «" & seen(target) &
                    "» و «" & sourceHeader & "».", "رسـالة", MessageBoxButtons.OK,
                    MessageBoxIcon.Warning)
                ' The first duplicate stops the loop, shows both headers and leaves the dialog
                ' open with Mapping unchanged.
                Return
            End If
            seen.Add(target, sourceHeader)
            ' The result is keyed by source column index; ignored columns have no entry.
            newMap(CInt(r("SourceIndex"))) = target
        Next

        If newMap.Count = 0 Then
            XtraMessageBox.Show("اربط عموداً واحداً على الأقل.", "رسـالة",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Mapping is replaced only on a successful OK; canceling leaves its previous value.
        Mapping = newMap
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub FrmSmartImportMapping_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles Me.KeyDown

        ' Only a bare Escape closes the dialog, and only when VelratoEscClose.ShouldClose allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso
           VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub

End Class
