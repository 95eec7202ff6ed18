' Closes one open cash shift by having the user enter actual counted amounts for each cash or bank
' account row, then handing those rows to SilaShiftService for the close. On load, the form checks
' the schema, the user's right to close, and the shift's state, then binds the service's account
' rows to the grid. As ActualAmount or RemainingAmount is edited, each row's difference and its
' shortage and surplus split are recomputed, and cell colours follow the sign of the difference.
' Saving recomputes every row, requires an actual on each one, and offers a pending-documents
' review. It then closes the shift asynchronously while a busy flag blocks re-entry and form
' closing, and finally opens the close report.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSplashScreen

Public Class FrmShiftClose

    ''' <summary>
    ''' Shift being closed, resolved in Load from SelectedShiftID or the service's open shift; zero
    ''' means none was found and the form closes.
    ''' </summary>
    Private CurrentShiftID As Long
    ''' <summary>
    ''' DataTable bound to the grid and later passed whole to CloseShiftByAccountsAsync; edits in
    ''' the grid write straight into these rows, and several methods re-read it from the grid's
    ''' DataSource if it is Nothing.
    ''' </summary>
    Private AccountCloseRows As DataTable
    ''' <summary>
    ''' True only while SetCloseBusy(True) is in effect; it blocks a second save click and cancels
    ''' any attempt to close the form.
    ''' </summary>
    Private _isClosing As Boolean
    ''' <summary>
    ''' Optional shift to close, set by the caller before showing the form; zero lets Load fall back
    ''' to the open shift.
    ''' </summary>
    Public Property SelectedShiftID As Long

    ''' <summary>
    ''' Event handlers are wired here rather than with Handles, so Load, save, grid editing, styling
    ''' and resizing all depend on this constructor running after InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler GridViewAccountClose.CellValueChanged, AddressOf GridViewAccountClose_CellValueChanged
        AddHandler GridViewAccountClose.RowCellStyle, AddressOf GridViewAccountClose_RowCellStyle
        AddHandler GridAccountClose.SizeChanged, AddressOf GridAccountClose_SizeChanged
        AddHandler RepositoryItemSettlementTree.ButtonClick, AddressOf RepositoryItemSettlementTree_ButtonClick
        AddHandler BtnSave.Click, AddressOf BtnSave_Click
        AddHandler Me.Load, AddressOf FrmShiftClose_Load
    End Sub

    ''' <summary>
    ''' Resizing before any columns exist (before the grid is bound in Load) is ignored, because the
    ''' width policy would have nothing to spread.
    ''' </summary>
    Private Sub GridAccountClose_SizeChanged(sender As Object, e As EventArgs)
        If GridViewAccountClose Is Nothing OrElse GridViewAccountClose.Columns.Count = 0 Then Return
        ApplyAccountCloseGridWidthPolicy()
    End Sub

    Private Sub FrmShiftClose_Load(sender As Object, e As EventArgs)
        If Not SilaShiftService.EnsureShiftSchemaReady() Then
            Me.Close()
            Return
        End If

        If Not SilaShiftService.CanCurrentUserCloseShift(True) Then
            Me.Close()
            Return
        End If

        CurrentShiftID = CLng(OBJ.ToDec(Me.SelectedShiftID))
        ' When no shift ID was passed in, the open shift from SilaShiftService.GetOpenShiftID
        ' is used.
        If CurrentShiftID = 0 Then CurrentShiftID = SilaShiftService.GetOpenShiftID(-1)
        ' A zero ID here means neither the caller nor the service supplied a shift, so there is
        ' nothing to close.
        If CurrentShiftID = 0 Then
            XtraMessageBox.Show("اختر وردية مفتوحة للإقفال", "إقفال وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
            Return
        End If

        Dim row As DataRow = SilaShiftService.GetShiftRow(CurrentShiftID)
        If row Is Nothing Then
            XtraMessageBox.Show("الوردية المحددة غير موجودة", "إقفال وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
            Return
        End If

        ' Any nonzero ShiftStatus is treated as already closed; if the column is absent, the check
        ' is skipped and the shift is assumed open.
        If row.Table.Columns.Contains("ShiftStatus") AndAlso OBJ.ToDec(row("ShiftStatus")) <> 0 Then
            XtraMessageBox.Show("هذه الوردية مقفلة بالفعل", "إقفال وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
            Return
        End If

        ' Totals and account rows are fetched separately for the same shift; the grid must be
        ' bound before FormatAccountCloseGrid, because formatting works on the columns created by
        ' binding.
        Dim closeTotals As SilaShiftCashTotals = SilaShiftService.GetShiftCloseTotals(CurrentShiftID)
        AccountCloseRows = SilaShiftService.GetShiftAccountCloseRows(CurrentShiftID)
        GridAccountClose.DataSource = AccountCloseRows
        FormatAccountCloseGrid()
        ' Falls back to the numeric shift ID when ShiftNo is missing or blank.
        TxtShiftNo.Text = If(row.Table.Columns.Contains("ShiftNo") AndAlso Convert.ToString(row("ShiftNo")).Trim() <> "", Convert.ToString(row("ShiftNo")), CurrentShiftID.ToString())
        TxtUser.Text = Convert.ToString(row("UserName"))
        TxtKhazena.Text = Convert.ToString(row("KhazenaName"))
        TxtCardKhazena.Text = closeTotals.CardKhazenaName
        ' The summary boxes are filled from these totals fields exactly as assigned, for example
        ' TxtExpectedCash shows BankBookBalance, all formatted with three decimals.
        TxtOpeningCash.Text = OBJ.ToDec(closeTotals.OpeningCash, "n3")
        TxtOpeningBank.Text = OBJ.ToDec(closeTotals.OpeningBank, "n3")
        TxtOperatingDebit.Text = OBJ.ToDec(closeTotals.CashOperatingDebit, "n3")
        TxtOperatingCredit.Text = OBJ.ToDec(closeTotals.CashOperatingCredit, "n3")
        TxtExpectedBeforeSettlement.Text = OBJ.ToDec(closeTotals.CashBookBalance, "n3")
        TxtSettlementDelivered.Text = OBJ.ToDec(closeTotals.BankOperatingDebit, "n3")
        TxtSettlementReceived.Text = OBJ.ToDec(closeTotals.BankOperatingCredit, "n3")
        TxtExpectedCash.Text = OBJ.ToDec(closeTotals.BankBookBalance, "n3")

    End Sub

    ''' <summary>
    ''' Every column is first made read-only and given its default widths; later steps hide columns,
    ''' reopen four for editing and set formats, so this order matters. An exception anywhere in the
    ''' Try stops formatting at that point and is swallowed, letting the form still open.
    ''' </summary>
    Private Sub FormatAccountCloseGrid()
        Try
            For Each column As GridColumn In GridViewAccountClose.Columns
                column.AppearanceCell.Options.UseTextOptions = True
                column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                column.AppearanceHeader.Options.UseTextOptions = True
                column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                column.OptionsColumn.AllowEdit = False
                column.OptionsColumn.ReadOnly = True
                column.MinWidth = GetAccountCloseColumnMinWidth(column.FieldName)
                column.Width = GetAccountCloseColumnWidth(column.FieldName)
            Next

            GridViewAccountClose.OptionsSelection.EnableAppearanceFocusedCell = False
            GridViewAccountClose.FocusRectStyle = DrawFocusRectStyle.CellFocus
            GridViewAccountClose.OptionsView.ColumnAutoWidth = False
            GridViewAccountClose.HorzScrollVisibility = ScrollVisibility.Auto

            GridViewAccountClose.Appearance.FooterPanel.Options.UseTextOptions = True
            GridViewAccountClose.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            GridViewAccountClose.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            GridViewAccountClose.Appearance.GroupRow.Options.UseTextOptions = True
            GridViewAccountClose.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            GridViewAccountClose.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            GridViewAccountClose.Appearance.GroupFooter.Options.UseTextOptions = True
            GridViewAccountClose.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            GridViewAccountClose.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

            ' Technical ID and flag columns are hidden and removed from the column chooser, so the
            ' user cannot bring them back.
            HideAccountCloseColumn("ShiftAccountCloseID")
            HideAccountCloseColumn("ShiftID")
            HideAccountCloseColumn("AccountType")
            HideAccountCloseColumn("TreeID")
            HideAccountCloseColumn("SettlementTreeID")
            HideAccountCloseColumn("UserNo")
            HideAccountCloseColumn("SettlementQaidID")
            HideAccountCloseColumn("HasSavedClose")
            HideAccountCloseColumn("AjezAmount")
            HideAccountCloseColumn("FaiedAmount")

            SetAccountCloseCaption("AccountTypeName", "النوع")
            SetAccountCloseCaption("TreeName", "الحساب")
            SetAccountCloseCaption("SettlementTreeName", "حساب التسوية")
            SetAccountCloseCaption("UserName", "المستخدم")
            SetAccountCloseCaption("OpeningBalance", "الافتتاحي")
            SetAccountCloseCaption("OperatingDebit", "وارد")
            SetAccountCloseCaption("OperatingCredit", "صادر")
            SetAccountCloseCaption("BookBalance", "دفتري")
            SetAccountCloseCaption("ActualAmount", "فعلي")
            SetAccountCloseCaption("RemainingAmount", "باقي")
            SetAccountCloseCaption("DifferenceAmount", "فرق")
            SetAccountCloseCaption("AjezAmount", "عجز")
            SetAccountCloseCaption("FaiedAmount", "زيادة")
            SetAccountCloseCaption("AccountNote", "ملاحظة")

            ' These columns start hidden but stay in the column chooser, so the user can show them
            ' on demand.
            HideAccountCloseColumnToChooser("UserName")
            HideAccountCloseColumnToChooser("OpeningBalance")
            HideAccountCloseColumnToChooser("OperatingDebit")
            HideAccountCloseColumnToChooser("OperatingCredit")

            ' Only these four columns become editable after the blanket read-only loop above;
            ' ActualAmount and RemainingAmount edits drive the recalculation in CellValueChanged.
            AllowAccountCloseEdit("ActualAmount")
            AllowAccountCloseEdit("RemainingAmount")
            AllowAccountCloseEdit("SettlementTreeName")
            AllowAccountCloseEdit("AccountNote")

            ' The settlement account is chosen through a button editor, not typed, so
            ' RepositoryItemSettlementTree_ButtonClick fills both its ID and name.
            Dim settlementColumn As GridColumn = GridViewAccountClose.Columns.ColumnByFieldName("SettlementTreeName")
            If settlementColumn IsNot Nothing Then
                settlementColumn.ColumnEdit = RepositoryItemSettlementTree
            End If

            ' Absent fields are skipped, so the same list works whether or not the service returns
            ' every amount column.
            For Each numericColumnName As String In {"OpeningBalance", "OperatingDebit", "OperatingCredit", "BookBalance", "ActualAmount", "RemainingAmount", "DifferenceAmount", "AjezAmount", "FaiedAmount"}
                Dim numericColumn As GridColumn = GridViewAccountClose.Columns.ColumnByFieldName(numericColumnName)
                If numericColumn IsNot Nothing Then
                    numericColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                    numericColumn.DisplayFormat.FormatString = "n3"
                End If
            Next

            ' Hidden columns are re-applied just before widths are computed, because the width
            ' policy counts visible columns only.
            EnforceAccountCloseHiddenColumns()
            ApplyAccountCloseGridWidthPolicy()

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Each call resets visible columns to their preferred widths, then spreads any spare grid
    ''' width evenly, so repeated resizes do not keep growing the columns. When the grid is narrower
    ''' than the total, the preferred widths stay and the horizontal scrollbar takes over.
    ''' </summary>
    Private Sub ApplyAccountCloseGridWidthPolicy()
        Dim visibleColumns As New List(Of GridColumn)()
        For Each column As GridColumn In GridViewAccountClose.Columns
            If column.Visible Then visibleColumns.Add(column)
        Next
        If visibleColumns.Count = 0 Then Return
        Dim totalWidth As Integer = 0
        For Each column As GridColumn In visibleColumns
            column.MinWidth = GetAccountCloseColumnMinWidth(column.FieldName)
            column.Width = Math.Max(GetAccountCloseColumnWidth(column.FieldName), column.MinWidth)
            totalWidth += column.Width
        Next
        ' Usable width is the grid's client width less 24; a missing grid gives 0, which leaves
        ' the preferred widths unchanged.
        Dim availableWidth As Integer = If(GridAccountClose Is Nothing, 0, GridAccountClose.ClientSize.Width - 24)
        If availableWidth <= totalWidth Then Return
        Dim extraWidth As Integer = availableWidth - totalWidth
        ' The spare width is split evenly and the leftover pixels go one each to the first
        ' columns. For example, 179 spare pixels over 8 columns gives 22 each, with 3 left, so the
        ' first three get 23.
        Dim widthPerColumn As Integer = CInt(Math.Floor(extraWidth / visibleColumns.Count))
        Dim remainder As Integer = extraWidth Mod visibleColumns.Count
        For Each column As GridColumn In visibleColumns
            column.Width += widthPerColumn
            If remainder > 0 Then
                column.Width += 1
                remainder -= 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Amount columns may shrink to 70 pixels; every other field keeps at least 90.
    ''' </summary>
    Private Function GetAccountCloseColumnMinWidth(fieldName As String) As Integer
        Select Case fieldName
            Case "OpeningBalance", "OperatingDebit", "OperatingCredit", "BookBalance", "ActualAmount", "RemainingAmount", "DifferenceAmount", "AjezAmount", "FaiedAmount"
                Return 70
            Case Else
                Return 90
        End Select
    End Function

    ''' <summary>
    ''' Preferred widths are 150 for account and note text, 120 for user, and 80 for amounts; any
    ''' other field gets 90, which equals its minimum.
    ''' </summary>
    Private Function GetAccountCloseColumnWidth(fieldName As String) As Integer
        Select Case fieldName
            Case "TreeName", "AccountNote"
                Return 150
            Case "SettlementTreeName"
                Return 150
            Case "UserName"
                Return 120
            Case "OpeningBalance", "OperatingDebit", "OperatingCredit", "BookBalance", "ActualAmount", "RemainingAmount", "DifferenceAmount", "AjezAmount", "FaiedAmount"
                Return 80
            Case Else
                ' For non-amount fields, the minimum is 90, so this branch yields 90.
                Return Math.Max(90, GetAccountCloseColumnMinWidth(fieldName))
        End Select
    End Function

    ''' <summary>
    ''' Unlike HideAccountCloseColumnToChooser, this also removes the column from the customization
    ''' form, so the user cannot re-show it.
    ''' </summary>
    Private Sub HideAccountCloseColumn(fieldName As String)
        Dim column As GridColumn = GridViewAccountClose.Columns.ColumnByFieldName(fieldName)
        If column IsNot Nothing Then
            column.Visible = False
            column.OptionsColumn.ShowInCustomizationForm = False
        End If
    End Sub

    Private Sub HideAccountCloseColumnToChooser(fieldName As String)
        Dim column As GridColumn = GridViewAccountClose.Columns.ColumnByFieldName(fieldName)
        If column IsNot Nothing Then
            column.Visible = False
            column.OptionsColumn.AllowShowHide = True
            column.OptionsColumn.ShowInCustomizationForm = True
        End If
    End Sub

    Private Sub EnforceAccountCloseHiddenColumns()
        HideAccountCloseColumn("ShiftAccountCloseID")
        HideAccountCloseColumn("ShiftID")
        HideAccountCloseColumn("AccountType")
        HideAccountCloseColumn("TreeID")
        HideAccountCloseColumn("SettlementTreeID")
        HideAccountCloseColumn("UserNo")
        HideAccountCloseColumn("SettlementQaidID")
        HideAccountCloseColumn("HasSavedClose")
        HideAccountCloseColumn("AjezAmount")
        HideAccountCloseColumn("FaiedAmount")
    End Sub

    Private Sub SetAccountCloseCaption(fieldName As String, caption As String)
        Dim column As GridColumn = GridViewAccountClose.Columns.ColumnByFieldName(fieldName)
        If column IsNot Nothing Then column.Caption = caption
    End Sub

    Private Sub AllowAccountCloseEdit(fieldName As String)
        Dim column As GridColumn = GridViewAccountClose.Columns.ColumnByFieldName(fieldName)
        If column IsNot Nothing Then
            column.OptionsColumn.AllowEdit = True
            column.OptionsColumn.ReadOnly = False
        End If
    End Sub

    ''' <summary>
    ''' Only the two amount inputs trigger recalculation; edits to the note or settlement account
    ''' leave the difference untouched.
    ''' </summary>
    Private Sub GridViewAccountClose_CellValueChanged(sender As Object, e As CellValueChangedEventArgs)
        If e.Column Is Nothing Then Return
        If e.Column.FieldName = "ActualAmount" OrElse e.Column.FieldName = "RemainingAmount" Then
            RecalculateAccountCloseRow(e.RowHandle)
            GridViewAccountClose.RefreshRow(e.RowHandle)
        End If
    End Sub

    ''' <summary>
    ''' Works on the focused row, since the button belongs to the editor of the cell being edited;
    ''' group and other negative handles are ignored.
    ''' </summary>
    Private Sub RepositoryItemSettlementTree_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        Dim rowHandle As Integer = GridViewAccountClose.FocusedRowHandle
        If rowHandle < 0 Then Return

        Dim row As DataRow = GridViewAccountClose.GetDataRow(rowHandle)
        If row Is Nothing Then Return

        ' The Clear button resets the settlement account to ID 0 and an empty name without opening
        ' the search.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Clear Then
            row("SettlementTreeID") = 0
            row("SettlementTreeName") = ""
            GridViewAccountClose.RefreshRow(rowHandle)
            Return
        End If

        Dim accountType As String = Convert.ToString(row("AccountType"))
        Dim accountTreeID As Long = CLng(OBJ.ToDec(row("TreeID")))
        ' The root of the candidate accounts depends on the row type; a root of 0 means none is
        ' configured, so the search cannot be limited and is refused.
        Dim settlementRootID As Long = GetSettlementRootID(accountType)
        If settlementRootID = 0 Then
            XtraMessageBox.Show("لم يتم تحديد أصل حسابات التسوية في شجرة الحسابات", "إقفال وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The filter column is named from the root's level plus one; for example, a root at level
        ' 2 filters on TreeID_3 equal to the root ID.
        Dim rootLevel As Long = CLng(OBJ.ToDec(OBJ.GetValue("SELECT TreeLevel FROM TblTree WHERE TreeID=" & OBJ.ToDec(settlementRootID), "TreeLevel")))
        Dim selectedTreeField As String = "TreeID_" & (rootLevel + 1).ToString()

        Using frm As New FrmSearchTree()
            frm.Text = "اختيار حساب التسوية"
            frm.ChildOnly = False
            ' Candidates exclude the row's own account and the root itself, and the last condition
            ' drops any account that is some other account's parent, leaving only leaf accounts.
            frm.SQLConditional = " WHERE a.TreeID<>" & OBJ.ToDec(accountTreeID) &
                " AND a.TreeID<>" & OBJ.ToDec(settlementRootID) &
                " AND a.TreeID IN (SELECT TreeID FROM ViewTree WHERE " & selectedTreeField & "=" & OBJ.ToDec(settlementRootID) & ")" &
                " AND a.TreeID NOT IN (SELECT TreeParentID FROM TblTree WHERE ISNULL(TreeParentID,0)<>0)"
            frm.PrepareForDialog(Nothing)
            frm.ShowDialog(Me)
            ' A TreeID of 0 after the dialog means nothing was picked, so the row keeps its
            ' current settlement account.
            If frm.TreeID = 0 Then Return
            row("SettlementTreeID") = frm.TreeID
            row("SettlementTreeName") = frm.TreeName
            GridViewAccountClose.RefreshRow(rowHandle)
        End Using
    End Sub

    ''' <summary>
    ''' A "Bank" row uses TreeID_Bank when that column exists; every other case, including a Bank
    ''' row without that column, falls back to TreeID_Khazena. A missing TreeDr, a missing column or
    ''' an error returns 0.
    ''' </summary>
    Private Function GetSettlementRootID(accountType As String) As Long
        Try
            If TreeDr Is Nothing Then Return 0
            If accountType = "Bank" AndAlso TreeDr.Table.Columns.Contains("TreeID_Bank") Then
                Return CLng(OBJ.ToDec(TreeDr("TreeID_Bank")))
            End If
            If TreeDr.Table.Columns.Contains("TreeID_Khazena") Then
                Return CLng(OBJ.ToDec(TreeDr("TreeID_Khazena")))
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' The whole row is tinted for a shortage or surplus only once an actual has been entered, so
    ''' untouched rows are not shown as short.
    ''' </summary>
    Private Sub GridViewAccountClose_RowCellStyle(sender As Object, e As RowCellStyleEventArgs)
        If e.RowHandle < 0 OrElse e.Column Is Nothing Then Return

        Dim row As DataRow = GridViewAccountClose.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return

        Dim actualBlank As Boolean = IsAccountCloseValueBlank(row, "ActualAmount")
        Dim difference As Object = OBJ.ToDec(row("DifferenceAmount"))
        Dim isShortage As Object = Not actualBlank AndAlso difference < 0
        Dim isSurplus As Object = Not actualBlank AndAlso difference > 0

        If isShortage Then
            e.Appearance.BackColor = Color.FromArgb(255, 235, 238)
            e.Appearance.ForeColor = Color.FromArgb(183, 28, 28)
        ElseIf isSurplus Then
            e.Appearance.BackColor = Color.FromArgb(227, 242, 253)
            e.Appearance.ForeColor = Color.FromArgb(13, 71, 161)
        End If

        ' ActualAmount and RemainingAmount always take their own fixed input colours, overriding
        ' the row tint; DifferenceAmount gets a stronger shade of the row tint plus bold.
        Select Case e.Column.FieldName
            Case "ActualAmount"
                e.Appearance.BackColor = Color.FromArgb(232, 245, 233)
                e.Appearance.ForeColor = Color.FromArgb(27, 94, 32)
            Case "RemainingAmount"
                e.Appearance.BackColor = Color.FromArgb(255, 243, 224)
                e.Appearance.ForeColor = Color.FromArgb(230, 81, 0)
            Case "DifferenceAmount"
                If isShortage Then
                    e.Appearance.BackColor = Color.FromArgb(255, 205, 210)
                    e.Appearance.ForeColor = Color.FromArgb(183, 28, 28)
                    e.Appearance.FontStyleDelta = FontStyle.Bold
                ElseIf isSurplus Then
                    e.Appearance.BackColor = Color.FromArgb(187, 222, 251)
                    e.Appearance.ForeColor = Color.FromArgb(13, 71, 161)
                    e.Appearance.FontStyleDelta = FontStyle.Bold
                End If
        End Select

        ' Called last so it receives the appearance after all colour choices above.
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

    ''' <summary>
    ''' Difference is actual plus remaining minus book balance, split into shortage and surplus. For
    ''' example, actual 950, remaining 30 and book 1000 give a difference of -20, so AjezAmount is
    ''' 20 and FaiedAmount is 0. Errors are swallowed, which can leave the row partly updated.
    ''' </summary>
    Private Sub RecalculateAccountCloseRow(rowHandle As Integer)
        Try
            Dim row As DataRow = GridViewAccountClose.GetDataRow(rowHandle)
            If row Is Nothing Then Return

            ' A blank actual clears the difference to DBNull rather than 0, so the row counts as
            ' unentered and not as a full shortage.
            If IsAccountCloseValueBlank(row, "ActualAmount") Then
                row("DifferenceAmount") = DBNull.Value
                row("AjezAmount") = 0D
                row("FaiedAmount") = 0D
                Return
            End If

            ' A blank remaining amount is written back as 0 so the saved row holds a number.
            If IsAccountCloseValueBlank(row, "RemainingAmount") Then row("RemainingAmount") = 0D

            Dim difference = OBJ.ToDec(row("ActualAmount")) + OBJ.ToDec(row("RemainingAmount")) - OBJ.ToDec(row("BookBalance"))
            row("DifferenceAmount") = difference
            row("AjezAmount") = If(difference < 0, Math.Abs(difference), CDec(0))
            row("FaiedAmount") = If(difference > 0, difference, CDec(0))
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Same per-row formula as RecalculateAccountCloseRow, applied to every row before saving so
    ''' rows never edited in the grid also carry current values.
    ''' </summary>
    Private Sub RecalculateAllAccountCloseRows()
        Try
            ' Commits any value still in an open cell editor first; otherwise the last typed
            ' amount would be missed by the loop.
            GridViewAccountClose.PostEditor()
            GridViewAccountClose.UpdateCurrentRow()
        Catch
        End Try

        If AccountCloseRows Is Nothing Then AccountCloseRows = TryCast(GridAccountClose.DataSource, DataTable)
        If AccountCloseRows Is Nothing Then Return

        For Each row As DataRow In AccountCloseRows.Rows
            If IsAccountCloseValueBlank(row, "ActualAmount") Then
                row("DifferenceAmount") = DBNull.Value
                row("AjezAmount") = 0D
                row("FaiedAmount") = 0D
            Else
                If IsAccountCloseValueBlank(row, "RemainingAmount") Then row("RemainingAmount") = 0D
                Dim difference = OBJ.ToDec(row("ActualAmount")) + OBJ.ToDec(row("RemainingAmount")) - OBJ.ToDec(row("BookBalance"))
                row("DifferenceAmount") = difference
                row("AjezAmount") = If(difference < 0, Math.Abs(difference), CDec(0))
                row("FaiedAmount") = If(difference > 0, difference, CDec(0))
            End If
        Next

        GridViewAccountClose.RefreshData()
    End Sub

    ''' <summary>
    ''' A missing column, Nothing, DBNull or a whitespace-only string counts as blank; a zero does
    ''' not, so an entered 0 passes validation.
    ''' </summary>
    Private Function IsAccountCloseValueBlank(row As DataRow, fieldName As String) As Boolean
        If row Is Nothing OrElse Not row.Table.Columns.Contains(fieldName) Then Return True
        Dim value As Object = row(fieldName)
        If value Is Nothing OrElse IsDBNull(value) Then Return True
        Return Convert.ToString(value).Trim() = ""
    End Function

    ''' <summary>
    ''' Stops at the first row with no actual, explains that even zero must be typed, and places the
    ''' cursor there. An unbound grid passes, since there are no rows to check.
    ''' </summary>
    Private Function ValidateAccountCloseManualActuals() As Boolean
        If AccountCloseRows Is Nothing Then AccountCloseRows = TryCast(GridAccountClose.DataSource, DataTable)
        If AccountCloseRows Is Nothing Then Return True

        For Each row As DataRow In AccountCloseRows.Rows
            If IsAccountCloseValueBlank(row, "ActualAmount") Then
                XtraMessageBox.Show("يجب إدخال الفعلي لكل خزينة/مصرف في الإقفال، حتى لو كانت القيمة صفر.", "إقفال وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                FocusAccountCloseRow(row, "ActualAmount")
                Return False
            End If
        Next

        Return True
    End Function

    Private Sub FocusAccountCloseRow(row As DataRow, fieldName As String)
        Try
            ' The DataTable index is turned into a grid handle, which keeps focus correct when the
            ' grid is sorted; a row hidden by a filter gives a negative handle and is skipped.
            Dim rowHandle = GridViewAccountClose.GetRowHandle(AccountCloseRows.Rows.IndexOf(row))
            If rowHandle < 0 Then Return
            GridViewAccountClose.FocusedRowHandle = rowHandle
            Dim column = GridViewAccountClose.Columns.ColumnByFieldName(fieldName)
            If column IsNot Nothing Then GridViewAccountClose.FocusedColumn = column
            GridViewAccountClose.ShowEditor()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Rows without a note are skipped, and the rest are joined with " | ". For example, two notes
    ''' give "Cash A : short | Bank B : late", and a row with no account name contributes the note
    ''' alone.
    ''' </summary>
    Private Function BuildCloseNoteFromAccountRows() As String
        If AccountCloseRows Is Nothing Then AccountCloseRows = TryCast(GridAccountClose.DataSource, DataTable)
        If AccountCloseRows Is Nothing Then Return ""

        Dim notes As New List(Of String)()
        For Each row As DataRow In AccountCloseRows.Rows
            Dim note As String = Convert.ToString(row("AccountNote")).Trim()
            If note = "" Then Continue For
            Dim accountName As String = Convert.ToString(row("TreeName")).Trim()
            If accountName <> "" Then
                notes.Add(accountName & " : " & note)
            Else
                notes.Add(note)
            End If
        Next
        Return String.Join(" | ", notes.ToArray())
    End Function

    ''' <summary>
    ''' Returns True when the close may go on. An empty message or a No answer proceeds; Yes opens
    ''' the shift analysis on its pending review and returns False, so the close is abandoned.
    ''' </summary>
    Private Function ConfirmPendingDocumentsBeforeClose(shiftID As Long, message As String) As Boolean
        If message.Trim() = "" Then Return True

        Dim answer = XtraMessageBox.Show(message, "تحقق من الحركات المعلقة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        If answer = DialogResult.No Then Return True

        Using analysis As New FrmShiftAnalysis()
            analysis.SelectedShiftID = shiftID
            analysis.ShowPendingReviewOnLoad = True
            analysis.ShowDialog(Me)
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Disables the save button and grid and shows a wait form while work runs; wait-form errors
    ''' are ignored so the busy flag still changes.
    ''' </summary>
    Private Sub SetCloseBusy(isBusy As Boolean, Optional description As String = "")
        _isClosing = isBusy
        BtnSave.Enabled = Not isBusy
        GridAccountClose.Enabled = Not isBusy
        If isBusy Then
            Try : SplashScreenManager.ShowDefaultWaitForm("إقفال وردية", description) : Catch : End Try
        Else
            Try : SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
        End If
    End Sub

    ''' <summary>
    ''' Any close attempt while a save is in progress is cancelled, including Escape and the
    ''' window's close button; the save path clears the flag before it calls Close.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
        If _isClosing Then
            e.Cancel = True
            Return
        End If

        MyBase.OnFormClosing(e)
    End Sub

    Private Sub FrmShiftClose_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape with no modifier keys is passed to VelratoEscClose.ShouldClose, which decides
        ' whether the form closes.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            If VelratoEscClose.ShouldClose(Me) Then
                e.Handled = True
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flow: commit edits, recompute, validate actuals, check pending documents, confirm, close the
    ''' shift, report the result, then print. Any failed step returns and leaves the form open for
    ''' another try.
    ''' </summary>
    Private Async Sub BtnSave_Click(sender As Object, e As EventArgs)
        If _isClosing Then Return
        GridViewAccountClose.PostEditor()
        GridViewAccountClose.UpdateCurrentRow()
        RecalculateAllAccountCloseRows()
        If Not ValidateAccountCloseManualActuals() Then Return

        ' The shift ID is captured before the awaits so the pending check, the report and the log
        ' messages all use the same shift.
        Dim closingShiftID As Long = CurrentShiftID
        Dim pendingDocumentsMessage As String = ""
        SetCloseBusy(True, "جاري فحص حركات الوردية...")
        Try
            ' If the pending-documents check throws, the user is warned with the same Yes/No
            ' prompt, so a failed check is not taken for having no pending documents.
            pendingDocumentsMessage = Await SilaShiftService.BuildShiftPendingDocumentsMessageAsync(closingShiftID)
        Catch ex As Exception
            Trace.WriteLine("Shift pending audit UI failed. ShiftID=" & closingShiftID.ToString() & "; " & ex.ToString())
            pendingDocumentsMessage = "تعذر فحص الحركات المعلقة داخل الوردية." & vbCrLf & "نعم = التحقق وعرض الحركات المعلقة بدون قفل الوردية." & vbCrLf & "لا = تخطي التحذير وإكمال قفل الوردية."
        Finally
            ' The busy state is cleared before the confirmation prompt, so the wait form is gone
            ' while the user answers.
            SetCloseBusy(False)
        End Try
        If Not ConfirmPendingDocumentsBeforeClose(closingShiftID, pendingDocumentsMessage) Then Return

        ' Re-reads the table from the grid if the field is unset, since the close receives these
        ' rows directly.
        If AccountCloseRows Is Nothing Then AccountCloseRows = TryCast(GridAccountClose.DataSource, DataTable)
        Dim closeResult As SilaShiftCloseResult = Nothing

        SetCloseBusy(True, "جاري إقفال الوردية وحفظ التسويات...")
        Try
            ' An exception during the close is turned into a failure result, so every error
            ' reaches the user through the same message path below.
            closeResult = Await SilaShiftService.CloseShiftByAccountsAsync(CurrentShiftID, AccountCloseRows, BuildCloseNoteFromAccountRows(), 0, Nothing)
        Catch ex As Exception
            Trace.WriteLine("Shift close UI failed. ShiftID=" & CurrentShiftID.ToString() & "; " & ex.ToString())
            closeResult = SilaShiftCloseResult.Failure(CurrentShiftID, "تعذر إقفال الوردية بسبب خطأ غير متوقع. لم يتم اعتماد نتيجة الإقفال، ويمكن المحاولة بعد تحديث حالة الوردية.")
        Finally
            SetCloseBusy(False)
        End Try
        If closeResult Is Nothing Then
            XtraMessageBox.Show("تعذر إقفال الوردية. لم يتم استلام نتيجة العملية.", "إقفال وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' On failure, the service's message is shown and the form stays open with the entered
        ' amounts intact.
        If Not closeResult.IsSuccess Then
            Dim icon = If(closeResult.Outcome = SilaShiftCloseOutcome.Unknown, MessageBoxIcon.Warning, MessageBoxIcon.Warning)
            XtraMessageBox.Show(closeResult.Message, "إقفال وردية", MessageBoxButtons.OK, icon)
            Return
        End If

        ' A blank success message from the service is replaced by a default success text.
        XtraMessageBox.Show(If(String.IsNullOrWhiteSpace(closeResult.Message), "تم إقفال الوردية بنجاح", closeResult.Message), "إقفال وردية", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The close report is opened for printing after the shift is already closed; if it fails,
        ' the close still stands, and the user is told to print it later from the shift analysis.
        If OBJ.ToDec(closingShiftID) <> 0 Then
            Try
                Using analysis As New FrmShiftAnalysis()
                    analysis.SelectedShiftID = closingShiftID
                    analysis.AutoPrintCloseReport = True
                    analysis.CloseAfterAutoPrintIfNoAnalysisPermission = True
                    analysis.ShowDialog(Me)
                End Using
            Catch ex As Exception
                Trace.WriteLine("Shift close report failed. ShiftID=" & closingShiftID.ToString() & "; " & ex.ToString())
                XtraMessageBox.Show("تم إقفال الوردية بنجاح، لكن تعذر فتح معاينة تقرير الإقفال. يمكنك طباعته لاحقاً من تحليل الورديات.", "إقفال وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End If
        ' DialogResult OK tells the caller the shift was closed, even when the report step failed.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
