' Lets the operator collect supplier bids for one purchase request, compare them, and turn the
' chosen lines into pending purchase orders. ReloadAsync loads the bids (_quotes) and the
' remaining request lines (_lines) on a worker task. BindAll then builds a supplier-terms table
' and adds one price column per bid to the lines table. Every command first calls CaptureEdits,
' which copies grid values back into _quotes, because BindAll rebuilds both grids from _quotes and
' would otherwise drop typed values. Adding and removing a supplier are written to the database
' immediately, each in its own transaction, while prices and terms are written only by SaveQuotes
' or by BtnGenerate_Click. BtnGenerate_Click saves and creates the orders in one transaction.
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Data.SqlClient

''' <summary>
''' Supplier bids and comparison for a purchase-request invoice. The operator
''' registers candidate suppliers, enters each supplier's price per request
''' line plus offer terms (lead days, payment terms, validity, note), compares
''' them in a grid with suppliers on columns and request lines on rows
''' (cheapest per line and fastest supplier highlighted), and generates one
''' pending purchase order per chosen supplier. All data access goes through
''' <see cref="SilaRfqService"/>; the generated orders are exposed in
''' <see cref="CreatedOrders"/>.
''' </summary>
Public Class FrmRfqCompare
    ''' <summary>
    ''' Passed with _fatoraId to every load, save, add, remove, generate, print-header and history
    ''' call; together the two keys select the request whose bids this form edits.
    ''' </summary>
    Private ReadOnly _sheetId As Long
    Private ReadOnly _fatoraId As Long
    ' The bids, aligned with the supplier grid rows; the lines table carries
    ' one P_<SupplierTreeID> decimal column per supplier.
    Private _quotes As New List(Of SilaRfqSupplierQuote)
    ''' <summary>
    ''' Nothing until ReloadAsync finishes. It must carry a LineID column, and BindAll adds ChosenID
    ''' and the P_ price columns to it.
    ''' </summary>
    Private _lines As DataTable
    ''' <summary>
    ''' Rebuilt from _quotes on every BindAll. Its rows are matched back to bids by SupplierTreeID,
    ''' not by position.
    ''' </summary>
    Private _suppliers As DataTable
    ''' <summary>
    ''' Set by a user cell edit or an added supplier. Cleared after a committed save or a reload.
    ''' Read by FormClosing to decide whether to prompt.
    ''' </summary>
    Private _dirty As Boolean
    ''' <summary>
    ''' True only while BindAll writes cells, so Views_CellValueChanged does not count those writes
    ''' as user edits.
    ''' </summary>
    Private _binding As Boolean
    ''' <summary>Orders created by <see cref="BtnGenerate_Click"/>.</summary>
    Public ReadOnly Property CreatedOrders As New List(Of VelratoOrderCreateResult)
    ''' <summary>Name of the purchase-order book the orders were generated in.</summary>
    Public Property OrderBookName As String = String.Empty
    ' The buttons' designer tooltips, remembered so the disable reason can be
    ' added while a button is disabled and the original returns once enabled.
    Private ReadOnly _designerTips As New Dictionary(Of DevExpress.XtraEditors.SimpleButton, String)

    Public Sub New(ByVal sheetId As Long, ByVal fatoraId As Long)
        InitializeComponent()
        _sheetId = sheetId
        _fatoraId = fatoraId
    End Sub

    ''' <summary>
    ''' Numeric form of User, passed as the acting user to every service write and to the order-book
    ''' lookup.
    ''' </summary>
    Private Shared ReadOnly Property Actor As Long
        Get
            Return CLng(OBJ.ToDec(User, Nothing))
        End Get
    End Property

    ''' <summary>Rebinds the supplier grid and the comparison grid from the
    ''' in-memory state (rebuilding the dynamic price columns); the optional
    ''' <paramref name="choices"/> pre-selects the chosen supplier per line.</summary>
    Private Sub BindAll(ByVal choices As Dictionary(Of Long, Long))
        ' Set before any table is touched. The Finally block clears it even when binding throws or
        ' returns early.
        _binding = True
        Try
            ' ---- suppliers ----
            _suppliers = New DataTable With {.Locale = CultureInfo.InvariantCulture}
            _suppliers.Columns.Add("SupplierTreeID", GetType(Long))
            _suppliers.Columns.Add("SupplierName", GetType(String))
            _suppliers.Columns.Add("LeadDays", GetType(Integer))
            _suppliers.Columns.Add("PaymentTerms", GetType(String))
            _suppliers.Columns.Add("ValidUntil", GetType(Date))
            _suppliers.Columns.Add("Note", GetType(String))
            _suppliers.Columns.Add("PricedLines", GetType(Integer))
            ' Missing lead days and validity dates go in as DBNull so the cells show empty.
            ' PricedLines counts the lines this bid has a price for.
            For Each s In _quotes
                _suppliers.Rows.Add(s.SupplierTreeID, s.SupplierName,
                    If(s.LeadDays.HasValue, CObj(s.LeadDays.Value), DBNull.Value),
                    s.PaymentTerms,
                    If(s.ValidUntil.HasValue, CObj(s.ValidUntil.Value), DBNull.Value),
                    s.Note, s.Prices.Count)
            Next
            SuppliersGrid.DataSource = _suppliers
            ' The choice editor is bound to the same table, so its list matches the supplier grid
            ' after every rebind.
            ChosenEditor.DataSource = _suppliers

            ' The supplier grid can bind before the lines are loaded. The comparison part is then
            ' skipped, and the Finally block still runs.
            If _lines Is Nothing Then Return
            ' Added only once and kept across rebinds, so choices already in the rows survive
            ' until the check below.
            If Not _lines.Columns.Contains("ChosenID") Then _lines.Columns.Add("ChosenID", GetType(Long))

            ' ---- comparison grid: rebuild the dynamic price columns ----
            For Each c In _lines.Columns.Cast(Of DataColumn)().
                Where(Function(item) item.ColumnName.StartsWith("P_", StringComparison.Ordinal)).ToList()
                _lines.Columns.Remove(c)
            Next
            For Each col In LinesView.Columns.Cast(Of GridColumn)().
                Where(Function(item) item.FieldName.StartsWith("P_", StringComparison.Ordinal)).ToList()
                LinesView.Columns.Remove(col)
            Next

            ' Price columns go right after the agreed column and the chosen column after them. For
            ' example, agreed at visible index 3 with two bids puts the prices at 4 and 5 and the
            ' chosen column at 6.
            Dim idx As Integer = colLineAgreed.VisibleIndex + 1
            For Each s In _quotes
                ' The field name is built with the invariant culture, so it matches the names
                ' rebuilt in CaptureEdits and LinesView_RowCellStyle.
                Dim f = "P_" & s.SupplierTreeID.ToString(CultureInfo.InvariantCulture)
                _lines.Columns.Add(f, GetType(Decimal))
                Dim col As New GridColumn With {
                    .Name = "col" & f, .FieldName = f, .Caption = s.SupplierName,
                    .ColumnEdit = PriceEditor, .Visible = True, .Width = 110, .MinWidth = 90}
                col.DisplayFormat.FormatType = FormatType.Numeric
                col.DisplayFormat.FormatString = "n3"
                col.ToolTip = "سعر " & s.SupplierName & " للوحدة بعملة الطلب" &
                    If(s.LeadDays.HasValue, " — توريد خلال " & s.LeadDays.Value & " يومًا", "")
                LinesView.Columns.Add(col)
                ' The visible index is set after the column joins the view, in the order of
                ' _quotes.
                col.VisibleIndex = idx
                idx += 1
            Next
            colLineChosen.VisibleIndex = idx

            ' ---- cell values: the supplier prices + restored choices ----
            For Each dr As DataRow In _lines.Rows
                Dim lineId As Long = CLng(dr("LineID"))
                For Each s In _quotes
                    Dim price As Decimal
                    dr("P_" & s.SupplierTreeID.ToString(CultureInfo.InvariantCulture)) =
                        If(s.Prices.TryGetValue(lineId, price), CObj(price), DBNull.Value)
                Next
                Dim chosen As Long
                If choices IsNot Nothing AndAlso choices.TryGetValue(lineId, chosen) AndAlso
                   _quotes.Any(Function(item) item.SupplierTreeID = chosen) Then
                    dr("ChosenID") = chosen
                ElseIf Not IsDBNull(dr("ChosenID")) AndAlso
                       Not _quotes.Any(Function(item) item.SupplierTreeID = CLng(dr("ChosenID"))) Then
                    ' a supplier that is no longer in the list cannot stay chosen
                    dr("ChosenID") = DBNull.Value
                End If
            Next
            ' Rebound after the columns change. CenterView runs afterwards so the new price
            ' columns are centred too.
            LinesGrid.DataSource = _lines
            CenterView(LinesView)
        Finally
            _binding = False
        End Try
    End Sub

    ''' <summary>Centers every header and cell and lets the column headers
    ''' (a full supplier name) wrap instead of being clipped.</summary>
    Private Shared Sub CenterView(ByVal view As GridView)
        ' Panel-level alignment is set first. The per-column loop below covers only the columns
        ' present at call time, so BindAll calls this again after adding price columns.
        For Each app As AppearanceObject In {view.Appearance.HeaderPanel, view.Appearance.Row, view.Appearance.FooterPanel}
            app.Options.UseTextOptions = True
            app.TextOptions.HAlignment = HorzAlignment.Center
            app.TextOptions.VAlignment = VertAlignment.Center
        Next
        For Each col As GridColumn In view.Columns
            For Each app As AppearanceObject In {col.AppearanceHeader, col.AppearanceCell}
                app.Options.UseTextOptions = True
                app.TextOptions.HAlignment = HorzAlignment.Center
                app.TextOptions.VAlignment = VertAlignment.Center
            Next
            col.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Next
    End Sub

    ''' <summary>Commits any open in-place edit into both bound tables and
    ''' copies the grid values back into the in-memory bids (they are
    ''' persisted only by an explicit save).</summary>
    Private Sub CaptureEdits()
        ' CloseEditor and UpdateCurrentRow push a value still in an open editor into its DataRow.
        ' Without them, the last typed cell would be missing from the copy below.
        SuppliersView.CloseEditor()
        SuppliersView.UpdateCurrentRow()
        LinesView.CloseEditor()
        LinesView.UpdateCurrentRow()
        If _suppliers IsNot Nothing Then
            For Each dr As DataRow In _suppliers.Rows
                ' The bid is found by SupplierTreeID, so a sorted or filtered grid still writes
                ' terms to the right bid. Rows with no matching bid are skipped.
                Dim s As SilaRfqSupplierQuote = _quotes.FirstOrDefault(Function(item) item.SupplierTreeID = CLng(dr("SupplierTreeID")))
                If s Is Nothing Then Continue For
                s.LeadDays = If(IsDBNull(dr("LeadDays")), CType(Nothing, Integer?), CInt(dr("LeadDays")))
                s.PaymentTerms = If(IsDBNull(dr("PaymentTerms")), String.Empty, CStr(dr("PaymentTerms")))
                ' Only the date part is kept, so any time component typed into the editor is
                ' dropped.
                s.ValidUntil = If(IsDBNull(dr("ValidUntil")), CType(Nothing, Date?), CDate(dr("ValidUntil")).Date)
                s.Note = If(IsDBNull(dr("Note")), String.Empty, CStr(dr("Note")))
            Next
        End If
        If _lines IsNot Nothing Then
            For Each s In _quotes
                s.Prices.Clear()
                Dim f = "P_" & s.SupplierTreeID.ToString(CultureInfo.InvariantCulture)
                If _lines.Columns.Contains(f) Then
                    For Each dr As DataRow In _lines.Rows
                        If Not IsDBNull(dr(f)) Then s.Prices(CLng(dr("LineID"))) = CDec(dr(f))
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>Per-line choice map read off the comparison grid's ChosenID.</summary>
    Private Function CurrentChoices() As Dictionary(Of Long, Long)
        ' Empty or non-positive ChosenID values are skipped. Keys are LineID values, so a later
        ' row with the same LineID would overwrite an earlier one.
        Dim choices As New Dictionary(Of Long, Long)
        If _lines Is Nothing Then Return choices
        For Each dr As DataRow In _lines.Rows
            If Not IsDBNull(dr("ChosenID")) AndAlso CLng(dr("ChosenID")) > 0 Then
                choices(CLng(dr("LineID"))) = CLng(dr("ChosenID"))
            End If
        Next
        Return choices
    End Function

    ''' <summary>Shows the supplier/line/choice counts and enables the
    ''' commands by whether they could act.</summary>
    Private Sub UpdateStatus()
        ' Before the load finishes there are no lines, so every command that needs lines stays
        ' disabled.
        Dim lineCount = If(_lines Is Nothing, 0, _lines.Rows.Count)
        Dim chosenCount = CurrentChoices().Count
        StatusLabel.Text = "الموردون: " & _quotes.Count & "    |    الأصناف المتبقية: " & lineCount &
            "    |    أصناف لها مورد مختار: " & chosenCount & If(_dirty, "    |    تعديلات غير محفوظة", "")
        ' Generation needs at least one line with a chosen supplier. Finding an order book is
        ' checked later, in BtnGenerate_Click.
        BtnGenerate.Enabled = chosenCount > 0
        BtnCheapest.Enabled = _quotes.Count > 0 AndAlso lineCount > 0
        BtnOneSupplier.Enabled = _quotes.Count > 0 AndAlso lineCount > 0
        BtnRemoveSupplier.Enabled = _quotes.Count > 0
        BtnRfqRequest.Enabled = _quotes.Count > 0 AndAlso lineCount > 0
        ' While a button is disabled its tooltip states the reason.
        Dim noSupplier = "أضف موردًا واحدًا على الأقل أولًا."
        Dim noLines = "لا أصناف متبقية في هذا الطلب."
        ' The reason is picked as if the button were disabled. "No supplier" wins when both
        ' supplier and lines are missing. SetReasonTip shows it only while the button is actually
        ' disabled.
        SetReasonTip(BtnCheapest, If(_quotes.Count = 0, noSupplier, noLines))
        SetReasonTip(BtnOneSupplier, If(_quotes.Count = 0, noSupplier, noLines))
        SetReasonTip(BtnRfqRequest, If(_quotes.Count = 0, noSupplier, noLines))
        SetReasonTip(BtnRemoveSupplier, noSupplier)
        SetReasonTip(BtnGenerate, "اختر موردًا لصنف واحد على الأقل " &
            "(زر «الأرخص لكل سطر» أو «مورد واحد» يختار لك)، وتوليد الأوامر يحتاج " &
            "دفتر «أمر شراء» مفعّلًا فيه «داخل دورة الأوامر».")
    End Sub

    ''' <summary>Adds the disable reason to a disabled command's designer
    ''' tooltip; the designer tooltip returns once the button is enabled.</summary>
    Private Sub SetReasonTip(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal reason As String)
        ' The first call records the designer tooltip. Later calls never mistake a combined tip
        ' for the original. For example, a designer tip "Save" becomes "Save — reason" while
        ' disabled and returns to "Save" when enabled.
        If Not _designerTips.ContainsKey(button) Then _designerTips(button) = If(button.ToolTip, String.Empty)
        Dim designerTip = _designerTips(button)
        button.ToolTip = If(button.Enabled, designerTip,
            If(designerTip = String.Empty, reason, designerTip & " — " & reason))
    End Sub

    ''' <summary>Any cell edit marks unsaved work.</summary>
    Private Sub Views_CellValueChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles SuppliersView.CellValueChanged, LinesView.CellValueChanged
        ' Writes made by BindAll are ignored, so a rebind does not mark the form as having unsaved
        ' edits.
        If _binding Then Return
        _dirty = True
        UpdateStatus()
    End Sub

    ''' <summary>Add a supplier: picks among the candidate suppliers not yet
    ''' added, otherwise from the supplier account tree.</summary>
    Private Sub BtnAddSupplier_Click(sender As Object, e As EventArgs) Handles BtnAddSupplier.Click
        ' Captured first because AddSupplierToRequest ends in BindAll, which rebuilds the grids
        ' from _quotes.
        CaptureEdits()
        Dim supplierName As String = Nothing
        Dim supplierId As Long
        Dim candidates As DataTable
        Try
            Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                candidates = SilaRfqService.SupplierCandidates(con, Nothing)
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر قراءة الموردين.", ex, "FrmRfqCompare.AddSupplier", Me, "", "")
            Return
        End Try
        ' Walks backwards so RemoveAt does not shift rows that are still to be checked. Candidates
        ' whose "no" id is already a bid are removed.
        For i As Integer = candidates.Rows.Count - 1 To 0 Step -1
            If _quotes.Any(Function(item) item.SupplierTreeID = CLng(candidates.Rows(i)("no"))) Then candidates.Rows.RemoveAt(i)
        Next
        ' When every candidate is already added, or none exists, the picker falls back to the
        ' supplier account tree.
        If candidates.Rows.Count > 0 Then
            Using frm As New FrmSearch
                frm.DT = candidates
                frm.Text = "اختيار مورد"
                frm.Height = 460
                frm.GridView1.Columns.ColumnByName("colName").Caption = "المورد"
                frm.ShowDialog(Me)
                supplierId = frm.ReturnedNo
                supplierName = frm.ReturnedName
            End Using
        Else
            Dim picked = PickSupplierFromAccounts()
            If picked Is Nothing Then Return
            supplierId = picked.Item1
            supplierName = picked.Item2
        End If
        ' A non-positive id from either picker ends the add without a message.
        If supplierId <= 0 Then Return
        ' Still needed after filtering, because the account-tree picker can return a supplier that
        ' is already a bid.
        If _quotes.Any(Function(item) item.SupplierTreeID = supplierId) Then
            XtraMessageBox.Show(Me, "هذا المورد مضاف بالفعل إلى هذا الطلب.", "عروض الموردين", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        AddSupplierToRequest(supplierId, supplierName)
    End Sub

    ''' <summary>Picks a supplier from the account tree under the supplier
    ''' roots. Returns the chosen account or Nothing on cancel.</summary>
    Private Function PickSupplierFromAccounts() As Tuple(Of Long, String)
        Dim roots As Long()
        Try
            Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                roots = SilaRfqService.SupplierRoots(con, Nothing)
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر قراءة جذور حسابات الموردين.", ex, "FrmRfqCompare.PickSupplier", Me, "", "")
            Return Nothing
        End Try
        ' No supplier roots means there is nothing to search under, so the user is told and no
        ' picker opens.
        If roots.Length = 0 Then
            XtraMessageBox.Show(Me, "لا يوجد مورد آخر لإضافته.", "عروض الموردين", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End If
        ' The ids are joined in invariant culture into an IN list. For example, roots {12, 40}
        ' give "12,40".
        Dim rootIds = String.Join(",", roots.Select(Function(id) id.ToString(CultureInfo.InvariantCulture)))
        Using frm As New FrmSearchTree
            frm.SubLedgerRole = VelratoSubLedgerPickRole.Party
            frm.SubLedgerTypeHint = "Supplier"
            frm.AllowParties = VelratoPartyLinkService.Active()
            frm.Text = "اختيار مورد"
            frm.Height = 460
            frm.UseDocumentCardRoots(roots)
            ' The TreeType setting of ProgDr decides the filter: a value of 1 matches TreeParentID
            ' against the roots, and any other value matches TreeID_3.
            frm.SQLConditional = If(CLng(OBJ.ToDec(ProgDr("TreeType"), Nothing)) = 1,
                "WHERE (TreeParentID IN (" & rootIds & "))",
                "WHERE (TreeID_3 IN (" & rootIds & " ))")
            frm.ShowDialog(Me)
            Dim id As Long = frm.TreeID
            Dim treeName As String = frm.TreeName
            ' When the picker returned a party instead of an account, the party is resolved to its
            ' posting account, and the name shown becomes that account's display name.
            If id = 0 AndAlso frm.SelectedPartyID > 0 AndAlso frm.SelectedControlTreeID > 0 Then
                id = VelratoPartyLinkService.ResolvePostingAccount(OBJ.SQLconn.ConnectionString, frm.SelectedPartyID, frm.SelectedControlTreeID, "Supplier", VelratoPartyLinkService.CurrentUserNumber())
                If id > 0 Then treeName = VelratoPartyLinkService.AccountDisplayName(OBJ.SQLconn.ConnectionString, id, treeName)
            End If
            If id <= 0 Then Return Nothing
            ' A null name becomes an empty string before trimming.
            Return Tuple.Create(id, If(treeName, String.Empty).Trim())
        End Using
    End Function

    ''' <summary>Persists the supplier and rebinds.</summary>
    Private Sub AddSupplierToRequest(ByVal supplierId As Long, ByVal supplierName As String)
        ' Written to the database before the bid joins _quotes. A failure shows the error and
        ' leaves the in-memory list unchanged, and the uncommitted transaction is rolled back when
        ' it is disposed.
        Try
            Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                Using tran As SqlTransaction = con.BeginTransaction
                    SilaRfqService.AddSupplier(con, tran, _sheetId, _fatoraId, supplierId, Actor)
                    tran.Commit()
                End Using
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إضافة المورد.", ex, "FrmRfqCompare.AddSupplier", Me, "", "")
            Return
        End Try
        ' The new bid starts with no prices or terms. BindAll gives it an empty price column.
        _quotes.Add(New SilaRfqSupplierQuote With {
            .SupplierTreeID = supplierId, .SupplierName = supplierName.Trim()})
        ' The current choices are passed so the rebuild restores them per line.
        BindAll(CurrentChoices())
        _dirty = True
        UpdateStatus()
    End Sub

    ''' <summary>Remove the supplier under the cursor and its prices.</summary>
    Private Sub BtnRemoveSupplier_Click(sender As Object, e As EventArgs) Handles BtnRemoveSupplier.Click
        CaptureEdits()
        ' Nothing when the supplier grid has no focused data row. The button is then a no-op.
        Dim row = SuppliersView.GetFocusedDataRow()
        If row Is Nothing Then Return
        Dim supplierId As Long = CLng(row("SupplierTreeID"))
        If XtraMessageBox.Show(Me, "حذف المورد «" & CStr(row("SupplierName")) & "» وعرضه من هذا الطلب؟",
            "عروض الموردين", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                Using tran As SqlTransaction = con.BeginTransaction
                    SilaRfqService.RemoveSupplier(con, tran, _sheetId, _fatoraId, supplierId, Actor)
                    tran.Commit()
                End Using
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر حذف المورد.", ex, "FrmRfqCompare.RemoveSupplier", Me, "", "")
            Return
        End Try
        ' Dropped from memory only after the commit. BindAll then removes its price column and
        ' clears any line that chose it.
        _quotes.RemoveAll(Function(item) item.SupplierTreeID = supplierId)
        BindAll(CurrentChoices())
        UpdateStatus()
    End Sub

    ''' <summary>Persists the prices and supplier terms in one transaction;
    ''' returns success.</summary>
    Private Function SaveQuotes() As Boolean
        ' Captures first so the save writes what is on screen. _dirty is cleared and PricedLines
        ' refreshed only after the commit. On failure it returns False, which keeps the form open
        ' in FormClosing.
        CaptureEdits()
        Try
            Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                Using tran As SqlTransaction = con.BeginTransaction
                    SilaRfqService.SaveQuotes(con, tran, _sheetId, _fatoraId, _quotes, Actor)
                    tran.Commit()
                End Using
            End Using
            _dirty = False
            ' PricedLines is updated in place rather than rebinding, so the grids keep their focus
            ' and edits.
            For Each dr As DataRow In _suppliers.Rows
                Dim s = _quotes.FirstOrDefault(Function(item) item.SupplierTreeID = CLng(dr("SupplierTreeID")))
                If s IsNot Nothing Then dr("PricedLines") = s.Prices.Count
            Next
            UpdateStatus()
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر حفظ العروض.", ex, "FrmRfqCompare.SaveQuotes", Me, "", "")
            Return False
        End Try
    End Function

    Private Sub BtnSaveQuotes_Click(sender As Object, e As EventArgs) Handles BtnSaveQuotes.Click
        ' The success note is put in front of the text UpdateStatus just wrote.
        If SaveQuotes() Then StatusLabel.Text = "تم حفظ العروض.    |    " & StatusLabel.Text
    End Sub

    ''' <summary>Chooses the cheapest supplier per line; lines nobody quoted
    ''' keep no choice.</summary>
    Private Sub BtnCheapest_Click(sender As Object, e As EventArgs) Handles BtnCheapest.Click
        CaptureEdits()
        ' Every line's choice is replaced. Lines missing from the returned map are cleared,
        ' including lines chosen by hand.
        Dim choices = SilaRfqService.CheapestChoices(_lines, _quotes)
        For Each dr As DataRow In _lines.Rows
            Dim chosen As Long
            dr("ChosenID") = If(choices.TryGetValue(CLng(dr("LineID")), chosen), CObj(chosen), DBNull.Value)
        Next
        UpdateStatus()
        ' UpdateStatus runs first so the count is appended to fresh text. For example, 10 lines
        ' with 8 cheapest choices appends 2.
        If choices.Count < _lines.Rows.Count Then
            StatusLabel.Text &= "    |    أصناف بلا سعر من أي مورد: " & (_lines.Rows.Count - choices.Count)
        End If
    End Sub

    ''' <summary>One supplier chosen for every line.</summary>
    Private Sub BtnOneSupplier_Click(sender As Object, e As EventArgs) Handles BtnOneSupplier.Click
        CaptureEdits()
        ' Built with the i, no and name columns, the same shape used for the order-book pick-list,
        ' so FrmSearch returns a supplier id through ReturnedNo.
        Dim candidates As New DataTable
        candidates.Columns.Add("i", GetType(Long))
        candidates.Columns.Add("no", GetType(Long))
        candidates.Columns.Add("name", GetType(String))
        For Each s In _quotes
            candidates.Rows.Add(s.SupplierTreeID, s.SupplierTreeID, s.SupplierName)
        Next
        Dim supplierId As Long
        Using frm As New FrmSearch
            frm.DT = candidates
            frm.Text = "مورد واحد لكل الأصناف"
            frm.Height = 400
            frm.GridView1.Columns.ColumnByName("colName").Caption = "المورد"
            frm.ShowDialog(Me)
            supplierId = frm.ReturnedNo
        End Using
        ' A non-positive ReturnedNo leaves every choice as it was.
        If supplierId <= 0 Then Return
        ' Every line gets this supplier, including lines it has no price for.
        For Each dr As DataRow In _lines.Rows
            dr("ChosenID") = supplierId
        Next
        UpdateStatus()
    End Sub

    ''' <summary>Saves the bids, then generates one pending purchase order per
    ''' chosen supplier in a purchase-order book, all in one transaction.</summary>
    Private Sub BtnGenerate_Click(sender As Object, e As EventArgs) Handles BtnGenerate.Click
        CaptureEdits()
        Dim choices = CurrentChoices()
        If choices.Count = 0 Then Return
        ' The number of orders announced is the number of distinct chosen suppliers. For example,
        ' choices {1→5, 2→5, 3→9} announce 2.
        Dim supplierCount As Integer = choices.Values.Distinct().Count()
        ' The purchase-order book: the only candidate book, or a pick-list
        ' when there are several.
        Dim orderBooks As List(Of VelratoOrderTargetBook)
        Dim target As VelratoOrderTargetBook
        Try
            Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                ' Candidate books are read outside any transaction and filtered by the branch
                ' condition on BranchID.
                orderBooks = VelratoOrderDocumentFactory.TargetBooks(con, Nothing, 18, Actor, Nothing,
                    VelratoBranchScope.BookCondition("BranchID"))
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر قراءة دفاتر أوامر الشراء.", ex, "FrmRfqCompare.Generate", Me, "", "")
            Return
        End Try
        If orderBooks.Count = 0 Then
            XtraMessageBox.Show(Me, "لا يوجد دفتر «أمر شراء» داخل دورة الأوامر. " &
                "فعّل «داخل دورة الأوامر» على دفتر أوامر الشراء من شاشة «الدفـاتر المالية».",
                "عروض الموردين", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' A single book is used directly. With several, the pick-list decides, and a cancelled or
        ' unmatched pick leaves target Nothing and stops.
        target = orderBooks(0)
        If orderBooks.Count > 1 Then
            Dim books As New DataTable
            books.Columns.Add("i", GetType(Long))
            books.Columns.Add("no", GetType(Long))
            books.Columns.Add("name", GetType(String))
            For Each b In orderBooks
                books.Rows.Add(b.SheetID, b.SheetID, b.SheetName)
            Next
            Using frmCho As New FrmSearch
                frmCho.DT = books
                frmCho.Text = "دفتر أوامر الشراء"
                frmCho.Height = 400
                frmCho.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                frmCho.ShowDialog(Me)
                Dim bookId As Long = frmCho.ReturnedNo
                target = orderBooks.FirstOrDefault(Function(item) item.SheetID = bookId)
            End Using
            If target Is Nothing Then Return
        End If
        If XtraMessageBox.Show(Me, "سيُنشأ " & supplierCount & " أمر شراء معلّق في «" & target.SheetName &
            "»، لكل مورد أصنافه وأسعار عرضه. هل تريد المتابعة؟",
            "توليد أوامر الشراء", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            Dim result As SilaRfqGenerateResult
            Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                Using tran As SqlTransaction = con.BeginTransaction
                    ' The bids are saved in the same transaction as the generation. When no orders
                    ' come back, or an exception is thrown, the save is rolled back too, so
                    ' nothing is stored.
                    SilaRfqService.SaveQuotes(con, tran, _sheetId, _fatoraId, _quotes, Actor)
                    result = SilaRfqService.GenerateOrders(con, tran, _sheetId, _fatoraId, target.SheetID, choices, _quotes, Actor, Nothing)
                    ' An empty result rolls back and shows the service's message. The early Return
                    ' still disposes the transaction and connection.
                    If result.Orders.Count = 0 Then
                        tran.Rollback()
                        XtraMessageBox.Show(Me, result.Message, "عروض الموردين", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If
                    tran.Commit()
                End Using
            End Using
            ' The created orders are added only after the commit, for the caller to read once the
            ' dialog closes.
            CreatedOrders.AddRange(result.Orders)
            OrderBookName = target.SheetName
            XtraMessageBox.Show(Me, "تم إنشاء " & result.Orders.Count &
                " أمر شراء معلّق: " & String.Join("، ", result.Orders.Select(Function(item) item.DocumentNo)) &
                "." & Environment.NewLine & "راجع كل أمر واعتمده ثم أكّده.",
                "توليد أوامر الشراء", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' DialogResult is set to OK before Close, so FormClosing skips the unsaved-edits
            ' prompt.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر توليد أوامر الشراء؛ لم يُحفظ شيء.", ex, "FrmRfqCompare.Generate", Me, "", "")
        End Try
    End Sub

    ''' <summary>Request a quotation from the focused supplier: the request's
    ''' items and quantities without prices are previewed for printing, with
    ''' the supplier's payment terms as a note. Nothing is persisted.</summary>
    Private Sub BtnRfqRequest_Click(sender As Object, e As EventArgs) Handles BtnRfqRequest.Click
        ' Captured so the focused row shows the payment terms just typed. Nothing here writes to
        ' the database.
        CaptureEdits()
        Dim row = SuppliersView.GetFocusedDataRow()
        If row Is Nothing Then
            StatusLabel.Text = "حدّد المورد في جدول الموردين ثم اضغط «طلب عرض للمورد»."
            Return
        End If
        If _lines Is Nothing OrElse _lines.Rows.Count = 0 Then
            StatusLabel.Text = "لا أصناف متبقية في هذا الطلب لطلب عرض عليها."
            Return
        End If
        Dim supplierId As Long = CLng(row("SupplierTreeID"))
        Dim supplierName As String = CStr(row("SupplierName"))
        Try
            Dim header As VelratoRfqPrintService.RequestHeader
            Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
                con.Open()
                header = VelratoRfqPrintService.LoadHeader(con, Nothing, _sheetId, _fatoraId)
            End Using
            ' The supplier's current payment terms, read off the supplier grid,
            ' go on the printed note.
            Dim terms As String = If(IsDBNull(row("PaymentTerms")), String.Empty,
                CStr(row("PaymentTerms")).Trim())
            If terms <> String.Empty Then
                header.Note = "شروط الدفع المقترحة: " & terms
            End If
            Dim report = VelratoRfqPrintService.BuildReport(_lines, header, supplierName,
                VelratoRfqPrintService.CompanyRow(header.BranchID, OBJ.SQLconn.ConnectionString))
            ' The document is built before the viewer opens so the preview is ready to show.
            report.CreateDocument()
            Using frm As New FrmReport
                frm.docViewer.DocumentSource = report
                frm.DocumentTitel = "طلب عرض أسعار - " & supplierName
                frm.DocumentNo = header.DocumentNo
                frm.HesabNum = supplierId.ToString(CultureInfo.InvariantCulture)
                VelratoFormPlacement.CenterOnOwner(frm, Me, False)
                frm.ShowDialog(Me)
            End Using
            ' Commas and apostrophes in the supplier name are replaced with spaces before it goes
            ' into the history text.
            SetUserHistory(_sheetId, _fatoraId, "طباعة طلب عرض",
                "طلب عرض أسعار للمورد [ " & supplierName.Replace(",", " ").Replace("'", " ") &
                " ] من الطلب رقم [ " & header.DocumentNo & " ]")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز طلب العرض للمورد.", ex, "FrmRfqCompare.RfqRequest", Me, "", "")
        End Try
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    ''' <summary>Unsaved edits get the save/discard/stay prompt; a successful
    ''' generation already closes with DialogResult OK.</summary>
    Private Sub FrmRfqCompare_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Prompts only for unsaved edits, and not after a successful generation. Cancel keeps the
        ' form open. Yes closes only if the save succeeds. No closes and discards the edits.
        If _dirty AndAlso DialogResult <> DialogResult.OK Then
            Dim answer = XtraMessageBox.Show(Me, "توجد عروض غير محفوظة. هل تحفظها قبل الإغلاق؟",
                "عروض الموردين", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            If answer = DialogResult.Cancel Then
                e.Cancel = True
            ElseIf answer = DialogResult.Yes AndAlso Not SaveQuotes() Then
                e.Cancel = True
            End If
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' F10 goes through PerformClick so it runs the same handler as the save button. Escape
        ' calls Close, so the unsaved-edits prompt still applies.
        If keyData = Keys.F10 Then
            BtnSaveQuotes.PerformClick()
            Return True
        ElseIf keyData = Keys.Escape Then
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>The cheapest price per line highlighted — only among the
    ''' suppliers that actually quoted that line, and only when more than one
    ''' did.</summary>
    Private Sub LinesView_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles LinesView.RowCellStyle
        ' Only price cells of data rows are styled. Negative handles and other columns are
        ' skipped.
        If e.RowHandle < 0 OrElse e.Column Is Nothing OrElse Not e.Column.FieldName.StartsWith("P_", StringComparison.Ordinal) Then Return
        Dim row = LinesView.GetDataRow(e.RowHandle)
        If row Is Nothing OrElse IsDBNull(row(e.Column.FieldName)) Then Return
        ' Gathers every non-empty price in this row across all bids. For example, prices 10, 12
        ' and empty highlight the 10. A single quoted price highlights nothing, and equal lowest
        ' prices are all highlighted.
        Dim quotedPrices = _quotes.Select(Function(item) "P_" & item.SupplierTreeID.ToString(CultureInfo.InvariantCulture)).
            Where(Function(field) row.Table.Columns.Contains(field) AndAlso Not IsDBNull(row(field))).
            Select(Function(field) CDec(row(field))).ToList()
        If quotedPrices.Count > 1 AndAlso CDec(row(e.Column.FieldName)) = quotedPrices.Min() Then
            e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.25F)
            e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(e.Appearance.BackColor)
        End If
    End Sub

    ''' <summary>The fastest supplier highlighted.</summary>
    Private Sub SuppliersView_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles SuppliersView.RowCellStyle
        ' Only the lead-days column is styled, and only after the supplier table exists.
        If e.RowHandle < 0 OrElse e.Column IsNot colSupplierLead OrElse _suppliers Is Nothing Then Return
        Dim row = SuppliersView.GetDataRow(e.RowHandle)
        If row Is Nothing OrElse IsDBNull(row("LeadDays")) Then Return
        ' The minimum is taken over all suppliers with lead days. For example, 5, 7 and empty
        ' highlight 5, and a tie at the minimum highlights every tied row.
        Dim leads = _suppliers.Rows.Cast(Of DataRow)().
            Where(Function(item) Not IsDBNull(item("LeadDays"))).
            Select(Function(item) CInt(item("LeadDays"))).ToList()
        If leads.Count > 1 AndAlso CInt(row("LeadDays")) = leads.Min() Then
            e.Appearance.BackColor = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.25F)
            e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(e.Appearance.BackColor)
        End If
    End Sub

    Private Async Sub FrmRfqCompare_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The supplier view is centred once here. The lines view is centred by each BindAll.
        CenterView(SuppliersView)
        Await ReloadAsync()
    End Sub

    Private Async Function ReloadAsync() As Task
        ' The connection string and keys are read into locals on the UI thread, so the worker task
        ' reads no form fields.
        Dim connString = OBJ.SQLconn.ConnectionString
        Dim sheetId = _sheetId
        Dim fatoraId = _fatoraId
        StatusLabel.Text = "جاري التحميل..."
        Try
            Dim loaded = Await Task.Run(Function()
                                            Using con As New SqlConnection(connString)
                                                con.Open()
                                                ' The loaded bids' supplier ids are handed to
                                                ' LoadLines along with the request keys.
                                                Dim quotes = SilaRfqService.LoadQuotes(con, Nothing, sheetId, fatoraId)
                                                Dim lines = SilaRfqService.LoadLines(con, Nothing, sheetId, fatoraId,
                                                    quotes.Select(Function(item) item.SupplierTreeID))
                                                Return Tuple.Create(quotes, lines)
                                            End Using
                                        End Function)
            ' The form can be closed while the load runs. It returns before touching disposed
            ' controls.
            If IsDisposed Then Return
            _quotes = loaded.Item1
            _lines = loaded.Item2
            ' A Nothing map restores no choices, so every line starts with an empty ChosenID.
            BindAll(Nothing)
            _dirty = False
            UpdateStatus()
        Catch ex As Exception
            ' A failed load is shown only in the status text. _quotes and _lines keep whatever
            ' they held before.
            StatusLabel.Text = "تعذر التحميل: " & ex.Message
        End Try
    End Function
End Class
