' Drives a deals screen whose filter editors, saved filters and reporting period decide what each
' reload shows. The constructor reads the user's access from the service once to set manager mode,
' hide amount columns and show the assign button, then waits for the form's Shown event before the
' first load. Edits to the owner, source and tag lookups and the no-next check reach Reload
' through SafeRun, which reports any exception instead of letting it escape. The
' loadingPreferences flag, and a snapshot still Nothing, keep reloads from running while the code
' fills editors itself.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmCrmDeals
    Inherits DevExpress.XtraEditors.XtraForm

    ' عقل شاشة «الصفقات» — العاملين يرون صفقاتهم المسندة، والمدير يرى المكتب كله ويوزع.
    Private ReadOnly service As SilaCrmService
    Private ReadOnly isManager As Boolean
    ' المسؤول فقط يرى الأرقام المالية (إن منحه المدير الصلاحية).
    Private ReadOnly canAmounts As Boolean
    ' سجل طي/فتح أعمدة المراحل الفرعية في اللوحة
    Private ReadOnly collapsed As New HashSet(Of Long)
    ''' <summary>
    ''' Holds a byte array for the board; none of the code here reads or writes it.
    ''' </summary>
    Private boardVersion As Byte()
    ''' <summary>
    ''' Stays Nothing until data has loaded, and FilterValueChanged reloads nothing until then, so
    ''' filter edits made before the first load are ignored.
    ''' </summary>
    Private snapshot As DataSet
    Private listTable As DataTable
    Private busy As Boolean
    Private selectedRow As DataRow
    Private savedFilters As DataTable
    ''' <summary>
    ''' While True, change events raised by filling editors from code do not reload, so a batch of
    ''' edits costs one Reload instead of one per editor.
    ''' </summary>
    Private loadingPreferences As Boolean
    Private analysisFormatted As Boolean

    Private components As System.ComponentModel.IContainer

    Friend WithEvents DealsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColL_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_Customer As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_Stage As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_Value As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_Currency As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_Owner As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_Next As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_Tag As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents AnalysisPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ChartsTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FunnelGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents FunnelChart As DevExpress.XtraCharts.ChartControl
    Friend WithEvents SourcesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SourcesChart As DevExpress.XtraCharts.ChartControl
    Friend WithEvents OwnersGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents OwnersChart As DevExpress.XtraCharts.ChartControl
    Friend WithEvents ValuesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ValuesHintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ValuesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ValuesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColAn_ValCurrName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAn_ValDealCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColAn_ValExpectedValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MetricsTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OpenMetric As DevExpress.XtraEditors.PanelControl
    Friend WithEvents OpenCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OpenValueLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DeferredMetric As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DeferredCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DeferredValueLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NoNextMetric As DevExpress.XtraEditors.PanelControl
    Friend WithEvents NoNextCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NoNextValueLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WinRateMetric As DevExpress.XtraEditors.PanelControl
    Friend WithEvents WinRateCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WinRateValueLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OverdueMetric As DevExpress.XtraEditors.PanelControl
    Friend WithEvents OverdueCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OverdueValueLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PeriodPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents LblFrom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblTo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ThisMonthButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl

    ''' <summary>
    ''' InitializeComponent must run first because every later line touches designer controls, and
    ''' access is read once, so a change in rights shows only on a new form.
    ''' </summary>
    Public Sub New(ByVal s As SilaCrmService)
        InitializeComponent()
        service = s
        Dim access = service.GetAccess()
        isManager = access.IsManager
        canAmounts = access.CanAmounts
        ' زر «توزيع» للمدير أو من لديه صلاحية التوزيع (لا للعامل)
        BtnAssign.Visible = isManager OrElse access.CanAssign
        ' AddDays(1 - Day) moves back to the first of the month; on the 17th it adds -16.
        FromDate.DateTime = Date.Today.AddDays(1 - Date.Today.Day)
        ToDate.DateTime = Date.Today
        ' نخفي كل عمود يحوي أرقاماً مالية عن غير المسؤول
        ColL_Value.Visible = canAmounts
        ColL_Currency.Visible = canAmounts
        VelratoCrmUi.Attach(Me, AddressOf ApplyBoardTheme)
        AddHandler Shown, AddressOf FirstLoadAsync
    End Sub

    ''' <summary>
    ''' Catches every exception from the action, shows its message in the status bar, then opens the
    ''' failure dialog; nothing the action did before failing is undone.
    ''' </summary>
    Private Sub SafeRun(ByVal action As Action)
        Try
            action()
        Catch ex As Exception
            StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmCrmDeals", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the three lookups from reference data keyed by column name; call it before applying
    ''' saved filters, or the ids they set have no matching rows.
    ''' </summary>
    Private Sub LoadFilters()
        OwnerFilter.Properties.DataSource = SilaCrmDesktop.ReferenceData(service, "OwnerUser", 0L)
        SourceFilter.Properties.DataSource = SilaCrmDesktop.ReferenceData(service, "SourceId", 0L)
        TagFilter.Properties.DataSource = SilaCrmDesktop.ReferenceData(service, "TagId", 0L)
    End Sub

    ''' <summary>يحسب عدد الفلاتر النشطة ليعرضه على زر «الفلاتر».</summary>
    Private Function ActiveFilterCount() As Integer
        ' Counts each lookup holding a real value (not Nothing, not DBNull) plus the check box;
        ' the search text and dates are never counted, so owner set plus no-next checked gives 2.
        Dim count As Integer = 0
        Dim values() As Object = {OwnerFilter.EditValue, SourceFilter.EditValue, TagFilter.EditValue}
        For Each value As Object In values
            If value IsNot Nothing AndAlso Not IsDBNull(value) Then count += 1
        Next
        If NoNextCheck.Checked Then count += 1
        Return count
    End Function

    Private Sub UpdateFiltersCaption()
        Dim count As Integer = ActiveFilterCount()
        ' Zero shows the bare caption, otherwise the count goes in brackets, and any active filter
        ' forces the panel open so filters cannot be hidden while they apply.
        BtnFilters.Text = If(count = 0, "الفلاتر", "الفلاتر (" + count.ToString() + ")")
        If count > 0 Then Filters.Visible = True
    End Sub

    Private Sub BtnFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnFilters.Click
        ' Toggles the panel, but the OrElse keeps it open when filters are active: a visible panel
        ' with one filter gives Not True OrElse True, which is True.
        Filters.Visible = Not Filters.Visible OrElse ActiveFilterCount() > 0
        If Filters.Visible Then OwnerFilter.Focus()
    End Sub

    Private Sub FilterValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OwnerFilter.EditValueChanged, SourceFilter.EditValueChanged, TagFilter.EditValueChanged, NoNextCheck.CheckedChanged
        If loadingPreferences OrElse snapshot Is Nothing Then Return
        SafeRun(AddressOf Reload)
    End Sub

    Private Sub ClearButtonPressed(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles OwnerFilter.ButtonClick, SourceFilter.ButtonClick, TagFilter.ButtonClick
        ' Only the Close button clears; setting Nothing raises EditValueChanged, which reloads
        ' through FilterValueChanged.
        If e.Button.Kind = ButtonPredefines.Close Then CType(sender, BaseEdit).EditValue = Nothing
    End Sub

    Private Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ClearFilterButton.Click
        ' The flag stops each reset from reloading on its own, and Finally clears it even if a
        ' setter throws, so filters are not left dead; one Reload follows.
        loadingPreferences = True
        Try
            OwnerFilter.EditValue = Nothing
            SourceFilter.EditValue = Nothing
            TagFilter.EditValue = Nothing
            NoNextCheck.Checked = False
            SearchEdit.Text = ""
            SavedFilterCombo.SelectedIndex = -1
        Finally
            loadingPreferences = False
        End Try
        SafeRun(AddressOf Reload)
    End Sub

    Private Sub LoadSavedFilters()
        ApplySavedFilters(service.Preferences("Filter"))
    End Sub

    ''' <summary>
    ''' Rebuilds the combo from the Name column and clears the selection under the flag, so
    ''' refilling the list never applies a saved filter by itself.
    ''' </summary>
    Private Sub ApplySavedFilters(ByVal table As DataTable)
        loadingPreferences = True
        Try
            savedFilters = table
            SavedFilterCombo.Properties.Items.Clear()
            For Each row As DataRow In savedFilters.Rows : SavedFilterCombo.Properties.Items.Add(CStr(row("Name"))) : Next
            SavedFilterCombo.SelectedIndex = -1
        Finally
            loadingPreferences = False
        End Try
    End Sub

    Private Sub SavedFilterCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SavedFilterCombo.SelectedIndexChanged
        If loadingPreferences Then Return
        SafeRun(AddressOf ApplySavedFilter)
    End Sub

    Private Sub ApplySavedFilter()
        ' Nothing happens with no list or no selection; if names repeat, the first matching row
        ' wins.
        If savedFilters Is Nothing OrElse SavedFilterCombo.SelectedIndex < 0 Then Return
        Dim saved As String = CStr(SavedFilterCombo.SelectedItem)
        Dim row As DataRow = savedFilters.AsEnumerable().FirstOrDefault(Function(item) CStr(item("Name")) = saved)
        If row Is Nothing Then Return
        ' The Value column holds XML whose attributes store each filter; a missing or badly formed
        ' value throws here or on conversion, and the error reaches SafeRun in the caller.
        Dim data As XElement = XElement.Parse(CStr(row("Value")))
        loadingPreferences = True
        Try
            SearchEdit.Text = CStr(data.Attribute("Search"))
            Dim owner As Long = CLng(data.Attribute("Owner"))
            Dim source As Long = CLng(data.Attribute("Source"))
            Dim tag As Long = CLng(data.Attribute("Tag"))
            ' Owner counts as unset only when negative, so a stored 0 is kept as a value, while
            ' source and tag treat 0 as unset too.
            OwnerFilter.EditValue = If(owner < 0, CType(Nothing, Object), owner)
            SourceFilter.EditValue = If(source <= 0, CType(Nothing, Object), source)
            TagFilter.EditValue = If(tag <= 0, CType(Nothing, Object), tag)
            NoNextCheck.Checked = CBool(data.Attribute("NoNext"))
            ' ThisMonth ignores stored dates and recomputes the range from today, so the filter
            ' follows the calendar; otherwise dates are read as yyyy-MM-dd in the invariant
            ' culture.
            If CBool(data.Attribute("ThisMonth")) Then
                FromDate.DateTime = Date.Today.AddDays(1 - Date.Today.Day)
                ToDate.DateTime = Date.Today
            Else
                FromDate.DateTime = Date.ParseExact(CStr(data.Attribute("From")), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
                ToDate.DateTime = Date.ParseExact(CStr(data.Attribute("To")), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            End If
        Finally
            loadingPreferences = False
        End Try
        ' Runs once after the flag is cleared, so every restored field is in place before loading.
        Reload()
    End Sub

    ''' <summary>
    ''' Returns the lookup's value as Int64 via Convert, or the fallback when it is empty or DBNull.
    ''' </summary>
    Private Function FilterId(ByVal control As LookUpEdit, ByVal fallback As Long) As Long
        If control.EditValue IsNot Nothing AndAlso Not IsDBNull(control.EditValue) Then Return Convert.ToInt64(control.EditValue)
        Return fallback
    End Function

    Private Function IsThisMonth() As Boolean
        ' Compares dates only, so the time of day held by the editors cannot make a current-month
        ' range look custom.
        Return FromDate.DateTime.Date = Date.Today.AddDays(1 - Date.Today.Day).Date AndAlso ToDate.DateTime.Date = Date.Today.Date
    End Function
End Class
