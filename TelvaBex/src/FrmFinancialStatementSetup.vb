' Provides the financial statement setup form, with one tab each for financial periods,
' account-tree classification and period notes, all loaded from and saved through
' VelratoFinancialStatementsSchemaService. On load, the fixed choice lists are filled first, then
' periods, then accounts, and the Initial* properties choose the opening tab and the note to
' focus. Selecting a row or node copies its values into the editors inside a
' SaveStatus.BeginLoading scope, followed by SaveStatus.ReportLoaded. Each save or delete button
' sends the editor values to the service and shows any returned message as a warning; on success
' it reloads so that the saved record is focused again. The _loading flag mutes focus-change
' handlers during a rebind, and a nonzero InitialPeriodID decides which period the notes tab
' shows.
Imports System.IO

Public Class FrmFinancialStatementSetup
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Set to True only inside ReloadPeriods and ReloadAccounts, and reset in their Finally blocks.
    ''' While it is set, the tree and note-grid focus handlers return early, so a rebind does not
    ''' load one record per focus change; the reload code then calls the load method itself.
    ''' </summary>
    Private _loading As Boolean
    ''' <summary>
    ''' These three tables stay bound to the period grid, the account tree and the note grid until
    ''' the next reload replaces them.
    ''' </summary>
    Private _periods As DataTable
    Private _accounts As DataTable
    Private _notes As DataTable

    ''' <summary>
    ''' The caller may set this before showing the form. It is overwritten with the id of each
    ''' period that is loaded or saved. When nonzero, the notes tab uses it in preference to the
    ''' PeriodID editor.
    ''' </summary>
    Public Property InitialPeriodID As Long
    ''' <summary>
    ''' When nonzero, ReloadAccounts focuses this tree node on load, and the accounts tab opens
    ''' unless InitialNoteCode is also set.
    ''' </summary>
    Public Property InitialTreeID As Long
    ''' <summary>
    ''' Opens the notes tab on load and focuses the matching note. LoadFocusedPeriod passes it again
    ''' each time a period is loaded, so the same note code stays focused across periods.
    ''' </summary>
    Public Property InitialNoteCode As String

    ''' <summary>
    ''' Combo entry that pairs a stored code with its caption. A blank code shows the caption alone,
    ''' which is how the "no classification" first entries appear; otherwise the code follows the
    ''' caption, as in "caption [PPE]".
    ''' </summary>
    Private Class CodeItem
        Public Property Code As String
        Public Property Caption As String

        Public Overrides Function ToString() As String
            If String.IsNullOrWhiteSpace(Code) Then Return Caption
            Return Caption & " [" & Code & "]"
        End Function
    End Class

    ''' <summary>
    ''' Wraps an enum value so the combo shows a caption while SelectProfile and the save read the
    ''' typed Code back from SelectedItem.
    ''' </summary>
    Private Class ProfileItem
        Public Property Code As SilaFinancialReportingProfile
        Public Property Caption As String

        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class

    ''' <summary>
    ''' Same pattern as ProfileItem, for the period kind combo.
    ''' </summary>
    Private Class KindItem
        Public Property Code As SilaFinancialPeriodKind
        Public Property Caption As String

        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class

    ''' <summary>
    ''' Value is the display scale sent to SavePeriod. FillLists offers only 1 and 1000, and
    ''' SelectScale maps any other stored value to the first entry.
    ''' </summary>
    Private Class ScaleItem
        Public Property Value As Decimal
        Public Property Caption As String

        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Reads the string resource under key, encodes it as UTF-8 bytes and parses those bytes as an
    ''' SVG image from a memory stream.
    ''' </summary>
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Makes a grid view read-only with whole-row focus, shows the auto-filter row, hides the group
    ''' panel, and centers text in headers, rows, footers and group rows.
    ''' </summary>
    Private Sub ConfigureReadOnlyView(view As DevExpress.XtraGrid.Views.Grid.GridView)
        view.OptionsBehavior.Editable = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        view.OptionsView.ShowAutoFilterRow = True
        view.OptionsView.ShowGroupPanel = False
        view.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        view.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        view.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    Private Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, text As String, x As Integer, y As Integer)
        label.Location = New Point(x, y)
        label.Text = text
    End Sub

    ''' <summary>
    ''' Editors get a fixed height of 22, so callers choose only the position and width.
    ''' </summary>
    Private Sub ConfigureEditor(editor As DevExpress.XtraEditors.TextEdit, x As Integer, y As Integer, width As Integer)
        editor.Location = New Point(x, y)
        editor.Size = New Size(width, 22)
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
    End Sub

    ''' <summary>
    ''' Replaces the default buttons of both the date editor and its calendar time part with a
    ''' single dropdown button, and shows dates as yyyy-MM-dd.
    ''' </summary>
    Private Sub ConfigureDate(editor As DevExpress.XtraEditors.DateEdit, x As Integer, y As Integer)
        editor.Location = New Point(x, y)
        editor.Size = New Size(124, 22)
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.CalendarTimeProperties.Buttons.Clear()
        editor.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
    End Sub

    ''' <summary>
    ''' Gives the combo a dropdown button and a Clear button, and disables typing so that only
    ''' listed items can be chosen. For the mapping combos, a press on Clear is handled by
    ''' MappingCombo_ButtonClick.
    ''' </summary>
    Private Sub ConfigureCombo(editor As DevExpress.XtraEditors.ComboBoxEdit, x As Integer, y As Integer, width As Integer)
        editor.Location = New Point(x, y)
        editor.Size = New Size(width, 22)
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
    End Sub

    ''' <summary>
    ''' Docks the button to the right at 51x41 with a centered 28x28 SVG and a tooltip, and keeps it
    ''' out of the tab order.
    ''' </summary>
    Private Sub ConfigureButton(button As DevExpress.XtraEditors.SimpleButton, toolTip As String, image As DevExpress.Utils.Svg.SvgImage)
        button.Dock = DockStyle.Right
        button.Size = New Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.SvgImage = image
        button.ImageOptions.SvgImageSize = New Size(28, 28)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ToolTip = toolTip
        button.TabStop = False
    End Sub

    ''' <summary>
    ''' Names, sizes and shows a tree column at the given visible position, with its cell and header
    ''' text centered.
    ''' </summary>
    Private Sub ConfigureTreeColumn(column As DevExpress.XtraTreeList.Columns.TreeListColumn, caption As String, fieldName As String, width As Integer, visibleIndex As Integer)
        column.Caption = caption
        column.FieldName = fieldName
        column.Width = width
        column.Visible = True
        column.VisibleIndex = visibleIndex
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    ''' <summary>
    ''' Grid-column counterpart of ConfigureTreeColumn, with the same centering.
    ''' </summary>
    Private Sub ConfigureGridColumn(column As DevExpress.XtraGrid.Columns.GridColumn, caption As String, fieldName As String, width As Integer, visibleIndex As Integer)
        column.Caption = caption
        column.FieldName = fieldName
        column.Width = width
        column.Visible = True
        column.VisibleIndex = visibleIndex
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    ''' <summary>
    ''' The order matters. The lists are filled first because LoadFocusedPeriod selects kind,
    ''' profile and scale from them. Periods load before notes because ReloadNotes reads the
    ''' PeriodID text and the profile combo.
    ''' </summary>
    Private Sub FrmFinancialStatementSetup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FillLists()
        ReloadPeriods(InitialPeriodID)
        ReloadAccounts(InitialTreeID)

        ' A note code takes precedence over a tree id. The notes are loaded once already inside
        ' LoadFocusedPeriod, and this call focuses the requested code again.
        If Not String.IsNullOrWhiteSpace(InitialNoteCode) Then
            TabSetup.SelectedTabPage = PageNotes
            ReloadNotes(InitialNoteCode)
        ElseIf InitialTreeID <> 0 Then
            TabSetup.SelectedTabPage = PageAccounts
        Else
            ' With neither initial value set, notes are shown for the period focused by
            ' ReloadPeriods; ReloadNotes returns without change if no period id is known.
            ReloadNotes()
        End If
    End Sub

    ''' <summary>
    ''' Every list is cleared before it is filled, so calling this again does not duplicate entries.
    ''' </summary>
    Private Sub FillLists()
        PeriodKind.Properties.Items.Clear()
        PeriodKind.Properties.Items.AddRange(New Object() {
            New KindItem With {.Code = SilaFinancialPeriodKind.Annual, .Caption = "سنوية"},
            New KindItem With {.Code = SilaFinancialPeriodKind.Interim, .Caption = "مؤقتة"}
        })

        PeriodProfile.Properties.Items.Clear()
        ' Adds one entry per enum value, in the order GetValues returns them, with the caption
        ' supplied by the service.
        For Each item As SilaFinancialReportingProfile In [Enum].GetValues(GetType(SilaFinancialReportingProfile))
            PeriodProfile.Properties.Items.Add(New ProfileItem With {
                .Code = item,
                .Caption = VelratoFinancialStatementsSchemaService.ProfileCaption(item)
            })
        Next

        PeriodScale.Properties.Items.Clear()
        PeriodScale.Properties.Items.AddRange(New Object() {
            New ScaleItem With {.Value = 1D, .Caption = "بالوحدات"},
            New ScaleItem With {.Value = 1000D, .Caption = "بالآلاف"}
        })

        ' Every mapping list starts with an entry whose code is blank. SelectCode falls back to
        ' index 0 and the Clear button selects index 0, so that blank entry must stay first;
        ' choosing it saves "".
        FillCodeItems(MappingPosition, New Object(,) {
            {"", "بدون تصنيف مباشر"},
            {"CASH_EQUIVALENTS", "النقد وما في حكمه"},
            {"TRADE_RECEIVABLES", "الذمم المدينة التجارية"},
            {"INVENTORY", "المخزون"},
            {"OTHER_CURRENT_ASSET", "أصول متداولة أخرى"},
            {"PPE", "الممتلكات والآلات والمعدات"},
            {"INTANGIBLE_ASSET", "أصول غير ملموسة"},
            {"LONG_TERM_INVESTMENT", "استثمارات طويلة الأجل"},
            {"OTHER_NONCURRENT_ASSET", "أصول غير متداولة أخرى"},
            {"TRADE_PAYABLES", "الذمم الدائنة التجارية"},
            {"SHORT_TERM_BORROWING", "قروض قصيرة الأجل"},
            {"OTHER_CURRENT_LIABILITY", "التزامات متداولة أخرى"},
            {"LONG_TERM_BORROWING", "قروض طويلة الأجل"},
            {"OTHER_NONCURRENT_LIABILITY", "التزامات غير متداولة أخرى"},
            {"EQUITY_CAPITAL", "رأس المال"},
            {"EQUITY_RESERVES", "الاحتياطيات"},
            {"EQUITY_RETAINED", "الأرباح المرحلة"},
            {"EQUITY_PARTNERS", "حسابات الشركاء"},
            {"EQUITY_OTHER", "حقوق ملكية أخرى"}
        })

        FillCodeItems(MappingPerformance, New Object(,) {
            {"", "بدون تصنيف مباشر"},
            {"REVENUE", "الإيرادات"},
            {"COST_OF_SALES", "تكلفة المبيعات"},
            {"OTHER_OPERATING_INCOME", "إيرادات تشغيلية أخرى"},
            {"DISTRIBUTION_EXPENSE", "مصروفات البيع والتوزيع"},
            {"ADMIN_EXPENSE", "المصروفات الإدارية والعمومية"},
            {"OTHER_OPERATING_EXPENSE", "مصروفات تشغيلية أخرى"},
            {"INVESTING_INCOME", "إيرادات استثمارية"},
            {"INVESTING_EXPENSE", "مصروفات استثمارية"},
            {"FINANCE_INCOME", "إيرادات التمويل"},
            {"FINANCE_COST", "تكاليف التمويل"},
            {"INCOME_TAX", "ضريبة الدخل"},
            {"DISCONTINUED", "عمليات متوقفة"}
        })

        FillCodeItems(MappingOci, New Object(,) {
            {"", "بدون تصنيف مباشر"},
            {"OCI_REVALUATION", "فائض إعادة التقييم"},
            {"OCI_FX", "فروق ترجمة العملات"},
            {"OCI_OTHER", "دخل شامل آخر"}
        })

        FillCodeItems(MappingEquity, New Object(,) {
            {"", "بدون مكون مباشر"},
            {"CAPITAL", "رأس المال"},
            {"RESERVES", "الاحتياطيات"},
            {"RETAINED", "الأرباح المرحلة"},
            {"PARTNERS", "الشركاء"},
            {"OTHER", "مكونات أخرى"}
        })

        ' The note list holds a blank entry plus 01 to 99, padded by ToString("00"), so 7 becomes
        ' "07". A stored NoteCode of "7" or "100" matches no entry, and SelectCode shows the blank
        ' entry for it.
        MappingNote.Properties.Items.Clear()
        MappingNote.Properties.Items.Add(New CodeItem With {.Code = "", .Caption = "بدون إيضاح مباشر"})
        For i As Integer = 1 To 99
            MappingNote.Properties.Items.Add(New CodeItem With {.Code = i.ToString("00"), .Caption = "الإيضاح " & i.ToString("00")})
        Next
    End Sub

    ''' <summary>
    ''' Each row of the 2-D array is one item, with column 0 as the code and column 1 as the
    ''' caption. GetLength(0) gives the row count, and Convert.ToString turns Nothing into "".
    ''' </summary>
    Private Sub FillCodeItems(editor As DevExpress.XtraEditors.ComboBoxEdit, values As Object(,))
        editor.Properties.Items.Clear()
        For i As Integer = 0 To values.GetLength(0) - 1
            editor.Properties.Items.Add(New CodeItem With {
                .Code = Convert.ToString(values(i, 0)),
                .Caption = Convert.ToString(values(i, 1))
            })
        Next
    End Sub

    ''' <summary>
    ''' Focus rules: a nonzero id focuses the data row whose PeriodID matches it; if none matches,
    ''' nothing is loaded and the editors keep their previous values. An id of 0 focuses the first
    ''' row, and an empty table falls through to the NewPeriod defaults. Finally clears _loading
    ''' even on the early Return inside the loop or on an exception.
    ''' </summary>
    Private Sub ReloadPeriods(Optional selectedPeriodID As Long = 0)
        Try
            _loading = True
            _periods = VelratoFinancialStatementsSchemaService.LoadPeriods(Nothing)
            GridPeriods.DataSource = _periods
            ' The column setup works on whatever columns the view holds after binding, so it runs
            ' after the DataSource is set.
            ConfigurePeriodColumns()

            If selectedPeriodID <> 0 Then
                ' Walks the data row handles 0 to DataRowCount-1 in view order and compares each
                ' PeriodID as Int64.
                For i = 0 To ViewPeriods.DataRowCount - 1
                    If Convert.ToInt64(ViewPeriods.GetRowCellValue(i, "PeriodID")) = selectedPeriodID Then
                        ViewPeriods.FocusedRowHandle = i
                        LoadFocusedPeriod()
                        Return
                    End If
                Next
            ElseIf _periods.Rows.Count <> 0 Then
                ViewPeriods.FocusedRowHandle = 0
                LoadFocusedPeriod()
            Else
                NewPeriod()
            End If
        Finally
            _loading = False
        End Try
    End Sub

    ''' <summary>
    ''' Centers and locks every column, then captions the eight known fields. Every other field is
    ''' hidden and removed from the customization form; LoadFocusedPeriod still reads fields such as
    ''' PeriodID, PeriodKind, FrameworkCode and DisplayScale by name.
    ''' </summary>
    Private Sub ConfigurePeriodColumns()
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In ViewPeriods.Columns
            col.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            col.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            col.OptionsColumn.AllowEdit = False
        Next
        SetColumn("PeriodName", "الفترة", True)
        SetColumn("FromDate", "من تاريخ", True, "yyyy-MM-dd")
        SetColumn("ToDate", "إلى تاريخ", True, "yyyy-MM-dd")
        SetColumn("PeriodKindName", "النوع", True)
        SetColumn("FrameworkName", "المعيار", True)
        SetColumn("IsFirstOperatingPeriod", "أول فترة", True)
        SetColumn("IsImported", "مستوردة", True)
        SetColumn("TarheelCompleted", "تم الترحيل", True)

        For Each col As DevExpress.XtraGrid.Columns.GridColumn In ViewPeriods.Columns
            If Not {"PeriodName", "FromDate", "ToDate", "PeriodKindName", "FrameworkName", "IsFirstOperatingPeriod", "IsImported", "TarheelCompleted"}.Contains(col.FieldName) Then
                col.Visible = False
                col.OptionsColumn.ShowInCustomizationForm = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does nothing for a field the table lacks. A non-empty format always sets the DateTime format
    ''' type, so it is used only for the two date columns.
    ''' </summary>
    Private Sub SetColumn(fieldName As String, caption As String, visible As Boolean, Optional format As String = "")
        Dim col = ViewPeriods.Columns.ColumnByFieldName(fieldName)
        If col Is Nothing Then Return
        col.Caption = caption
        col.Visible = visible
        If format <> "" Then
            col.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            col.DisplayFormat.FormatString = format
        End If
    End Sub

    ''' <summary>
    ''' Returns when no data row is focused, which is a negative handle. Stored integers are cast to
    ''' the enums and selected. An unlisted kind or profile leaves the previous combo selection,
    ''' while an unlisted scale falls back to the first entry.
    ''' </summary>
    Private Sub LoadFocusedPeriod()
        If ViewPeriods.FocusedRowHandle < 0 Then Return

        Using SaveStatus.BeginLoading()
            PeriodID.Text = Convert.ToString(ViewPeriods.GetRowCellValue(ViewPeriods.FocusedRowHandle, "PeriodID"))
            PeriodName.Text = Convert.ToString(ViewPeriods.GetRowCellValue(ViewPeriods.FocusedRowHandle, "PeriodName"))
            PeriodFrom.EditValue = ViewPeriods.GetRowCellValue(ViewPeriods.FocusedRowHandle, "FromDate")
            PeriodTo.EditValue = ViewPeriods.GetRowCellValue(ViewPeriods.FocusedRowHandle, "ToDate")
            SelectKind(CType(Convert.ToInt32(ViewPeriods.GetRowCellValue(ViewPeriods.FocusedRowHandle, "PeriodKind")), SilaFinancialPeriodKind))
            SelectProfile(CType(Convert.ToInt32(ViewPeriods.GetRowCellValue(ViewPeriods.FocusedRowHandle, "FrameworkCode")), SilaFinancialReportingProfile))
            SelectScale(Convert.ToDecimal(ViewPeriods.GetRowCellValue(ViewPeriods.FocusedRowHandle, "DisplayScale")))
            FirstPeriod.Checked = Convert.ToBoolean(ViewPeriods.GetRowCellValue(ViewPeriods.FocusedRowHandle, "IsFirstOperatingPeriod"))
        End Using
        SaveStatus.ReportLoaded()

        ' ReloadNotes prefers InitialPeriodID, so updating it here is what moves the notes tab to
        ' the period just loaded.
        InitialPeriodID = Convert.ToInt64(TelvaBexModule.OBJ.ToDec(PeriodID.Text, Nothing))
        ReloadNotes(InitialNoteCode)
    End Sub

    ''' <summary>
    ''' Fills defaults for the current calendar year Y: a name ending in Y, dates Y-01-01 to
    ''' Y-12-31, kind Interim, scale 1, and the profile the service picks for the start date.
    ''' PeriodID "0" marks the record as unsaved, so saving sends 0. InitialPeriodID is left alone,
    ''' so the notes stay on the previous period.
    ''' </summary>
    Private Sub NewPeriod()
        Using SaveStatus.BeginLoading()
            PeriodID.Text = "0"
            PeriodName.Text = "السنة المالية " & Date.Today.Year.ToString()
            PeriodFrom.EditValue = New Date(Date.Today.Year, 1, 1)
            PeriodTo.EditValue = New Date(Date.Today.Year, 12, 31)
            SelectKind(SilaFinancialPeriodKind.Interim)
            SelectProfile(VelratoFinancialStatementsSchemaService.DefaultProfile(CDate(PeriodFrom.EditValue), False))
            SelectScale(1D)
            FirstPeriod.Checked = False
        End Using
        SaveStatus.ReportNew()
    End Sub

    Private Sub BtnNewPeriod_Click(sender As Object, e As EventArgs) Handles BtnNewPeriod.Click
        NewPeriod()
    End Sub

    ''' <summary>
    ''' The only checks made here are that the three combos have a selection and both dates are set.
    ''' Any other rule comes back from the service through result.Message.
    ''' </summary>
    Private Sub BtnSavePeriod_Click(sender As Object, e As EventArgs) Handles BtnSavePeriod.Click
        Dim kind = TryCast(PeriodKind.SelectedItem, KindItem)
        Dim profile = TryCast(PeriodProfile.SelectedItem, ProfileItem)
        Dim scale = TryCast(PeriodScale.SelectedItem, ScaleItem)

        If kind Is Nothing OrElse profile Is Nothing OrElse scale Is Nothing OrElse PeriodFrom.EditValue Is Nothing OrElse PeriodTo.EditValue Is Nothing Then
            DevExpress.XtraEditors.XtraMessageBox.Show("أكمل بيانات الفترة المالية.", "الفترات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The handle from BeginOperation is passed to ReportSaved once the save succeeds.
        Dim handle = SaveStatus.BeginOperation()
        ' The id argument is 0 for a new period, which comes from NewPeriod.
        Dim result = VelratoFinancialStatementsSchemaService.SavePeriod(
            Convert.ToInt64(TelvaBexModule.OBJ.ToDec(PeriodID.Text, Nothing)),
            PeriodName.Text,
            CDate(PeriodFrom.EditValue),
            CDate(PeriodTo.EditValue),
            kind.Code,
            profile.Code,
            scale.Value,
            FirstPeriod.Checked,
            0L,
            Nothing)

        If Not result.Success Then
            DevExpress.XtraEditors.XtraMessageBox.Show(result.Message, "الفترات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' result.ID is the stored id for both new and existing periods. Setting it in the editor
        ' and in InitialPeriodID makes later saves update this row and keeps the notes on it, and
        ' ReloadPeriods then focuses it again.
        PeriodID.Text = result.ID.ToString()
        SaveStatus.ReportSaved(handle, "تم الحفظ")
        InitialPeriodID = result.ID
        ReloadPeriods(result.ID)
    End Sub

    ''' <summary>
    ''' An id of 0 is an unsaved period, so there is nothing to delete. The service returns "" on
    ''' success and a message otherwise. Afterwards ReloadPeriods() focuses the first row, or shows
    ''' the NewPeriod defaults if no periods remain.
    ''' </summary>
    Private Sub BtnDeletePeriod_Click(sender As Object, e As EventArgs) Handles BtnDeletePeriod.Click
        Dim deletePeriodID = Convert.ToInt64(TelvaBexModule.OBJ.ToDec(PeriodID.Text, Nothing))
        If deletePeriodID = 0 Then Return
        If DevExpress.XtraEditors.XtraMessageBox.Show("هل تريد حذف الفترة المالية المحددة؟", "الفترات المالية", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Dim message = VelratoFinancialStatementsSchemaService.DeletePeriod(deletePeriodID, Nothing)
        If message <> "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show(message, "الفترات المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ReloadPeriods()
    End Sub

    ''' <summary>
    ''' Period editors load on double-click, not on a change of focus.
    ''' </summary>
    Private Sub ViewPeriods_DoubleClick(sender As Object, e As EventArgs) Handles ViewPeriods.DoubleClick
        LoadFocusedPeriod()
    End Sub

    ''' <summary>
    ''' Binds the tree, expands it to level 1 and focuses the node whose key equals selectedTreeID;
    ''' if no node matches, focus is left as it is. With 0, the first root node is focused. Because
    ''' _loading mutes the focus handler, LoadFocusedAccount is called explicitly, and only once.
    ''' </summary>
    Private Sub ReloadAccounts(Optional selectedTreeID As Long = 0)
        Try
            _loading = True
            _accounts = VelratoFinancialStatementsSchemaService.LoadAccountSetup(Nothing)
            TreeAccounts.DataSource = _accounts
            TreeAccounts.ExpandToLevel(1)

            If selectedTreeID <> 0 Then
                Dim node = TreeAccounts.FindNodeByKeyID(selectedTreeID)
                If node IsNot Nothing Then
                    TreeAccounts.FocusedNode = node
                    TreeAccounts.MakeNodeVisible(node)
                End If
            ElseIf TreeAccounts.Nodes.Count <> 0 Then
                TreeAccounts.FocusedNode = TreeAccounts.Nodes(0)
            End If

            LoadFocusedAccount()
        Finally
            _loading = False
        End Try
    End Sub

    Private Sub TreeAccounts_FocusedNodeChanged(sender As Object, e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles TreeAccounts.FocusedNodeChanged
        If _loading Then Return
        LoadFocusedAccount()
    End Sub

    ''' <summary>
    ''' The combos show the node's own codes, with a blank entry for codes not in the lists. The
    ''' text block shows the Effective* columns, which may come from another node. For example,
    ''' TreeID 40 with MappingSourceTreeID 12 shows the inherited line with 12, while a source of 40
    ''' or DBNull (read as 0) shows the direct-or-unclassified line.
    ''' </summary>
    Private Sub LoadFocusedAccount()
        Dim node = TreeAccounts.FocusedNode
        If node Is Nothing Then Return

        Using SaveStatus.BeginLoading()
            SelectedTreeID.Text = Convert.ToString(node.GetValue("TreeID"))
            SelectCode(MappingPosition, Convert.ToString(node.GetValue("PositionCode")))
            SelectCode(MappingPerformance, Convert.ToString(node.GetValue("PerformanceCode")))
            SelectCode(MappingOci, Convert.ToString(node.GetValue("OciCode")))
            SelectCode(MappingEquity, Convert.ToString(node.GetValue("EquityComponentCode")))
            SelectCode(MappingNote, Convert.ToString(node.GetValue("NoteCode")))
            MappingCaption.Text = Convert.ToString(node.GetValue("LineCaption"))
            MappingOrder.Text = Convert.ToString(node.GetValue("DisplayOrder"))
            ' DBNull is read as False here, because Convert.ToBoolean throws on DBNull.
            MappingConfirmed.Checked = Convert.ToBoolean(If(IsDBNull(node.GetValue("IsConfirmed")), False, node.GetValue("IsConfirmed")))

            Dim sourceID = Convert.ToInt64(If(IsDBNull(node.GetValue("MappingSourceTreeID")), 0, node.GetValue("MappingSourceTreeID")))
            EffectiveMapping.Text = "التصنيف الفعلي:" & Environment.NewLine &
                "المركز المالي: " & Convert.ToString(node.GetValue("EffectivePositionCode")) & Environment.NewLine &
                "الأداء: " & Convert.ToString(node.GetValue("EffectivePerformanceCode")) & Environment.NewLine &
                "الدخل الشامل: " & Convert.ToString(node.GetValue("EffectiveOciCode")) & Environment.NewLine &
                "حقوق الملكية: " & Convert.ToString(node.GetValue("EffectiveEquityComponentCode")) & Environment.NewLine &
                "الإيضاح: " & Convert.ToString(node.GetValue("EffectiveNoteCode")) & Environment.NewLine &
                If(sourceID <> 0 AndAlso sourceID <> Convert.ToInt64(node.GetValue("TreeID")), "موروث من الحساب رقم " & sourceID.ToString(), "تصنيف مباشر أو غير مصنف")
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    ''' <summary>
    ''' A blank combo entry sends "". The order text goes through ToDec and then CInt, which rounds
    ''' to the nearest even integer on a tie, so 2.5 becomes 2. An empty returned message means
    ''' success, and the reload focuses the same tree id so the Effective* values are shown again
    ''' from the service.
    ''' </summary>
    Private Sub BtnSaveMapping_Click(sender As Object, e As EventArgs) Handles BtnSaveMapping.Click
        Dim handle = SaveStatus.BeginOperation()
        Dim message = VelratoFinancialStatementsSchemaService.SaveAccountMapping(
            Convert.ToInt64(TelvaBexModule.OBJ.ToDec(SelectedTreeID.Text, Nothing)),
            SelectedCode(MappingPosition),
            SelectedCode(MappingPerformance),
            SelectedCode(MappingOci),
            SelectedCode(MappingEquity),
            SelectedCode(MappingNote),
            MappingCaption.Text,
            CInt(TelvaBexModule.OBJ.ToDec(MappingOrder.Text, Nothing)),
            MappingConfirmed.Checked,
            Nothing)

        If message <> "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show(message, "تصنيف القوائم المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        SaveStatus.ReportSaved(handle, "تم الحفظ")
        ReloadAccounts(Convert.ToInt64(TelvaBexModule.OBJ.ToDec(SelectedTreeID.Text, Nothing)))
    End Sub

    ''' <summary>
    ''' A tree id of 0 means no node is loaded. After confirmation, the service clears the node's
    ''' mapping, and ReloadAccounts refocuses the node so its effective values are shown again.
    ''' </summary>
    Private Sub BtnClearMapping_Click(sender As Object, e As EventArgs) Handles BtnClearMapping.Click
        Dim treeID = Convert.ToInt64(TelvaBexModule.OBJ.ToDec(SelectedTreeID.Text, Nothing))
        If treeID = 0 Then Return
        If DevExpress.XtraEditors.XtraMessageBox.Show("سيعود الحساب إلى تصنيف الحساب الأب. هل تريد المتابعة؟", "تصنيف القوائم المالية", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Dim message = VelratoFinancialStatementsSchemaService.ClearAccountMapping(treeID, Nothing)
        If message <> "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show(message, "تصنيف القوائم المالية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ReloadAccounts(treeID)
    End Sub

    ''' <summary>
    ''' Draws a node's text in dim gray when EffectiveConfirmed is False or DBNull; confirmed nodes
    ''' keep the default color.
    ''' </summary>
    Private Sub TreeAccounts_CustomDrawNodeCell(sender As Object, e As DevExpress.XtraTreeList.CustomDrawNodeCellEventArgs) Handles TreeAccounts.CustomDrawNodeCell
        If e.Node Is Nothing Then Return
        If Not Convert.ToBoolean(If(IsDBNull(e.Node.GetValue("EffectiveConfirmed")), False, e.Node.GetValue("EffectiveConfirmed"))) Then
            e.Appearance.ForeColor = Color.DimGray
        End If
    End Sub

    ''' <summary>
    ''' The period is InitialPeriodID if it is nonzero, otherwise the PeriodID editor; with 0 the
    ''' grid is left as it is. If no profile is selected, FrameworkCode is read from the stored
    ''' period row, and a missing row also leaves the grid unchanged. The requested code is focused
    ''' if present, otherwise row 0; for example, "05" absent from the list gives row 0.
    ''' </summary>
    Private Sub ReloadNotes(Optional selectedNoteCode As String = "")
        Dim notesPeriodID = If(InitialPeriodID <> 0, InitialPeriodID, Convert.ToInt64(TelvaBexModule.OBJ.ToDec(PeriodID.Text, Nothing)))
        If notesPeriodID = 0 Then Return

        Dim profile = TryCast(PeriodProfile.SelectedItem, ProfileItem)
        If profile Is Nothing Then
            Dim row = VelratoFinancialStatementsSchemaService.GetPeriod(notesPeriodID, Nothing)
            If row Is Nothing Then Return
            profile = New ProfileItem With {.Code = CType(Convert.ToInt32(row("FrameworkCode")), SilaFinancialReportingProfile)}
        End If

        _notes = VelratoFinancialStatementsSchemaService.LoadPeriodNotes(notesPeriodID, profile.Code, Nothing)
        GridNoteSetup.DataSource = _notes
        ' With no note rows, the grid is empty but the note editors keep the previous note's
        ' values.
        If _notes.Rows.Count = 0 Then Return

        Dim focused As Integer = 0
        If Not String.IsNullOrWhiteSpace(selectedNoteCode) Then
            For i = 0 To ViewNoteSetup.DataRowCount - 1
                If Convert.ToString(ViewNoteSetup.GetRowCellValue(i, "NoteCode")) = selectedNoteCode Then
                    focused = i
                    Exit For
                End If
            Next
        End If
        ' LoadFocusedNote is called directly because the FocusedRowChanged handler is muted under
        ' _loading, and no change event fires when focus is already on that row.
        ViewNoteSetup.FocusedRowHandle = focused
        LoadFocusedNote()
    End Sub

    Private Sub ViewNoteSetup_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles ViewNoteSetup.FocusedRowChanged
        If _loading Then Return
        LoadFocusedNote()
    End Sub

    ''' <summary>
    ''' Returns when no data row is focused; otherwise it copies the focused note's fields into the
    ''' note editors.
    ''' </summary>
    Private Sub LoadFocusedNote()
        If ViewNoteSetup.FocusedRowHandle < 0 Then Return
        Using SaveStatus.BeginLoading()
            NoteCodeText.Text = Convert.ToString(ViewNoteSetup.GetRowCellValue(ViewNoteSetup.FocusedRowHandle, "NoteCode"))
            NoteTitleText.Text = Convert.ToString(ViewNoteSetup.GetRowCellValue(ViewNoteSetup.FocusedRowHandle, "NoteTitle"))
            NoteText.Text = Convert.ToString(ViewNoteSetup.GetRowCellValue(ViewNoteSetup.FocusedRowHandle, "NoteText"))
            NoteCompleted.Checked = Convert.ToBoolean(ViewNoteSetup.GetRowCellValue(ViewNoteSetup.FocusedRowHandle, "IsCompleted"))
            NoteNotApplicable.Checked = Convert.ToBoolean(ViewNoteSetup.GetRowCellValue(ViewNoteSetup.FocusedRowHandle, "IsNotApplicable"))
            NoteReason.Text = Convert.ToString(ViewNoteSetup.GetRowCellValue(ViewNoteSetup.FocusedRowHandle, "NotApplicableReason"))
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    ''' <summary>
    ''' Uses the same period choice as ReloadNotes, so the note is saved against the period the grid
    ''' shows. The note is identified by period and code, the title is not sent, and the reload
    ''' refocuses the saved code.
    ''' </summary>
    Private Sub BtnSaveNote_Click(sender As Object, e As EventArgs) Handles BtnSaveNote.Click
        Dim notePeriodID = If(InitialPeriodID <> 0, InitialPeriodID, Convert.ToInt64(TelvaBexModule.OBJ.ToDec(PeriodID.Text, Nothing)))
        Dim handle = SaveStatus.BeginOperation()
        Dim message = VelratoFinancialStatementsSchemaService.SavePeriodNote(
            notePeriodID, NoteCodeText.Text, NoteText.Text, NoteCompleted.Checked, NoteNotApplicable.Checked, NoteReason.Text, Nothing)

        If message <> "" Then
            DevExpress.XtraEditors.XtraMessageBox.Show(message, "الإيضاحات والسياسات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        SaveStatus.ReportSaved(handle, "تم الحفظ")
        ReloadNotes(NoteCodeText.Text)
    End Sub

    ''' <summary>
    ''' Clear selects index 0, the blank-code entry, instead of leaving no selection, so
    ''' SelectedCode returns "" through the CodeItem path.
    ''' </summary>
    Private Sub MappingCombo_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles MappingPosition.ButtonClick, MappingPerformance.ButtonClick, MappingOci.ButtonClick, MappingEquity.ButtonClick, MappingNote.ButtonClick
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Clear Then
            DirectCast(sender, DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Trims the code and compares case-insensitively, with Nothing treated as "", so "ppe "
    ''' selects PPE. Any unmatched code selects index 0.
    ''' </summary>
    Private Sub SelectCode(editor As DevExpress.XtraEditors.ComboBoxEdit, code As String)
        For i = 0 To editor.Properties.Items.Count - 1
            Dim item = TryCast(editor.Properties.Items(i), CodeItem)
            If item IsNot Nothing AndAlso String.Equals(item.Code, If(code, "").Trim(), StringComparison.OrdinalIgnoreCase) Then
                editor.SelectedIndex = i
                Return
            End If
        Next
        editor.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Returns "" when nothing is selected or the selection is not a CodeItem.
    ''' </summary>
    Private Function SelectedCode(editor As DevExpress.XtraEditors.ComboBoxEdit) As String
        Dim item = TryCast(editor.SelectedItem, CodeItem)
        Return If(item Is Nothing, "", item.Code)
    End Function

    ''' <summary>
    ''' Has no fallback: an unmatched value leaves the current selection unchanged.
    ''' </summary>
    Private Sub SelectKind(value As SilaFinancialPeriodKind)
        For i = 0 To PeriodKind.Properties.Items.Count - 1
            Dim item = TryCast(PeriodKind.Properties.Items(i), KindItem)
            If item IsNot Nothing AndAlso item.Code = value Then
                PeriodKind.SelectedIndex = i
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Also has no fallback; an unmatched profile keeps the previous selection.
    ''' </summary>
    Private Sub SelectProfile(value As SilaFinancialReportingProfile)
        For i = 0 To PeriodProfile.Properties.Items.Count - 1
            Dim item = TryCast(PeriodProfile.Properties.Items(i), ProfileItem)
            If item IsNot Nothing AndAlso item.Code = value Then
                PeriodProfile.SelectedIndex = i
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike SelectKind and SelectProfile, an unmatched value falls back to index 0, so a stored
    ''' 500 shows scale 1.
    ''' </summary>
    Private Sub SelectScale(value As Decimal)
        For i = 0 To PeriodScale.Properties.Items.Count - 1
            Dim item = TryCast(PeriodScale.Properties.Items(i), ScaleItem)
            If item IsNot Nothing AndAlso item.Value = value Then
                PeriodScale.SelectedIndex = i
                Return
            End If
        Next
        PeriodScale.SelectedIndex = 0
    End Sub
End Class
