' Lets the user create an account by picking a card type, and fills the search grid's balance
' columns in the background. CreateAccount asks for a name if none is given. It offers only the
' card types the user may create, checks permission again after the pick, and hands the type, tree
' ID and name to the card router. The balance refresh raises a shared version counter on each
' call. Reads run on either a per-currency path or a single-currency path, and each writes to the
' table only while its version, the grid's data source, the token and the form are still current.
Imports DevExpress.XtraEditors

Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns 0 when no name is given, no card type is allowed, the picker is closed without a
    ''' choice, or permission fails. Otherwise it returns whatever OpenCardOrParty returns.
    ''' </summary>
    Public Shared Function CreateAccount(owner As Form, initialName As String) As Long
        If String.IsNullOrWhiteSpace(initialName) Then
            ' A blank or cancelled answer here also ends in the 0 return just below.
            initialName = XtraInputBox.Show("اسم الحساب الجديد", "إضافة حساب", "")
        End If
        If String.IsNullOrWhiteSpace(initialName) Then Return 0

        ' Single quotes are doubled so a tree ID cannot close the SQL string literal it is placed
        ' into.
        Dim sqlValue As Func(Of Object, String) = Function(value) Convert.ToString(value).Replace("'", "''")
        Using searchForm As New FrmSearch
            ' Builds nine fixed rows. Col5 holds the card type key and Col6 holds the matching
            ' tree ID from TreeDr as text. The trailing semicolon is stripped before this query is
            ' wrapped in the filter below.
            searchForm.Query = "
SELECT 1 AS i, 1 AS no, N'بطاقة عميل' AS name, 'BarCustomer' AS Col5, '" & sqlValue(TreeDr("TreeID_Customer")) & "' AS Col6
UNION ALL
SELECT 2, 2, N'بطاقة مورد', 'BarSupplier', '" & sqlValue(TreeDr("TreeID_Supplier")) & "'
UNION ALL
SELECT 3, 3, N'بطاقة موظف', 'BarEmployee', '" & sqlValue(TreeDr("TreeID_Employee")) & "'
UNION ALL
SELECT 4, 4, N'بطاقة مصروف', 'BarMasrof', '" & sqlValue(TreeDr("TreeID_Masrof")) & "'
UNION ALL
SELECT 5, 5, N'بطاقة خزينة', 'BarKhazena', '" & sqlValue(TreeDr("TreeID_Khazena")) & "'
UNION ALL
SELECT 6, 6, N'بطاقة مصرف', 'BarBank', '" & sqlValue(TreeDr("TreeID_Bank")) & "'
UNION ALL
SELECT 7, 7, N'بطاقة مندوب', 'BarMandob', '" & sqlValue(TreeDr("TreeID_Mandob")) & "'
UNION ALL
SELECT 8, 8, N'مدينون آخرون', 'BarOtherMaden', '" & sqlValue(TreeDr("TreeID_OtherMaden")) & "'
UNION ALL
SELECT 9, 9, N'دائنون مختلفون', 'BarOtherDaen', '" & sqlValue(TreeDr("TreeID_OtherDaen")) & "';
"
            Dim allowedTypes As New List(Of String)
            ' These nine keys match the Col5 values above. Each is quoted so it can go into the
            ' SQL IN list.
            For Each accountType In {
                "BarCustomer", "BarSupplier", "BarEmployee", "BarMasrof", "BarKhazena",
                "BarBank", "BarMandob", "BarOtherMaden", "BarOtherDaen"
            }
                If CanCreateAccountType(accountType) AndAlso Not VelratoPartyLinkService.SubLedgerHiddenCardItems().Contains(accountType) Then
                    allowedTypes.Add("'" & accountType & "'")
                End If
            Next
            ' Stops here, before an empty IN() could be built and before a picker with no rows
            ' could be shown.
            If allowedTypes.Count = 0 Then Return 0
            ' Each New-Account picker shows only the card types the caller is
            ' authorized to create.
            searchForm.Query = "SELECT * FROM (" & searchForm.Query.Trim().TrimEnd(";"c) & ") allowed WHERE Col5 IN(" & String.Join(",", allowedTypes) & ")"
            searchForm.GridView1.Columns.ColumnByName("colName").Caption = "الاســم"
            searchForm.ShowDialog(owner)

            ' A ReturnedNo of 0 means the picker was closed without a selection.
            If searchForm.ReturnedNo = 0 Then Return 0
            Dim selectedType As String = searchForm.ReturnedCol5
            ' The chosen type's permission is checked again after the dialog, not only when the
            ' list was filtered.
            If Not CanCreateAccountType(selectedType) Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return 0
            End If

            ' The tree ID text from Col6 becomes a number and goes to the router with the card
            ' type and the name.
            Dim selectedID As Long = OBJ.ToDec(searchForm.ReturnedCol6, Nothing)
            Return SilaPartyCardRouting.OpenCardOrParty(owner, selectedType, selectedID, initialName)
        End Using
    End Function

    ''' <summary>
    ''' The context carries the system currency ID and name, with this form as its owner.
    ''' </summary>
    Private Overloads Function CreateQuickActionContext(rowHandle As Integer) As SilaAccountQuickActionContext
        Return New SilaAccountQuickActionContext() With {
            .CurrID = CLng(OBJ.ToDec(SysCurrID, Nothing)),
            .CurrName = CStr(SysCurrName),
            .Owner = Me
        }
    End Function

    Private NotInheritable Class RememberedTreeSearchState
        Public Text As String
        Public FilterString As String
        Public FocusTreeID As Long
        Public TopRowIndex As Integer
    End Class

    ''' <summary>
    ''' For example, call A gets version 1. If call B starts while A is still awaiting, the version
    ''' becomes 2. A's Finally then sees a loading version of 2, not 1, and leaves it alone, so only
    ''' B clears the loading marker and redraws the grid. Stored results are cleared even when data
    ''' is Nothing.
    ''' </summary>
    Private Async Function RefreshSearchAccountBalancesAsync(data As DataTable, Optional ct As Threading.CancellationToken = Nothing) As Task
        _searchBalanceVersion += 1
        Dim version = _searchBalanceVersion
        _searchBalanceResult = Nothing
        _searchCurrencyResult = Nothing

        ' Returning here leaves no loading marker set for a missing table or a closed form.
        If data Is Nothing OrElse IsFormUnavailable() Then Return
        _searchBalanceLoadingVersion = version
        Try
            Await RefreshSearchAccountBalancesCoreAsync(data, version, ct)
        Finally
            If _searchBalanceLoadingVersion = version Then
                _searchBalanceLoadingVersion = 0
                If Not IsFormUnavailable() Then GridView1.Invalidate()
            End If
        End Try
    End Function

    Private Async Function RefreshSearchAccountBalancesCoreAsync(data As DataTable, version As Long, ct As Threading.CancellationToken) As Task
        ' The caption and tooltip ("balance being read") stay in place until a read succeeds or
        ' fails.
        PrepareSearchBalanceColumns(data)
        colTreeMelsavel.Caption = "رصيد فرع العمل"
        colTreeMelsavel.ToolTip = "جاري قراءة الرصيد"

        Dim source = VelratoReadOnlyDataLoader.CaptureCompanySource()
        Dim currency As Long
        ' Balances are read only if the table was stamped with the current user number, permission
        ' identity and company source, compared by ordinal match. If not, nothing is read and the
        ' placeholder tooltip remains.
        If data.ExtendedProperties.Contains("BalanceRowActor") AndAlso CLng(data.ExtendedProperties("BalanceRowActor")) = VelratoWorkspaceAuthorizationService.CurrentUserNumber() AndAlso
           String.Equals(Convert.ToString(data.ExtendedProperties("BalanceRowPermission")), VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), StringComparison.Ordinal) AndAlso
           String.Equals(Convert.ToString(data.ExtendedProperties("BalanceRowSource")), source, StringComparison.Ordinal) Then
            currency = OBJ.ToDec(SysCurrID, Nothing)
            ' Only distinct, non-null, positive account IDs are sent to the reader.
            Dim accountIds = data.Rows.Cast(Of DataRow)().Where(Function(row) Not row.IsNull(BalanceAccountColumn) AndAlso CLng(row(BalanceAccountColumn)) > 0).Select(Function(row) CLng(row(BalanceAccountColumn))).Distinct().ToArray()
            ' In multi-currency mode the per-currency lines come first and the other balances
            ' second. This path has no catch of its own in this method.
            If IsSysMultiCurr = True Then
                ' يُجلَب رصيد كل عملة على حدة (سطر لكل عملة) بتفصيل كامل كبطاقة الحساب،
                ' بلا تحويل أو إعادة احتساب — القيد مخزّن بعملته الفعلية.
                Await RefreshSearchCurrencyBalancesAsync(data, accountIds, source, version, ct)
                Await RefreshSearchOtherBalancesAsync(data, accountIds, source, version, ct)
            Else
                Try
                    Dim batch As SilaScopedAccountBalanceBatchResult = Await SilaScopedAccountBalance.ReadAccountsAsync(source, accountIds, currency, currency, Nothing, Nothing, Nothing, Nothing, Nothing, ct)
                    ' A batch is dropped if the read was cancelled, the form is gone, a newer
                    ' refresh started, the grid is bound to another table, or the batch is not
                    ' locally current. In that case _searchBalanceResult stays Nothing.
                    If ct.IsCancellationRequested OrElse IsFormUnavailable() OrElse version <> _searchBalanceVersion OrElse
                       Not ReferenceEquals(GridControl1.DataSource, data) OrElse
                       Not SilaScopedAccountBalance.AreAccountsLocallyCurrent(batch) Then Return
                    _searchBalanceResult = batch

                    ' The row writes are bracketed so the grid updates once, and Finally makes
                    ' sure EndDataUpdate runs even if a write throws.
                    GridView1.BeginDataUpdate()
                    Try
                        For Each row As DataRow In data.Rows
                            Dim accountResult As SilaScopedAccountBalanceResult = Nothing
                            ' A row gets an amount only when its account is in the batch and the
                            ' result is complete. Other rows are set to DBNull so no earlier value
                            ' stays behind.
                            If Not row.IsNull(BalanceAccountColumn) AndAlso
                               batch.Rows.TryGetValue(CLng(row(BalanceAccountColumn)), accountResult) AndAlso accountResult.IsComplete Then
                                row(ScopedBalanceColumn) = accountResult.Amount.Value
                            Else
                                row(ScopedBalanceColumn) = DBNull.Value
                            End If
                        Next
                        colTreeMelsavel.Caption = batch.ScopeLabel
                        colTreeMelsavel.ToolTip = batch.ScopeLabel & " — " & Convert.ToString(SysCurrName)
                    Finally
                        GridView1.EndDataUpdate()
                    End Try

                    ' This call is inside the Try, so its failures are logged and shown through
                    ' the same catch.
                    Await RefreshSearchOtherBalancesAsync(data, accountIds, source, version, ct)
                Catch ex As OperationCanceledException
                Catch ex As Exception
                    VelratoFailureDiagnostics.Capture(ex, "AccountSearch.BranchBalances", "", Nothing)
                    If Not IsFormUnavailable() AndAlso version = _searchBalanceVersion Then colTreeMelsavel.ToolTip = "الرصيد غير متاح"
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes formatted text, one line per currency, into the text balance column. The numeric
    ''' balance column is left untouched.
    ''' </summary>
    Private Async Function RefreshSearchCurrencyBalancesAsync(data As DataTable, ids As Long(), source As String, version As Long, ct As Threading.CancellationToken) As Task
        Try
            Dim currency As Long = OBJ.ToDec(SysCurrID, Nothing)
            Dim perCurrency = Await SilaScopedAccountBalance.ReadAccountsCurrenciesAsync(source, ids, currency, ct)
            ' Uses the same staleness checks as the single-currency path, so a late or outdated
            ' result never reaches the rows.
            If ct.IsCancellationRequested OrElse IsFormUnavailable() OrElse version <> _searchBalanceVersion OrElse
               Not ReferenceEquals(GridControl1.DataSource, data) OrElse
               Not SilaScopedAccountBalance.AreAccountsCurrenciesLocallyCurrent(perCurrency) Then Return
            _searchCurrencyResult = perCurrency

            GridView1.BeginDataUpdate()
            Try
                For Each row As DataRow In data.Rows
                    Dim accountCurrencies As IReadOnlyList(Of SilaScopedAccountCurrencyLine) = Nothing
                    If Not row.IsNull(BalanceAccountColumn) AndAlso
                       perCurrency.Rows.TryGetValue(CLng(row(BalanceAccountColumn)), accountCurrencies) Then
                        ' Each account's currency lines are formatted together with the system
                        ' currency ID. Accounts without lines get DBNull.
                        row(ScopedBalanceTextColumn) = FormatCurrencyBalanceLines(accountCurrencies, currency)
                    Else
                        row(ScopedBalanceTextColumn) = DBNull.Value
                    End If
                Next
                colTreeMelsavel.Caption = perCurrency.ScopeLabel
                colTreeMelsavel.ToolTip = perCurrency.ScopeLabel & " — رصيد كل عملة بحسابها"
            Finally
                GridView1.EndDataUpdate()
            End Try
        Catch ex As OperationCanceledException
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "AccountSearch.CurrencyBalances", "", Nothing)
            If Not IsFormUnavailable() AndAlso version = _searchBalanceVersion Then colTreeMelsavel.ToolTip = "الرصيد غير متاح"
        End Try

    End Function

End Class
