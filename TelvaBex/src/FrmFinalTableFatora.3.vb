' Shows the invoice lines posted to one account since that account's running balance last returned
' to zero, at company level. On load, the form sets grid columns by user permissions and builds
' FinalFatroaQuery, which walks the account's journal entries in date order and returns the
' document IDs after the last zero point. FillGrid runs that query, turns the IDs into an invoice
' filter and binds the result. A double-click opens the focused invoice in its editor after
' permission checks and then refills the grid. The company balance feeds
' BuildFinalReceiptProposal, and ReadCompanySettlementAsync reads that balance for cost center 0.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmFinalTableFatora
    Inherits XtraForm

    ''' <summary>
    ''' Prepares, without showing it, a receipt or payment form for the account using
    ''' _companySettlementBalance. For example, a balance of -250 with settlement True gives type 9
    ''' with TempAlkasm 250. The same balance with settlement False gives type 8 with TempAlqema
    ''' -250.
    ''' </summary>
    Private Function BuildFinalReceiptProposal(settlement As Boolean) As FrmEsal
        Dim f As New FrmEsal()
        ' A payment needs both settlement mode and a stored balance below zero. A zero, positive
        ' or missing balance gives a receipt.
        Dim isPayment As Boolean = settlement AndAlso _companySettlementBalance.HasValue AndAlso _companySettlementBalance.Value < 0D

        f.FormType_Number = If(isPayment, 9, 8)
        f.Name = If(isPayment, "إيـصـال دفــع", "إيـصـال قـبـض")
        f.Text = f.Name
        f.MinimizeBox = False
        f.TempTreeID = TreeID
        ' With no stored balance, neither amount field is set and the form opens with no amount.
        If _companySettlementBalance.HasValue Then
            If settlement Then
                ' The form type already carries the direction, so the amount is passed unsigned.
                f.TempAlkasm = Math.Abs(_companySettlementBalance.Value)
            Else
                ' Outside settlement mode the signed balance is passed as is.
                f.TempAlqema = _companySettlementBalance.Value
            End If
        End If
        ' The note prefix depends on the mode and is followed by the account name read from
        ' TblTree.
        f.TempNote = If(settlement, "تسوية وقفـل  ", "استلام مبلغ عن ") & OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & TreeID, "TreeName")
        f.TempCurrID = SysCurrID
        f.TempCurrName = SysCurrName
        ' The system currency is used, so the exchange rate is fixed at 1.
        f.TempCurrSarf = 1
        Return f
    End Function

    ''' <summary>
    ''' Needs FinalFatroaQuery to be set before it runs. The load handler sets it before its first
    ''' call.
    ''' </summary>
    Public Sub FillGrid(Optional Query As String = "", Optional ByVal focusedRowHandle As Integer = -1)

        ' Filters, search, grouping, sorting and selection are cleared first, so the refreshed
        ' rows all show in their natural order.
        GridView1.ClearColumnsFilter()
        GridView1.ClearFindFilter()
        GridView1.ClearGrouping()
        GridView1.ClearSorting()
        GridView1.OptionsSelection.EnableAppearanceFocusedRow = False
        GridView1.ClearSelection()

        Dim Temp As New DataTable
        Dim TempProperties As New DataTable
        Dim str As String = ""

        '##################################################################################

        TempProperties = OBJ.GetDataTable(FinalFatroaQuery)
        ' When nothing was found (Nothing or zero rows), the grid is simply unbound.
        If Not IsNothing(TempProperties) AndAlso Not TempProperties.Rows.Count = 0 Then

            ' Builds an OR list of the returned document IDs. For IDs 5 and 9 it gives " AND (
            ' a.FatoraID=5 OR a.FatoraID=9 ) ", and for a single ID 5 it gives " AND (
            ' a.FatoraID=5 ) ".
            str += " AND ( a.FatoraID="
            Dim a As Integer = 0
            For i = 0 To TempProperties.Rows.Count - 1
                ' The DocumentID values from the journal query are matched against invoice
                ' FatoraID.
                a = TempProperties.Rows(i)("DocumentID")
                If i = 0 Then
                    str &= a
                Else
                    str += " OR a.FatoraID=" & a
                End If
                ' The closing parenthesis is added on the last iteration, so the clause is
                ' balanced for any non-empty row count.
                If i = TempProperties.Rows.Count - 1 Then
                    str += " ) "
                End If
            Next

            ' Invoice headers are joined to their lines on both FatoraID and DocumentType.
            ' Subqueries add the account and cost center names, and deleted and hidden rows are
            ' left out.
            Dim fatoraQuery As String = "SELECT ISNULL(b.ItemName, c.ItemName) AS ItemName, *, " &
                                  "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, " &
                                  "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, " &
                                  "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FromTreeCostID) AS FromTreeCostName, " &
                                  "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.ToTreeCostID) AS ToTreeCostName  " &
                                  "FROM TblFatora a JOIN TblFatoraHaraka b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType )" &
                                  " JOIN TblItem c ON b.ItemID=c.ItemID JOIN TblUnity d ON b.UnitID=d.UnitID " &
                                  " WHERE a.Del<>1 AND a.DocumentType=" & DocumentType_Sheet.ToString(System.Globalization.CultureInfo.InvariantCulture) & " " & str & " AND (HideRow=0 OR HideRow IS NULL) ORDER BY b.IDNumber ASC"
            Temp = OBJ.GetDataTable(fatoraQuery)
            ' Setting the data source to Nothing before assigning the new table makes the grid
            ' bind again.
            GridControl1.DataSource = Nothing
            GridControl1.DataSource = Temp

        Else

            GridControl1.DataSource = Nothing

        End If

        ' Column widths are fitted after binding, so they follow the current data.
        GridView1.BestFitColumns()

        Dim treeName As String = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & TreeID, "TreeName")
        ' The balance refresh is started without being awaited, and the title is set straight
        ' after it.
        RefreshFinalBalancesAsync()
        Me.Text = "فواتير الحساب منذ آخر تصفير — على مستوى الشركة : [ " & treeName & " ] "

    End Sub


    ''' <summary>
    ''' The branch-change handler is attached here, and _finalBranchHook records that this was done.
    ''' </summary>
    Private Sub FrmFinalTableFatora_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AddHandler SilaBranchSession.WorkBranchChanged, AddressOf FinalWorkBranchChanged
        _finalBranchHook = True

        GridView1.OptionsView.RowAutoHeight = True

        ' Each column gets word wrap and a memo editor, so RowAutoHeight can grow rows to fit long
        ' text.
        For Each column As GridColumn In GridView1.Columns
            Dim currentColumn As GridColumn = GridView1.Columns.ColumnByName(column.Name)
            currentColumn.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap

            Dim cmd As New RepositoryItemMemoEdit
            currentColumn.ColumnEdit = cmd
        Next

        Dim col As GridColumn = GridView1.Columns.ColumnByName(colSlahiaDate.Name)
        col.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        col.DisplayFormat.FormatString = SysDateFormat

        ' Forces the grid to initialize so the column settings below apply to created columns.
        GridControl1.ForceInitialize()

        ' A permission value of 0 hides the item cost column and stops the user from showing it
        ' again. With no user row, the Else branch lets the user show or hide it.
        If Not IsNothing(UserDr) AndAlso UserDr("BarMojmalDakhl") = 0 Then
            GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = False
        Else
            GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = True
        End If

        ' Without this permission, four price columns are hidden and locked. Otherwise colCurrSar
        ' and colSum are made visible, while the other two are only made available to show or
        ' hide.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Then
            GridView1.Columns.ColumnByName(colCurrSar.Name).Visible = False
            GridView1.Columns.ColumnByName(colCurrSar.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colSum.Name).Visible = False
            GridView1.Columns.ColumnByName(colSum.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colItemSarPay.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemSarPay.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colItemSarPayJ.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemSarPayJ.Name).OptionsColumn.AllowShowHide = False
        Else
            GridView1.Columns.ColumnByName(colCurrSar.Name).Visible = True
            GridView1.Columns.ColumnByName(colCurrSar.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colSum.Name).Visible = True
            GridView1.Columns.ColumnByName(colSum.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSarPay.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSarPayJ.Name).OptionsColumn.AllowShowHide = True
        End If
        ' Running balance per entry is the cumulative ma minus da, ordered by DocumentDate then
        ' QaidID, over non-waiting, non-deleted entries of this account. For example, for entries
        ' +100, -100 and +50 the balances are 100, 0 and 50. The last zero is row 2, so only row 3
        ' is returned. If the balance is never zero, StartRow is 0 and every row qualifies. The
        ' DocumentType filter applies only after numbering, so all entry types count toward the
        ' zero point.
        FinalFatroaQuery = "

WITH QaidHaraka AS (
    SELECT
        Q.QaidID,
        Q.DocumentID,
        N.DocumentDate,
        N.DocumentType,
        Q.ma,
        Q.da,
        Q.TreeID,
        SUM(ma - da) OVER (ORDER BY DocumentDate, Q.QaidID ROWS UNBOUNDED PRECEDING) AS Melsavel,
        ROW_NUMBER() OVER (ORDER BY DocumentDate, Q.QaidID) AS RowNo
    FROM TblQaid Q
    JOIN TblQaidNo N ON Q.QaidID = N.QaidID
    WHERE Q.TreeID = " & OBJ.ToDec(TreeID) & " AND N.DocumentWait <> 1 AND N.Del <> 1
),
LastZero AS (
    SELECT MAX(RowNo) AS LastRowZero
    FROM QaidHaraka
    WHERE Melsavel = 0
),
FallbackZero AS (
    SELECT ISNULL((SELECT LastRowZero FROM LastZero), 0) AS StartRow
)
SELECT QaidID, DocumentID
FROM QaidHaraka h
JOIN FallbackZero f ON h.RowNo > f.StartRow WHERE DocumentType=" & DocumentType_Sheet & "
ORDER BY DocumentDate, QaidID

        "
        FillGrid()

    End Sub

    ''' <summary>
    ''' The form cannot close while FrmShortCut is visible.
    ''' </summary>
    Private Sub FrmFatora_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If FrmShortCut.Visible Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' IDs are read from the focused row's display text. A zero invoice ID, such as when no data
    ''' row is focused, exits at once. The local DocumentType_Sheet shadows the form member of the
    ''' same name.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try

            Dim DocumentType_Sheet = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType))
            Dim FatoraID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFatoraID))
            If FatoraID = 0 Then Exit Sub

            ' The sheet's base document type decides which user permission column applies.
            Dim DocumentType = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & DocumentType_Sheet, "DocumentType"))
            ' Pass starts at 1. With no user row both checks are skipped, and a type not listed
            ' below keeps 1.
            Dim Pass As Integer = 1
            If Not IsNothing(UserDr) Then
                If DocumentType = 1 Then
                    Pass = UserDr("BarFatoraPay")
                ElseIf DocumentType = 2 Then
                    Pass = UserDr("BarFatoraShra")
                ElseIf DocumentType = 3 Then
                    Pass = UserDr("BarFatoraReturnPay")
                ElseIf DocumentType = 4 Then
                    Pass = UserDr("BarFatoraReturnShra")
                ElseIf DocumentType = 5 Then
                    Pass = UserDr("BarFatoraTempPay")
                ElseIf DocumentType = 6 Then
                    Pass = UserDr("BarFatoraFirst")
                ElseIf DocumentType = 7 Then
                    Pass = UserDr("BarItemJard")
                ElseIf DocumentType = 24 Then
                    Pass = UserDr("BarItemJardMemo")
                ElseIf DocumentType = 8 Then
                    Pass = UserDr("BarEsalQabd")
                ElseIf DocumentType = 9 Then
                    Pass = UserDr("BarEsalSarf")
                ElseIf DocumentType = 10 Then
                    Pass = UserDr("BarFatoraStore")
                ElseIf DocumentType = 11 Then
                    Pass = UserDr("BarQaidMaly")
                ElseIf DocumentType = 12 Then
                    Pass = UserDr("BarEsalTahweel")
                ElseIf DocumentType = 13 Then
                    Pass = UserDr("BarFatoraTempShra")
                ElseIf DocumentType = 14 Then
                    Pass = UserDr("BarFatoraEntaj")
                ElseIf DocumentType = 15 Then
                    Pass = UserDr("BarFatoraSarf")
                ElseIf DocumentType = 16 Then
                    Pass = UserDr("BarFatoraEstelam")
                ElseIf DocumentType = 17 Then
                    Pass = UserDr("BarFatoraGarmetraPayNo")
                ElseIf DocumentType = 18 Then
                    Pass = UserDr("BarFatoraGarmetraShraNo")
                End If

                ' Besides the type permission, the sheet must be undeleted, of this type and
                ' linked to the user's group in TblGroupAndSheet.
                If Pass = 1 Then
                    Dim str As String = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & DocumentType & " " &
                            "AND SheetID=" & DocumentType_Sheet & " " &
                            "AND SheetID IN (" &
                            "SELECT SheetID FROM TblGroupAndSheet " &
                             "WHERE GroupNo=(" &
                                   "SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                    Dim CheckSheet As Boolean = OBJ.CheckRecordExsist(str)
                    If CheckSheet = False Then
                        Pass = 0
                    End If
                End If

            End If

            If Pass = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                ' Types 7 and 24 use their own editors, and every other type uses FrmFatora. Each
                ' opens as a modal dialog and is followed by FillGrid, so edits show at once.
                If DocumentType = 7 Then
                    Dim f As New FrmItemJard
                    f.FormType_Number = 7
                    f.DocumentType_Sheet = DocumentType_Sheet
                    f.SelectedFatoraID = FatoraID
                    f.MinimizeBox = False
                    f.ShowDialog()

                    FillGrid()

                ElseIf DocumentType = 24 Then
                    Dim f As New FrmItemJardMemo
                    f.FormType_Number = 24
                    f.DocumentType_Sheet = DocumentType_Sheet
                    f.SelectedFatoraID = FatoraID
                    f.MinimizeBox = False
                    f.ShowDialog()

                    FillGrid()

                Else
                    Dim f As New FrmFatora
                    f.DocumentType_Sheet = DocumentType_Sheet
                    f.SelectedFatoraID = FatoraID
                    f.MinimizeBox = False
                    f.ShowDialog()

                    FillGrid()

                End If
            End If

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFinalTableFatora.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

    End Sub


    ''' <summary>
    ''' Does nothing on an empty grid. Otherwise it checks the BarTreeHaraka permission and opens
    ''' the account statement in the system currency.
    ''' </summary>
    Private Sub BtnKashfHesab_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab.Click
        If GridView1.RowCount = 0 Then
        Else
            If Not IsNothing(UserDr) AndAlso UserDr("BarTreeHaraka") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else

                Dim f As New FrmTreeHaraka
                f.SelectedTreeID = OBJ.ToDec(TreeID)
                f.SelectedCurrID = OBJ.ToDec(SysCurrID)
                f.SelectedCurrName = SysCurrName
                f.MinimizeBox = False
                f.ShowDialog(Me)

            End If
        End If
    End Sub

    ''' <summary>
    ''' A positive value turns the box LightCoral and a negative one green. Because defaultColor is
    ''' a new local on each call, the zero case assigns Color.Empty.
    ''' </summary>
    Private Sub TreeMelsavel_TextChanged(sender As Object, e As EventArgs) Handles TreeMelsavel.TextChanged
        Dim edit = TryCast(sender, TextEdit)
        Dim defaultColor As Color
        If OBJ.ToDec(edit.Text) > 0 Then
            edit.BackColor = Color.LightCoral
        ElseIf OBJ.ToDec(edit.Text) < 0 Then
            edit.BackColor = Color.MediumSeaGreen
        Else
            edit.BackColor = defaultColor
        End If
        If OBJ.ToDec(edit.Text) = 0 Then
            defaultColor = edit.BackColor
        End If
    End Sub



    ''' <summary>
    ''' Result of one balance read. Amount stays Nothing when the read fails, the request is
    ''' unavailable or the account has no row.
    ''' </summary>
    Private NotInheritable Class CompanySettlementRead
        Public Amount As Decimal?
        Public Context As SilaScopedAccountBalanceRequest
    End Class

    ' دالة موحدة لقراءة رصيد حساب على مستوى الشركة (مركز التكلفة = 0) عبر SilaScopedAccountBalance.
    Private Async Function ReadCompanySettlementAsync(source As String, account As Long, currency As Long) As Task(Of CompanySettlementRead)
        ' Reads one account, passing the same currency as both currency arguments, with cost
        ' center 0. An exception is logged and becomes an empty result instead of being thrown.
        Dim batch As SilaScopedAccountBalanceBatchResult
        Try
            batch = Await SilaScopedAccountBalance.ReadAccountsAsync(source, {account}, currency, currency, New Long?(0))
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FinalInvoice.CompanySettlementCapture", "")
            Return New CompanySettlementRead()
        End Try

        Dim read As New CompanySettlementRead With {.Context = batch.Request}
        ' A missing or unavailable request also gives an empty result, with no context.
        If read.Context Is Nothing OrElse Not read.Context.IsAvailable Then
            Return New CompanySettlementRead()
        End If
        Dim row As SilaScopedAccountBalanceResult = Nothing
        ' When the request is available but the account has no row, Context is set and Amount
        ' stays Nothing.
        If batch.Rows.TryGetValue(account, row) Then read.Amount = row.Amount

        Return read
    End Function

End Class
