' Supports a form that edits a grid of qaid lines and prints their debit and credit totals.
' Screen-refusal handling runs in OnLoad, and a refused form skips the base lifecycle events that
' follow. Print totals are captured as raw decimals first, then formatted later against a
' number-format snapshot that must still match the open connection. Grid rows are reached through
' helpers that accept a row only while it is readable. Unsaved rows carry a GUID draft key so they
' can be told apart before they get an IDNumber.
Imports System.Globalization

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Number-format source checked before printing; it stays blank until set elsewhere, and
    ''' printing throws while it is blank.
    ''' </summary>
    Private _qaidPrintNumberSource As String = String.Empty

    ''' <summary>
    ''' A refused screen returns before MyBase.OnLoad, so Load handlers never run; _referenceRefused
    ''' then keeps the later lifecycle overrides from reaching their base handlers.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If SilaReferenceMode.Active AndAlso SilaReferenceMode.RefuseScreen(Me) Then
            _referenceRefused = True
            MyBase.Close()
            Return
        End If
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        ' When the screen was refused in OnLoad, the base call is skipped so Shown handlers do not
        ' run on a form that is closing.
        If Not _referenceRefused Then MyBase.OnShown(e)
    End Sub

    Protected Overrides Sub OnActivated(ByVal e As EventArgs)
        If Not _referenceRefused Then MyBase.OnActivated(e)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If Not _referenceRefused Then MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        If Not _referenceRefused Then MyBase.OnFormClosed(e)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Until the header is persisted this reports an empty identity; afterwards it reports
        ' QaidID formatted with the invariant culture, so 1234 is always "1234" with no group
        ' separators.
        SaveStatus.RecordIdentity = Function()
                                        If Not _qaidHeaderIdentity.IsPersisted Then Return ""
                                        Return _qaidHeaderIdentity.QaidID.ToString(CultureInfo.InvariantCulture)
                                    End Function
    End Sub

    ''' <summary>
    ''' Stores both raw totals so CaptureQaidReportTotalTexts can format them later; until this
    ''' runs, the report step throws.
    ''' </summary>
    Private Sub CaptureQaidOutputTotals(ByVal debit As Decimal, ByVal credit As Decimal)
        _qaidPrintRawDebit = debit
        _qaidPrintRawCredit = credit
    End Sub
    ''' <summary>
    ''' Both texts are produced only if the number source is set, a connection exists and both
    ''' totals were captured; otherwise it throws "QaidNumberFooterContextMissing".
    ''' </summary>
    Private Sub CaptureQaidReportTotalTexts(ByRef debitText As String, ByRef creditText As String)
        If String.IsNullOrWhiteSpace(_qaidPrintNumberSource) OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse Not _qaidPrintRawDebit.HasValue OrElse Not _qaidPrintRawCredit.HasValue Then Throw New InvalidOperationException("QaidNumberFooterContextMissing")
        Dim snapshot As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(_qaidPrintNumberSource)
        ' A snapshot that cannot be read, or that belongs to another connection string, aborts
        ' with "QaidNumberFooterSourceChanged" rather than printing totals in a different format.
        If Not snapshot.IsReadable OrElse Not snapshot.BelongsTo(OBJ.SQLconn.ConnectionString) Then Throw New InvalidOperationException("QaidNumberFooterSourceChanged")
        ' SumMa.Text and SumDa.Text are passed as the legacy display text for debit and credit
        ' respectively.
        debitText = VelratoNumberDisplayHooks.TextOrLegacy(snapshot, VelratoNumberKind.Amount, _qaidPrintRawDebit.Value, SumMa.Text)
        creditText = VelratoNumberDisplayHooks.TextOrLegacy(snapshot, VelratoNumberKind.Amount, _qaidPrintRawCredit.Value, SumDa.Text)
    End Sub
    ''' <summary>
    ''' Returns False when SilaShiftService declines the shift, so the caller can stop the save.
    ''' </summary>
    Private Function PrepareShiftForSave() As Boolean
        If Not SilaShiftService.PrepareFinancialShift(Me, ShiftID) Then Return False
        ' A ShiftID text that OBJ.ToDec turns into zero is rewritten as "0", so later reads see a
        ' plain numeric value.
        If OBJ.ToDec(ShiftID.Text, Nothing) = 0 Then ShiftID.Text = 0
        Return True
    End Function

    ''' <summary>
    ''' Defaults here are set when the form is built; the Selected*, Temp* and EsalHajez* properties
    ''' that have no initializer start at their type defaults (0, Nothing or False).
    ''' </summary>
    Public Property BarQaidTaswya As Boolean = False ' قيود تسوية
    Public Property MardodPayShra As Boolean = False
    Public Property BarQaidTaswya_Type As String = ""

    Public Property FormType_Number As Object = 0
    Public Property DocumentType_Sheet As Object = 0

    Public Property SelectedQaidMalyID As Long
    Public Property SelectedQaidID As Long

    Public Property SelectedQaidTaswyaTreeID As Long
    Public Property SelectedQaidTaswyaDocumentDate As Nullable(Of Date)
    Public Property SelectedQaidTaswyaSaveTime As String
    Public Property SelectedQaidTaswyaUseDateMode As Boolean
    Public Property SelectedGarmetraAmalQaidID As Long
    Public Property SelectedGarmetraAmalID As Long

    Public Property TempGarmetraAmalDocumentType As Long
    Public Property TempGarmetraAmalQaidType As String
    Public Property TempAltahmelQema As Decimal
    Public Property TempAmalTahmelQema As Decimal
    Public Property TempGarmetraAmalCost As Decimal

    Public Property TempTreeID As Long
    Public Property TempTreeCostID As Long
    Public Property TempProjectID As Long
    Public Property GetTreeMelsavel_Click() As Boolean = False
    Public Property EsalHajezID As Long
    Public Property TempEsalHajezDocumentDate As String
    Public Property EsalHajezDocumentType As Long
    Public Property TempEsalHajezQaidType As String
    Public Property TempEsalHajezDocumentNo As String
    Public Property TempEsalHajezTreeID_NaqabaNisba As Long
    Public Property TempEsalHajezTreeID_BaladyNisba As Long
    Public Property TempEsalHajezTreeID_DriverNisba As Long
    Public Property TempEsalHajezTreeID_ma As Long
    Public Property TempEsalHajez_NaqabaNisba As Decimal
    Public Property TempEsalHajez_BaladyNisba As Decimal
    Public Property TempEsalHajez_DriverNisba As Decimal
    Public Property TempEsalHajez_Ma As Decimal

    ''' <summary>
    ''' Column layout for the grid when no table is bound yet; the draft-key column holds GUID keys
    ''' for rows that have no IDNumber.
    ''' </summary>
    Private Function QaidGridCreateEmptyTable() As DataTable
        Dim tbQaid1 As New DataTable
        With tbQaid1.Columns
            .Add("GridIndex", GetType(Integer))
            .Add(QaidGridDraftKeyFieldName, GetType(String))
            .Add("IDNumber", GetType(Long))
            .Add("QaidID", GetType(Long))
            .Add("QaidMalyID", GetType(Long))
            .Add("DocumentType", GetType(Long))
            .Add("DocumentID", GetType(Long))
            .Add("DocumentWait", GetType(Integer))
            .Add("Del", GetType(Integer))
            .Add("Currma", GetType(Decimal))
            .Add("Currda", GetType(Decimal))
            .Add("CurrID", GetType(Long))
            .Add("CurrName", GetType(String))
            .Add("CurrSarf", GetType(Decimal))
            .Add("ma", GetType(Decimal))
            .Add("da", GetType(Decimal))
            .Add("TreeID", GetType(Long))
            .Add("TreeParentName", GetType(String))
            .Add("TreeName", GetType(String))
            .Add("TreeCostID", GetType(Long))
            .Add("TreeCostName", GetType(String))
            .Add("ProjectID", GetType(Long))
            .Add("ProjectName", GetType(String))
            .Add("ProjectItemID", GetType(Long))
            .Add("ProjectItemName", GetType(String))
            .Add("Note", GetType(String))
            .Add("GarmetraAmalID", GetType(Long))
            .Add("GarmetraAmalName", GetType(String))
            .Add("GarmetraAmalState", GetType(Integer))
            .Add("GarmetraAmalHarakaType", GetType(Integer))
        End With

        Return tbQaid1
    End Function

    Private Sub QaidGridEnsureDraftKeyColumn(ByVal table As DataTable)
        ' Adds the draft-key column only to tables that lack it, such as tables loaded with
        ' another layout; Nothing is ignored.
        If IsNothing(table) OrElse table.Columns.Contains(QaidGridDraftKeyFieldName) Then Exit Sub
        table.Columns.Add(QaidGridDraftKeyFieldName, GetType(String))
    End Sub

    Private Shared Function QaidGridRowHasVersion(ByVal row As DataRow, ByVal version As DataRowVersion) As Boolean
        If IsNothing(row) Then Return False
        ' Exceptions from HasVersion are treated as "version absent", so callers only ever get
        ' True or False.
        Try
            Return row.HasVersion(version)
        Catch
            Return False
        End Try
    End Function

    Private Shared Function QaidGridRowCanRead(ByVal row As DataRow) As Boolean
        ' A row is readable only when it is not deleted, still belongs to a table, and has a
        ' Proposed (mid-edit) or Current version.
        If IsNothing(row) OrElse IsNothing(row.Table) OrElse row.RowState = DataRowState.Deleted Then Return False
        Return QaidGridRowHasVersion(row, DataRowVersion.Proposed) OrElse QaidGridRowHasVersion(row, DataRowVersion.Current)
    End Function

    Private Shared Function QaidGridRowCanWrite(ByVal row As DataRow) As Boolean
        Return QaidGridRowCanRead(row)
    End Function

    Private Function QaidGridDraftKey(ByVal row As DataRow) As String
        Dim value As Object = QaidGridGetField(row, QaidGridDraftKeyFieldName)
        ' A missing column, an unreadable row or DBNull all yield "", and stored keys are compared
        ' after trimming.
        If IsNothing(value) OrElse IsDBNull(value) Then Return ""
        Return value.ToString.Trim
    End Function

    Private Sub QaidGridEnsureDraftKey(ByVal row As DataRow)
        If Not QaidGridRowCanWrite(row) Then Exit Sub
        QaidGridEnsureDraftKeyColumn(row.Table)
        ' Rows that already have a nonzero IDNumber get no key, and a row keeps any key it already
        ' has, so repeated calls change nothing.
        If OBJ.ToDec(QaidGridGetField(row, "IDNumber"), Nothing) <> 0 Then Exit Sub
        If QaidGridDraftKey(row) <> "" Then Exit Sub
        ' Format "N" gives 32 hex digits with no hyphens.
        QaidGridSetField(row, QaidGridDraftKeyFieldName, Guid.NewGuid.ToString("N"))
    End Sub

    Private Function QaidGridDraftKeyExists(ByVal table As DataTable, ByVal draftKey As String) As Boolean
        ' A blank key, or a table without the draft-key column, never matches.
        If IsNothing(table) OrElse draftKey.Trim = "" OrElse Not table.Columns.Contains(QaidGridDraftKeyFieldName) Then Return False
        For Each row As DataRow In table.Rows
            ' Deleted or unreadable rows are skipped, so a deleted row's key does not count as
            ' present.
            If Not QaidGridRowCanRead(row) Then Continue For
            If QaidGridDraftKey(row) = draftKey Then Return True
        Next
        Return False
    End Function

    Private Sub QaidGridHideDraftKeyColumn()
        ' No-op when the grid has no draft-key column; otherwise the key stays in the data but
        ' cannot be seen or edited.
        Dim column As DevExpress.XtraGrid.Columns.GridColumn = GridView1.Columns.ColumnByFieldName(QaidGridDraftKeyFieldName)
        If IsNothing(column) Then Exit Sub
        column.Visible = False
        column.OptionsColumn.AllowEdit = False
        column.OptionsColumn.ReadOnly = True
    End Sub
    Private Sub QaidGridEnsureDataSource()
        ' An already bound DataTable is kept with its rows; only a missing or non-DataTable source
        ' is replaced by an empty table.
        If TypeOf GridControl1.DataSource Is DataTable Then Exit Sub
        GridControl1.DataSource = QaidGridCreateEmptyTable()
    End Sub

    Private Function QaidGridGetDataRow(ByVal rowHandle As Integer) As DataRow
        ' GetDataRow is tried first; if it returns nothing readable, the row object is tried as a
        ' DataRowView. Nothing is returned when neither gives a readable row.
        Dim row As DataRow = GridView1.GetDataRow(rowHandle)
        If QaidGridRowCanRead(row) Then Return row

        Dim rowView As DataRowView = TryCast(GridView1.GetRow(rowHandle), DataRowView)
        If Not IsNothing(rowView) AndAlso QaidGridRowCanRead(rowView.Row) Then
            Return rowView.Row
        End If

        Return Nothing
    End Function

    Private Function QaidGridGetDataRow(ByVal rowHandle As Integer, ByVal eventRow As Object) As DataRow
        Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
        Dim eventDataRow As DataRow = TryCast(eventRow, DataRow)
        ' Rows from the event are preferred, but only if they belong to the table now bound to the
        ' grid.
        If QaidGridRowCanRead(eventDataRow) AndAlso Object.ReferenceEquals(eventDataRow.Table, table) Then
            Return eventDataRow
        End If

        Dim eventRowView As DataRowView = TryCast(eventRow, DataRowView)
        If Not IsNothing(eventRowView) AndAlso QaidGridRowCanRead(eventRowView.Row) AndAlso Object.ReferenceEquals(eventRowView.Row.Table, table) Then
            Return eventRowView.Row
        End If

        ' Falls back to the row handle when the event row is missing or unreadable.
        Dim row As DataRow = QaidGridGetDataRow(rowHandle)
        If QaidGridRowCanRead(row) Then Return row

        ' An event row that is readable but belongs to another table is mapped into the bound
        ' table through a row token, and the result may be Nothing.
        If QaidGridRowCanRead(eventDataRow) Then
            Return QaidGridResolveRowToken(QaidGridCreateRowToken(eventDataRow), table)
        End If
        If Not IsNothing(eventRowView) AndAlso QaidGridRowCanRead(eventRowView.Row) Then
            Return QaidGridResolveRowToken(QaidGridCreateRowToken(eventRowView.Row), table)
        End If
        Return Nothing
    End Function

    Private Function QaidGridEnsureFocusedDataRow() As DataRow
        Call QaidGridEnsureDataSource()
        ' Both checks call AddNewRow so there is a row to return. The second excludes
        ' NewItemRowHandle, so a row already added by the first check is not added again.
        If GridView1.FocusedRowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle Then GridView1.AddNewRow()
        If GridView1.FocusedRowHandle < 0 AndAlso GridView1.FocusedRowHandle <> DevExpress.XtraGrid.GridControl.NewItemRowHandle Then GridView1.AddNewRow()
        Return QaidGridGetDataRow(GridView1.FocusedRowHandle)
    End Function

    Private Function QaidGridHasField(ByVal row As DataRow, ByVal fieldName As String) As Boolean
        Return Not IsNothing(row) AndAlso Not IsNothing(row.Table) AndAlso row.Table.Columns.Contains(fieldName)
    End Function

    Private Function QaidGridGetField(ByVal row As DataRow, ByVal fieldName As String) As Object
        If Not QaidGridHasField(row, fieldName) OrElse Not QaidGridRowCanRead(row) Then Return Nothing
        Try
            ' Proposed is read before Current, so values being edited but not yet committed are
            ' what callers see. A failed read falls through and returns Nothing, and a DBNull
            ' value is returned unchanged.
            If QaidGridRowHasVersion(row, DataRowVersion.Proposed) Then Return row(fieldName, DataRowVersion.Proposed)
            If QaidGridRowHasVersion(row, DataRowVersion.Current) Then Return row(fieldName, DataRowVersion.Current)
        Catch
            ' Fall through to a neutral value.
        End Try
        Return Nothing
    End Function

End Class
