Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Views.Grid
Imports TelvaBex

' Ledger tests (foreign currency, receipt reports, fixed assets, cost centres, projects, sub-ledgers, financial statements, year end) on
' the signed-in company (SignedInCompany), on the SQL Server stand-in, behind the licence check as AccountsTests begins.
Public Class LedgerTests

    Friend Shared Sub Behind(licensed As String(), act As Action)
        Dim answer = GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer")
        answer.SetValue(Nothing, New Func(Of String, Boolean?)(Function(tag) licensed.Contains(tag)))
        Try
            Using main As New FrmMain()
                Noting(main, AddressOf main.Show)
                _main = main
                act()
            End Using
        Finally
            answer.SetValue(Nothing, Nothing)
        End Try
    End Sub
    Friend Shared _main As FrmMain

    ''' <summary>Clicks the ribbon item and returns the screen it opened.</summary>
    Friend Shared Function Open(Of TForm As Form)(item As String) As TForm
        Boxes(AddressOf CType(GetType(FrmMain).GetProperty(item, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(_main), DevExpress.XtraBars.BarItem).PerformClick)
        Return Application.OpenForms.OfType(Of TForm)().Single()
    End Function

    ''' <summary>Runs act; in an account search (FrmSearchTree), a list search (FrmSearch) or the cost-centre picker picks the row showing pick,
    ''' answers every other box (Yes/OK), and returns the boxes' texts.
    ''' A window open before act (the dialog a caller works in) is not its to answer: a tick that came once a slow act was done closed it.</summary>
    Friend Shared Function Boxes(act As Action, Optional pick As String = "") As String
        Dim seen As New List(Of String), giveUp = Now.AddSeconds(60), before = Application.OpenForms.Cast(Of Form)().ToList()
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not before.Contains(f)).ToList()
                                            If TypeOf box Is FrmProject Then
                                                ' The project picker: the project named pick is returned.
                                                Dim projects = CType(Prop(box, "View"), GridView), mine = Rows(projects, "ProjectName", pick)
                                                If mine.Count = 0 AndAlso Now < giveUp Then Continue For
                                                If mine.Count = 0 Then seen.Add("project: " & pick) : box.Close() : Continue For
                                                projects.FocusedRowHandle = mine(0)
                                                box.GetType().GetMethod("ReturnFocusedProject", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, Nothing)
                                                Continue For
                                            End If
                                            If TypeOf box Is FrmSearchTree OrElse TypeOf box Is FrmSearch OrElse TypeOf box Is FrmTreeCost Then
                                                Dim list = CType(Prop(box, "GridView1"), GridView)
                                                Dim found = Enumerable.Range(0, list.RowCount).Where(Function(r) list.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Any(Function(c) Shows(list.GetRowCellValue(r, c), pick))).ToList()
                                                If found.Count = 0 AndAlso TypeOf box Is FrmSearchTree AndAlso box.Controls.Find("TxtSearch", True).Single().Text <> pick Then
                                                    box.Controls.Find("TxtSearch", True).Single().Text = pick
                                                    Press(box.Controls.Find("TxtSearch", True).Single(), Keys.Enter)
                                                End If
                                                If found.Count = 0 AndAlso Now < giveUp Then Continue For
                                                seen.Add("search: " & pick)
                                                If found.Count = 0 Then box.Close() : Continue For
                                                list.FocusedRowHandle = found(0)
                                                box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, New KeyEventArgs(Keys.Enter)})
                                                seen.Remove("search: " & pick)
                                                Continue For
                                            End If
                                            seen.Add(String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)).Concat(All(box).Select(Function(c) c.Text))))
                                            ' Its default button answers it (Yes or OK).
                                            If box.AcceptButton IsNot Nothing Then box.AcceptButton.PerformClick() Else box.DialogResult = DialogResult.Yes
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return String.Join(" | ", seen)
    End Function

    ' A cell shows the text alone or after a code ("12-Old forklift").
    Private Shared Function Shows(cell As Object, text As String) As Boolean
        Return Convert.ToString(cell) = text OrElse Convert.ToString(cell).EndsWith("-" & text)
    End Function

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    Private Shared Function Prop(o As Object, name As String) As Object
        Return o.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o)
    End Function

    Friend Shared Sub Press(control As Control, key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {New KeyEventArgs(key)})
    End Sub

    ' A click on a box (a picker opens on it).
    Private Shared Sub Clicked(control As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {EventArgs.Empty})
    End Sub

    Friend Shared Function Click(screen As Form, button As String, Optional pick As String = "") As String
        Return Boxes(AddressOf CType(screen.Controls.Find(button, True).Single(), Button).PerformClick, pick)
    End Function

    ''' <summary>Types into a box as a user does: it takes the focus, gets the text, and the focus leaves it.</summary>
    Friend Shared Sub Type(box As Control, text As String)
        box.Focus()
        Application.DoEvents()
        box.Text = text
        box.FindForm().SelectNextControl(box, True, True, True, True)
        Application.DoEvents()
    End Sub

    Friend Shared Function Rows(view As GridView, column As String, value As String) As List(Of Integer)
        Return Enumerable.Range(0, view.RowCount).Where(Function(r) Convert.ToString(view.GetRowCellValue(r, column)) = value).ToList()
    End Function

    ' Clicks a screen's button whose work runs on after the click (async), until the button is back on or the rows came.
    Friend Shared Function Shown(screen As Form, button As String, view As String, Optional pick As String = "") As GridView
        Dim grid = CType(Prop(screen, view), GridView), go = CType(screen.Controls.Find(button, True).Single(), Button)
        Boxes(Sub()
                  go.PerformClick()
                  Dim giveUp = Now.AddSeconds(60)
                  Do
                      Application.DoEvents() : Threading.Thread.Sleep(20)
                  Loop Until go.Enabled AndAlso grid.RowCount > 0 OrElse Now > giveUp
              End Sub, pick)
        Return grid
    End Function

    <Fact>
    Public Sub ForeignCurrencyBoughtAndSoldShowsInTheCashBoxStatement()
        SignedInCompany.Ensure()
        Behind({"تعدد العملات", "المحاسبة المالية", "الحسابات"}, Sub()
            Dim rates = Open(Of FrmCurrencySarf)("BarCurrencySarf")
            Try
                rates.Controls.Find("CurrName", True).Single().Text = "Euro"
                rates.Controls.Find("CurrSarf", True).Single().Text = "4.2"
                Assert.Equal("", Click(rates, "BtnSave"))
            Finally
                Boxes(AddressOf rates.Close)
            End Try
            ' 100 euros bought at 4.2 into the main cash box, paid from the bank (approving before the amount is refused), and
            ' 40 sold from it at 4.5 into the bank: the amounts typed, the local values follow from the screen's own typing events.
            Dim numbers As New List(Of String)
            For Each voucher In {({"BarCurrencyEsalShra", "ma", "1111", "1122", "100", "", "شراء: 100.000", "420"}), ({"BarCurrencyEsalPay", "da", "1122", "1111", "40", "4.5", "بيع: 40.000", "180"})}
                Dim screen = Open(Of FrmCurrencyEsal)(voucher(0))
                Dim T = Function(name As String) screen.Controls.Find(name & If(name.EndsWith("_"), voucher(1), ""), True).Single()
                Try
                    Boxes(Sub() Press(T("TreeName_ma"), Keys.Down), voucher(2))
                    Boxes(Sub() Press(T("TreeName_da"), Keys.Down), voucher(3))
                    Boxes(Sub() Press(T("CurrName_"), Keys.Enter), "Euro")
                    If numbers.Count = 0 Then Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(screen, "ReceiptPostingAction"))
                    Type(T("CurrEsalAlQema_"), voucher(4))
                    If voucher(5) <> "" Then Type(T("CurrSarf_"), voucher(5))
                    Type(T("EsalNote"), "")
                    Assert.Equal(CDec(voucher(7)), CDec(T("EsalAlQema_").Text))
                    ' Saved with no note: the screen writes its own from the amount.
                    Assert.Equal("", Click(screen, "ReceiptPostingAction"))
                    Assert.Equal("0", T("DocumentWait").Text)
                    Assert.StartsWith(voucher(6), T("EsalNote").Text)
                    numbers.Add(T("DocumentNo").Text)
                Finally
                    Boxes(AddressOf screen.Close)
                End Try
            Next
            ' The cash-box statement in euros, the currency picked on the statement.
            Dim statement = Open(Of FrmTreeHaraka)("BarTreeHarakaKhazena")
            Try
                Boxes(Sub() Press(statement.Controls.Find("TreeName", True).Single(), Keys.Down), "1111")
                Boxes(Sub() Press(statement.Controls.Find("CurrName", True).Single(), Keys.Down), "Euro")
                Dim lines = Shown(statement, "BtnSearch", "GridView1")
                ' In euros: 100 in, 40 out, 60 left.
                Assert.Equal(100D, CDec(lines.GetRowCellValue(Rows(lines, "DocumentNo", numbers(0)).Single(), "ma")))
                Dim sold = Rows(lines, "DocumentNo", numbers(1)).Single()
                Assert.Equal({40D, 60D}, {CDec(lines.GetRowCellValue(sold, "da")), CDec(lines.GetRowCellValue(sold, "Melsavel"))})
            Finally
                Boxes(AddressOf statement.Close)
            End Try
            ' A purchase typed by its local value alone (42, no euro amount) and with no note: its note is written from the zero.
            Dim bought = Open(Of FrmCurrencyEsal)("BarCurrencyEsalShra")
            Dim B = Function(name As String) bought.Controls.Find(name, True).Single()
            Try
                Boxes(Sub() Press(B("TreeName_ma"), Keys.Down), "1111")
                Boxes(Sub() Press(B("TreeName_da"), Keys.Down), "1122")
                Boxes(Sub() Press(B("CurrName_ma"), Keys.Enter), "Euro")
                Type(B("EsalAlQema_ma"), "42")
                Type(B("EsalNote"), "")
                Assert.Equal("", Click(bought, "ReceiptPostingAction"))
                Assert.StartsWith("شراء: 0.000", B("EsalNote").Text)
            Finally
                Boxes(AddressOf bought.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub HyphenatedCurrencyNameStaysWholeBesideTheRateTypedOnAPurchase()
        SignedInCompany.Ensure()
        Behind({"تعدد العملات", "المحاسبة المالية", "الحسابات"}, Sub()
            Dim rates = Open(Of FrmCurrencySarf)("BarCurrencySarf")
            Try
                rates.Controls.Find("CurrName", True).Single().Text = "Hong-Kong dollar"
                rates.Controls.Find("CurrSarf", True).Single().Text = "0.48"
                Assert.Equal("", Click(rates, "BtnSave"))
            Finally
                Boxes(AddressOf rates.Close)
            End Try
            ' Bought at a rate typed on the voucher: the name keeps its hyphen and shows the new rate.
            Dim bought = Open(Of FrmCurrencyEsal)("BarCurrencyEsalShra")
            Dim B = Function(name As String) bought.Controls.Find(name, True).Single()
            Try
                Boxes(Sub() Press(B("CurrName_ma"), Keys.Enter), "Hong-Kong dollar")
                Type(B("CurrSarf_ma"), "0.5")
                Assert.Equal("Hong-Kong dollar - 0.5000", B("CurrName_ma").Text)
            Finally
                Boxes(AddressOf bought.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub ChargeLineMovedDownOnAPurchaseShowsBelowTheLineAfterIt()
        SignedInCompany.Ensure()
        Behind({"تعدد العملات", "المحاسبة المالية", "الحسابات"}, Sub()
            Dim bought = Open(Of FrmCurrencyEsal)("BarCurrencyEsalShra")
            Try
                ' Two charge lines as the voucher lists them, the first moved down one place (what Alt+Down does).
                Dim charges = bought.Controls.Find("ChargeGrid", True).OfType(Of SilaCurrencyChargeGridUi)().Single()
                charges.BindLines({New SilaCurrencyEsalChargeLine With {.Amount = 5D, .Note = "Transfer fee"},
                                   New SilaCurrencyEsalChargeLine With {.Amount = 3D, .Note = "Courier fee"}}, True, 0, "", 0)
                Dim view = CType(charges.Controls.OfType(Of DevExpress.XtraGrid.GridControl)().Single().MainView, GridView)
                view.FocusedRowHandle = 0
                Assert.True(charges.MoveFocusedLine(1))
                Assert.Equal({"Courier fee", "Transfer fee"}, {CStr(view.GetRowCellValue(0, "Note")), CStr(view.GetRowCellValue(1, "Note"))})
            Finally
                Boxes(AddressOf bought.Close)
            End Try
        End Sub)
    End Sub

    ''' <summary>A receipt into the main cash box from other income, approved; its number.</summary>
    Friend Shared Function Receipt(amount As String, note As String) As String
        Dim esal = Open(Of FrmEsal)("BarEsalQabd")
        Dim T = Function(name As String) esal.Controls.Find(name, True).Single()
        Try
            Boxes(Sub() Press(T("TreeName_ma"), Keys.Enter), "1111")
            Boxes(Sub() Press(T("TreeName_da"), Keys.Enter), "4211")
            Type(T("CurrEsalAlQema"), amount)
            Type(T("EsalNote"), note)
            Assert.Equal("", Click(esal, "ReceiptPostingAction"))
            Return T("DocumentNo").Text
        Finally
            Boxes(AddressOf esal.Close)
        End Try
    End Function

    <Fact>
    Public Sub ReceiptMovementReportListsTheBooksReceipts()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            Dim numbers = {Receipt("300", "Rent of the hall"), Receipt("150", "Old shelves sold")}
            Dim report = Open(Of FrmEsalHaraka)("BarEsalHaraka")
            Try
                ' A search with no book is refused with the screen's message (its book search then opens and is left).
                Assert.Contains("الرجـاء إختيار دفتر أولاً", Click(report, "BtnSearch", "none"))
                Boxes(Sub() Press(report.Controls.Find("SheetName", True).Single(), Keys.Down), "إيصال قبض")
                Dim lines = Shown(report, "BtnSearch", "GridView1")
                Assert.Equal({300D, 150D}, numbers.Select(Function(n) CDec(lines.GetRowCellValue(Rows(lines, "DocumentNo", n).Single(), "__Number_EsalAlQema"))))
            Finally
                Boxes(AddressOf report.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub ReceiptRegisterFindsAndOpensASavedReceipt()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            Dim number = Receipt("275", "Consulting fee")
            ' Today's receipts listed; a double-click opens the chosen one on its voucher screen.
            ' The collections register, as its workspace command opens it.
            Boxes(Sub() GetType(FrmMain).GetMethod("OpenWorkspaceTreasuryRegister", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(_main, {Nothing, 8}))
            Dim register = Application.OpenForms.OfType(Of FrmSearchEsal)().Single()
            Try
                Dim list = CType(Prop(register, "GridView1"), GridView)
                Dim giveUp = Now.AddSeconds(30)
                Do
                    Application.DoEvents() : Threading.Thread.Sleep(20)
                Loop Until Rows(list, "DocumentNo", number).Count = 1 OrElse Now > giveUp
                list.FocusedRowHandle = Rows(list, "DocumentNo", number).Single()
                Boxes(Sub() register.GetType().GetMethod("GridView1_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(register, {Nothing, Nothing}))
                Dim esal = Application.OpenForms.OfType(Of FrmEsal)().Single()
                Try
                    Assert.Equal(number, esal.Controls.Find("DocumentNo", True).Single().Text)
                    Assert.Equal(275D, CDec(esal.Controls.Find("CurrEsalAlQema", True).Single().Text))
                Finally
                    Boxes(AddressOf esal.Close)
                End Try
            Finally
                Boxes(AddressOf register.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub FixedAssetTypeSavesWithItsAccountsAndShowsInTheList()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الأصول الثابتة"}, Sub()
            Dim screen = Open(Of FrmFixedAssetType)("BarFixedAssetTypes")
            Dim T = Function(name As String) screen.Controls.Find(name, True).Single()
            Try
                ' No name: the screen's message; then office furniture over 120 months with its depreciation accounts.
                T("DefaultUsefulLifeMonths").Text = "120"
                Assert.Contains("الرجاء إدخال اسم نوع الأصل", Click(screen, "BtnSave"))
                Type(T("TypeName"), "Office furniture")
                Boxes(Sub() Press(T("AccumDepTreeName"), Keys.Down), "214")
                Boxes(Sub() Press(T("DepExpenseTreeName"), Keys.Down), "3114")
                Assert.Equal("", Click(screen, "BtnSave"))
                Dim list = CType(Prop(screen, "GridView1"), GridView), row = Rows(list, "TypeName", "Office furniture").Single()
                Assert.Equal("120", Convert.ToString(list.GetRowCellValue(row, "DefaultUsefulLifeMonths")))
                Assert.Equal("3114-عمولات مصرفية", list.GetRowCellValue(row, "DepExpenseTreeName"))
            Finally
                Boxes(AddressOf screen.Close)
            End Try
        End Sub)
    End Sub

    ''' <summary>A fixed asset card saved from the ribbon, in service since the first of last month (or of monthsAgo).</summary>
    Friend Shared Sub Asset(name As String, cost As String, Optional monthsAgo As Integer = 1)
        Dim card = Open(Of FrmFixedAssetCard)("BarFixedAssetCard")
        Dim T = Function(field As String) card.Controls.Find(field, True).Single()
        Try
            T("AssetName").Text = name
            T("OriginalCost").Text = cost
            T("UsefulLifeMonths").Text = "60"
            CType(T("AcquisitionDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddDays(1 - Today.Day).AddMonths(-monthsAgo)
            CType(T("InServiceDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddDays(1 - Today.Day).AddMonths(-monthsAgo)
            Boxes(Sub() Press(T("AccumDepTreeName"), Keys.Down), "214")
            Boxes(Sub() Press(T("DepExpenseTreeName"), Keys.Down), "3114")
            ' The template's chart has only the level-1 fixed assets group (which the account search leaves out): other debtors
            ' stands for the asset account, other income and bank charges for a sale's gain and loss.
            Boxes(Sub() Press(T("AssetTreeName"), Keys.Down), "116")
            Boxes(Sub() Press(T("GainTreeName"), Keys.Down), "4211")
            Boxes(Sub() Press(T("LossTreeName"), Keys.Down), "3114")
            Assert.Equal("", Click(card, "BtnSave"))
        Finally
            Boxes(AddressOf card.Close)
        End Try
    End Sub

    <Fact>
    Public Sub FixedAssetAdditionShowsInTheMovementList()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الأصول الثابتة"}, Sub()
            Asset("Printing press", "8000")
            Dim screen = Open(Of FrmFixedAssetMovement)("BarFixedAssetMovement")
            Dim T = Function(name As String) screen.Controls.Find(name, True).Single()
            Try
                ' An addition of 1,500 (a new roller) to the press; saved first with no asset: the screen's message.
                Type(T("CostAmount"), "1500")
                Type(T("MovementNote"), "New roller fitted")
                Assert.Contains("لم يتم اختيار الأصل", Click(screen, "BtnSave"))
                Boxes(Sub() Press(T("FixedAssetName"), Keys.Down), "Printing press")
                Assert.Equal("", Click(screen, "BtnSave"))
                Dim list = CType(Prop(screen, "GridView1"), GridView)
                Assert.Equal(1500D, CDec(list.GetRowCellValue(Rows(list, "MovementNote", "New roller fitted").Single(), "CostAmount")))
            Finally
                Boxes(AddressOf screen.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub FixedAssetSoldShowsInTheDisposalReport()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الأصول الثابتة"}, Sub()
            Asset("Old forklift", "6000")
            Dim sale = Open(Of FrmFixedAssetDisposal)("BarFixedAssetDisposal")
            Dim T = Function(name As String) sale.Controls.Find(name, True).Single()
            Try
                ' Sold for 5,000 into the main cash box; posted first without the cash box: the posting's message.
                Boxes(Sub() Press(T("FixedAssetName"), Keys.Down), "Old forklift")
                Type(T("ProceedsAmount"), "5000")
                Type(T("SaleNote"), "Sold to a scrap dealer")
                Assert.Contains("حسابات البيع/الأصل/مجمع الإهلاك غير مكتملة", Click(sale, "BtnPost"))
                Boxes(Sub() Press(T("ProceedsTreeName"), Keys.Down), "1111")
                Assert.Contains("تم ترحيل البيع بقيد رقم", Click(sale, "BtnPost"))
            Finally
                Boxes(AddressOf sale.Close)
            End Try
            Dim reports = Open(Of FrmFixedAssetReports)("BarFixedAssetReports")
            Dim R = Function(name As String) reports.Controls.Find(name, True).Single()
            Try
                ' The disposal report; a period ending before it starts is refused with the screen's message.
                Dim kind = CType(R("ReportType"), DevExpress.XtraEditors.ComboBoxEdit)
                kind.SelectedItem = kind.Properties.Items(3)
                CType(R("FromDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                CType(R("ToDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddDays(-1)
                Assert.Contains("يجب أن يكون تاريخ البداية قبل تاريخ النهاية", Click(reports, "BtnShow"))
                CType(R("ToDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                Click(reports, "BtnShow")
                Dim list = CType(Prop(reports, "GridView1"), GridView)
                ' The forklift's direct sale: its cost of 6,000 out, 5,000 received, a loss of 1,000.
                Dim row = Rows(list, "اسم الأصل", "Old forklift").Single()
                Assert.Equal({6000D, 5000D, -1000D}, {"تكلفة مستبعدة", "متحصلات", "ربح/خسارة"}.Select(Function(c) CDec(list.GetRowCellValue(row, c))))
            Finally
                Boxes(AddressOf reports.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub ProjectCardSavesAndShowsInTheRegister()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "المشاريع"}, Sub()
            Dim card = Open(Of FrmProject)("BarProject")
            Dim T = Function(name As String) card.Controls.Find(name, True).Single()
            Try
                ' No name: the service's message; then a fit-out contract of 50,000 costed at 35,000.
                Type(T("ContractValue"), "50000")
                Assert.Contains("أدخل اسم المشروع", Click(card, "BtnSave"))
                Type(T("ProjectName"), "Clinic fit-out")
                Type(T("EstimatedCost"), "35000")
                Assert.Equal("", Click(card, "BtnSave"))
                Dim list = CType(Prop(card, "View"), GridView)
                Dim row = Rows(list, "ProjectName", "Clinic fit-out").Single()
                Assert.Equal({50000D, 35000D}, {CDec(list.GetRowCellValue(row, "ContractValue")), CDec(list.GetRowCellValue(row, "EstimatedCost"))})
            Finally
                Boxes(AddressOf card.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub CostCentresSaveWithTheirNumbersAndShowInTheListWhenReopened()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "مراكز التكلفة"}, Sub()
            Dim mark = Guid.NewGuid().ToString("N").Substring(0, 6), no = (100000 + New Random().Next(800000)).ToString()
            Dim card = Open(Of FrmTreeCost)("BarTreeCost")
            Dim T = Function(name As String) card.Controls.Find(name, True).Single()
            Dim Save = Function() Boxes(AddressOf CType(T("BtnSave"), DevExpress.XtraEditors.SimpleButton).PerformClick)
            Try
                ' A number without a name: the screen's message; then a workshop and a showroom with their numbers.
                Type(T("TreeCostNo"), no & "1")
                Assert.Contains("الرجاء إدخال اسم مركز التكلفة", Save())
                Type(T("TreeCostName"), "Workshop " & mark)
                Assert.Equal("", Save())
                CType(T("BtnNew"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                Type(T("TreeCostNo"), no & "2")
                Type(T("TreeCostName"), "Showroom " & mark)
                Assert.Equal("", Save())
            Finally
                Boxes(AddressOf card.Close)
            End Try
            card = Open(Of FrmTreeCost)("BarTreeCost")
            Try
                Dim list = CType(Prop(card, "GridView1"), GridView)
                Assert.Equal(no & "1", list.GetRowCellValue(Rows(list, "TreeCostName", "Workshop " & mark).Single(), "TreeCostNo"))
                ' The showroom chosen in the list loads into the fields.
                list.FocusedRowHandle = Rows(list, "TreeCostName", "Showroom " & mark).Single()
                card.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(card, {Nothing, New KeyEventArgs(Keys.Enter)})
                Assert.Equal({no & "2", "Showroom " & mark}, {"TreeCostNo", "TreeCostName"}.Select(Function(n) card.Controls.Find(n, True).Single().Text))
            Finally
                Boxes(AddressOf card.Close)
            End Try
        End Sub)
    End Sub

    ' Runs act and lets the screen's work after it (async) go on for a while.
    Private Shared Function Waited(act As Action, Optional seconds As Integer = 8) As String
        Return Boxes(Sub()
                         act()
                         Dim giveUp = Now.AddSeconds(seconds)
                         Do
                             Application.DoEvents() : Threading.Thread.Sleep(20)
                         Loop Until Now > giveUp
                     End Sub)
    End Function

    <Fact>
    Public Sub FinancialStatementsShowTheReceivedCash()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' This year's draft: the cash of the financial position, before and after 800 received (other tests move the cash too).
            Dim cash = Function() As Decimal
                           Dim screen As FrmFinancialStatements = Nothing
                           Assert.Equal("", Waited(Sub() screen = Open(Of FrmFinancialStatements)("BarFinancialStatements")))
                           Try
                               Assert.Equal("", Waited(AddressOf CType(screen.Controls.Find("BtnShow", True).Single(), Button).PerformClick))
                               Dim position = CType(Prop(screen, "ViewPosition"), GridView)
                               Dim line = Rows(position, "StatementLine", "النقد وما في حكمه").ToList()
                               Return If(line.Count = 0, 0D, CDec(position.GetRowCellValue(line.Single(), "CurrentAmount")))
                           Finally
                               Boxes(AddressOf screen.Close)
                           End Try
                       End Function
            Dim before = cash()
            Receipt("800", "Hall rented for a wedding")
            Assert.Equal(before + 800D, cash())
        End Sub)
    End Sub
    <Fact>
    Public Sub TrialBalanceDrillsIntoAnAccountsMovement()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            Receipt("640", "Parking spaces let")
            Dim balance = Open(Of FrmMezanAlmoraja)("BarMezanAlmoraja")
            Dim T = Function(name As String) balance.Controls.Find(name, True).Single()
            Try
                ' A period that ends before it starts: the screen's message; then this year to today.
                CType(T("ToDate"), DevExpress.XtraEditors.DateEdit).DateTime = CType(T("FromDate"), DevExpress.XtraEditors.DateEdit).DateTime.AddDays(-1)
                Assert.Contains("حدد فترة صحيحة للميزان", Click(balance, "BtnSearch"))
                CType(T("ToDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                Dim accounts = Shown(balance, "BtnSearch", "GridView1")
                ' Other income's credit (the 640 with every other receipt into it) is what its movement adds up to.
                accounts.FocusedRowHandle = Rows(accounts, "TreeNum", "4211").Single()
                Dim credit = CDec(accounts.GetRowCellValue(accounts.FocusedRowHandle, "da"))
                Assert.True(credit >= 640D)
                Dim said = Waited(AddressOf CType(T("BtnDetails"), Button).PerformClick, 5)
                Assert.Contains("دائن: " & credit.ToString("n3"), said)
                Assert.Contains("الحركة مطابقة لنتيجة الحساب المحمّلة", said)
            Finally
                Boxes(AddressOf balance.Close)
            End Try
        End Sub)
    End Sub
    <Fact>
    Public Sub ProjectAllocationPutsAReceiptOnAProjectWhoseStatementShowsIt()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات", "المشاريع"}, Sub()
            Dim card = Open(Of FrmProject)("BarProject")
            Try
                Type(card.Controls.Find("ProjectName", True).Single(), "Warehouse roofing")
                Assert.Equal("", Click(card, "BtnSave"))
            Finally
                Boxes(AddressOf card.Close)
            End Try
            Dim number = Receipt("930", "Roof sheets returned")
            Dim allocation = Open(Of FrmProjectAllocation)("BarProjectAllocation")
            Dim A = Function(name As String) allocation.Controls.Find(name, True).Single()
            Try
                ' Today's receipts; the new one ticked and assigned, first before a project is chosen: the screen's message.
                CType(A("DocumentKind"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 2
                CType(A("DateFrom"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                CType(A("DateTo"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                Assert.Equal("", Click(allocation, "BtnSearch"))
                Dim documents = CType(Prop(allocation, "View"), GridView)
                documents.SelectRow(Rows(documents, "DocumentNo", number).Single())
                Click(allocation, "BtnAssign")
                Assert.Equal("اختر المشروع المطلوب أولًا.", A("StatusLabel").Text)
                Boxes(Sub() Clicked(A("TargetProjectName")), "Warehouse roofing")
                Assert.Equal("Warehouse roofing", A("TargetProjectName").Text)
                Assert.Contains("Warehouse roofing", Click(allocation, "BtnAssign"))
                Assert.Equal("أُسند المشروع إلى 1 مستند.", A("StatusLabel").Text)
                Assert.Equal("Warehouse roofing", documents.GetRowCellValue(Rows(documents, "DocumentNo", number).Single(), "ProjectName"))
            Finally
                Boxes(AddressOf allocation.Close)
            End Try
            ' The project's movement: the receipt's two lines, 930 each side.
            Dim statement = Open(Of FrmProjectHaraka)("BarProjectHaraka")
            Try
                Boxes(Sub() Clicked(statement.Controls.Find("ProjectName", True).Single()), "Warehouse roofing")
                Assert.Equal("", Click(statement, "BtnSearch"))
                Dim lines = CType(Prop(statement, "View"), GridView), mine = Rows(lines, "DocumentNo", number)
                Assert.Equal({930D, 930D}, {mine.Sum(Function(r) CDec(lines.GetRowCellValue(r, "Debit"))), mine.Sum(Function(r) CDec(lines.GetRowCellValue(r, "Credit")))})
            Finally
                Boxes(AddressOf statement.Close)
            End Try
        End Sub)
    End Sub
    <Fact>
    Public Sub ProjectVarianceComparesTheSpendingWithTheEstimate()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "المشاريع"}, Sub()
            ' A project estimated at 2,000 with no items of its own; 1,500 paid from the cash box, put on it.
            Spent("Shop front glazing", "2000", "Glazing contractor paid", 1500D)
            Dim variance = Open(Of FrmProjectVariance)("BarProjectVariance")
            Dim V = Function(name As String) variance.Controls.Find(name, True).Single()
            Try
                ' Shown before a project is chosen: the screen's message; then the project: one line for the whole
                ' project, its estimate against what was spent on it.
                Click(variance, "BtnSearch")
                Assert.Equal("اختر مشروعًا أولًا.", V("StatusLabel").Text)
                Boxes(Sub() Clicked(V("ProjectName")), "Shop front glazing")
                Assert.Equal("", Click(variance, "BtnSearch"))
                Dim lines = CType(Prop(variance, "View"), GridView)
                Dim whole = Rows(lines, "ItemName", "المشروع كله (بلا بنود)").Single()
                Assert.Equal({2000D, 1500D, 500D}, {"Planned", "Actual", "Remaining"}.Select(Function(c) CDec(lines.GetRowCellValue(whole, c))))
                Assert.StartsWith("البنود: 1 — المخطط", V("StatusLabel").Text)
            Finally
                Boxes(AddressOf variance.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub ProjectOfOneDayHasNoTimeProgress()
        ' Started at 9 and due at 17 on the same day: no whole days to measure, so no percentage.
        Dim project As New VelratoProjectStatement With {.DateStart = #3/1/2026 9:00:00 AM#, .DateFinish = #3/1/2026 5:00:00 PM#}
        Assert.Null(project.TimeProgress(#3/1/2026#))
    End Sub

    <Fact>
    Public Sub ProjectStatementListsThePostedAmountAndTheBalance()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "المشاريع"}, Sub()
            ' A project estimated at 900 that has cost 700 (paid from the cash box).
            Spent("Lift repair", "900", "Lift motor rewound", 700D)
            Dim movement = Open(Of FrmProjectHaraka)("BarProjectHaraka")
            Try
                ' Its statement before a project is chosen: the screen's message; then the project's statement.
                Click(movement, "BtnStatement")
                Assert.Equal("اختر مشروعًا أولًا لعرض كشفه.", movement.Controls.Find("StatusLabel", True).Single().Text)
                Boxes(Sub() Clicked(movement.Controls.Find("ProjectName", True).Single()), "Lift repair")
                ' Its preview: the paid line on its expense account, 700 debit and 700 net; the totals (with the cash box's
                ' credit) balance, and the estimate is 200 above the cost.
                Dim statement = Click(movement, "BtnStatement")
                Assert.Matches("3112-[^|\n]+ \| 700\.000 \| 0\.000 \| 700\.000", statement)
                Assert.Contains("الإجمالي | 700.000 | 700.000 | 0.000", statement)
                Assert.Contains("التكلفة التقديرية / الفعلية | 900.000 | 700.000 | 200.000", statement)
            Finally
                Boxes(AddressOf movement.Close)
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub JournalLineTakesACostCentreFromItsPickerAndShowsItWhenLoadedAgain()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "مراكز التكلفة"}, Sub()
            Dim centre = "Packing " & Guid.NewGuid().ToString("N").Substring(0, 6), number = ""
            Dim card = Open(Of FrmTreeCost)("BarTreeCost")
            Try
                Type(card.Controls.Find("TreeCostName", True).Single(), centre)
                Assert.Equal("", Boxes(AddressOf CType(card.Controls.Find("BtnSave", True).Single(), DevExpress.XtraEditors.SimpleButton).PerformClick))
            Finally
                Boxes(AddressOf card.Close)
            End Try
            ' 260 paid from the cash box; the expense line's cost centre chosen in its cell's picker (Down), the entry posted.
            Dim journal = Open(Of FrmQaidMaly)("BarQaidMaly")
            Try
                journal.Controls.Find("QaidNote", True).Single().Text = "Packing tape bought"
                AccountsTests.TypeLine(journal, "3112", "Currma", 260D)
                Dim grid = CType(Prop(journal, "GridView1"), GridView)
                grid.FocusedRowHandle = 0
                grid.FocusedColumn = grid.Columns("TreeCostName")
                Assert.Equal("", Boxes(Sub() Press(CType(Prop(journal, "GridControl1"), Control), Keys.Down), centre))
                AccountsTests.TypeLine(journal, "1111", "Currda", 260D)
                Click(journal, "BtnQaidDon")
                Assert.Equal("0", journal.Controls.Find("DocumentWait", True).Single().Text)
                number = journal.Controls.Find("QaidMalyID", True).Single().Text
            Finally
                Boxes(AddressOf journal.Close)
            End Try
            ' Loaded again by its number: the expense line shows the cost centre («id-name»).
            journal = Open(Of FrmQaidMaly)("BarQaidMaly")
            Try
                Dim no = journal.Controls.Find("QaidMalyID", True).Single()
                no.Text = number
                Boxes(Sub() Press(no, Keys.Enter))
                Dim grid = CType(Prop(journal, "GridView1"), GridView)
                Dim lines = Enumerable.Range(0, grid.RowCount).Select(Function(r) grid.GetRowCellValue(r, "TreeName") & "|" & grid.GetRowCellValue(r, "TreeCostName")).ToList()
                Assert.True(lines.Any(Function(l) l.StartsWith("3112-") AndAlso l.EndsWith("-" & centre)), String.Join(" / ", lines))
            Finally
                Boxes(AddressOf journal.Close)
            End Try
        End Sub)
    End Sub

    ''' <summary>A project card (name, estimated cost) saved, and an amount of general expenses (3112, under the chart
    ''' settings' expense root) paid from the cash box in a journal entry that the project allocation screen puts on it.</summary>
    Private Shared Sub Spent(project As String, estimate As String, note As String, amount As Decimal)
        Dim card = Open(Of FrmProject)("BarProject")
        Try
            Type(card.Controls.Find("ProjectName", True).Single(), project)
            Type(card.Controls.Find("EstimatedCost", True).Single(), estimate)
            Assert.Equal("", Click(card, "BtnSave"))
        Finally
            Boxes(AddressOf card.Close)
        End Try
        Dim number = Posted(note, "3112", "1111", amount)
        Dim allocation = Open(Of FrmProjectAllocation)("BarProjectAllocation")
        Dim A = Function(name As String) allocation.Controls.Find(name, True).Single()
        Try
            ' Today's manual journal entries; the new one ticked and assigned.
            CType(A("DocumentKind"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 3
            CType(A("DateFrom"), DevExpress.XtraEditors.DateEdit).DateTime = Today
            CType(A("DateTo"), DevExpress.XtraEditors.DateEdit).DateTime = Today
            Assert.Equal("", Click(allocation, "BtnSearch"))
            Dim documents = CType(Prop(allocation, "View"), GridView)
            documents.SelectRow(Rows(documents, "DocumentNo", number).Single())
            Boxes(Sub() Clicked(A("TargetProjectName")), project)
            Click(allocation, "BtnAssign")
            Assert.Equal("أُسند المشروع إلى 1 مستند.", A("StatusLabel").Text)
        Finally
            Boxes(AddressOf allocation.Close)
        End Try
    End Sub

    <Fact>
    Public Sub ProjectsDashboardShowsAProjectOverItsBudget()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "المشاريع"}, Sub()
            ' A project estimated at 1,000 that has cost 1,200.
            Spent("Garden walls", "1000", "Stone for the garden walls", 1200D)
            InModule("OpenWorkspaceProjectsDashboard", Sub(workspace, board)
                ' Refreshed with its own button: the project listed with its cost, 120 % of its budget used.
                Waited(AddressOf CType(Member(Member(board, "workspaceFilterBar"), "btnRefresh"), DevExpress.XtraEditors.SimpleButton).PerformClick, 5)
                Dim projects = CType(Member(board, "gvDetails"), GridView), mine = Rows(projects, "المشروع", "Garden walls").Single()
                Assert.Equal({1200D, 120D}, {CDec(projects.GetRowCellValue(mine, "التكلفة")), CDec(projects.GetRowCellValue(mine, "استهلاك الموازنة %"))})
            End Sub)
        End Sub)
    End Sub

    ''' <summary>A customer or supplier card saved from the ribbon under its root; its number (and its id in id).</summary>
    Private Shared Function Party(item As String, name As String, Optional ByRef id As String = Nothing) As String
        Boxes(AddressOf CType(GetType(FrmMain).GetProperty(item, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(_main), DevExpress.XtraBars.BarItem).PerformClick)
        Dim card = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
        Try
            Field(card, "TreeName").Text = name
            Dim said = SalesTests.Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
            Assert.True(CDec("0" & Field(card, "TreeID").Text) <> 0, said)
            id = Field(card, "TreeID").Text
            Return Field(card, "TreeNum").Text
        Finally
            Boxes(AddressOf card.Close)
        End Try
    End Function

    ''' <summary>A journal entry of one amount from the credit account to the debit account (typed as the journal tests type
    ''' their lines), posted; its number.</summary>
    Friend Shared Function Posted(note As String, debit As String, credit As String, amount As Decimal) As String
        Dim journal = Open(Of FrmQaidMaly)("BarQaidMaly")
        Try
            journal.Controls.Find("QaidNote", True).Single().Text = note
            AccountsTests.TypeLine(journal, debit, "Currma", amount)
            AccountsTests.TypeLine(journal, credit, "Currda", amount)
            Click(journal, "BtnQaidDon")
            Assert.Equal("0", journal.Controls.Find("DocumentWait", True).Single().Text)
            Return journal.Controls.Find("DocumentNo", True).Single().Text
        Finally
            Boxes(AddressOf journal.Close)
        End Try
    End Function

    <Fact>
    Public Sub CustomerAndSupplierDebtsShowWhatIsOwed()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' 410 of goods sold on credit to a new customer, 260 of printing bought on credit from a new supplier.
            Posted("Cakes delivered on account", Party("BarCustomer", "Hamad Bakery"), "4111", 410D)
            Posted("Leaflets printed on account", "3122", Party("BarSupplier", "Gulf Paper Mills"), 260D)
            For Each debts In {({"BarTreeMelsavel_Madenon", "Hamad Bakery", "410"}), ({"BarTreeMelsavel_Supplier", "Gulf Paper Mills", "-260"})}
                Dim screen = Open(Of FrmTreeMelsavel)(debts(0))
                Dim grid = CType(Prop(screen, "GridView1"), GridView)
                Try
                    ' A balance at a number of days with no date to count them to: the screen's own caption.
                    If debts(1) = "Hamad Bakery" Then
                        screen.Controls.Find("DayNumber", True).Single().Text = "30"
                        CType(screen.Controls.Find("ToDate", True).Single(), DevExpress.XtraEditors.DateEdit).EditValue = Nothing
                        Waited(AddressOf CType(screen.Controls.Find("BtnSearch", True).Single(), Button).PerformClick, 2)
                        Assert.Equal("حدد تاريخ الرصيد أولاً", grid.ViewCaption)
                        screen.Controls.Find("DayNumber", True).Single().Text = ""
                    End If
                    Dim accounts = Shown(screen, "BtnSearch", "GridView1")
                    Assert.Equal(CDec(debts(2)), CDec(accounts.GetRowCellValue(Rows(accounts, "TreeName", debts(1)).Single(), "TreeMelsavel")))
                Finally
                    Boxes(AddressOf screen.Close)
                End Try
            Next
        End Sub)
    End Sub
    <Fact>
    Public Sub SubLedgerShowsACustomersBalanceUnderItsControlAccount()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' 375 of goods sold on credit to a new customer.
            Posted("Flowers delivered on account", Party("BarCustomer", "Salma Florist"), "4111", 375D)
            ' The setup takes the suggested control accounts (the chart settings' customers and suppliers) and saves them.
            Assert.StartsWith("حُفظ الإعداد", SubLedgerSetup(Sub(screen) Click(screen, "BtnSuggest")))
            Try
                Dim ledger = Open(Of FrmSubLedger)("BarSubLedger")
                Dim L = Function(name As String) ledger.Controls.Find(name, True).Single()
                Try
                    ' A period that ends before it starts: the screen's message; then this year to today.
                    CType(L("ToDate"), DevExpress.XtraEditors.DateEdit).DateTime = CType(L("FromDate"), DevExpress.XtraEditors.DateEdit).DateTime.AddDays(-1)
                    Click(ledger, "BtnShow")
                    Assert.Equal("حدد فترة صحيحة.", L("StatusLabel").Text)
                    CType(L("ToDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                    Waited(AddressOf CType(L("BtnShow"), Button).PerformClick, 5)
                    Dim rows = CType(CType(L("LedgerGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable).Select()
                    Dim mine = rows.Single(Function(r) Convert.ToString(r("TreeName")) = "Salma Florist")
                    Assert.Equal(375D, CDec(mine("ClosingNet")))
                    Assert.Contains("المطابقة سليمة", L("StatusLabel").Text)
                Finally
                    Boxes(AddressOf ledger.Close)
                End Try
            Finally
                NoSubLedger()
            End Try
        End Sub)
    End Sub

    ''' <summary>The sub-ledger setup (BarSubLedgerSetup) with act done on it, saved; its status line.</summary>
    Private Shared Function SubLedgerSetup(act As Action(Of FrmSubLedgerSetup)) As String
        Dim screen = Open(Of FrmSubLedgerSetup)("BarSubLedgerSetup")
        Try
            act(screen)
            Waited(AddressOf CType(screen.Controls.Find("BtnSave", True).Single(), Button).PerformClick, 2)
            Return screen.Controls.Find("StatusLabel", True).Single().Text
        Finally
            Boxes(AddressOf screen.Close)
        End Try
    End Function

    ''' <summary>Put back: the sub-ledger off, no control accounts (the other tests' account searches stay as they were).</summary>
    Private Shared Sub NoSubLedger()
        SubLedgerSetup(Sub(screen)
                           CType(Member(screen, "UseSubLedgerToggle"), DevExpress.XtraEditors.ToggleSwitch).IsOn = False
                           Dim controls = CType(Prop(screen, "ControlsView"), GridView)
                           For Each row In Enumerable.Range(0, controls.RowCount).Reverse()
                               controls.FocusedRowHandle = row
                               Click(screen, "BtnRemove")
                           Next
                       End Sub)
    End Sub

    <Fact>
    Public Sub SubLedgerPartiesAddsACustomerUnderItsControlAccountAndShowsItsBalance()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' The sub-ledger switched on with the suggested control accounts (customers and suppliers), saved.
            Assert.StartsWith("حُفظ الإعداد", SubLedgerSetup(Sub(screen)
                                                                 CType(Member(screen, "UseSubLedgerToggle"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
                                                                 Click(screen, "BtnSuggest")
                                                             End Sub))
            Try
                Dim Parties = Function()
                                  Dim said = Boxes(AddressOf CType(Member(_main, "BarSubLedgerParties"), DevExpress.XtraBars.BarItem).PerformClick)
                                  Assert.True(Application.OpenForms.OfType(Of FrmSubLedgerParties)().Any(), said)
                                  Return Application.OpenForms.OfType(Of FrmSubLedgerParties)().Single()
                              End Function
                Dim screen = Parties()
                Dim P = Function(name As String) screen.Controls.Find(name, True).Single()
                Dim number = ""
                Try
                    ' A new account with both control accounts in scope: the screen's message; then under the customers'.
                    CType(P("ShowZeroEditor"), DevExpress.XtraEditors.CheckEdit).Checked = True
                    Click(screen, "BtnNewParty")
                    Assert.Equal("اختر الحساب الإجمالي أولًا ثم «حساب جديد».", P("StatusLabel").Text)
                    Dim customers = CType(Member(screen, "_controls"), List(Of SilaSubLedgerControl)).First(Function(c) c.PartyType = "Customer")
                    CType(P("ControlEditor"), DevExpress.XtraEditors.BaseEdit).EditValue = customers.TreeID
                    ' Its card (FrmAccountCard, opened for the new account) takes the name and is saved.
                    Dim typed = False
                    SalesTests.Boxes(AddressOf CType(P("BtnNewParty"), Button).PerformClick, Function() P("StatusLabel").Text.StartsWith("أُضيف"),
                                        pick:=Function(card)
                                                  If card.GetType().Name <> "FrmAccountCard" Then Return False
                                                  If typed Then Return True
                                                  typed = True
                                                  Field(card, "TreeName").Text = "Nour Stationery"
                                                  CType(Field(card, "SaveAccount"), Button).PerformClick()
                                                  Return True
                                              End Function)
                    Assert.Equal("أُضيف الحساب التحليلي تحت «" & customers.TreeName & "».", P("StatusLabel").Text)
                    Dim list = CType(Prop(screen, "View"), GridView)
                    number = Convert.ToString(list.GetRowCellValue(Rows(list, "TreeName", "Nour Stationery").Single(), "TreeNum"))
                Finally
                    Boxes(AddressOf screen.Close)
                End Try
                ' 240 of goods sold to it on credit: listed again with that balance.
                Posted("Paper sold on account", number, "4111", 240D)
                screen = Parties()
                Try
                    Dim list = CType(Prop(screen, "View"), GridView)
                    Assert.Equal(240D, CDec(list.GetRowCellValue(Rows(list, "TreeName", "Nour Stationery").Single(), "Balance")))
                Finally
                    Boxes(AddressOf screen.Close)
                End Try
            Finally
                NoSubLedger()
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub PartyCardJoinsItsCustomerAndSupplierAccountsInOneStatement()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "الإيصالات"}, Sub()
            ' The same firm as a customer (410 sold to it on credit) and as a supplier (150 of printing bought from it).
            Dim customer = Party("BarCustomer", "Anwar Furniture"), supplier = Party("BarSupplier", "Anwar Furniture")
            Posted("Chairs sold on account", customer, "4111", 410D)
            Posted("Brochures bought on account", "3122", supplier, 150D)
            Dim card = Open(Of FrmParty)("BarParty")
            Dim C = Function(name As String) CType(Member(card, name), Control)
            Try
                ' Its statement before an account is linked: the screen's message.
                Type(C("PartyName"), "Anwar Furniture")
                Click(card, "BtnStatement")
                Assert.Equal("اربط حسابًا واحدًا على الأقل ثم اعرض الكشف.", C("StatusLabel").Text)
                ' Both accounts picked in their boxes' account search (the customers' or the suppliers' accounts), searched for and
                ' picked as it lists them («1131 - Anwar Furniture»), the card saved.
                For Each box In {"CustomerName", "SupplierName"}
                    Dim shown = If(box = "CustomerName", customer, supplier) & " - Anwar Furniture"
                    Boxes(Sub() CType(C(box), DevExpress.XtraEditors.ButtonEdit).PerformClick(New DevExpress.XtraEditors.Controls.EditorButton()), shown)
                    Assert.Equal(shown, C(box).Text)
                Next
                Dim saved = Click(card, "BtnSave")
                Assert.True(saved = "", saved)
                Assert.Equal("حُفظت البطاقة «Anwar Furniture».", C("StatusLabel").Text)
                ' A period that ends before it starts: the screen's message; then today: the opening line («رصيد سابق») and
                ' both entries, 260 owed by the firm.
                CType(C("FromDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                CType(C("ToDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today.AddDays(-1)
                Click(card, "BtnStatement")
                Assert.Equal("حدد فترة صحيحة.", C("StatusLabel").Text)
                CType(C("ToDate"), DevExpress.XtraEditors.DateEdit).DateTime = Today
                Click(card, "BtnStatement")
                Assert.Equal("الكشف الموحد: سطور 3، والرصيد الصافي " & 260D.ToString("n3") & " على الجهة.", C("StatusLabel").Text)
            Finally
                Boxes(AddressOf card.Close)
            End Try
        End Sub)
    End Sub

    ''' <summary>The module as the workspace shell opens it (a company of this edition runs the classic shell, so the test's
    ''' main window is put on the workspace shell while the module is open) on its indicators tab; act is given the module
    ''' and its dashboard. With a module key, opener is given the shell's catalog entry of that module (its home tile).</summary>
    Friend Shared Sub InModule(opener As String, act As Action(Of Form, Object), Optional moduleKey As String = Nothing)
        _main.UseSilaWorkspace = True
        _main.RefreshWorkspaceCatalog()
        Dim tile = If(moduleKey Is Nothing, Nothing, {GetType(FrmMain).GetMethod("GetWorkspaceCatalogModule", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(_main, {moduleKey})})
        Waited(Sub() GetType(FrmMain).GetMethod(opener, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(_main, tile))
        Dim workspace = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name.StartsWith("FrmWorkspace") AndAlso Not TypeOf f Is FrmWorkspaceHomePage)
        Try
            Dim tabs = CType(Member(workspace, "viewTabs"), DevExpress.XtraTab.XtraTabControl)
            Waited(Sub() tabs.SelectedTabPage = CType(Member(workspace, "pageIndicators"), DevExpress.XtraTab.XtraTabPage))
            ' The sales and manufacturing modules hold their dashboard view in a host; a module hub (projects) holds it on
            ' its application dashboard's page, as the foreign-currency module does.
            If TypeOf workspace Is FrmWorkspaceModuleHub OrElse TypeOf workspace Is FrmWorkspaceForeignCurrency Then
                act(workspace, CType(Member(Member(workspace, "moduleDashboard"), "viewsTabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage.Controls(0))
                Return
            End If
            Dim board = Member(workspace, "dashboard")
            act(workspace, If(TypeOf board Is UcWorkspaceTransactionDashboardHost, Member(board, "_activeView"), board))
        Finally
            Boxes(AddressOf workspace.Close)
            _main.UseSilaWorkspace = False
        End Try
    End Sub

    ''' <summary>The dashboard's own refresh button clicked; its movement list.</summary>
    Private Shared Function Refreshed(board As Object) As GridView
        Waited(AddressOf CType(Member(Member(board, "workspaceFilterBar"), "btnRefresh"), DevExpress.XtraEditors.SimpleButton).PerformClick, 5)
        Return CType(Member(board, "gvMovement"), GridView)
    End Function

    <Fact>
    Public Sub WorkspaceMonthAndYearRangesEndOnTheirOwnLastDay()
        ' A February, a January and a leap year: each ends on its own last day, whatever today's month and year are.
        Assert.Equal(#2/28/2026#, VelratoWorkspacePeriodService.GetDateRange(#2/9/2026#, VelratoWorkspacePeriodMode.Month).EndDate)
        Assert.Equal(#1/31/2026#, VelratoWorkspacePeriodService.GetDateRange(#1/9/2026#, VelratoWorkspacePeriodMode.Month).EndDate)
        Assert.Equal(#12/31/2028#, VelratoWorkspacePeriodService.GetDateRange(#6/9/2028#, VelratoWorkspacePeriodMode.Year).EndDate)
    End Sub

    <Fact>
    Public Sub AccountingDashboardCountsAPostedJournalEntry()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            InModule("OpenWorkspaceAccountingDashboard", Sub(workspace, board)
                ' Its posted entries and posted debit, refreshed.
                Dim Indicators = Function() As Decimal()
                                     Refreshed(board)
                                     Return {"pnlMetric3", "pnlMetric1"}.Select(Function(card) Decimal.Parse(CType(Member(Member(board, card), "lblValue"), Control).Text, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture)).ToArray()
                                 End Function
                Dim before = Indicators()
                ' Advertising 85 paid from the main cash box, typed in and posted (the journal tests' own line typing), then the
                ' dashboard refreshed: one more entry posted this week, 85 more posted debit, and the entry in its movement list.
                Dim number = Posted("Shop sign repainted", "3122", "1111", 85D)
                Assert.Equal({before(0) + 1D, before(1) + 85D}, Indicators())
                Dim movement = CType(Member(board, "gvMovement"), GridView)
                Assert.Equal(85D, CDec(movement.GetRowCellValue(Rows(movement, "DocumentNo", number).Single(), "Amount")))
            End Sub)
        End Sub)
    End Sub

    <Fact>
    Public Sub WorkspaceDashboardsListTheDocumentsPostedToday()
        SignedInCompany.Ensure()
        Behind({"المحاسبة المالية", "الحسابات", "المخزون", "الفواتير", "أوامر العمل"}, Sub()
            ' A sales invoice and a purchase invoice approved (the sales tests' items), and a new item received (25) and
            ' issued (10) on the stock permits, an unknown barcode first refused (the stores tests' document typing).
            SalesTests.EnsureItems(_main)
            Dim sold = SalesTests.Approved(_main, "BarFatoraPay", {"6221000000066", "2", "30"})
            Dim bought = SalesTests.Approved(_main, "BarFatoraShra", {"6221000000073", "3", "40"})
            StoresTests.SaveItem(_main, "Copper wire 2mm", "12", "6221000000318")
            StoresTests.Document(_main, "BarFatoraEstelam", {"6221000000318", "25"})
            StoresTests.Document(_main, "BarFatoraSarf", {"6221000000318", "10"})
            ' Each module's movement list, refreshed: the rows of its own document (its key) with two of their figures (the
            ' invoice's net and what is left to pay on it, the permits' quantities in and out; an invoice's number is its book's,
            ' and other tests keep books of their own).
            Dim Shown = Function(list As GridView, key As String, value As String, a As String, b As String) Rows(list, key, value).Select(Function(r) CDec(list.GetRowCellValue(r, a)).ToString("0.##") & "/" & CDec(list.GetRowCellValue(r, b)).ToString("0.##")).OrderBy(Function(t) t).ToArray()
            InModule("OpenWorkspaceSalesDashboard", Sub(workspace, board) Assert.Contains("60/0", Shown(Refreshed(board), "RecordID", sold, "Amount", "SecondaryAmount")))
            InModule("OpenWorkspacePurchasesDashboard", Sub(workspace, board) Assert.Contains("120/120", Shown(Refreshed(board), "RecordID", bought, "Amount", "SecondaryAmount")))
            Dim issued = ""
            InModule("OpenWorkspaceInventoryDashboard", Sub(workspace, board)
                                                            Dim list = Refreshed(board)
                                                            Assert.Equal({"0/10", "25/0"}, Shown(list, "ItemName", "Copper wire 2mm", "IncomingQuantity", "OutgoingQuantity"))
                                                            issued = Convert.ToString(list.GetRowCellValue(Rows(list, "ItemName", "Copper wire 2mm").Single(Function(r) CDec(list.GetRowCellValue(r, "OutgoingQuantity")) = 10D), "RecordID"))
                                                        End Sub)
            ' The stock documents module (stock memos and opening stock) lists an opening stock of two lines by its count of lines.
            StoresTests.Document(_main, "BarFatoraFirst", {"6221000000318", "4"}, {"6221000000066", "3"})
            Dim opening = Convert.ToString(SalesTests.Scalar("SELECT MAX(f.FatoraID) FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE s.DocumentType=6"))
            InModule("OpenWorkspaceStockDocumentsDashboard", Sub(workspace, board)
                ' Its opening stock page chosen on its ribbon (it opens on the stock memos).
                Dim pages = CType(Member(workspace, "_pageDocumentTypes"), IDictionary)
                Waited(Sub() CType(Member(workspace, "ribbonSalesCommands"), DevExpress.XtraBars.Ribbon.RibbonControl).SelectedPage = pages.Keys.Cast(Of DevExpress.XtraBars.Ribbon.RibbonPage)().Single(Function(p) CInt(pages(p)) = 6), 2)
                Dim list = Refreshed(board)
                Assert.Equal({"2"}, Rows(list, "RecordID", opening).Select(Function(r) CDec(list.GetRowCellValue(r, "LineCount")).ToString("0.##")))
            End Sub)
            ' The manufacturing module is a manufacturing company's (the settings' system type, trading and manufacturing
            ' here, as the session holds it), and the company's own type is put back.
            Dim settings = CType(SignedInCompany.Session("ProgDr"), DataRow), was = settings("SystemType")
            settings("SystemType") = 3
            Try
                InModule("OpenWorkspaceManufacturingDashboard", Sub(workspace, board)
                    ' Its material movements page (issues, until a receipt book is opened from it): the issue.
                    Waited(Sub() CType(Member(workspace, "ribbonManufacturing"), DevExpress.XtraBars.Ribbon.RibbonControl).SelectedPage = CType(Member(workspace, "pageMaterialMovements"), DevExpress.XtraBars.Ribbon.RibbonPage), 2)
                    Dim list = Refreshed(board)
                    Assert.True(Rows(list, "RecordID", issued).Count = 1, String.Join(" | ", Enumerable.Range(0, list.RowCount).Select(Function(r) String.Join(" ", list.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Select(Function(c) c.FieldName & "=" & Convert.ToString(list.GetRowCellValue(r, c)))))))
                End Sub)
            Finally
                settings("SystemType") = was
            End Try
        End Sub)
    End Sub
End Class

''' <summary>A company of the year-end test's own (a closed year would be closed for every test posting into the shared
''' one), made through the new company wizard and its admin signed in as OrderCompany makes its own; the shared company is
''' signed in again and this one dropped when the class is done.</summary>
Public Class YearEndCompany
    Implements IDisposable

    Friend ReadOnly Database As String = "JobYearEnd" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        HospitalCompany.MadeInWizard("Year end job test", Database)
        HospitalCompany.SignIn(Database)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HospitalCompany.SignIn(SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())("Database"))
        HospitalCompany.Dropped(Database)
        ' The closing's backups, in the backup folder the server names (the stand-in's: this machine's temporary folder).
        Dim backups = IO.Path.GetTempPath()
        If IO.Directory.Exists(backups) Then Array.ForEach(IO.Directory.GetFiles(backups, "Fiscal*_" & Database & "_*.bak"), AddressOf IO.File.Delete)
    End Sub
End Class

''' <summary>The year-end closing executed, on the year-end company (YearEndCompany).</summary>
Public Class YearEndTests
    Implements IClassFixture(Of YearEndCompany)

    Public Sub New(company As YearEndCompany)
    End Sub

    <Fact>
    Public Sub YearEndClosingChecksTheYearThenZeroesItAndOpensTheNextWithItsBalances()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات"}, Sub()
            ' 500 of sales taken into the cash box and 120 of rent paid from it, dated today (in the year).
            LedgerTests.Posted("Year's sales", "1111", "4111", 500D)
            LedgerTests.Posted("Year's rent", "3112", "1111", 120D)
            Dim final = LedgerTests.Open(Of FrmFinalReport)("BarFinalReport")
            Dim refused = "", done = "", newYear As Date
            Try
                LedgerTests.Shown(final, "BtnSearch", "GridView2")
                ' The wizard from the final accounts, on zeroing the year within the company; with no opening-balance method
                ' chosen its check refuses executing; with the opening journal chosen it executes (its question answered Yes).
                Dim said = AccountsTests.Dialog(New Action(AddressOf CType(final.Controls.Find("BtnTarhel", True).Single(), Button).PerformClick), "FrmFiscalYearClosingWizard", New Action(Of Form)(
                    Sub(wizard)
                        Dim W = Function(name As String) wizard.Controls.Find(name, True).Single()
                        Dim Status = Function(act As Action, until As Func(Of String, Boolean)) As String
                                         If act IsNot Nothing Then W("StatusLabel").Text = "" : act()
                                         Dim giveUp = Now.AddSeconds(240), text = ""
                                         Do
                                             Application.DoEvents() : Threading.Thread.Sleep(20)
                                             text = W("StatusLabel").Text
                                         Loop Until until(text) OrElse Now > giveUp
                                         Dim checks = TryCast(CType(W("GridSteps"), DevExpress.XtraGrid.GridControl).DataSource, DataTable)
                                         Return text & " | " & If(checks Is Nothing, "", String.Join(" ; ", checks.Select("IsBlocking = True").Select(Function(r) r("StepName") & ": " & Convert.ToString(r("Details")))))
                                     End Function
                        Dim Checked = Function(text As String) text.StartsWith("جاهز للتنفيذ") OrElse text.StartsWith("لا يمكن التنفيذ")
                        Status(Nothing, Checked)
                        Status(Sub() CType(W("SelectZeroOnly"), DevExpress.XtraEditors.CheckButton).Checked = True, Checked)
                        refused = Status(Sub() CType(W("SelectOpeningJournalInventory"), DevExpress.XtraEditors.CheckButton).Checked = False, Checked)
                        Status(Sub() CType(W("SelectOpeningJournal"), DevExpress.XtraEditors.CheckButton).Checked = True, Checked)
                        newYear = CType(W("NewPeriodFromDate"), DevExpress.XtraEditors.DateEdit).DateTime.Date
                        done = Status(AddressOf CType(W("BtnExecute"), Button).PerformClick, Function(text) text.StartsWith("تصفير فقط — "))
                    End Sub), byDefault:=True)
                Assert.True(refused.StartsWith("لا يمكن التنفيذ") AndAlso refused.Contains("اختر أسلوب إثبات الأرصدة الافتتاحية صراحة قبل التنفيذ"), refused)
                Assert.True(done.StartsWith("تصفير فقط — تم تصفير الحركة وفتح السنة الجديدة"), done & " | " & said)
            Finally
                LedgerTests.Boxes(AddressOf final.Close)
            End Try
            ' The cash-box statement, over the closed year and over the new one: the year's sales and rent are zeroed; the only
            ' entry left is the opening journal the closing posted on the new year's first day, with the year's net 380.
            Dim statement = LedgerTests.Open(Of FrmTreeHaraka)("BarTreeHarakaKhazena")
            Try
                LedgerTests.Boxes(Sub() LedgerTests.Press(statement.Controls.Find("TreeName", True).Single(), Keys.Down), "1111")
                For Each yearFrom In {newYear.AddYears(-1), newYear}
                    CType(statement.Controls.Find("FromDate", True).Single(), DevExpress.XtraEditors.DateEdit).DateTime = yearFrom
                    CType(statement.Controls.Find("ToDate", True).Single(), DevExpress.XtraEditors.DateEdit).DateTime = yearFrom.AddYears(1).AddDays(-1)
                    Dim lines = LedgerTests.Shown(statement, "BtnSearch", "GridView1")
                    Dim posted = Enumerable.Range(0, lines.RowCount).Where(Function(r) Convert.ToString(lines.GetRowCellValue(r, "DocumentNo")) <> "").ToList()
                    Dim opening = posted.Single()
                    Assert.StartsWith("قيد افتتاح السنة من عملية الترحيل رقم", Convert.ToString(lines.GetRowCellValue(opening, "Note")))
                    Assert.Equal({newYear, 380D, 380D}, {CDate(lines.GetRowCellValue(opening, "DocumentDate")), CDec(lines.GetRowCellValue(opening, "ma")), CDec(lines.GetRowCellValue(opening, "Melsavel"))})
                Next
            Finally
                LedgerTests.Boxes(AddressOf statement.Close)
            End Try
        End Sub)
    End Sub
End Class

''' <summary>A company of the automatic depreciation test's own (its posting would change the shared company's totals), made
''' and signed in as YearEndCompany makes its own.</summary>
Public Class AutoDepreciationCompany
    Implements IDisposable

    Friend ReadOnly Database As String = "JobAutoDep" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        HospitalCompany.MadeInWizard("Auto depreciation job test", Database)
        HospitalCompany.SignIn(Database)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HospitalCompany.SignIn(SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())("Database"))
        HospitalCompany.Dropped(Database)
    End Sub
End Class

''' <summary>The automatic depreciation at the main window's start, on its own company (AutoDepreciationCompany).</summary>
Public Class AutoDepreciationTests
    Implements IClassFixture(Of AutoDepreciationCompany)

    Public Sub New(company As AutoDepreciationCompany)
    End Sub

    <Fact>
    Public Sub MainWindowStartPostsLastMonthsDepreciationOnce()
        LedgerTests.Behind({"المحاسبة المالية", "الحسابات", "الأصول الثابتة"}, Sub()
            Dim main = LedgerTests._main, flags = BindingFlags.Instance Or BindingFlags.NonPublic, context = Threading.SynchronizationContext.Current
            Dim Check = Sub() GetType(FrmMain).GetMethod("RunFixedAssetAutoDepreciationCheckOnce", flags).Invoke(main, Nothing)
            Dim lastMonth = Today.AddDays(-Today.Day), data = CType(SignedInCompany.Session("OBJ"), SilaDataAccess)
            Dim runs = " FROM TblFixedAssetDepRun WHERE DepYear=" & lastMonth.Year & " AND DepMonth=" & lastMonth.Month
            ' Last month's automatic runs posted with an entry, and their total.
            Dim Posted = Function() data.GetValue("SELECT COUNT(*) AS Runs" & runs & " AND RunSource=N'Automatic' AND RunStatus=N'Posted' AND QaidID<>0", "Runs") & "/" &
                                    Val(data.GetValue("SELECT SUM(TotalDepreciation) AS Total" & runs, "Total"))
            ' An earlier session's check in this process, with nothing due yet (as another company's or test's window leaves it).
            Check()
            Assert.Equal("0/0", Posted())
            ' A van of 12,000 over 60 months, in service since two months ago.
            LedgerTests.Asset("Delivery van", "12000", 2)
            ' Signed in again as the program does on opening a company: the session reset, the shell, then the user services'
            ' deferred startup work (on the window's thread, as under Application.Run), whose check posts last month's 200.
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
            Try
                main.PrepareForReauthentication()
                GetType(FrmMain).GetMethod("PrepareCriticalUserServicesBeforeDisplay", flags).Invoke(main, Nothing)
                Dim shell = main.ApplyAuthenticatedShellForLoginAsync(VelratoMainShellModeResolver.Resolve())
                While Not shell.IsCompleted : Application.DoEvents() : End While
                shell.GetAwaiter().GetResult()
                Dim told = LedgerTests.Boxes(Sub()
                                                    GetType(FrmMain).GetMethod("RunDeferredUserStartupServices", flags).Invoke(main, Nothing)
                                                    Dim until = Now.AddSeconds(60)
                                                    While Posted().StartsWith("0") AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
                                                End Sub)
                Assert.True(Posted() = "1/200", Posted() & " | " & told)
                ' The start's other call of the check (the window's Load) in the same session posts nothing more.
                Check()
                Assert.Equal("1/200", Posted())
            Finally
                Threading.SynchronizationContext.SetSynchronizationContext(context)
            End Try
        End Sub)
    End Sub
End Class
