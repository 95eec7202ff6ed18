' Runs the financial voucher form from startup to editing: building the line table, loading
' lookups, choosing a book, working out rights-based editing state, and converting amounts. The
' constructor creates the unbound lines table, and the Shown handler checks rights, loads lookups,
' picks a book, and then opens a saved document or starts a new one. ApplyState reads the shared
' flags (_txnId, _isPending, _isLocked, _isDeleted, _busy) and the rights object to set read-only
' editors and button visibility. Each line carries one signed Amount: a negative value is outgoing
' (debit) and a positive value is incoming (credit), and DebitOf, CreditOf and SignedAmountOf
' convert between the two forms.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFinancialVoucher
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New()
        InitializeComponent()
        ' The table has to exist before it is bound, otherwise the grid would receive Nothing as
        ' its data source.
        BuildLinesTable()
        LinesGrid.DataSource = _lines
    End Sub

    Private ReadOnly Property ConnectionString As String
        Get
            ' LoadLookups uses this string to open its own short-lived SqlConnection rather than
            ' sharing the module's connection object.
            Return TelvaBexModule.OBJ.SQLconn.ConnectionString
        End Get
    End Property

    Private Shared ReadOnly Property CurrentUserNo As Long
        Get
            ' CLng rounds the decimal from ToDec to the nearest whole number.
            Return CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing))
        End Get
    End Property

    Private Shared ReadOnly Property SessionBranchId As Long
        Get
            ' Any non-positive branch id collapses to 0, so callers can treat 0 as "no session
            ' branch".
            If TelvaBexModule.CurrentBranchID <= 0 Then Return 0
            Return TelvaBexModule.CurrentBranchID
        End Get
    End Property

    Private ReadOnly Property Rights As SilaFinancialTxnRights
        Get
            ' This getter creates a default rights object when none exists. CanEditDocument and
            ' FormShown test the _rights field directly instead, so before Shown assigns session
            ' rights, CanEditDocument returns False.
            If _rights Is Nothing Then _rights = New SilaFinancialTxnRights()
            Return _rights
        End Get
    End Property

    ''' <summary>
    ''' Applies only to the Amount column. Edits are rejected when the document is not editable or
    ''' the focused row is the header row. Blank input clears the amount to DBNull, so the computed
    ''' Direction shows nothing. Any other text goes through TryAmountExpression, and the parsed
    ''' decimal replaces the typed text in the cell.
    ''' </summary>
    Private Sub ValidateAmountExpression(sender As Object, e As BaseContainerValidateEditorEventArgs) Handles LinesView.ValidatingEditor
        If LinesView.FocusedColumn Is Nothing OrElse LinesView.FocusedColumn.FieldName <> "Amount" Then Return
        If Not CanEditDocument() OrElse IsHeaderRow(LinesView.GetFocusedDataRow()) Then
            e.Valid = False : e.ErrorText = "علّق المستند قبل تعديل المبلغ." : Return
        End If
        If Convert.ToString(e.Value, Globalization.CultureInfo.CurrentCulture).Trim = "" Then e.Value = DBNull.Value : Return
        Dim amount As Decimal, err As String = ""
        If Not TryAmountExpression(e.Value, amount, err) Then
            e.Valid = False : e.ErrorText = err : StatusLabel.Text = err : Return
        End If
        e.Value = amount
    End Sub

    ''' <summary>
    ''' Validation has already put the error into ErrorText and StatusLabel, so NoAction stops the
    ''' grid's own invalid-value reaction for Amount. Other columns keep the default behaviour.
    ''' </summary>
    Private Sub InvalidAmountExpression(sender As Object, e As InvalidValueExceptionEventArgs) Handles LinesView.InvalidValueException
        If LinesView.FocusedColumn IsNot Nothing AndAlso LinesView.FocusedColumn.FieldName = "Amount" Then
            e.ExceptionMode = ExceptionMode.NoAction
        End If
    End Sub

    ''' <summary>
    ''' Direction is an expression column, so it recalculates on every Amount change.
    ''' IsNull(Amount,0) makes an empty amount count as 0. For example, -250 shows the outgoing
    ''' label, 250 shows the incoming label, and 0 or blank shows an empty string.
    ''' </summary>
    Private Sub BuildLinesTable()
        _lines = New DataTable("FinancialVoucherLines")
        _lines.Columns.Add("Seq", GetType(Long))
        _lines.Columns.Add("IsHeader", GetType(Boolean))
        _lines.Columns.Add("TreeID", GetType(Long))
        _lines.Columns.Add("PendingPartyID", GetType(Long))
        _lines.Columns.Add("PendingControlTreeID", GetType(Long))
        _lines.Columns.Add("TreeName", GetType(String))
        _lines.Columns.Add("Amount", GetType(Decimal))
        _lines.Columns.Add("TreeCostID", GetType(Long))
        _lines.Columns.Add("CostName", GetType(String))
        _lines.Columns.Add("ProjectID", GetType(Long))
        _lines.Columns.Add("ProjectItemID", GetType(Long))
        _lines.Columns.Add("Note", GetType(String))
        _lines.Columns.Add("Direction", GetType(String), "IIF(IsNull(Amount,0)<0, 'خروج', IIF(IsNull(Amount,0)>0, 'دخول',''))")
    End Sub

    ''' <summary>
    ''' The identity lambda reads _txnId and the selected book each time it is called, not once at
    ''' load. The theme and quick-action hookups sit in Try blocks with empty Catch handlers, so a
    ''' failure in either still lets the form load. The grid quick actions always pass tree id 0 and
    ''' an empty name, whatever row is involved.
    ''' </summary>
    Private Sub FormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor,
            Function() New VelratoDocumentClassificationIdentity("financialtxn", _txnId, SelectedSheetId()),
            AddressOf ClassificationReadOnlyReason, Nothing,
            New Control() {FinancialTxnIdEditor, BookEditor, BtnWaithigEsalMesg, DonDocumentLable, DeletedDocumentLable})
        SilaPendingDocumentWatermark.Attach(LinesGrid, Function() BtnWaithigEsalMesg.Visible, New Control() {BtnWaithigEsalMesg})
        VelratoDocumentStateMark.Attach(Me, LinesGrid, HeaderLabel, New Control() {DeletedDocumentLable, DonDocumentLable, BtnWaithigEsalMesg})
        Try
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(MainAccountEditor, VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.18F))
        Catch ex As Exception
        End Try
        Try
            SilaAccountQuickActions.Attach(MainAccountEditor, MainAccountIdEditor,
                Function() QuickActionContext(MainAccountId(), CleanName(MainAccountEditor.Text)),
                New String() {"BarFinancialTxn"})
            SilaAccountQuickActions.AttachGrid(LinesView, "TreeID", "TreeName",
                Function(rowHandle As Integer) QuickActionContext(0, ""),
                New String() {"BarFinancialTxn"})
        Catch ex As Exception
        End Try
    End Sub

    Private Function QuickActionContext(treeId As Long, treeName As String) As SilaAccountQuickActionContext
        Dim context As New SilaAccountQuickActionContext With {.TreeID = treeId, .TreeName = treeName, .Owner = Me}
        ' When currency is unlicensed or none is selected, the base currency read in LoadLookups
        ' is used, and CurrName is left unset.
        If _currencyLicensed AndAlso CurrencyEditor.EditValue IsNot Nothing AndAlso Not IsDBNull(CurrencyEditor.EditValue) Then
            context.CurrID = Convert.ToInt64(CurrencyEditor.EditValue, Globalization.CultureInfo.InvariantCulture)
            context.CurrName = CleanName(CurrencyEditor.Text)
        Else
            context.CurrID = _baseCurrencyId
        End If
        Return context
    End Function

    Private Sub FormShown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' Session rights are fetched only if nothing has assigned _rights yet. A denied Access
            ' right throws, which lands in the Catch below and closes the form.
            If _rights Is Nothing Then _rights = SilaFinancialTxnRights.FromCurrentSession()
            If Not Rights.Access Then
                Throw New UnauthorizedAccessException("ليس لديك ترخيص أو صلاحية «سند مالي».")
            End If
            ' _loading stays raised while lookups, default dates and the book are set, and is
            ' lowered before the document loads.
            _loading = True
            LoadLookups()
            FromDate.EditValue = New Date(Date.Today.Year, Date.Today.Month, 1)
            ToDate.EditValue = Date.Today
            ' ChooseBook may have cleared SelectedFinancialTxnID when the requested book is not
            ' one of the user's books, which sends the flow to NewDocument.
            Dim chosen As Boolean = ChooseBook()
            _loading = False
            If Not chosen Then
                Close()
                Return
            End If
            _ready = True
            If SelectedFinancialTxnID > 0 AndAlso SelectedSheetId() > 0 Then
                LoadDocument(SelectedFinancialTxnID)
            Else
                NewDocument()
            End If
            ' A preset main account applies only to a new document whose book does not fix its own
            ' main account. Clearing _dirty afterwards means this preset is not counted as a user
            ' change.
            If PresetMainAccountID > 0 AndAlso SelectedFinancialTxnID = 0 AndAlso BookAccountSetting("EsalTreeID_ma") <= 0 Then
                SetMainAccount(PresetMainAccountID, PresetMainAccountName)
                PresetMainAccountID = 0
                _dirty = False
            End If
        Catch ex As Exception
            ' _loading is reset here because the exception may come before the normal reset.
            _loading = False
            FrmVelratoErrorDetails.ShowFailure("تعذر فتح السند المالي. راجع إعدادات الدفتر ثم أعد المحاولة.", ex, "FrmFinancialVoucher.FormShown", Me, "", "")
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' One connection serves base currency, currencies and cost names. Errors while reading cost
    ''' names are swallowed, so _costNames may end up empty or only partly filled. Each later flag
    ''' falls back to False, or to an empty table, when its check throws. ApplyOptionalFields runs
    ''' last because it depends on those flags.
    ''' </summary>
    Private Sub LoadLookups()
        Dim connectionText As String = ConnectionString
        Using connection As New SqlConnection(connectionText)
            connection.Open()
            _baseCurrencyId = SilaAccountTransactionService.BaseCurrencyId(connection, Nothing)
            Using adapter As New SqlDataAdapter("SELECT CONVERT(bigint,CurrID) AS CurrID, ISNULL(CurrName,N'') AS CurrName FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1 ORDER BY CurrID", connection)
                _currencies = New DataTable()
                adapter.Fill(_currencies)
            End Using
            _costNames.Clear()
            Try
                Using command As New SqlCommand("SELECT TreeCostID, ISNULL(TreeCostName,N'') FROM dbo.TblTreeCost WHERE ISNULL(Del,0)<>1", connection)
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read()
                            ' If a cost id repeats, the later row overwrites the earlier name.
                            _costNames(Convert.ToInt64(reader(0), Globalization.CultureInfo.InvariantCulture)) = CleanName(Convert.ToString(reader(1), Globalization.CultureInfo.InvariantCulture))
                        End While
                    End Using
                End Using
            Catch ex As Exception
            End Try
        End Using
        CurrencyEditor.Properties.DataSource = _currencies
        _currencyLicensed = Rights.CurrencyLicensed
        Try
            _costLicensed = GlobalVariables.FormAccess("مراكز التكلفة", False)
        Catch ex As Exception
            _costLicensed = False
        End Try
        Try
            _canCreateBook = SilaPermissionEvaluator.CanExecuteLegacyField("BarSheet", False)
        Catch ex As Exception
            _canCreateBook = False
        End Try
        Try
            _categories = SilaAccountTransactionService.LoadCategories(connectionText)
        Catch ex As Exception
            _categories = New DataTable()
        End Try
        ApplyOptionalFields()
    End Sub

    Private Sub ApplyOptionalFields()
        CurrencyLabel.Visible = _currencyLicensed
        CurrencyEditor.Visible = _currencyLicensed
        CostLabel.Visible = _costLicensed
        CostEditor.Visible = _costLicensed
        ' Direction is placed at index 2, CostName at 3 only when cost centres are licensed, and
        ' Note at 4.
        LinesView.Columns.ColumnByFieldName("CostName").Visible = _costLicensed
        If _costLicensed Then
            LinesView.Columns.ColumnByFieldName("CostName").VisibleIndex = 3
        End If
        LinesView.Columns.ColumnByFieldName("Note").VisibleIndex = 4
        LinesView.Columns.ColumnByFieldName("Direction").VisibleIndex = 2
    End Sub

    ''' <summary>
    ''' Returns False only when the user dismisses the picker (ReturnedNo = 0), which makes
    ''' FormShown close the form. With no books it still returns True and leaves the book empty, so
    ''' ApplyState shows the "no book" message. With exactly one book, that book is picked without
    ''' asking.
    ''' </summary>
    Private Function ChooseBook() As Boolean
        SetBooks(VelratoFinancialTxnService.LoadBooks(ConnectionString, CurrentUserNo, SessionBranchId))
        Dim result As Boolean
        Dim bookIds As List(Of Long) = _books.Rows.Cast(Of DataRow)() _
            .Select(Function(r) Convert.ToInt64(r("SheetID"), Globalization.CultureInfo.InvariantCulture)).ToList()
        If DocumentType_Sheet > 0 AndAlso bookIds.Contains(DocumentType_Sheet) Then
            BookEditor.EditValue = DocumentType_Sheet
            result = True
        Else
            ' The requested book is not among the user's books, so any requested document id is
            ' dropped as well.
            If DocumentType_Sheet > 0 Then SelectedFinancialTxnID = 0
            Select Case bookIds.Count
                Case 0
                    BookEditor.EditValue = Nothing
                    result = True
                Case 1
                    BookEditor.EditValue = bookIds(0)
                    result = True
                Case Else
                    Using picker As New FrmSearch()
                        ' The IN list is built from Long values formatted with the invariant
                        ' culture. The order prefix is added only when BookOrderKey does not
                        ' return "0", and SheetID is always the final sort key.
                        picker.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, ISNULL(TblNoName,N'') AS Col5 FROM TblSheet WHERE SheetID IN (" &
                            String.Join(",", bookIds.Select(Function(id) id.ToString(Globalization.CultureInfo.InvariantCulture))) &
                            ") ORDER BY " &
                            If(VelratoBranchScope.BookOrderKey("BranchID") <> "0", VelratoBranchScope.BookOrderKey("BranchID") & ", ", "") &
                            "SheetID"
                        picker.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                        picker.Height = 400
                        picker.Text = "الـرجـاء إخـتـيـار دفـتـر"
                        picker.ShowDialog(Me)
                        If picker.ReturnedNo = 0 Then
                            result = False
                        Else
                            BookEditor.EditValue = picker.ReturnedNo
                            result = True
                        End If
                    End Using
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' Copies any source into a fixed five-column schema, and optional columns missing from the
    ''' source become 0. A Nothing source leaves an empty book list bound to the editor.
    ''' </summary>
    Friend Sub SetBooks(source As DataTable)
        _books = New DataTable("Books")
        _books.Columns.Add("SheetID", GetType(Long))
        _books.Columns.Add("SheetName", GetType(String))
        _books.Columns.Add("EsalTreeID_ma", GetType(Long))
        _books.Columns.Add("EsalTreeID_da", GetType(Long))
        _books.Columns.Add("BranchID", GetType(Long))
        If source IsNot Nothing Then
            For Each row As DataRow In source.Rows
                _books.Rows.Add(Convert.ToInt64(row("SheetID"), Globalization.CultureInfo.InvariantCulture),
                    CleanName(Convert.ToString(row("SheetName"), Globalization.CultureInfo.InvariantCulture)),
                    If(source.Columns.Contains("EsalTreeID_ma"), LongOf(row, "EsalTreeID_ma"), 0L),
                    If(source.Columns.Contains("EsalTreeID_da"), LongOf(row, "EsalTreeID_da"), 0L),
                    If(source.Columns.Contains("BranchID"), LongOf(row, "BranchID"), 0L))
            Next
        End If
        BookEditor.Properties.DataSource = _books
    End Sub

    ''' <summary>
    ''' Returns 0 when no book is selected. Callers treat 0 as "no book".
    ''' </summary>
    Private Function SelectedSheetId() As Long
        Dim sheetId As Long
        If BookEditor.EditValue Is Nothing OrElse IsDBNull(BookEditor.EditValue) Then
            sheetId = 0
        Else
            sheetId = Convert.ToInt64(BookEditor.EditValue, Globalization.CultureInfo.InvariantCulture)
        End If
        Return sheetId
    End Function

    Private Function SelectedBookBranchId() As Long
        Dim sheetId As Long = SelectedSheetId()
        Dim branchId As Long
        ' Returns 0 when there is no book, the book table is unset, the BranchID column is absent,
        ' or the id is not found in the table.
        If sheetId <= 0 OrElse _books Is Nothing OrElse Not _books.Columns.Contains("BranchID") Then
            branchId = 0
        Else
            Dim book As DataRow = _books.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) LongOf(r, "SheetID") = sheetId)
            branchId = If(book Is Nothing, 0L, LongOf(book, "BranchID"))
        End If
        Return branchId
    End Function

    Private Function DocumentBranchId() As Long
        Dim branchId As Long
        Dim bookBranch As Long = SelectedBookBranchId()
        ' The book's own branch wins only when it is positive, a branch session is active, and the
        ' scope allows that book. Otherwise the session branch is used, which may be 0.
        If bookBranch > 0 AndAlso SilaBranchSession.Active() AndAlso VelratoBranchScope.BookAllowed(bookBranch) Then
            branchId = bookBranch
        Else
            branchId = SessionBranchId
        End If
        Return branchId
    End Function

    Private Sub NoticeOtherBranchBook()
        Dim sheetId As Long = SelectedSheetId()
        If sheetId > 0 Then
            VelratoBranchBookNotice.ShowOnce(Me, sheetId, SelectedBookBranchId(), Nothing, StatusLabel)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 for an unknown setting name or when the selected book is not in the table. A
    ''' positive EsalTreeID_ma means the book fixes the main account.
    ''' </summary>
    Private Function BookAccountSetting(name As String) As Long
        Dim book As DataRow = _books.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) LongOf(r, "SheetID") = SelectedSheetId())
        If book IsNot Nothing AndAlso _books.Columns.Contains(name) Then
            Return LongOf(book, name)
        End If
        Return 0
    End Function

    Private Sub ApplyBookAccount()
        Dim accountId As Long = BookAccountSetting("EsalTreeID_ma")
        ' Only unsaved documents (_txnId = 0) take the book's account. The name is built as
        ' "TreeNum - TreeName".
        If _txnId = 0 AndAlso accountId > 0 Then
            Dim accountName As String = Convert.ToString(TelvaBexModule.OBJ.GetValue("SELECT CONVERT(nvarchar(100),TreeNum)+N' - '+TreeName AS Name FROM TblTree WHERE TreeID=" & accountId.ToString(Globalization.CultureInfo.InvariantCulture), "Name"))
            ' The previous _loading value is restored in Finally, so a call made during
            ' FormShown's loading phase does not lower the flag early.
            Dim wasLoading As Boolean = _loading
            _loading = True
            Try
                SetMainAccount(accountId, accountName)
            Finally
                _loading = wasLoading
            End Try
        End If
    End Sub

    Private Function SelectedSheetName() As String
        Dim sheetId As Long = SelectedSheetId()
        Dim book As DataRow = _books.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) LongOf(r, "SheetID") = sheetId)
        If book IsNot Nothing Then
            Return CleanName(Convert.ToString(book("SheetName"), Globalization.CultureInfo.InvariantCulture))
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Collapses every run of whitespace to one space and trims the ends. For example, "  Main
    ''' Cash\tBox " becomes "Main Cash Box", and Nothing becomes "".
    ''' </summary>
    Private Shared Function CleanName(value As String) As String
        Return Regex.Replace(If(value, ""), "\s+", " ").Trim()
    End Function

    Private Function MainAccountId() As Long
        Return CLng(TelvaBexModule.OBJ.ToDec(MainAccountIdEditor.Text, Nothing))
    End Function

    Private Function HeaderCostId() As Long
        Return CLng(TelvaBexModule.OBJ.ToDec(CostIdEditor.Text, Nothing))
    End Function

    ''' <summary>
    ''' Nothing is editable without loaded rights, without a book, or when the document is locked or
    ''' deleted. A new document needs the Create right. A saved document is editable only while it
    ''' is pending and the user holds EditDraft.
    ''' </summary>
    Private Function CanEditDocument() As Boolean
        Dim allowed As Boolean
        If _rights Is Nothing OrElse SelectedSheetId() <= 0 OrElse _isLocked OrElse _isDeleted Then
            allowed = False
        ElseIf _txnId <= 0 Then
            allowed = Rights.Create
        Else
            allowed = _isPending AndAlso Rights.EditDraft
        End If
        Return allowed
    End Function

    ''' <summary>
    ''' An empty string means classification may be edited. A deleted document takes precedence over
    ''' a save in progress.
    ''' </summary>
    Private Function ClassificationReadOnlyReason() As String
        Dim reason As String
        If _isDeleted Then
            reason = "المستند محذوف."
        ElseIf _busy OrElse _autoSaving Then
            reason = "انتظر حتى يكتمل الحفظ."
        Else
            reason = ""
        End If
        Return reason
    End Function

    Private Sub ApplyState()
        Dim editable As Boolean = CanEditDocument()
        Dim hasBook As Boolean = SelectedSheetId() > 0
        ' The book can change only on an unsaved document when there is more than one book. For
        ' example, with 3 books and _txnId 0 it is editable, but once _txnId is 12 it becomes
        ' read-only.
        BookEditor.Properties.ReadOnly = _txnId > 0 OrElse Not (_books.Rows.Count > 1)
        Dim editors As BaseEdit() = {DateEditor, MainAccountEditor, CurrencyEditor, CostEditor, NoteEditor, ReminderDate, ReminderTime, ReminderNote}
        For Each editor As BaseEdit In editors
            editor.Properties.ReadOnly = Not editable
        Next
        ' A book with a fixed main account locks this editor even on an editable document.
        MainAccountEditor.Properties.ReadOnly = Not editable OrElse BookAccountSetting("EsalTreeID_ma") > 0
        HeaderLabel.Text = If(hasBook, "سند مالي — " & SelectedSheetName(), "سند مالي")
        QaidNumberEditor.EditValue = If(_qaidId > 0, CObj(_qaidId), Nothing)
        QaidLink.Text = "فتح القيد"
        QaidLink.Enabled = _qaidId > 0 AndAlso SilaPermissionEvaluator.CanExecuteLegacyField("BarQaidMaly", False)
        LinesView.OptionsBehavior.Editable = editable
        ' An editable grid always keeps one empty line at the end for typing. A read-only grid has
        ' its blank lines removed.
        If editable Then
            EnsureTrailingBlankLine()
        Else
            RemoveBlankLines()
        End If
        DeletedDocumentLable.Visible = _isDeleted
        DonDocumentLable.Visible = _txnId > 0 AndAlso _isLocked
        BtnWaithigEsalMesg.Visible = _txnId > 0 AndAlso _isPending AndAlso Not _isDeleted
        VelratoDocumentStateMark.SetSavedState(Me, _txnId > 0, _isPending)
        BtnNew.Visible = hasBook AndAlso Rights.Create
        BtnNew.Enabled = Not _busy
        RefreshPostingAction()
        BtnDelete.Visible = hasBook AndAlso Rights.Delete
        ' Delete is offered on saved documents that are neither locked nor already deleted. It
        ' does not depend on the pending state.
        BtnDelete.Enabled = _txnId > 0 AndAlso Not _isLocked AndAlso Not _isDeleted
        BtnPrint.Visible = hasBook AndAlso Rights.Print
        BtnPrint.Enabled = _txnId > 0
        BtnArsheef.Visible = hasBook
        BtnArsheef.Enabled = _txnId > 0
        BtnCopyVoucher.Visible = hasBook AndAlso Rights.Create
        BtnCopyVoucher.Enabled = _txnId > 0 AndAlso Not _busy
        PrintVoucherItem.Enabled = _txnId > 0
        DesignReportItem.Enabled = hasBook AndAlso Rights.Print
        BtnPrevious.Visible = hasBook AndAlso Rights.Access
        BtnNext.Visible = hasBook AndAlso Rights.Access
        BtnSearch.Visible = hasBook AndAlso Rights.Access
        BtnOpenDocument.Visible = Tabs.SelectedTabPage Is PageMovements
        BtnCreateBook.Visible = Not hasBook AndAlso _canCreateBook
        If Not hasBook Then
            StatusLabel.Text = "لا يوجد لك دفتر «سند مالي». اطلب من المدير إنشاء دفتر من نوع «سند مالي» من شاشة «الدفـاتـر» وإعطاءك صلاحية عليه" & If(_canCreateBook, "، أو اضغط «إنشاء دفتر».", ".")
        End If
        RefreshHeaderRow()
    End Sub

    Private Function IsHeaderRow(row As DataRow) As Boolean
        ' A missing row or a DBNull IsHeader counts as an ordinary line.
        Return row IsNot Nothing AndAlso Not IsDBNull(row("IsHeader")) AndAlso CBool(row("IsHeader"))
    End Function

    Private Shared Function AmountOf(row As DataRow, field As String) As Decimal
        Dim amount As Decimal
        ' A missing row or a DBNull field yields 0, so callers can add amounts without null
        ' checks.
        If row Is Nothing OrElse IsDBNull(row(field)) Then
            amount = 0
        Else
            amount = Convert.ToDecimal(row(field), Globalization.CultureInfo.InvariantCulture)
        End If
        Return amount
    End Function

    Private Function RememberAccountSearch(picker As FrmSearchTree, mainAccount As Boolean, context As String) As Boolean
        ' When the context no longer matches, both the main and line search memories are
        ' discarded, so an old search cannot be reused in another context.
        If Not String.Equals(context, AccountSearchContext(mainAccount), StringComparison.Ordinal) Then
            _mainSearchMemory = Nothing
            _lineSearchMemory = Nothing
            Return False
        End If

        Dim memory = New AccountSearchMemory With {
            .Context = context,
            .Text = picker.DialogSearchText,
            .Scope = picker.DialogSearchScopeID
        }
        If mainAccount Then _mainSearchMemory = memory Else _lineSearchMemory = memory
        Return True
    End Function

    Friend Shared Function TryAmountExpression(value As Object, ByRef amount As Decimal, ByRef errorText As String) As Boolean
        amount = 0
        errorText = ""
        ' Left-to-right and right-to-left marks (U+200E, U+200F), which can arrive with pasted
        ' mixed-direction text, are stripped before parsing.
        Dim expression = Convert.ToString(value, Globalization.CultureInfo.CurrentCulture) _
            .Replace(ChrW(&H200E), "").Replace(ChrW(&H200F), "").Trim
        ' Plain numbers are parsed in the current culture with sign, decimal point and thousands
        ' separators. For example, "1,250.50" under en-US gives 1250.50. Text this parse rejects
        ' goes to SilaDecimalExpression.TryCalculate, whose error text is passed back to the
        ' caller.
        If Decimal.TryParse(expression, Globalization.NumberStyles.AllowLeadingWhite Or
            Globalization.NumberStyles.AllowTrailingWhite Or Globalization.NumberStyles.AllowLeadingSign Or
            Globalization.NumberStyles.AllowDecimalPoint Or Globalization.NumberStyles.AllowThousands,
            Globalization.CultureInfo.CurrentCulture, amount) Then Return True
        Return SilaDecimalExpression.TryCalculate(expression, amount, errorText)
    End Function

    ''' <summary>
    ''' DebitOf and CreditOf split a signed amount. For example, -300 gives debit 300 and credit 0,
    ''' while 300 gives debit 0 and credit 300.
    ''' </summary>
    Friend Shared Function DebitOf(amount As Decimal) As Decimal
        Return If(amount < 0, -amount, 0)
    End Function

    Friend Shared Function CreditOf(amount As Decimal) As Decimal
        Return If(amount > 0, amount, 0)
    End Function

    ''' <summary>
    ''' This is the inverse of the split: debit 300 with credit 0 gives -300, so a split followed by
    ''' this call returns the original amount.
    ''' </summary>
    Friend Shared Function SignedAmountOf(debit As Decimal, credit As Decimal) As Decimal
        Return credit - debit
    End Function
End Class
