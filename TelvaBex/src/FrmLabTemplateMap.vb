' Provides a form for editing laboratory templates, whose fields sit in a DataTable shown in
' FieldGrid, alongside search lookups for the template and the service it is mapped to.
' CanEditSelected and SyncEditReady together decide whether the field grid accepts edits, which
' requires that the selected service really points at the selected template and that the loaded
' fields belong to that template. The first edit in the grid or the header editors calls
' BeginEditInPlace, which switches the form into creating mode and enables saving. The loading and
' headerBinding flags keep programmatic filling of the editors from starting that mode. The
' Options column is shown or hidden from the kinds of the fields present.
Option Strict On
Option Explicit On
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports PrivaFen
Imports ZaldaTor

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmLabTemplateMap
    Inherits DevExpress.XtraEditors.XtraForm

    Private _ConnectionString As String = String.Empty
    Private _InitialItemID As Long

    Public Property ConnectionString() As String
        Get
            Return Me._ConnectionString
        End Get
        Set(Value As String)
            Me._ConnectionString = Value
        End Set
    End Property

    Public Property InitialItemID() As Long
        Get
            Return Me._InitialItemID
        End Get
        Set(Value As Long)
            Me._InitialItemID = Value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Queried afresh from MedicalClinicalSql on every read rather than cached in a field.
    ''' </summary>
    Private ReadOnly Property CurrentUser() As Long
        Get
            Return MedicalClinicalSql.UserNo()
        End Get
    End Property


    ''' <summary>
    ''' Loaded field rows; CanEditSelected and BeginEditInPlace refuse editing while this is
    ''' Nothing.
    ''' </summary>
    Private fields As DataTable
    ''' <summary>
    ''' While set, header edits and BeginEditInPlace do not enter edit mode.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' True once editing has begun; it makes the grid editable unconditionally, enables Save and
    ''' makes BeginEditInPlace return at once.
    ''' </summary>
    Private creating As Boolean
    Private copying As Boolean
    ''' <summary>
    ''' Template ID captured by BeginEditInPlace when editing of an existing template starts.
    ''' </summary>
    Private editingSource As Long
    Private catalogSummary As String = String.Empty
    ''' <summary>
    ''' While set, HeaderEdited ignores value changes so filling the header editors is not taken as
    ''' a user edit.
    ''' </summary>
    Private headerBinding As Boolean
    ''' <summary>
    ''' ID of the template whose rows are in fields; CanEditSelected compares it with the selected
    ''' template.
    ''' </summary>
    Private fieldsTemplateId As Long
    Private orderBinding As Boolean
    Private orderCommitting As Boolean
    Private orderItemId As Long
    Private orderNote As String = String.Empty
    Private orderResortPending As Boolean
    Private directoryDragStart As Point
    Private directoryDragItem As Long
    Private dragStart As Point
    Private dragHandle As Integer = Integer.MinValue
    Private tubeBinding As Boolean
    Private printNoteBinding As Boolean

    Private components As System.ComponentModel.IContainer

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TemplateGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Header As TableLayoutPanel
    Friend WithEvents TemplateSelector As DevExpress.XtraEditors.SearchLookUpEdit
    Friend WithEvents ServiceSelector As DevExpress.XtraEditors.SearchLookUpEdit
    Friend WithEvents TemplateSearchView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ServiceSearchView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TemplateSearchTitle As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ServiceSearchName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ServiceSearchNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ServiceSearchClinic As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NameEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TitleEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PrintNoteEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents KindSelector As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents FieldGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents FieldView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Body As SplitContainer
    Friend WithEvents DirectoryGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents DirectoryView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DirectoryName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DirectoryNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColKey As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColLabel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColGroup As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColRequired As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColOptions As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColExpected As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColReferenceCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents KindRepository As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
    Friend WithEvents DirectoryTemplate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DirectoryTube As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ServiceSearchTube As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DirectorySearch As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TemplateSearchItems As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TemplateSearchState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents QuickAddBar As TableLayoutPanel
    Friend WithEvents QuickLabel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents QuickKind As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents QuickUnit As DevExpress.XtraEditors.TextEdit


    ''' <summary>
    ''' Defines the field schema; SyncOptionsColumn relies on the FieldKind column name given here.
    ''' </summary>
    Private Shared Function NewFields() As DataTable
        Dim table As New DataTable("LabTemplateFields")
        table.Columns.Add("FieldKey", GetType(String))
        table.Columns.Add("FieldLabel", GetType(String))
        table.Columns.Add("FieldKind", GetType(String))
        table.Columns.Add("UnitLabel", GetType(String))
        table.Columns.Add("GroupName", GetType(String))
        table.Columns.Add("DisplayOrder", GetType(Integer))
        table.Columns.Add("IsRequired", GetType(Boolean))
        table.Columns.Add("ConfigOptions", GetType(String))
        table.Columns.Add("ExpectedText", GetType(String))
        table.Columns.Add("ReferenceCount", GetType(Integer))
        Return table
    End Function

    ''' <summary>
    ''' Makes the text and count columns visible and leaves the Options column to SyncOptionsColumn,
    ''' which decides it from the kinds in the grid.
    ''' </summary>
    Private Sub ShowFieldColumns(editing As Boolean)
        ColLabel.Visible = True
        ColKind.Visible = True
        ColUnit.Visible = True
        ColExpected.Visible = True
        ColReferenceCount.Visible = True
        Me.SyncOptionsColumn(Nothing)
    End Sub

    ' Show the Options column only while the pending kind or any remaining
    ' field is Qualitative.
    Private Sub SyncOptionsColumn(Optional pendingKind As String = Nothing)
        ' Checked first so a cell just set to Qualitative reveals the column before its row is
        ' committed; the ordinal comparison is case-sensitive, so "qualitative" does not count.
        Dim show As Boolean = String.Equals(pendingKind, "Qualitative", StringComparison.Ordinal)
        Dim table As DataTable = TryCast(FieldGrid.DataSource, DataTable)
        ' Rows are scanned only when the pending kind did not already decide it; deleted rows are
        ' skipped because reading their values raises DeletedRowInaccessibleException.
        If Not show AndAlso table IsNot Nothing AndAlso table.Columns.Contains("FieldKind") Then
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                If String.Equals(Convert.ToString(row("FieldKind"), System.Globalization.CultureInfo.InvariantCulture), "Qualitative", StringComparison.Ordinal) Then
                    show = True
                    Exit For
                End If
            Next
        End If

        ' Acting only on a change keeps the user's column order from being reset on every call;
        ' for example, with Unit at visible index 3 a revealed Options column lands at index 4.
        If ColOptions.Visible <> show Then
            ColOptions.Visible = show
            ' keep Options hard against Unit when revealed
            If show Then ColOptions.VisibleIndex = ColUnit.VisibleIndex + 1
        End If
    End Sub

    ''' <summary>
    ''' Passes the newly chosen kind as pending so the column appears immediately; choosing another
    ''' kind falls back to scanning the remaining rows.
    ''' </summary>
    Private Sub FieldKindPosted(sender As Object, e As CellValueChangedEventArgs) Handles FieldView.CellValueChanged
        If e.Column Is ColKind Then
            Me.SyncOptionsColumn(Convert.ToString(e.Value, System.Globalization.CultureInfo.InvariantCulture))
        End If
    End Sub

    ''' <summary>
    ''' After a row is committed there is no pending kind, so visibility follows the table contents
    ''' alone.
    ''' </summary>
    Private Sub FieldRowPosted(sender As Object, e As RowObjectEventArgs) Handles FieldView.RowUpdated
        Me.SyncOptionsColumn()
    End Sub

    ''' <summary>
    ''' Returns True only when both lookups have positive IDs, the loaded fields belong to the
    ''' selected template, and exactly one service row with that ItemID carries the same TemplateID.
    ''' For example, service 12 with TemplateID 5 while template 5 is selected passes, whereas
    ''' selecting template 6 fails, as does a missing or duplicated ItemID row.
    ''' </summary>
    Private Function CanEditSelected() As Boolean
        Dim serviceId As Long = SelectedId(ServiceSelector)
        Dim templateId As Long = SelectedId(TemplateSelector)
        Dim services As DataTable = TryCast(ServiceSelector.Properties.DataSource, DataTable)
        If serviceId <= 0 OrElse templateId <= 0 OrElse templateId <> Me.fieldsTemplateId OrElse Me.fields Is Nothing Then Return False
        If services Is Nothing OrElse Not services.Columns.Contains("TemplateID") Then Return False
        Dim matches() As DataRow =
            services.Select("ItemID=" & serviceId.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Return matches.Length = 1 AndAlso Convert.ToInt64(matches(0)("TemplateID"), System.Globalization.CultureInfo.InvariantCulture) = templateId
    End Function

    Private Sub SyncEditReady()
        ' Creating mode is always editable; otherwise laboratory configuration permission and a
        ' consistent selection are both required, and the new-item row appears only when editing
        ' is allowed.
        Dim editable As Boolean = Me.creating OrElse (MedicalSpecialtySettingsService.CanConfigureLaboratory() AndAlso Me.CanEditSelected())
        FieldView.OptionsBehavior.Editable = editable
        FieldView.OptionsView.NewItemRowPosition = If(editable, NewItemRowPosition.Bottom, NewItemRowPosition.None)
    End Sub

    Private Sub SyncSaveEnabled()
        ' Save is offered only in creating mode, so a template being viewed cannot be saved until
        ' an edit starts it.
        BtnSave.Enabled = creating
    End Sub

    ' Start editing the selected template in place and let "حفظ" persist it.
    Private Function BeginEditInPlace() As Boolean
        ' Returning early keeps editingSource from being overwritten by a later edit in the same
        ' session.
        If Me.creating Then Return True
        ' Refuses while loading, without fields, without permission, or when the selection is
        ' inconsistent, leaving the form in view mode.
        If Me.loading OrElse Me.fields Is Nothing OrElse Not MedicalSpecialtySettingsService.CanConfigureLaboratory() OrElse Not Me.CanEditSelected() Then
            Return False
        End If
        ' Clears copying so a save treats this as an edit of editingSource rather than as a copy.
        Me.creating = True
        Me.copying = False
        Me.editingSource = SelectedId(TemplateSelector)
        BtnSave.Enabled = True
        StatusLabel.Text = "بدأ تعديل القالب؛ اضغط «حفظ» عند الانتهاء. تُحفظ نسخة جديدة دون تغيير نتائج المرضى السابقة."
        Return True
    End Function

    ''' <summary>
    ''' Hooked to both the changing and changed events, so the first keystroke already starts edit
    ''' mode; later calls are no-ops once creating is set.
    ''' </summary>
    Private Sub FieldEdited(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles FieldView.CellValueChanging, FieldView.CellValueChanged
        If Not Me.creating Then BeginEditInPlace()
    End Sub

    Private Sub HeaderEdited(sender As Object, e As EventArgs) Handles NameEditor.EditValueChanged, TitleEditor.EditValueChanged, KindSelector.EditValueChanged
        ' Skipped while loading or binding so that only user typing, not code filling the header,
        ' starts edit mode.
        If Not Me.loading AndAlso Not Me.headerBinding AndAlso Not Me.creating Then BeginEditInPlace()
    End Sub

    ' Keep multi-line text visible in the main grid.
    Private Sub FieldCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles FieldView.RowCellStyle
        ' Negative row handles, such as the new-item row and group rows, are excluded and keep
        ' default styling; only the three free-text columns are styled.
        If e.RowHandle >= 0 AndAlso (e.Column Is ColLabel OrElse e.Column Is ColUnit OrElse e.Column Is ColExpected) Then
            SilaLabChrome.ApplyMixedTextCell(e.Appearance, Convert.ToString(FieldView.GetRowCellValue(e.RowHandle, e.Column), System.Globalization.CultureInfo.CurrentCulture))
        End If
    End Sub

    ' Apply the mixed-text settings to the active in-place editor of the text columns.
    Private Sub FieldShownEditor(sender As Object, e As EventArgs) Handles FieldView.ShownEditor
        ' The ShownEditor arguments carry no column, so the focused column identifies which editor
        ' just opened.
        Dim column As GridColumn = FieldView.FocusedColumn
        If column Is ColLabel OrElse column Is ColUnit OrElse column Is ColExpected Then
            Dim editor As BaseEdit = FieldView.ActiveEditor
            ' ActiveEditor may be Nothing if the editor closed before this handler ran, so it is
            ' checked before styling.
            If editor IsNot Nothing Then
                SilaLabChrome.ApplyMixedTextEditor(editor, Convert.ToString(FieldView.GetFocusedRowCellValue(column), System.Globalization.CultureInfo.CurrentCulture))
            End If
        End If
    End Sub


End Class
