Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' Sales jobs on a company made from the template, its admin signed in (SignedInCompany), on the SQL Server stand-in.
' The licence check refuses here (no activation), so the tests begin behind it: the licence's answer for the screens
' they open is what an activated licence gives.
Public Class SalesJobTests

    Private Shared Sub Licence(answer As Func(Of String, Boolean?))
        GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer").SetValue(Nothing, answer)
    End Sub

    ''' <summary>Runs act, then lets the screen work until done() holds (half a second at least, 20 s at most); answers each box it opens (Yes/OK, or the answer given; an input box gets typed first) and returns their texts.</summary>
    Private Shared Function Boxes(act As Action, Optional done As Func(Of Boolean) = Nothing, Optional answer As DialogResult = DialogResult.Yes, Optional typed As String = Nothing) As String
        Dim seen As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            Dim input = All(box).OfType(Of TextBox)().FirstOrDefault()
                                            If typed IsNot Nothing AndAlso input IsNot Nothing Then input.Text = typed
                                            seen.Add(String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)).Concat(All(box).Select(Function(c) c.Text))))
                                            box.DialogResult = If(box.AcceptButton IsNot Nothing AndAlso answer = DialogResult.Yes, DialogResult.OK, answer)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Dim start = Now
            Do : Application.DoEvents() : Threading.Thread.Sleep(20) : Loop Until Now > start.AddSeconds(20) OrElse Now > start.AddSeconds(0.5) AndAlso (done Is Nothing OrElse done())
        End Using
        Return String.Join(" | ", seen)
    End Function

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    Private Shared Function Open(Of T As Form)(main As FrmMain, bar As String) As T
        Dim item = CType(GetType(FrmMain).GetProperty(bar, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
        Dim shown = Boxes(AddressOf item.PerformClick, Function() Application.OpenForms.OfType(Of T)().Any())
        Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault()
        If form Is Nothing Then Throw New InvalidOperationException(bar & ": " & shown)
        Return form
    End Function

    Private Shared Function Click(form As Control, button As String, Optional done As Func(Of Boolean) = Nothing) As String
        Return Boxes(AddressOf CType(Field(form, button), Button).PerformClick, done)
    End Function

    ''' <summary>Enter pressed in a box of the form.</summary>
    Private Shared Function Enter(form As Control, box As String, Optional done As Func(Of Boolean) = Nothing) As String
        Dim c = Field(form, box)
        Return Boxes(Sub() c.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New KeyEventArgs(Keys.Enter)}), done)
    End Function

    Private Shared _itemsMade As Boolean

    ''' <summary>The two items the invoices sell and buy, made once on the item card: name, unit, sale price and barcode.</summary>
    Private Shared Sub EnsureItems(main As FrmMain)
        If _itemsMade Then Return
        Dim card = Open(Of FrmItem)(main, "BarItem")
        For Each item In {({"Rice bag 5kg", "كيس", "30", "6221000000066"}), ({"Olive oil 1L", "زجاجة", "45", "6221000000073"})}
            Click(card, "BtnNew") : Click(card, "BtnNew")
            Field(card, "ItemName").Text = item(0) : Field(card, "DefultUnitName").Text = item(1)
            Field(card, "ItemSar").Text = item(2) : Field(card, "ItemBarcode").Text = item(3)
            Assert.Equal("", Click(card, "BtnSave"))
        Next
        card.Close()
        _itemsMade = True
    End Sub

    <Fact>
    Public Sub SalesInvoiceOpensFromTheRibbonOnTheBooksStoreAndToday()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    Assert.Equal("فاتورة مبيعات", Field(invoice, "LblTitel").Text)
                    Assert.Equal("1", Field(invoice, "StoreID").Text)
                    Assert.Equal(Date.Today, CType(Field(invoice, "DocumentDate"), DevExpress.XtraEditors.DateEdit).DateTime.Date)
                Finally
                    invoice.Close()
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SalesInvoiceSavesTwoItemsWithUnitsAndPricesAndShowsThemAgain()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    Dim busy = GetType(FrmFatora).GetProperty("IsItemEntryBusy", BindingFlags.Instance Or BindingFlags.NonPublic)
                    Dim idle = Function() Not CBool(busy.GetValue(invoice))
                    ' A barcode no item has is refused with the screen's own message.
                    Field(invoice, "ItemBarcode").Text = "6221000009999"
                    Assert.Contains("هذا الصنف غير موجود, الرجاء التأكد من رقم الباركود", Enter(invoice, "ItemBarcode", idle))
                    Assert.Equal("", Field(invoice, "ItemID").Text)
                    ' Each barcode brings its item with the card's unit and price; quantity and price are typed, the line saved
                    ' (the stock warning, none being in store, is answered Yes).
                    For Each line In {({"6221000000066", "كيس", "30", "3", "29.5"}), ({"6221000000073", "زجاجة", "45", "2", "44"})}
                        Field(invoice, "ItemBarcode").Text = line(0)
                        Enter(invoice, "ItemBarcode", Function() idle() AndAlso Field(invoice, "ItemID").Text <> "")
                        Assert.Equal({line(1), line(2)}, {Field(invoice, "UnitName").Text, CDec(Field(invoice, "CurrSar").Text).ToString("0.##")})
                        Field(invoice, "FatoraKmia").Text = line(3) : Field(invoice, "CurrSar").Text = line(4)
                        Assert.DoesNotContain("تعذر", Click(invoice, "BtnSaveItem", Function() idle() AndAlso Field(invoice, "ItemID").Text = ""))
                    Next
                    ' Approving posts it (its journal in the same step) and leaves it no longer waiting.
                    Assert.Equal("", Click(invoice, "BtnFatoraDon", Function() Field(invoice, "DocumentWait").Text = "0"))
                    Assert.Equal("0", Field(invoice, "DocumentWait").Text)
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
                ' A new invoice screen's "previous" shows it again, lines and total as saved.
                invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    Dim grid = CType(GetType(FrmFatora).GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(invoice), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim prev = Field(invoice, "BtnPrev")
                    Dim shown = Boxes(Sub() prev.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(prev, {EventArgs.Empty}), Function() grid.RowCount = 2)
                    Assert.True(grid.RowCount = 2, shown & " | invoice " & Field(invoice, "FatoraID").Text)
                    Assert.Equal({"Rice bag 5kg كيس 3 29.5 88.5", "Olive oil 1L زجاجة 2 44 88"},
                                 Enumerable.Range(0, grid.RowCount).Select(Function(r) CStr(grid.GetRowCellValue(r, "ItemName")).Trim() & " " & CStr(grid.GetRowCellValue(r, "UnitName")) & " " &
                                     String.Join(" ", {"FatoraKmia", "CurrSar", "Sum"}.Select(Function(c) CDec(grid.GetRowCellValue(r, c)).ToString("0.##")))))
                    Assert.Equal(176.5D, CDec(Field(invoice, "CurrFatoraTotal").Text))
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Enters each line (barcode, quantity, price) on the invoice and saves it; returns the boxes each save showed.</summary>
    Private Shared Function Lines(invoice As FrmFatora, ParamArray entered()() As String) As String()
        Dim busy = GetType(FrmFatora).GetProperty("IsItemEntryBusy", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim idle = Function() Not CBool(busy.GetValue(invoice))
        Boxes(Sub() Return, Function() idle() AndAlso Field(invoice, "StoreID").Text <> "")
        Return entered.Select(Function(line)
                                  Field(invoice, "ItemBarcode").Text = line(0)
                                  Enter(invoice, "ItemBarcode", Function() idle() AndAlso Field(invoice, "ItemID").Text <> "")
                                  Field(invoice, "FatoraKmia").Text = line(1) : Field(invoice, "CurrSar").Text = line(2)
                                  Return Click(invoice, "BtnSaveItem", Function() idle() AndAlso (line(1) = "0" OrElse Field(invoice, "ItemID").Text = ""))
                              End Function).ToArray()
    End Function

    ''' <summary>An invoice of one line typed in on the ribbon item's screen and approved; its number.</summary>
    Private Shared Function Approved(main As FrmMain, bar As String, line As String()) As String
        Dim invoice = Open(Of FrmFatora)(main, bar)
        Try
            Lines(invoice, line)
            Assert.Equal("", Click(invoice, "BtnFatoraDon", Function() Field(invoice, "DocumentWait").Text = "0"))
            Return Field(invoice, "FatoraID").Text
        Finally
            Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
        End Try
    End Function

    ''' <summary>The item movement report's rows for the barcode's item: document, quantity in, quantity out.</summary>
    Private Shared Function Moves(main As FrmMain, barcode As String) As String()
        Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
        Try
            Dim list = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            Dim pick = Field(report, "TxtItemBarcode")
            Boxes(Sub() pick.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pick, {EventArgs.Empty}), Function() Field(report, "ItemName").Text <> "", typed:=barcode)
            Click(report, "BtnSearch", Function() list.RowCount > 1)
            Return Enumerable.Range(0, list.RowCount).Select(Function(r) String.Join(" ", {"DocumentTypeName", "KmiaShra", "KmiaPay"}.Select(Function(c) list.GetRowCellValue(r, c)))).ToArray()
        Finally
            report.Close()
        End Try
    End Function

    <Fact>
    Public Sub PurchaseInvoiceRefusesAZeroQuantitySavesTwoItemsPostsAndRaisesTheStock()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraShra")
                Try
                    Dim said = Lines(invoice, {"6221000000066", "0", "25"}, {"6221000000066", "10", "20"}, {"6221000000073", "4", "35"})
                    Assert.Equal({"فاتورة مشتريات", "1"}, {Field(invoice, "LblTitel").Text, Field(invoice, "StoreID").Text})
                    ' A quantity of 0 is refused with the screen's message; the two lines after it save.
                    Assert.Contains("الـرجـاء إدخـال الوحـدة والكميـة", said(0))
                    Assert.Equal({"", ""}, said.Skip(1))
                    ' Approving posts it: the total, and the journal entry numbered on the invoice.
                    Assert.Equal("", Click(invoice, "BtnFatoraDon", Function() Field(invoice, "DocumentWait").Text = "0"))
                    Assert.Equal(340D, CDec(Field(invoice, "CurrFatoraTotal").Text))
                    Assert.NotEqual(0D, CDec("0" & Field(invoice, "QaidID").Text))
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
                ' The item movement shows the purchase coming into the store.
                Assert.Contains("فاتورة مشتريات 10.000 0.000", Moves(main, "6221000000066"))
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SalesReturnFindsTheSavedInvoiceByNumberAndTakesPartOfALineBack()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim sold = Approved(main, "BarFatoraPay", {"6221000000073", "5", "45"})
                Dim back = Open(Of FrmFatora)(main, "BarFatoraReturnPay")
                Try
                    Dim soldLines = CType(Member(back, "GridView3"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim pick = CType(Member(back, "BtnSelectMardodFatora"), Control)
                    Dim find = Sub() pick.GetType().GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pick, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
                    ' An invoice number that the book lacks is refused with the screen's message.
                    Assert.Contains("الـرجاء التـأكـد مـن رقـم الـفـاتـورة", Boxes(find, typed:="9999"))
                    ' The sold invoice's lines come up; a double-click brings the line's item, unit and price to the entry line.
                    Boxes(find, Function() soldLines.RowCount > 0, typed:=sold)
                    Assert.Equal(1, soldLines.RowCount)
                    soldLines.FocusedRowHandle = 0
                    Boxes(Sub() GetType(DevExpress.XtraGrid.Views.Base.BaseView).GetMethod("RaiseDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(soldLines, {EventArgs.Empty}), Function() Field(back, "ItemID").Text <> "")
                    Assert.Equal({"زجاجة", "45"}, {Field(back, "UnitName").Text, CDec(Field(back, "CurrSar").Text).ToString("0.##")})
                    Field(back, "FatoraKmia").Text = "2"
                    Assert.Equal("", Click(back, "BtnSaveItem", Function() Field(back, "ItemID").Text = ""))
                    Assert.Equal("", Click(back, "BtnFatoraDon", Function() Field(back, "DocumentWait").Text = "0"))
                    Assert.Equal(90D, CDec(Field(back, "CurrFatoraTotal").Text))
                Finally
                    Boxes(AddressOf back.Close, answer:=DialogResult.No)
                End Try
                ' The item movement shows the two coming back into the store.
                Assert.Contains("فاتورة مردودات مبيعات 2.000 0.000", Moves(main, "6221000000073"))
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub QuotationSavedAsFinalBecomesASalesInvoiceAndIsClosedAsConverted()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim quote = Open(Of FrmFatora)(main, "BarFatoraTempPay"), made As FrmFatora = Nothing
                Try
                    Assert.Equal({"", ""}, Lines(quote, {"6221000000066", "3", "31"}, {"6221000000073", "1", "46"}))
                    ' Saved as final (the question answered Yes): a sales invoice opens with the quotation's lines as a draft.
                    Dim shown = Click(quote, "BtnSaveAsFinalFatora", Function() Application.OpenForms.OfType(Of FrmFatora)().Any(Function(f) f IsNot quote))
                    made = Application.OpenForms.OfType(Of FrmFatora)().FirstOrDefault(Function(f) f IsNot quote)
                    Assert.True(made IsNot Nothing, shown)
                    Dim grid = CType(Member(made, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Boxes(Sub() Return, Function() grid.RowCount = 2)
                    Assert.Equal({"فاتورة مبيعات", "1", "139"}, {Field(made, "LblTitel").Text, Field(made, "DocumentWait").Text, CDec(Field(made, "CurrFatoraTotal").Text).ToString("0.##")})
                    Assert.Equal({"Rice bag 5kg 3 31", "Olive oil 1L 1 46"}, Enumerable.Range(0, grid.RowCount).Select(Function(r) CStr(grid.GetRowCellValue(r, "ItemName")).Trim() & " " & CDec(grid.GetRowCellValue(r, "FatoraKmia")).ToString("0.##") & " " & CDec(grid.GetRowCellValue(r, "CurrSar")).ToString("0.##")))
                    ' The quotation now names the invoice it became and can't be saved as final again.
                    Assert.Equal("رُحّلت إلى فاتورة مبيعات رقم " & Field(made, "FatoraID").Text, CType(Member(quote, "BtnConvertedLink"), Control).Text)
                    Assert.False(CType(Member(quote, "BtnSaveAsFinalFatora"), Control).Enabled)
                Finally
                    If made IsNot Nothing Then Boxes(AddressOf made.Close, answer:=DialogResult.No)
                    Boxes(AddressOf quote.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub InvoiceMovementListsTheApprovedSalesInvoiceWithItsTotal()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim sold = Approved(main, "BarFatoraPay", {"6221000000066", "4", "30"})
                Dim report = Open(Of FrmFatoraHaraka)(main, "BarFatoraHaraka")
                Try
                    Dim list = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim kinds = CType(Field(report, "DocumentTypeName"), DevExpress.XtraEditors.ComboBoxEdit)
                    Boxes(Sub() Return, Function() kinds.Properties.Items.Count > 0)
                    ' With no document type chosen the search is refused with the screen's message.
                    kinds.SelectedIndex = -1
                    Assert.Contains("اختر نوع المستند أو دفترًا قبل البحث", Click(report, "BtnSearch"))
                    kinds.SelectedIndex = Enumerable.Range(0, kinds.Properties.Items.Count).First(Function(i) kinds.Properties.Items(i).ToString() = "فاتورة مبيعات")
                    Dim shown = Click(report, "BtnSearch", Function() list.RowCount > 0)
                    Dim rows = Enumerable.Range(0, list.RowCount).Select(Function(r) String.Join(" ", {"FatoraID", "DocumentTypeName", "FatoraTotal"}.Select(Function(c) list.GetRowCellValue(r, c))))
                    Assert.True(rows.Any(Function(r) r.StartsWith(sold & " فاتورة مبيعات 120")), shown & " | " & String.Join(" | ", rows))
                Finally
                    report.Close()
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub
    <Fact>
    Public Sub PurchaseReturnFindsTheApprovedPurchaseInvoiceAndSendsPartOfALineBack()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim bought = Approved(main, "BarFatoraShra", {"6221000000066", "8", "22"})
                Dim back = Open(Of FrmFatora)(main, "BarFatoraReturnShra")
                Try
                    Dim boughtLines = CType(Member(back, "GridView3"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim pick = CType(Member(back, "BtnSelectMardodFatora"), Control)
                    Boxes(Sub() pick.GetType().GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pick, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)}), Function() boughtLines.RowCount > 0, typed:=bought)
                    Assert.Equal(1, boughtLines.RowCount)
                    boughtLines.FocusedRowHandle = 0
                    Boxes(Sub() GetType(DevExpress.XtraGrid.Views.Base.BaseView).GetMethod("RaiseDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(boughtLines, {EventArgs.Empty}), Function() Field(back, "ItemID").Text <> "")
                    Assert.Equal({"فاتورة مردودات مشتريات", "كيس", "22"}, {Field(back, "LblTitel").Text, Field(back, "UnitName").Text, CDec(Field(back, "CurrSar").Text).ToString("0.##")})
                    Field(back, "FatoraKmia").Text = "3"
                    Assert.Equal("", Click(back, "BtnSaveItem", Function() Field(back, "ItemID").Text = ""))
                    ' Approving posts it: the total, and the journal entry numbered on the return.
                    Assert.Equal("", Click(back, "BtnFatoraDon", Function() Field(back, "DocumentWait").Text = "0"))
                    Assert.Equal(66D, CDec(Field(back, "CurrFatoraTotal").Text))
                    Assert.NotEqual(0D, CDec("0" & Field(back, "QaidID").Text))
                Finally
                    Boxes(AddressOf back.Close, answer:=DialogResult.No)
                End Try
                ' The item movement shows the three going out of the store.
                Assert.Contains("فاتورة مردودات مشتريات 0.000 3.000", Moves(main, "6221000000066"))
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub
    ''' <summary>The customer card opened from the ribbon (the card router's FrmAccountCard, a Friend type).</summary>
    Private Shared Function CustomerCard(main As FrmMain) As Form
        Dim isCard = Function(f As Form) f.GetType().Name = "FrmAccountCard"
        Dim bar = CType(Member(main, "BarCustomer"), DevExpress.XtraBars.BarItem)
        Dim shown = Boxes(AddressOf bar.PerformClick, Function() Application.OpenForms.Cast(Of Form)().Any(isCard))
        Dim card = Application.OpenForms.Cast(Of Form)().FirstOrDefault(isCard)
        Assert.True(card IsNot Nothing, shown)
        Return card
    End Function

    <Fact>
    Public Sub CustomerCardRefusesANamelessCustomerSavesOneAndListsItWhenOpenedAgain()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim card = CustomerCard(main)
                Try
                    ' Saved without a name, the card asks for one; with a name it saves under the customers' root.
                    Assert.Contains("أدخل اسم الحساب ونوعه.", Click(card, "SaveAccount"))
                    Field(card, "TreeName").Text = "Nadia Salem Trading"
                    Dim said = Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
                    Assert.True(CDec("0" & Field(card, "TreeID").Text) <> 0, said)
                Finally
                    card.Close()
                End Try
                ' Opened again, the card's list of customers holds it, level 3 under the customers' root.
                card = CustomerCard(main)
                Try
                    Dim list = CType(Member(card, "TreeList1"), DevExpress.XtraTreeList.TreeList)
                    Boxes(Sub() Return, Function() list.FindNodeByFieldValue("TreeName", "Nadia Salem Trading") IsNot Nothing)
                    Dim node = list.FindNodeByFieldValue("TreeName", "Nadia Salem Trading")
                    Assert.True(node IsNot Nothing, String.Join(" | ", list.GetNodeList().Select(Function(n) n.GetValue("TreeName"))))
                    Assert.Equal("3", CStr(node.GetValue("TreeLevel")))
                Finally
                    card.Close()
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub
    <Fact>
    Public Sub InvoiceProfitShowsTheApprovedInvoicesSalesCostAndProfit()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim sold = Approved(main, "BarFatoraPay", {"6221000000073", "2", "50"})
                Dim report = Open(Of FrmMojmalDakhl)(main, "BarMojmalDakhl")
                Try
                    Dim list = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim shown = Click(report, "BtnSearch", Function() list.RowCount > 0)
                    Dim r = Enumerable.Range(0, list.RowCount).Where(Function(i) CStr(list.GetRowCellValue(i, "ProfitInvoiceID")) = sold).DefaultIfEmpty(-1).First()
                    Assert.True(r >= 0, shown & " | rows " & list.RowCount)
                    ' Its line: sales 100, and the profit is the sales less the cost.
                    Dim sales = CDec(list.GetRowCellValue(r, "Sar")), cost = CDec(list.GetRowCellValue(r, "KmiaCost"))
                    Assert.Equal({100D, sales - cost}, {sales, CDec(list.GetRowCellValue(r, "Alrebah"))})
                Finally
                    report.Close()
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub
End Class
