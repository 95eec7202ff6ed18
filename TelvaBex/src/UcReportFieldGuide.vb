' Shows the report fields supplied by SilaReportFieldCatalog as a tree grouped by section,
' filtered by a search box and a technical-fields check box. LoadReport replaces the entry list
' and calls RebuildTree, which redraws the tree, updates the status line and refreshes the details
' text and button states. The focused field node drives the details memo and which commands are
' enabled. Commands either raise InsertRequested, BindRequested or CloseRequested for the host, or
' copy the field to the clipboard or print the visible fields through a hidden grid. The shared
' _updating flag makes the change handlers ignore the events that the code's own rebuilds trigger.
Imports System.Globalization
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

''' <summary>
''' دليل حقول الطباعة. يعمل ضمن لوحة المصمم أو في نافذة مستقلة. يقرأ
''' الحقول المعروضة من <c>SilaReportFieldCatalog</c>، ويطبع عبر
''' <c>SilaGridPrint</c> و<c>VelratoReportFrameInfo</c>.
''' </summary>
Public Class UcReportFieldGuide

    ''' <summary>نمط عمل الدليل.</summary>
    Public Enum GuideMode
        ''' <summary>ضمن لوحة المصمم: إدراج وربط.</summary>
        DesignerPanel = 0
        ''' <summary>نافذة مستقلة: نسخ وطباعة وإغلاق.</summary>
        Standalone = 1
    End Enum

    ''' <summary>
    ''' Starts in designer mode; changing it through Mode reapplies control visibility and button
    ''' state but does not rebuild the tree, since the mode does not affect filtering.
    ''' </summary>
    Private _mode As GuideMode = GuideMode.DesignerPanel
    ''' <summary>
    ''' LoadReport trims this and never leaves it Nothing; an empty value means no known report, and
    ''' the status line then asks the user to pick one.
    ''' </summary>
    Private _reportId As String = ""
    ''' <summary>
    ''' Starts as an empty list so that VisibleEntries and the print-button check work before any
    ''' LoadReport; LoadReport replaces the whole list.
    ''' </summary>
    Private _entries As IList(Of SilaReportFieldEntry) = New List(Of SilaReportFieldEntry)()
    ''' <summary>
    ''' Appended after the visible-field count in the status line that RebuildTree builds.
    ''' </summary>
    Private _dataStatus As String = ""
    ''' <summary>
    ''' Set while FillReportPicker or RebuildTree change controls, so the search, check box, picker
    ''' and focus handlers return early instead of reloading or refreshing once per node.
    ''' </summary>
    Private _updating As Boolean

    ' ===================================================================
    '  الأحداث
    ' ===================================================================

    ''' <summary>يُطلق عندما يُطلب إدراج الحقل المحدد عنصر نص جديد.</summary>
    Public Event InsertRequested(ByVal entry As SilaReportFieldEntry)
    ''' <summary>يُطلق عندما يُطلب ربط عنصر النص المحدد بالحقل.</summary>
    Public Event BindRequested(ByVal entry As SilaReportFieldEntry)
    ''' <summary>يُطلق عندما يطلب المستخدم إغلاق الدليل.</summary>
    Public Event CloseRequested()

    ' ===================================================================
    '  الخصائص
    ' ===================================================================

    ''' <summary>نمط العمل. افتراضيًا ضمن لوحة المصمم.</summary>
    Public Property Mode As GuideMode
        Get
            Return _mode
        End Get
        Set(ByVal value As GuideMode)
            _mode = value
            ' Visibility is applied first, then command state, so the enabled flags match the
            ' buttons this mode shows.
            ApplyMode()
            UpdateCommandState()
        End Set
    End Property

    ''' <summary>معرّف التقرير المعروضة حقوله.</summary>
    Public ReadOnly Property ReportId As String
        Get
            Return _reportId
        End Get
    End Property

    ''' <summary>الحقل المحدد في الشجرة، أو Nothing.</summary>
    Public ReadOnly Property SelectedEntry As SilaReportFieldEntry
        Get
            ' Section header nodes carry no Tag, so TryCast yields Nothing for them just as for an
            ' empty focus.
            Dim node As DevExpress.XtraTreeList.Nodes.TreeListNode =
                    FieldTree.FocusedNode
            If node Is Nothing Then Return Nothing
            Return TryCast(node.Tag, SilaReportFieldEntry)
        End Get
    End Property

    ''' <summary>عدد الحقول الظاهرة بعد البحث والمرشح.</summary>
    Public ReadOnly Property VisibleEntryCount As Integer
        Get
            ' Recomputed on every read from the current search text and check box; nothing is
            ' cached.
            Return VisibleEntries().Count
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent because it touches the designer controls; with no
        ' entries yet, UpdateCommandState disables insert, bind, copy and print.
        ApplyMode()
        UpdateCommandState()
    End Sub

    ' ===================================================================
    '  العرض
    ' ===================================================================

    ' في المصمم يُخفى صف اختيار التقرير والوصف وزر الإغلاق ويظهر زرا
    ' الإدراج والربط، وفي النافذة المستقلة العكس.
    Private Sub ApplyMode()
        ' Designer mode hides the picker row, the description and Close and shows Insert and Bind;
        ' standalone mode does the reverse.
        Dim standalone As Boolean = (_mode = GuideMode.Standalone)
        ReportRow.Visible = standalone
        DescriptionLabel.Visible = standalone
        BtnInsert.Visible = Not standalone
        BtnBind.Visible = Not standalone
        BtnClose.Visible = standalone
    End Sub

    ''' <summary>
    ''' يحمّل تقريرًا إلى الدليل. <paramref name="extraColumns"/> أعمدة
    ''' إضافية يعامَل كل منها كحقل عادي. <paramref name="dataStatus"/> نص
    ''' يصف حالة البيانات فيُعرض في شريط الحالة.
    ''' </summary>
    Public Sub LoadReport(ByVal reportId As String,
                          ByVal extraColumns As IEnumerable(Of String),
                          ByVal dataStatus As String)
        ' A Nothing id becomes "" and surrounding spaces are removed before the id is used with
        ' FindReport.
        _reportId = If(reportId, "").Trim()
        _dataStatus = If(dataStatus, "")
        ' With no extra columns only the catalog's entries are used; otherwise the catalog merges
        ' the extras in, and they show up as IsExtra entries in the details.
        If extraColumns Is Nothing Then
            _entries = SilaReportFieldCatalog.EntriesFor(_reportId)
        Else
            _entries = SilaReportFieldCatalog.WithExtraColumns(_reportId,
                                                               extraColumns)
        End If
        ' The current search text and check box stay as they were, so the new report's fields are
        ' filtered by them straight away.
        RebuildTree()
    End Sub

    ''' <summary>
    ''' يملأ منسدلة اختيار التقرير بكل التقارير المعروفة، ويختار
    ''' <paramref name="selectedReportId"/> إن وُجد.
    ''' </summary>
    Public Sub FillReportPicker(ByVal selectedReportId As String)
        ' Keeps Items.Clear and the SelectedIndex assignment from running
        ' ReportPicker_SelectedIndexChanged, so filling the picker never loads a report by itself;
        ' callers still call LoadReport.
        _updating = True
        Try
            ReportPicker.Properties.Items.Clear()
            ' PickedReportId maps SelectedIndex back by position into Reports(), so the items are
            ' added in that list's order.
            For Each report As SilaReportInfo In SilaReportFieldCatalog.Reports()
                ReportPicker.Properties.Items.Add(report.Caption)
            Next
            Dim list As IList(Of SilaReportInfo) = SilaReportFieldCatalog.Reports()
            ' If no id matches, or selectedReportId is Nothing, the index stays 0 and the first
            ' report is selected; if several ids match, the last one wins.
            Dim index As Integer = 0
            For i As Integer = 0 To list.Count - 1
                If String.Equals(list(i).Id, selectedReportId,
                                 StringComparison.OrdinalIgnoreCase) Then
                    index = i
                End If
            Next
            ' An empty catalog sets -1, which clears the selection.
            ReportPicker.SelectedIndex = If(list.Count > 0, index, -1)
        Finally
            _updating = False
        End Try
    End Sub

    ''' <summary>معرّف التقرير المختار في المنسدلة.</summary>
    Public ReadOnly Property PickedReportId As String
        Get
            Dim list As IList(Of SilaReportInfo) = SilaReportFieldCatalog.Reports()
            Dim index As Integer = ReportPicker.SelectedIndex
            ' Covers -1 (nothing selected) and any index past the list, returning "" so the picker
            ' handler skips loading.
            If index < 0 OrElse index >= list.Count Then Return ""
            Return list(index).Id
        End Get
    End Property

    ''' <summary>يعرض نصًا في شريط الحالة.</summary>
    Public Sub SetStatus(ByVal text As String)
        StatusLabel.Text = If(text, "")
    End Sub

    ' ===================================================================
    '  الشجرة
    ' ===================================================================

    ' الحقول المعروضة بعد تطبيق المرشحات.
    Private Function VisibleEntries() As List(Of SilaReportFieldEntry)
        ' How the text is matched is left to SilaReportFieldCatalog.Matches; a Nothing text is
        ' passed as "".
        Dim filterText As String = If(SearchBox.Text, "")
        Dim technical As Boolean = ShowTechnicalCheck.Checked
        Return _entries.Where(
            Function(entry As SilaReportFieldEntry)
                ' An entry is kept only if it passes both tests: technical entries need the check
                ' box, and every entry must match the search text.
                Return (technical OrElse Not entry.IsTechnical) AndAlso
                       SilaReportFieldCatalog.Matches(entry, filterText)
            End Function).ToList()
    End Function

    ' يبني الشجرة من المرشحات الحالية.
    Private Sub RebuildTree()
        Dim visible As List(Of SilaReportFieldEntry) = VisibleEntries()
        ' Whitespace-only text counts as not searching, which only decides between expanding and
        ' collapsing below.
        Dim searching As Boolean = Not String.IsNullOrWhiteSpace(SearchBox.Text)

        ' A Nothing parent makes each section header a top-level node.
        Dim rootNode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing

        _updating = True
        ' Node changes are batched between BeginUnboundLoad and EndUnboundLoad; the Finally makes
        ' sure the load ends and _updating is reset even if adding a node throws.
        FieldTree.BeginUnboundLoad()
        Try
            FieldTree.ClearNodes()
            ' GroupBy keeps sections in the order their first entry appears and keeps entry order
            ' inside each section; a section with 3 visible entries titled Customer gets the
            ' header "Customer (3)".
            For Each group As IGrouping(Of String, SilaReportFieldEntry) In
                    visible.GroupBy(Function(entry As SilaReportFieldEntry)
                                        Return entry.SectionId
                                    End Function)
                Dim first As SilaReportFieldEntry = group.First()
                ' Header rows fill only the first column and get no Tag, which is how
                ' SelectedEntry, the details and the search focus tell them apart from fields.
                Dim header As DevExpress.XtraTreeList.Nodes.TreeListNode =
                    FieldTree.AppendNode(New Object() {
                        first.SectionCaption & " (" &
                            group.Count().ToString(CultureInfo.CurrentCulture) & ")",
                        "", ""}, rootNode)
                For Each entry As SilaReportFieldEntry In group
                    Dim node As DevExpress.XtraTreeList.Nodes.TreeListNode =
                        FieldTree.AppendNode(
                            New Object() {entry.Caption, ShownName(entry),
                                          entry.Example}, header)
                    node.Tag = entry
                Next
            Next
        Finally
            FieldTree.EndUnboundLoad()
            _updating = False
        End Try

        ' While searching, every section is expanded and the first node GetNodeList returns that
        ' holds an entry is focused, so its details show at once; otherwise only the headers stay
        ' visible.
        If searching Then
            FieldTree.ExpandAll()
            Dim firstEntryNode As DevExpress.XtraTreeList.Nodes.TreeListNode =
                FieldTree.GetNodeList().
                          FirstOrDefault(
                              Function(node As DevExpress.XtraTreeList.Nodes.TreeListNode)
                                  Return TypeOf node.Tag Is
                                      SilaReportFieldEntry
                              End Function)
            If firstEntryNode IsNot Nothing Then
                ' _updating is already False here, so this focus change runs the
                ' FocusedNodeChanged handler too.
                FieldTree.FocusedNode = firstEntryNode
            End If
        Else
            FieldTree.CollapseAll()
        End If

        ' Called again here for cases where focus did not change, such as after a collapse or when
        ' the cleared tree has no focused field.
        ShowDetails()
        UpdateCommandState()

        ' An unknown or empty report id gives an empty caption, which switches the status to the
        ' prompt.
        Dim reportCaption As String =
            If(SilaReportFieldCatalog.FindReport(_reportId) Is Nothing,
               "",
               SilaReportFieldCatalog.FindReport(_reportId).Caption)
        ' With caption Invoice, 12 visible fields and an empty data status, Trim leaves "Invoice:
        ' 12 حقلًا ظاهرًا."; with no caption only the prompt remains. The count is after
        ' filtering, not the report's total.
        SetStatus(
            (If(reportCaption = "", "",
                reportCaption & ": " &
                visible.Count.ToString(CultureInfo.CurrentCulture) &
                " حقلًا ظاهرًا. " & _dataStatus)).Trim() _
            & If(reportCaption = "", "اختر تقريرًا لتظهر حقوله.", ""))
    End Sub

    Private Shared Function ShownName(ByVal entry As SilaReportFieldEntry) As String
        ' VB's = treats a Nothing string as equal to "", so a Nothing Expression also falls back
        ' to Name; the tree column and the printed Expression column both use this.
        Return If(entry.Expression = "", entry.Name, entry.Expression)
    End Function

    Private Sub ShowDetails()
        ' Lines are added in a fixed order: kind and section, expression, hint, example, then the
        ' sensitive, unfilled and extra warnings, each only when it applies.
        Dim entry As SilaReportFieldEntry = SelectedEntry
        If entry Is Nothing Then
            DetailMemo.Text = "اختر حقلًا من القائمة لتظهر تفاصيله."
            Return
        End If
        Dim builder As New StringBuilder()
        builder.AppendLine("النوع: " & entry.KindCaption & " — القسم: " &
                           entry.SectionCaption)
        If entry.Expression <> "" Then
            builder.AppendLine("يُكتب في التعبير: " & entry.Expression)
        End If
        If entry.Hint <> "" Then builder.AppendLine(entry.Hint)
        If entry.Example <> "" Then builder.AppendLine("مثال: " & entry.Example)
        If entry.IsSensitive Then
            builder.AppendLine("تنبيه: معلومة داخلية، لا تضعها في مستند يُسلَّم للعميل.")
        End If
        If Not entry.IsFilled Then
            builder.AppendLine("تنبيه: البرنامج لا يملأ هذا الحقل في هذا التقرير، فسيطبع فارغًا.")
        End If
        If entry.IsExtra Then
            builder.AppendLine("حقل لم يُسمَّ بالعربي بعد؛ يظهر باسمه البرمجي.")
        End If
        ' TrimEnd drops the line break left by the last AppendLine.
        DetailMemo.Text = builder.ToString().TrimEnd()
    End Sub

    ' ===================================================================
    '  الأوامر
    ' ===================================================================

    Private Sub UpdateCommandState()
        Dim entry As SilaReportFieldEntry = SelectedEntry
        ' Insert and Bind share one rule: the entry must be insertable and have an expression.
        ' Copy needs an expression or a name, matching the fallback in CopyExpression.
        Dim canInsert As Boolean = (entry IsNot Nothing AndAlso
                                    entry.IsInsertable AndAlso
                                    entry.Expression <> "")
        BtnInsert.Enabled = canInsert
        BtnBind.Enabled = canInsert
        BtnCopy.Enabled = (entry IsNot Nothing AndAlso
                           (entry.Expression <> "" OrElse entry.Name <> ""))
        ' Depends on the whole loaded list, not on the visible entries, so Print can be enabled
        ' while filters hide everything; PrintGuide then reports that there is nothing to print.
        BtnPrint.Enabled = _entries.Count > 0
    End Sub

    Private Sub SearchBox_EditValueChanged(sender As Object, e As EventArgs) _
            Handles SearchBox.EditValueChanged
        If _updating Then Return
        RebuildTree()
    End Sub

    Private Sub ShowTechnicalCheck_CheckedChanged(sender As Object, e As EventArgs) _
            Handles ShowTechnicalCheck.CheckedChanged
        If _updating Then Return
        RebuildTree()
    End Sub

    Private Sub ReportPicker_SelectedIndexChanged(sender As Object, e As EventArgs) _
            Handles ReportPicker.SelectedIndexChanged
        ' Loads without extra columns or a data status, so any that an earlier LoadReport supplied
        ' are dropped; an empty picked id is ignored.
        If _updating Then Return
        Dim reportId As String = PickedReportId
        If reportId <> "" Then LoadReport(reportId, Nothing, "")
    End Sub

    Private Sub FieldTree_FocusedNodeChanged(sender As Object,
                                             e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) _
            Handles FieldTree.FocusedNodeChanged
        ' Focus changes caused by clearing and refilling the tree are ignored here; RebuildTree
        ' refreshes the details once at its end.
        If _updating Then Return
        ShowDetails()
        UpdateCommandState()
    End Sub

    Private Sub FieldTree_DoubleClick(sender As Object, e As EventArgs) _
            Handles FieldTree.DoubleClick
        Dim entry As SilaReportFieldEntry = SelectedEntry
        If entry Is Nothing Then Return
        ' In standalone mode, or when the entry cannot be inserted, a double-click falls back to
        ' copying; BtnInsert.Enabled carries the canInsert result even while the button is hidden.
        If _mode = GuideMode.DesignerPanel AndAlso BtnInsert.Enabled Then
            RaiseEvent InsertRequested(entry)
        Else
            CopyExpression()
        End If
    End Sub

    Private Sub BtnInsert_Click(sender As Object, e As EventArgs) Handles BtnInsert.Click
        Dim entry As SilaReportFieldEntry = SelectedEntry
        If entry Is Nothing Then Return
        ' Does not recheck insertability; it relies on UpdateCommandState having disabled the
        ' button.
        RaiseEvent InsertRequested(entry)
    End Sub

    Private Sub BtnBind_Click(sender As Object, e As EventArgs) Handles BtnBind.Click
        Dim entry As SilaReportFieldEntry = SelectedEntry
        If entry Is Nothing Then Return
        RaiseEvent BindRequested(entry)
    End Sub

    Private Sub BtnCopy_Click(sender As Object, e As EventArgs) Handles BtnCopy.Click
        CopyExpression()
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        RaiseEvent CloseRequested()
    End Sub

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        PrintGuide()
    End Sub

    ' ===================================================================
    '  النسخ
    ' ===================================================================

    ' ينسخ تعبير الحقل المحدد إلى الحافظة. يكرر المحاولة لأن الحافظة قد
    ' تكون مشغولة.
    Private Sub CopyExpression()
        Dim entry As SilaReportFieldEntry = SelectedEntry
        If entry Is Nothing Then Return
        Dim text As String = If(entry.Expression <> "", entry.Expression, entry.Name)
        ' ExternalException is what the clipboard throws when it cannot be opened; after five
        ' failed attempts with a 60 ms pause after each, up to about 300 ms on the UI thread, the
        ' status reports the failure. Other exceptions are not caught.
        For attempt As Integer = 1 To 5
            Try
                ' True keeps the copied text on the clipboard after the application exits.
                Clipboard.SetDataObject(text, True)
                SetStatus("نُسخ «" & text &
                          "» إلى الحافظة. الصقه في محرر التعبيرات أو في خاصية النص المربوط.")
                Return
            Catch ex As System.Runtime.InteropServices.ExternalException
                Threading.Thread.Sleep(60)
            End Try
        Next
        SetStatus("تعذر النسخ لأن الحافظة مشغولة. أعد المحاولة.")
    End Sub

    ' ===================================================================
    '  الطباعة
    ' ===================================================================

    ' يبني جدول الطباعة من الحقول الظاهرة مع وصفها العربي.
    Friend Function BuildPrintTable() As DataTable
        ' Every column is a string, and Rows.Add below fills them by position in this order.
        Dim table As New DataTable("Guide")
        For Each column As String In {"Report", "Section", "Caption",
                                      "Expression", "Kind", "Example", "Hint"}
            table.Columns.Add(column, GetType(String))
        Next
        Dim reportInfo As SilaReportInfo = SilaReportFieldCatalog.FindReport(_reportId)
        ' Unlike the status line, an unknown report prints its raw id instead of an empty caption.
        Dim reportCaption As String = If(reportInfo Is Nothing, _reportId,
                                         reportInfo.Caption)
        For Each entry As SilaReportFieldEntry In VisibleEntries()
            Dim hint As String = entry.Hint
            ' The notes are appended to the hint and Trim removes the leading space when the hint
            ' is empty, so an unfilled, sensitive entry with no hint gets both notes and no
            ' leading space.
            If Not entry.IsFilled Then
                hint = (hint & " لا يملؤه البرنامج في هذا التقرير.").Trim()
            End If
            If entry.IsSensitive Then
                hint = (hint & " معلومة داخلية.").Trim()
            End If
            table.Rows.Add(reportCaption, entry.SectionCaption, entry.Caption,
                           ShownName(entry), entry.KindCaption, entry.Example, hint)
        Next
        Return table
    End Function

    ' يربط جدول الطباعة بشبكة الطباعة دون عرضها. يرجع False إن لم يكن
    ' هناك حقل ظاهر للطباعة.
    Friend Function PreparePrintGrid() As Boolean
        Dim table As DataTable = BuildPrintTable()
        ' With no rows the grid keeps its previous DataSource and the caller is told not to print.
        If table.Rows.Count = 0 Then Return False
        PrintGrid.DataSource = table
        ' Expands any grouped rows so that the printed output includes every row.
        PrintView.ExpandAllGroups()
        Return True
    End Function

    ' يملأ الشبكة بالجدول الظاهر ويعرض معاينة طباعتها.
    Private Sub PrintGuide()
        Try
            ' Any exception from building the table, the frame or the preview is shown in the
            ' status bar instead of being raised.
            If Not PreparePrintGrid() Then
                SetStatus("لا توجد حقول ظاهرة لطباعتها.")
                Return
            End If
            Dim reportInfo As SilaReportInfo =
                SilaReportFieldCatalog.FindReport(_reportId)
            Dim frame As New VelratoReportFrameInfo()
            frame.Title = "دليل حقول الطباعة"
            ' Convert.ToString turns a Nothing caption into "".
            frame.PrintedBy = Convert.ToString(TelvaBexModule.UserCaption)
            frame.PrintedAt = Now
            ' The frame always records the report; a search line is added only for non-blank
            ' search text, and the technical line only when the check box is ticked.
            frame.FilterLines.Add("التقرير: " & If(reportInfo Is Nothing,
                                                  _reportId, reportInfo.Caption))
            If Not String.IsNullOrWhiteSpace(SearchBox.Text) Then
                frame.FilterLines.Add("البحث: " & SearchBox.Text.Trim())
            End If
            If ShowTechnicalCheck.Checked Then
                frame.FilterLines.Add("الحقول التقنية: ظاهرة")
            End If
            SilaGridPrint.ShowPreview(PrintGrid, frame)
        Catch ex As Exception
            SetStatus("تعذرت الطباعة: " & ex.Message)
        End Try
    End Sub

    ' ===================================================================
    '  تنسيق الواجهة
    ' ===================================================================

    Private Shared Sub ConfigureGroup(ByVal group As GroupControl,
                                      ByVal name As String, ByVal caption As String)
        ' Sets the group's name and caption, a 2-pixel padding and a bold 9.5-point Segoe UI
        ' caption font.
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureCaption(ByVal label As LabelControl,
                                        ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        ' Fills its cell, grows only in height for longer text, and aligns the text to the far
        ' side, vertically centred.
        label.Dock = DockStyle.Fill
        label.AutoSizeMode = LabelAutoSizeMode.Vertical
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureTreeColumn(ByVal column As DevExpress.XtraTreeList.Columns.TreeListColumn,
                                           ByVal name As String, ByVal caption As String,
                                           ByVal visibleIndex As Integer, ByVal width As Integer,
                                           ByVal minWidth As Integer, ByVal centered As Boolean)
        column.Name = name
        column.Caption = caption
        ' FieldName is given the same value as Name.
        column.FieldName = name
        column.Visible = True
        column.VisibleIndex = visibleIndex
        column.Width = width
        column.MinWidth = minWidth
        ' Cells are read-only and columns cannot be sorted, so the tree keeps the section and
        ' entry order that RebuildTree built.
        column.OptionsColumn.AllowEdit = False
        column.OptionsColumn.AllowSort = False
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        ' Headers are always centred; cell text is centred horizontally only when requested,
        ' otherwise it keeps its default alignment.
        If centered Then
            column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        End If
    End Sub

    Private Shared Sub CenterGrid(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView)
        ' Centres the view-level header, row and group-row text, then every column already in
        ' view.Columns; columns added afterwards are not changed.
        For Each appearance As AppearanceObject In {view.Appearance.HeaderPanel,
                                                    view.Appearance.Row,
                                                    view.Appearance.GroupRow}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = HorzAlignment.Center
            appearance.TextOptions.VAlignment = VertAlignment.Center
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            For Each appearance As AppearanceObject In {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = HorzAlignment.Center
                appearance.TextOptions.VAlignment = VertAlignment.Center
            Next
        Next
    End Sub

    Private Shared Sub ConfigureCommand(ByVal button As SimpleButton,
                                        ByVal name As String, ByVal caption As String,
                                        ByVal hint As String, ByVal iconKey As String,
                                        ByVal resources As ComponentModel.ComponentResourceManager,
                                        ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' The height is always 41 pixels; only the width varies per call.
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        ' The resource string is read as SVG markup and encoded as UTF-8 into a stream; a missing
        ' key makes GetString return Nothing, and GetBytes then throws.
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(
            New System.IO.MemoryStream(
                Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
    End Sub

End Class
