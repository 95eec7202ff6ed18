Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' Sales tests on a company made from the template, its admin signed in (SignedInCompany), on the SQL Server stand-in.
' The licence check refuses here (no activation), so the tests begin behind it: the licence's answer for the screens
' they open is what an activated licence gives.
Public Class SalesTests

    Friend Shared Sub Licence(answer As Func(Of String, Boolean?))
        GetType(FrmLogin).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer").SetValue(Nothing, answer)
    End Sub

    ''' <summary>Runs act, then lets the screen work until done() holds (half a second at least, 20 s at most); answers each box it opens that pick doesn't take (Yes/OK, or the answer given; an input box gets typed first) and returns their texts. A window open before act (the dialog its caller works in) is not its to answer.</summary>
    Friend Shared Function Boxes(act As Action, Optional done As Func(Of Boolean) = Nothing, Optional answer As DialogResult = DialogResult.Yes, Optional typed As String = Nothing, Optional pick As Func(Of Form, Boolean) = Nothing) As String
        Dim seen As New List(Of String), before = Application.OpenForms.Cast(Of Form)().ToList()
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not before.Contains(f)).ToList()
                                            If pick IsNot Nothing AndAlso pick(box) Then Continue For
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

    Friend Shared Function Open(Of T As Form)(main As FrmMain, bar As String) As T
        Dim item = CType(GetType(FrmMain).GetProperty(bar, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
        Dim shown = Boxes(AddressOf item.PerformClick, Function() Application.OpenForms.OfType(Of T)().Any())
        Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault()
        If form Is Nothing Then Throw New InvalidOperationException(bar & ": " & shown)
        Return form
    End Function

    Friend Shared Function Click(form As Control, button As String, Optional done As Func(Of Boolean) = Nothing) As String
        Return Boxes(AddressOf CType(Field(form, button), Button).PerformClick, done)
    End Function

    ''' <summary>Enter pressed in a box of the form.</summary>
    Private Shared Function Enter(form As Control, box As String, Optional done As Func(Of Boolean) = Nothing) As String
        Dim c = Field(form, box)
        Return Boxes(Sub() c.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New KeyEventArgs(Keys.Enter)}), done)
    End Function

    ''' <summary>A box or button of the form shown and lying inside its window and inside each panel around it (a panel cuts
    ''' off what lies beyond its edge or is reached only by scrolling it).</summary>
    Private Shared Function InView(form As Form, name As String) As Control
        Dim c = Field(form, name), r = c.RectangleToScreen(c.ClientRectangle), around = c.Parent
        Do While around IsNot form AndAlso around.ClientRectangle.Contains(around.RectangleToClient(r))
            around = around.Parent
        Loop
        Assert.True(c.Visible AndAlso around Is form AndAlso form.ClientRectangle.Contains(form.RectangleToClient(r)), name & " out of view")
        Return c
    End Function

    ''' <summary>Text typed into a box in view, key by key as the user types it over the box's selected text, then Enter if asked.</summary>
    Private Shared Function Typed(form As Form, box As String, text As String, Optional enter As Boolean = False, Optional done As Func(Of Boolean) = Nothing) As String
        Dim c = CType(InView(form, box), DevExpress.XtraEditors.TextEdit)
        Return Boxes(Sub()
                         c.Focus() : c.SelectAll()
                         For Each key In text : c.SelectedText = key : Next
                         If enter Then c.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New KeyEventArgs(Keys.Enter)})
                     End Sub, done)
    End Function

    Private Shared _itemsMade As Boolean

    ''' <summary>The two items the invoices sell and buy, made once on the item card: name, unit, sale price and barcode.</summary>
    Friend Shared Sub EnsureItems(main As FrmMain)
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
    Public Sub ShortNumericBarcodeBeginningWithTheScalePrefixBringsItsItem()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        ' The company weighs on a scale whose barcodes begin with 21; an item's own barcode of seven digits begins so too.
        Dim settings = CType(SignedInCompany.Session("ProgDr"), DataRow), was = settings("MezanCode")
        Dim barcode = "21" & (Now.Ticks Mod 100000).ToString("00000")
        Try
            Using main As New FrmMain()
                Dim card = Open(Of FrmItem)(main, "BarItem")
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Field(card, "ItemName").Text = "Salt 1kg " & barcode : Field(card, "DefultUnitName").Text = "كيس"
                Field(card, "ItemSar").Text = "4" : Field(card, "ItemBarcode").Text = barcode
                Assert.Equal("", Click(card, "BtnSave"))
                card.Close()
                settings("MezanCode") = 21
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    Dim busy = GetType(FrmFatora).GetProperty("IsItemEntryBusy", BindingFlags.Instance Or BindingFlags.NonPublic)
                    Boxes(Sub() Return, Function() Not CBool(busy.GetValue(invoice)) AndAlso Field(invoice, "StoreID").Text <> "")
                    ' Too short to be a scale barcode, it is looked up as typed and brings its item.
                    Field(invoice, "ItemBarcode").Text = barcode
                    Dim said = Enter(invoice, "ItemBarcode", Function() Not CBool(busy.GetValue(invoice)) AndAlso Field(invoice, "ItemID").Text <> "")
                    Assert.True(Field(invoice, "ItemID").Text <> "", said)
                    Assert.Equal("كيس", Field(invoice, "UnitName").Text)
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            settings("MezanCode") = was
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
                    ' The invoice's date, customer, new and search in view at the screen's size, with no scrolling.
                    Array.ForEach({"DocumentDate", "TreeName", "BtnNewFatore", "BtnSearchFatora"}, Sub(n) InView(invoice, n))
                    ' A barcode no item has is refused with the screen's own message.
                    Field(invoice, "ItemBarcode").Text = "6221000009999"
                    Assert.Contains("هذا الصنف غير موجود, الرجاء التأكد من رقم الباركود", Enter(invoice, "ItemBarcode", idle))
                    Assert.Equal("", Field(invoice, "ItemID").Text)
                    ' Each barcode, typed into the entry row's box, brings its item with the card's unit and price; quantity is
                    ' typed, the price set, the line added with the row's button (the stock warning, none being in store, is answered Yes).
                    For Each line In {({"6221000000066", "كيس", "30", "3", "29.5"}), ({"6221000000073", "زجاجة", "45", "2", "44"})}
                        Typed(invoice, "ItemBarcode", line(0), True, Function() idle() AndAlso Field(invoice, "ItemID").Text <> "")
                        Assert.Equal({line(1), line(2)}, {Field(invoice, "UnitName").Text, CDec("0" & Field(invoice, "CurrSar").Text).ToString("0.##")})
                        Typed(invoice, "FatoraKmia", line(3)) : Field(invoice, "CurrSar").Text = line(4)
                        Assert.Equal(line(3), Field(invoice, "FatoraKmia").Text)
                        InView(invoice, "BtnSaveItem")
                        Assert.DoesNotContain("تعذر", Click(invoice, "BtnSaveItem", Function() idle() AndAlso Field(invoice, "ItemID").Text = ""))
                    Next
                    ' Approving posts it (its journal in the same step) and leaves it no longer waiting.
                    Assert.Equal("", Click(invoice, "BtnFatoraDon", Function() Posted(invoice)))
                    Assert.Equal("0", Field(invoice, "DocumentWait").Text)
                    ' «المزيد» → «قفل المستند» (the menu item, as a user clicks it) asks first, then locks its journal entry.
                    Dim qaid = CLng(Field(invoice, "QaidID").Text)
                    Dim more = CType(Member(invoice, "PopupInvoiceMore"), DevExpress.XtraBars.PopupMenu).ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink)()
                    ' Every «المزيد» item's button sits in the command strip, the only place the program acts on one from the menu.
                    Assert.All(more, Sub(l) Assert.Same(Member(invoice, "InvoiceServiceCommands"), CType(l.Item.Tag, Control).Parent))
                    Dim lock = more.Single(Function(l) l.Item.Caption = "قفل المستند").Item
                    Dim asked = Boxes(AddressOf lock.PerformClick, Function() CInt(Scalar("SELECT ISNULL(QaidDon,0) FROM dbo.TblQaidNo WHERE QaidID=@p0", qaid)) = 1)
                    Assert.Contains("مـراجـعـة وقفل الحركة", asked)
                    Assert.Equal(1, CInt(Scalar("SELECT ISNULL(QaidDon,0) FROM dbo.TblQaidNo WHERE QaidID=@p0", qaid)))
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

    <Fact>
    Public Sub PriceRatioChangeLogsEachLineWithItsOwnItemAndOldPrice()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    Lines(invoice, {"6221000000066", "1", "30"}, {"6221000000073", "1", "40"})
                    Dim id = CLng(Field(invoice, "FatoraID").Text), sheet = CLng(Field(invoice, "DocumentType").Text)
                    Dim count = "SELECT COUNT(*) FROM dbo.TblUserHitory WHERE DocumentType=@p0 AND DocumentID=@p1 AND HarakaType=@p2"
                    ' A 10 % rise on the prices, the update that the price ratio's confirmed double-click runs, logs each line
                    ' under its own item and old price.
                    ' The double-click goes on only with a price type picked: a sales invoice starts at the first price.
                    Assert.Equal(0, CType(Member(invoice, "FatoraSarType"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex)
                    CType(Member(invoice, "AddSarNisba"), Control).Tag = 10D
                    Dim running As Task = Nothing
                    Boxes(Sub() running = CType(GetType(FrmFatora).GetMethod("DispatchInvoicePriceRatioUpdateAsync", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(invoice, Nothing), Task),
                          Function() running IsNot Nothing AndAlso running.IsCompleted AndAlso CInt(Scalar(count, sheet, id, "تعديل سعر الصنف")) = 2)
                    Dim logged = String.Join(" | ", {"Rice bag 5kg", "Olive oil 1L"}.Select(Function(n) Scalar(count.Replace("COUNT(*)", "MAX(HarakaWasf)") & " AND HarakaWasf LIKE @p3", sheet, id, "تعديل سعر الصنف", "%" & n & "%")))
                    Assert.Matches("^[^|]*Rice bag 5kg[^|]*من: \[ 30(\.0+)? \][^|]*\|[^|]*Olive oil 1L[^|]*من: \[ 40(\.0+)? \]", logged)
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Enters each line (barcode, quantity, price) on the invoice and saves it; returns the boxes each save showed.</summary>
    Friend Shared Function Lines(invoice As FrmFatora, ParamArray entered()() As String) As String()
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

    ''' <summary>Approved with its journal entry posted, so the invoice may be closed: closing releases the invoice's busy flag,
    ''' which a posting still running then meets (on the stand-in it fails as a deadlock victim, 1205).</summary>
    Private Shared Function Posted(invoice As Form) As Boolean
        Return Field(invoice, "DocumentWait").Text = "0" AndAlso CDec("0" & Field(invoice, "QaidID").Text) <> 0
    End Function

    ''' <summary>An invoice of one line typed in on the ribbon item's screen and approved; its number.</summary>
    Friend Shared Function Approved(main As FrmMain, bar As String, line As String()) As String
        Dim invoice = Open(Of FrmFatora)(main, bar)
        Try
            Lines(invoice, line)
            Assert.Equal("", Click(invoice, "BtnFatoraDon", Function() Posted(invoice)))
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
                    Assert.Equal("", Click(invoice, "BtnFatoraDon", Function() Posted(invoice)))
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
        ' A second sales book made on the books screen, the company's first set aside meanwhile: the invoice is saved in the
        ' second, and the return, with one sales book to look in, finds it there.
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess)
        Dim first = CLng(company.GetValue("SELECT MIN(SheetID) AS s FROM TblSheet WHERE DocumentType = 1 AND Del <> 1", "s"))
        company.SqlCommand("UPDATE TblSheet SET Del = 1 WHERE SheetID = " & first, False)
        VelratoReadOnlyDataLoader.ClearSessionCache()
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim books = Open(Of FrmSheet)(main, "BarSheet")
                Field(books, "DocumentType").Text = "1"
                Field(books, "DocumentTypeName").Text = company.GetValue("SELECT DocumentTypeName FROM TblDocumentType WHERE DocumentType = 1", "DocumentTypeName")
                books.ApplyDocumentTypePages()
                Field(books, "SheetName").Text = "Second sales book"
                Click(books, "BtnSave")
                books.Close()
                Dim sold = Approved(main, "BarFatoraPay", {"6221000000073", "5", "45"})
                Dim back = Open(Of FrmFatora)(main, "BarFatoraReturnPay")
                Try
                    Dim soldLines = CType(Member(back, "GridView3"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim pick = CType(Member(back, "BtnSelectMardodFatora"), Control)
                    Dim find = Sub() pick.GetType().GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pick, {New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)})
                    ' An invoice number that the book lacks is refused with the screen's message.
                    Assert.Contains("الـرجاء التـأكـد مـن رقـم الـفـاتـورة", Boxes(find, typed:="9999"))
                    ' Nothing is loaded for it: the page keeps its title.
                    Assert.DoesNotContain("9999", CType(Member(back, "XtraTabPageMardodat"), Control).Text)
                    ' The sold invoice's lines come up; a double-click brings the line's item, unit and price to the entry line.
                    Boxes(find, Function() soldLines.RowCount > 0, typed:=sold)
                    Assert.Equal(1, soldLines.RowCount)
                    soldLines.FocusedRowHandle = 0
                    Boxes(Sub() GetType(DevExpress.XtraGrid.Views.Base.BaseView).GetMethod("RaiseDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(soldLines, {EventArgs.Empty}), Function() Field(back, "ItemID").Text <> "")
                    Assert.Equal({"زجاجة", "45"}, {Field(back, "UnitName").Text, CDec(Field(back, "CurrSar").Text).ToString("0.##")})
                    Field(back, "FatoraKmia").Text = "2"
                    Assert.Equal("", Click(back, "BtnSaveItem", Function() Field(back, "ItemID").Text = ""))
                    Assert.Equal("", Click(back, "BtnFatoraDon", Function() Posted(back)))
                    Assert.Equal(90D, CDec(Field(back, "CurrFatoraTotal").Text))
                Finally
                    Boxes(AddressOf back.Close, answer:=DialogResult.No)
                End Try
                ' The item movement shows the two coming back into the store.
                Assert.Contains("فاتورة مردودات مبيعات 2.000 0.000", Moves(main, "6221000000073"))
            End Using
        Finally
            company.SqlCommand("UPDATE TblSheet SET Del = 0 WHERE SheetID = " & first, False)
            AdminTests.TakenOff(company.SQLconn.ConnectionString, "Second sales book")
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
    Public Sub QuotationWithNoCustomerShowsTheCustomerItsAddButtonSaves()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim quote = Open(Of FrmFatora)(main, "BarFatoraTempPay"), customer = "Quote client " & Now.Ticks Mod 100000, saved = False
                Try
                    ' The add button's customer card, given a name and saved, makes the quotation's customer: its id and "number-name".
                    Dim shown = Boxes(AddressOf CType(Field(quote, "BtnAddTreeName"), Button).PerformClick, Function() CDec("0" & Field(quote, "TreeID").Text) <> 0, pick:=
                        Function(box)
                            If box.GetType().Name <> "FrmAccountCard" Then Return False
                            If Not saved Then saved = True : Field(box, "TreeName").Text = customer : Click(box, "SaveAccount")
                            Return True
                        End Function)
                    Assert.True(CDec("0" & Field(quote, "TreeID").Text) <> 0, shown)
                    Assert.EndsWith("-" & customer, Field(quote, "TreeName").Text)
                Finally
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
    Public Sub InvoiceMovementDueDaysPromptCancelledKeepsTheDueDate()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim report = Open(Of FrmFatoraHaraka)(main, "BarFatoraHaraka")
                Try
                    ' A due date 10 days back shows 10 due days; the due-days prompt (a double click on them) cancelled leaves both.
                    Dim due = CType(Field(report, "EstehqaqDate"), DevExpress.XtraEditors.DateEdit), days = Field(report, "EstehqaqDay")
                    due.EditValue = Date.Today.AddDays(-10)
                    Boxes(Sub() days.GetType().GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(days, {EventArgs.Empty}), answer:=DialogResult.Cancel)
                    Assert.Equal({Date.Today.AddDays(-10).ToString("yyyy-MM-dd"), "10"}, {CDate(due.EditValue).ToString("yyyy-MM-dd"), days.Text})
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
                    Assert.Equal("", Click(back, "BtnFatoraDon", Function() Posted(back)))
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
    ''' <summary>The customer or supplier card opened from the ribbon (the card router's FrmAccountCard, a Friend type).</summary>
    Friend Shared Function AccountCard(main As FrmMain, Optional item As String = "BarCustomer") As Form
        Dim isCard = Function(f As Form) f.GetType().Name = "FrmAccountCard"
        Dim bar = CType(Member(main, item), DevExpress.XtraBars.BarItem)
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
                Dim card = AccountCard(main)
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
                card = AccountCard(main)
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

    <Fact>
    Public Sub CustomerGroupRefusesANamelessGroupSavesOneWithTwoAccountsAndFindsItAgain()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim groups = Open(Of FrmCustomerGroups)(main, "BarCustomerGroup"), linked As New List(Of String)
                Try
                    Dim list = CType(Member(groups, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    ' Saved without a name, the screen asks for the data it needs.
                    Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(groups, "BtnSave"))
                    Field(groups, "CustomerGroupName").Text = "Wholesale customers"
                    Field(groups, "CustomerMaxMelsavel").Text = "5000" : Field(groups, "CustomerEstehqaqDay").Text = "30"
                    ' Saved, the group opens the account search again and again: two accounts numbered 11… are searched for and
                    ' picked, then it is closed.
                    Dim searched = Date.MinValue, giveUp = Now.AddSeconds(60)
                    Dim shown = Boxes(Sub() CType(Field(groups, "BtnSave"), Button).PerformClick(), Function() list.RowCount = 2, pick:=
                        Function(box)
                            If Not TypeOf box Is FrmSearchTree Then Return False
                            Dim accounts = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                            Dim free = Enumerable.Range(0, accounts.RowCount).Where(Function(r) Not linked.Contains(CStr(accounts.GetRowCellValue(r, "TreeName")))).ToList()
                            If linked.Count = 2 OrElse Now > giveUp Then
                                box.Close()
                            ElseIf Not free.Any() AndAlso Now > searched.AddSeconds(3) Then
                                searched = Now
                                Dim text = Field(box, "TxtSearch")
                                text.Text = "11"
                                GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(text, {New KeyEventArgs(Keys.Enter)})
                            ElseIf free.Any() Then
                                accounts.FocusedRowHandle = free(0)
                                linked.Add(CStr(accounts.GetRowCellValue(free(0), "TreeName")))
                                box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                            End If
                            Return True
                        End Function)
                    Assert.True(list.RowCount = 2, shown & " | group " & Field(groups, "CustomerGroupID").Text)
                Finally
                    groups.Close()
                End Try
                ' Opened again, the saved group found by its name in the group search: its values and its two accounts come back.
                groups = Open(Of FrmCustomerGroups)(main, "BarCustomerGroup")
                Try
                    Dim list = CType(Member(groups, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Assert.Equal(0, list.RowCount)
                    Dim search = CType(Field(groups, "CustomerGroupName"), DevExpress.XtraEditors.ButtonEdit), giveUp = Now.AddSeconds(30)
                    Boxes(Sub() search.PerformClick(search.Properties.Buttons(0)), Function() list.RowCount = 2, pick:=
                        Function(box)
                            If Not TypeOf box Is FrmSearch Then Return False
                            Dim found = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                            Dim r = Enumerable.Range(0, found.RowCount).Where(Function(i) CStr(found.GetRowCellValue(i, "name")) = "Wholesale customers").DefaultIfEmpty(-1).First()
                            If r < 0 Then
                                If Now > giveUp Then box.Close()
                                Return True
                            End If
                            found.FocusedRowHandle = r
                            box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                            Return True
                        End Function)
                    Assert.Equal({"Wholesale customers", "5000", "30"}, {Field(groups, "CustomerGroupName").Text, CDec(Field(groups, "CustomerMaxMelsavel").Text).ToString("0.##"), CDec(Field(groups, "CustomerEstehqaqDay").Text).ToString("0.##")})
                    Assert.Equal(linked.OrderBy(Function(n) n), Enumerable.Range(0, list.RowCount).Select(Function(r) CStr(list.GetRowCellValue(r, "TreeNum")) & " - " & CStr(list.GetRowCellValue(r, "TreeName"))).OrderBy(Function(n) n))
                Finally
                    groups.Close()
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SupplierCardRefusesANamelessSupplierAndLoadsASavedOneBackUnderTheSuppliersRoot()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim card = AccountCard(main, "BarSupplier")
                Try
                    Assert.EndsWith("بطاقة مورد", card.Text)
                    Assert.Contains("أدخل اسم الحساب ونوعه.", Click(card, "SaveAccount"))
                    Field(card, "TreeName").Text = "Delta Foods Supply"
                    Field(card, "MobileNo").Text = "501234567" : Field(card, "TreeCity").Text = "Jeddah"
                    Dim said = Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
                    Assert.True(CDec("0" & Field(card, "TreeID").Text) <> 0, said)
                Finally
                    card.Close()
                End Try
                ' Opened again, the supplier is listed under the suppliers' root; Enter on it loads its phone and city.
                card = AccountCard(main, "BarSupplier")
                Try
                    Dim list = CType(Member(card, "TreeList1"), DevExpress.XtraTreeList.TreeList)
                    Boxes(Sub() Return, Function() list.FindNodeByFieldValue("TreeName", "Delta Foods Supply") IsNot Nothing)
                    Dim node = list.FindNodeByFieldValue("TreeName", "Delta Foods Supply")
                    Assert.True(node IsNot Nothing, String.Join(" | ", list.GetNodeList().Select(Function(n) n.GetValue("TreeName"))))
                    Assert.Equal(CDec(CType(Session("TreeDr"), DataRow)("TreeID_Supplier")), CDec(node.GetValue("TreeParentID")))
                    list.FocusedNode = node
                    Boxes(Sub() GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, {New KeyEventArgs(Keys.Enter)}), Function() Field(card, "MobileNo").Text <> "")
                    Assert.Equal({"Delta Foods Supply", "501234567", "Jeddah"}, {Field(card, "TreeName").Text, Field(card, "MobileNo").Text, Field(card, "TreeCity").Text})
                Finally
                    card.Close()
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub InvoicePaymentTakesADiscountAndPartCashAndShowsThemWhenTheInvoiceIsReadBack()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraPay"), sold As String
                Try
                    Lines(invoice, {"6221000000066", "2", "30"}, {"6221000000073", "2", "45"})
                    ' Approving with the payment screen asked for: a discount above the total is refused with its message;
                    ' then 15 off the 150 and 100 paid in cash leave 35 to pay.
                    CType(Field(invoice, "ChShowSadadForm"), DevExpress.XtraEditors.CheckEdit).Checked = True
                    Dim tries = 0
                    Dim shown = Boxes(Sub() CType(Field(invoice, "BtnFatoraDon"), Button).PerformClick(), Function() Posted(invoice), pick:=
                        Function(box)
                            If Not TypeOf box Is FrmSadad OrElse tries = 2 Then Return False
                            If Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Modal AndAlso f IsNot box) Then Return True
                            tries += 1
                            Field(box, "CurrFatoraAlkhasm").Text = If(tries = 1, "200", "15")
                            If tries = 2 Then Field(box, "CurrFatoraAlmadfo").Text = "100"
                            ' Pressed after the tick, so that the box it may show is answered by the next one.
                            box.BeginInvoke(New Action(AddressOf CType(Field(box, "BtnOk"), Button).PerformClick))
                            Return True
                        End Function)
                    Assert.Contains("عذراً... قيمة الخصم أكبر من إجمالي الفاتورة", shown)
                    ' Closed once its journal entry is posted (closing releases the invoice, which the posting still updates).
                    Assert.Equal("0", Field(invoice, "DocumentWait").Text)
                    sold = Field(invoice, "FatoraID").Text
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
                ' A new invoice screen's previous button reads it back with its discount, net, cash paid and what is left.
                invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    Dim prev = Field(invoice, "BtnPrev")
                    Boxes(Sub() prev.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(prev, {EventArgs.Empty}), Function() Field(invoice, "FatoraID").Text = sold)
                    Assert.Equal({sold, "150", "15", "135", "100", "35"}, {Field(invoice, "FatoraID").Text}.Concat({"CurrFatoraTotal", "CurrFatoraAlkhasm", "CurrFatoraAlsafy", "CurrFatoraAlmadfo", "CurrFatoraAlbaqy"}.Select(Function(c) CDec("0" & Field(invoice, c).Text).ToString("0.##"))))
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PaymentScreenRefusesOnOkADiscountAboveTheUsersAllowedPercentage()
        SignedInCompany.Ensure()
        Dim user = CType(SignedInCompany.Session("UserDr"), DataRow), limit = user("CurrAlkhasmNisba")
        user("CurrAlkhasmNisba") = "10"
        Try
            ' 20 off 100 entered from the keypad (focus on its buttons, so no box is left) against a 10% limit.
            Using pay As New FrmSadad()
                pay.Show()
                Dim names = {"CurrFatoraTotal", "CurrFatoraAlkhasm", "CurrAlkhasmNisba", "CurrFatoraAlsafy", "CurrFatoraAlmadfo"}, values = {"100", "20", "20", "80", "80"}
                For i = 0 To 4 : Field(pay, names(i)).Text = values(i) : Next
                Dim shown = Boxes(AddressOf CType(Field(pay, "BtnOk"), Button).PerformClick)
                Assert.True(Not pay.SadadOK AndAlso shown.Contains("القيمة المسموحة لك"), shown)
            End Using
        Finally
            user("CurrAlkhasmNisba") = limit
        End Try
    End Sub

    <Fact>
    Public Sub PurchaseInvoiceExpenseRefusesAnEmptyPaymentTakesFreightFromTheCashBoxAndListsIt()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraShra")
                Try
                    Assert.Equal({"", ""}, Lines(invoice, {"6221000000066", "5", "20"}, {"6221000000073", "2", "35"}))
                    ' The invoice's expenses button opens its expense list; its add button opens a payment voucher tied to the
                    ' invoice. Approved without an amount it is refused with its message; then freight 50 on expense account 3114,
                    ' paid from the cash box the voucher comes with, is approved, and the list shows it with its total.
                    Dim steps = 0, listed = ""
                    Dim shown = Boxes(Sub() CType(Field(invoice, "BtnFatoraMasrof"), Button).PerformClick(), Function() steps = 9, pick:=
                        Function(box)
                            If TypeOf box Is FrmEsal AndAlso Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Modal AndAlso f IsNot box AndAlso Not TypeOf f Is FrmFatoraMasrof) Then Return True
                            If TypeOf box Is FrmFatoraMasrof Then
                                If steps = 0 Then steps = 1 : box.BeginInvoke(New Action(AddressOf CType(Field(box, "BtnAddFatoraMasrof"), Button).PerformClick))
                                If steps = 5 Then
                                    Dim list = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                    listed = String.Join(" ", Enumerable.Range(0, list.RowCount).Select(Function(r) CDec("0" & Convert.ToString(list.GetRowCellValue(r, "EsalAlQema"))).ToString("0.##"))) & " = " & CDec(Field(box, "TotalFatoraMasrof").Text).ToString("0.##")
                                    steps = 9 : box.Close()
                                End If
                                Return True
                            End If
                            If TypeOf box Is FrmSearchTree Then
                                Dim list = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                Dim found = Enumerable.Range(0, list.RowCount).Where(Function(r) list.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Any(Function(c) Convert.ToString(list.GetRowCellValue(r, c)) = "3114")).ToList()
                                If found.Count = 0 Then Return True
                                list.FocusedRowHandle = found(0)
                                box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                                Return True
                            End If
                            If Not TypeOf box Is FrmEsal Then Return False
                            Dim approve = CType(Field(box, "ReceiptPostingAction"), Button)
                            Select Case steps
                                Case 1 : steps = 2 : box.BeginInvoke(New Action(AddressOf approve.PerformClick))
                                Case 2 : steps = 3
                                    Dim account = Field(box, "TreeName_ma")
                                    box.BeginInvoke(New Action(Sub() account.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(account, {New KeyEventArgs(Keys.Enter)})))
                                Case 3
                                    If Field(box, "TreeID_ma").Text = "" Then Return True
                                    steps = 4 : Field(box, "CurrEsalAlQema").Text = "50" : Field(box, "EsalNote").Text = "Freight"
                                    box.BeginInvoke(New Action(AddressOf approve.PerformClick))
                                Case 4
                                    If Field(box, "DocumentWait").Text = "0" Then steps = 5 : box.Close()
                            End Select
                            Return True
                        End Function)
                    Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", shown)
                    Assert.Equal("50 = 50", listed)
                    ' Approved afterwards with the expense on it.
                    Assert.Equal("", Click(invoice, "BtnFatoraDon", Function() Posted(invoice)))
                    Assert.Equal(170D, CDec(Field(invoice, "CurrFatoraTotal").Text))
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DeletingADraftQuotationAsksToDeleteTheReceiptLinkedToItToo()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Dim receipt As Object = Nothing
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraTempPay")
                Try
                    Assert.Equal({""}, Lines(invoice, {"6221000000066", "1", "30"}))
                    Dim id = CLng(Field(invoice, "FatoraID").Text)
                    ' A receipt voucher tied to the draft, as the quotation's receipt button saves one.
                    receipt = Scalar("INSERT INTO dbo.TblEsal(EsalID,FatoraID,FatoraType,Del) OUTPUT inserted.IDNumber SELECT ISNULL(MAX(EsalID),0)+1,@p0,@p1,0 FROM dbo.TblEsal", id, invoice.DocumentType_Sheet)
                    ' Deleting it asks whether to delete that voucher too (answered No here); the quotation is deleted.
                    Dim asked = ""
                    Boxes(Sub() CType(Field(invoice, "BtnDelete"), Button).PerformClick(), Function() CInt(Scalar("SELECT Del FROM dbo.TblFatora WHERE FatoraID=@p0 AND DocumentType=@p1", id, invoice.DocumentType_Sheet)) = 1, pick:=
                        Function(box)
                            ' The message box holds its text in a field of its own.
                            Dim text = String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)))
                            If Not text.Contains("إيصال مالي مرتبط") Then Return False
                            asked = text : box.DialogResult = DialogResult.No : box.Close()
                            Return True
                        End Function)
                    Assert.Contains("إيصال مالي مرتبط بالفاتورة", asked)
                    Assert.Equal(1, CInt(Scalar("SELECT Del FROM dbo.TblFatora WHERE FatoraID=@p0 AND DocumentType=@p1", id, invoice.DocumentType_Sheet)))
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            If receipt IsNot Nothing Then Scalar("DELETE dbo.TblEsal WHERE IDNumber=@p0", receipt)
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PurchaseLinesExpiryDatePromptStoresItsDateAndACancelKeepsIt()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraShra")
                Try
                    Assert.Equal({""}, Lines(invoice, {"6221000000073", "1", "35"}))
                    Dim grid = CType(Member(invoice, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    grid.FocusedRowHandle = 0
                    Dim line = CLng(grid.GetRowCellValue(0, "IDNumber"))
                    ' The line's expiry date asked for (as a double-click on its cell asks): the prompt's date (today) is stored,
                    ' and the prompt cancelled the next time leaves it.
                    Dim asks = GetType(FrmFatora).GetMethod("GridView1_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic)
                    Dim shown = Boxes(Sub() asks.Invoke(invoice, {Nothing, Nothing, "colSlahiaDate", False, Nothing}), answer:=DialogResult.OK)
                    Assert.Equal(Date.Today, CDate(Scalar("SELECT SlahiaDate FROM dbo.TblFatoraHaraka WHERE IDNumber=@p0", line)))
                    shown = Boxes(Sub() asks.Invoke(invoice, {Nothing, Nothing, "colSlahiaDate", False, Nothing}), answer:=DialogResult.Cancel)
                    Assert.Contains("تاريخ الصلاحية", shown)
                    Assert.Equal(Date.Today, CDate(Scalar("SELECT SlahiaDate FROM dbo.TblFatoraHaraka WHERE IDNumber=@p0", line)))
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ReservationInvoiceWantsADeliveryDateNotBeforeItsDateAndIsListedAmongTheReservations()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                ' The customer the reservation is for, saved on the customer card.
                Dim customer = "Site works " & Now.Ticks Mod 100000
                Dim card = AccountCard(main)
                Try
                    Field(card, "TreeName").Text = customer
                    Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
                Finally
                    card.Close()
                End Try
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraAndHajez"), booked As String
                Try
                    Assert.DoesNotContain("تعذر", String.Join(" ", Lines(invoice, {"6221000000066", "6", "28"}, {"6221000000073", "3", "44"})))
                    ' Marked as a reservation; approving it first asks for the customer (the account picker, searched by name),
                    ' then for a delivery date not before the invoice's date (the screen's message).
                    CType(Field(invoice, "FatoraType"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 2
                    Dim delivery = CType(Field(invoice, "DocumentDateTaslem"), DevExpress.XtraEditors.DateEdit)
                    delivery.EditValue = Date.Today.AddDays(-1)
                    Dim searched = False, giveUp = Now.AddSeconds(30), seenRows = ""
                    Dim picked = Boxes(Sub() CType(Field(invoice, "BtnFatoraDon"), Button).PerformClick(), Function() CDec("0" & Field(invoice, "TreeID").Text) <> 0, pick:=
                        Function(box)
                            If Not TypeOf box Is FrmSearchTree Then Return False
                            Dim accounts = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                            Dim r = Enumerable.Range(0, accounts.RowCount).Where(Function(i) CStr(accounts.GetRowCellValue(i, "TreeName")).EndsWith(" - " & customer)).DefaultIfEmpty(-1).First()
                            seenRows = String.Join(",", Enumerable.Range(0, accounts.RowCount).Select(Function(i) CStr(accounts.GetRowCellValue(i, "TreeName"))))
                            If r >= 0 Then
                                accounts.FocusedRowHandle = r
                                box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                            ElseIf Now > giveUp Then
                                box.Close()
                            ElseIf Not searched Then
                                searched = True
                                Dim text = Field(box, "TxtSearch")
                                text.Text = customer
                                GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(text, {New KeyEventArgs(Keys.Enter)})
                            End If
                            Return True
                        End Function)
                    Assert.True(CDec("0" & Field(invoice, "TreeID").Text) <> 0, picked & " rows " & seenRows)
                    Assert.Contains("يجب أن يكون تاريخ الإستلام أكبر من أو يساوي تاريخ الفاتورة", Click(invoice, "BtnFatoraDon"))
                    delivery.EditValue = Date.Today.AddDays(3)
                    Dim shown = Click(invoice, "BtnFatoraDon", Function() Posted(invoice))
                    Assert.True(Posted(invoice), shown & " | wait " & Field(invoice, "DocumentWait").Text & " qaid " & Field(invoice, "QaidID").Text)
                    Assert.Equal({"فاتورة حجز", "300"}, {Field(invoice, "FatoraType").Text, CDec(Field(invoice, "CurrFatoraTotal").Text).ToString("0.##")})
                    booked = Field(invoice, "FatoraID").Text
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
                ' The invoice movement report, narrowed to reservations, lists it with its total.
                Dim report = Open(Of FrmFatoraHaraka)(main, "BarFatoraHaraka")
                Try
                    Dim list = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim kinds = CType(Field(report, "DocumentTypeName"), DevExpress.XtraEditors.ComboBoxEdit)
                    Boxes(Sub() Return, Function() kinds.Properties.Items.Count > 0)
                    kinds.SelectedIndex = Enumerable.Range(0, kinds.Properties.Items.Count).First(Function(i) kinds.Properties.Items(i).ToString() = "فاتورة مبيعات")
                    CType(Field(report, "ChHajezFatoraOnly"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
                    Dim shown = Click(report, "BtnSearch", Function() list.RowCount > 0)
                    Dim rows = Enumerable.Range(0, list.RowCount).Select(Function(r) String.Join(" ", {"FatoraID", "FatoraType", "FatoraTotal"}.Select(Function(c) list.GetRowCellValue(r, c)))).ToList()
                    Assert.True(rows.Any(Function(r) r.StartsWith(booked & " 2 300")), shown & " | " & String.Join(" | ", rows))
                Finally
                    report.Close()
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub LineAdditionsFromADraftLinesItemNameAddTheExtrasPriceToTheLine()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                ' An additions item (type إضافات) made on the item card.
                Dim card = Open(Of FrmItem)(main, "BarItem"), extra = "Extra wrap " & Now.Ticks Mod 100000
                Try
                    Click(card, "BtnNew") : Click(card, "BtnNew")
                    Field(card, "ItemName").Text = extra : Field(card, "DefultUnitName").Text = "حبة"
                    CType(Field(card, "ItemType"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 4
                    Field(card, "ItemSar").Text = "2"
                    Assert.Equal("", Click(card, "BtnSave"))
                Finally
                    card.Close()
                End Try
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    Assert.DoesNotContain("تعذر", Lines(invoice, {"6221000000066", "3", "30"})(0))
                    Dim grid = CType(Member(invoice, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim control = CType(Member(invoice, "GridControl1"), Control)
                    Dim inner = control.Controls.OfType(Of DataGridView)().First()
                    Dim column = inner.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.Tag Is Member(invoice, "colItemName"))
                    grid.FocusedRowHandle = 0
                    Dim cell = inner.GetCellDisplayRectangle(column.Index, 0, False)
                    Dim steps = 0, giveUp = Now.AddSeconds(30)
                    ' A middle click on the draft line's item name opens the additions; the extra is picked and saved with the
                    ' save button beside the list (the keypad's own, BtnOk, is hidden with the keypad outside restaurants).
                    ' Read back from the invoice's lines: the extra's name, and its price once per unit (3 × 30 + 3 × 2).
                    Dim shown = Boxes(Sub() inner.GetType().GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(inner, {New MouseEventArgs(MouseButtons.Middle, 1, cell.X + 4, cell.Y + 4, 0)}),
                                      Function() steps = 2, pick:=
                        Function(box)
                            If Not TypeOf box Is FrmAledafat Then Return False
                            Dim extras = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                            Dim r = Enumerable.Range(0, extras.RowCount).Where(Function(i) CStr(extras.GetRowCellValue(i, "ItemName")) = extra).DefaultIfEmpty(-1).First()
                            If steps = 0 AndAlso r < 0 AndAlso Now > giveUp Then box.Close()
                            If r < 0 OrElse steps > 0 Then Return True
                            steps = 1
                            extras.FocusedRowHandle = r
                            ' Picked twice by mistake: the list takes an extra once.
                            For Each twice In {1, 2}
                                box.GetType().GetMethod("GridView1_RowClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                            Next
                            box.BeginInvoke(New Action(Sub()
                                                           CType(Field(box, "SimpleButton1"), Button).PerformClick()
                                                           steps = 2
                                                       End Sub))
                            Return True
                        End Function)
                    Assert.True(steps = 2, shown)
                    Boxes(Sub() Return, Function() grid.RowCount = 1 AndAlso CStr(grid.GetRowCellValue(0, "ItemAledafat")).Contains(extra))
                    Assert.Contains(extra, CStr(grid.GetRowCellValue(0, "ItemAledafat")))
                    Assert.Equal(96D, CDec(grid.GetRowCellValue(0, "Sum")))
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>A sales book of its own saved on the books screen with the named switches on; a sales invoice opened on it
    ''' (the book picked as the invoice asks for its book).</summary>
    Private Shared Function OnBook(main As FrmMain, book As String, ParamArray switches() As String) As FrmFatora
        Dim books = Open(Of FrmSheet)(main, "BarSheet")
        Field(books, "DocumentType").Text = "1"
        Field(books, "DocumentTypeName").Text = CStr(Scalar("SELECT DocumentTypeName FROM TblDocumentType WHERE DocumentType=1"))
        books.ApplyDocumentTypePages()
        Field(books, "SheetName").Text = book
        For Each switch In switches
            CType(Field(books, switch), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
        Next
        Click(books, "BtnSave")
        books.Close()
        Dim item = CType(Member(main, "BarFatoraPay"), DevExpress.XtraBars.BarItem)
        Boxes(AddressOf item.PerformClick, Function() Application.OpenForms.OfType(Of FrmFatora)().Any(), pick:=Function(box) TypeOf box Is FrmSearch AndAlso TradeTests.Listed(box, "name", book, "GridView1_KeyDown"))
        Return Application.OpenForms.OfType(Of FrmFatora)().Single()
    End Function

    <Fact>
    Public Sub CommissionOnALargerUnitBooksDraftInvoiceTakesARepsPercentOfItsNet()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Dim book = "Larger unit book " & Now.Ticks Mod 100000
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                ' The sales rep, saved on the representatives' card.
                Dim rep = "Rep " & Now.Ticks Mod 100000, card = AccountCard(main, "BarMandob")
                Try
                    Field(card, "TreeName").Text = rep
                    Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
                Finally
                    card.Close()
                End Try
                Dim invoice = OnBook(main, book, "ShowMaxUnityKmia")
                Try
                    ' The commissions button sits in the larger-unit group of the side panel (unfolded from its rail), shown on this
                    ' book; a draft line of 2 × 30.
                    Click(invoice, "BtnSidePanelRail")
                    Assert.True(Field(invoice, "BtnFatoraNisba").Visible, "commissions hidden")
                    Assert.DoesNotContain("تعذر", Lines(invoice, {"6221000000066", "2", "30"})(0))
                    ' 5 % for a sales rep: adding with no account opens the reps' search, the rep picked, added again; the
                    ' commissions list the line and total 3 (5 % of 60).
                    Dim total = "", stage = 0, limit = Now.AddSeconds(15)
                    Dim shown = Boxes(AddressOf CType(Field(invoice, "BtnFatoraNisba"), Button).PerformClick, Function() total <> "", pick:=
                        Function(box)
                            If Now > limit Then Return False
                            If TypeOf box Is FrmSearchTree Then Return TradeTests.Chosen(CType(box, FrmSearchTree), rep)
                            If Not TypeOf box Is FrmFatoraNisba Then Return False
                            Dim add = New MethodInvoker(AddressOf CType(Field(box, "BtnAddNisba"), Button).PerformClick)
                            If stage = 0 Then
                                Field(box, "NisbaQema").Text = "5 %" : stage = 1 : box.BeginInvoke(add)
                            ElseIf stage = 1 AndAlso Field(box, "TreeID").Text <> "" Then
                                stage = 2 : box.BeginInvoke(add)
                            ElseIf stage = 2 AndAlso CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView).RowCount = 1 Then
                                total = Field(box, "TotalQema").Text : box.Close()
                            End If
                            Return True
                        End Function)
                    Assert.True(total = "3.000", shown & " | stage " & stage & " rep " & rep & " total " & total)
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            AdminTests.TakenOff(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString, book)
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub FinalTableOnARestaurantBookListsTheCustomersApprovedInvoiceLines()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Dim book = "Restaurant book " & Now.Ticks Mod 100000
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim customer = "Table guest " & Now.Ticks Mod 100000, card = AccountCard(main)
                Try
                    Field(card, "TreeName").Text = customer
                    Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
                Finally
                    card.Close()
                End Try
                Dim invoice = OnBook(main, book, "Fatora_Resturant")
                Dim limit = Now.AddSeconds(40)
                Dim pickCustomer = Function(box As Form) Now < limit AndAlso TypeOf box Is FrmSearchTree AndAlso TradeTests.Chosen(CType(box, FrmSearchTree), customer)
                Try
                    ' The customer's invoice of 3 × 30 (the customer picked in the account search), approved.
                    Dim account = CType(Field(invoice, "TreeName"), DevExpress.XtraEditors.ButtonEdit)
                    Boxes(Sub() account.PerformClick(New DevExpress.XtraEditors.Controls.EditorButton()), Function() Field(invoice, "TreeName").Text.EndsWith(customer), pick:=pickCustomer)
                    Assert.DoesNotContain("تعذر", Lines(invoice, {"6221000000066", "3", "30"})(0))
                    Dim said = Click(invoice, "BtnFatoraDon", Function() Posted(invoice))
                    Assert.True(Posted(invoice), said)
                    ' The final table (its button on the side panel, unfolded from its rail) asks for the customer and lists
                    ' the lines of the customer's invoices on the book since the account last stood at zero, with what is
                    ' paid of them (their total less the account's company-wide balance: nothing yet).
                    Click(invoice, "BtnSidePanelRail")
                    Dim rows = "", title = "", paid = ""
                    limit = Now.AddSeconds(40)
                    Dim shown = Boxes(AddressOf CType(Field(invoice, "BtnFinalTableFatora"), Button).PerformClick, Function() title <> "", pick:=
                        Function(box)
                            If pickCustomer(box) Then Return True
                            If Not TypeOf box Is FrmFinalTableFatora OrElse Now > limit Then Return False
                            Dim lines = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView), settled = Field(box, "TextAlmadfoo")
                            If lines.RowCount = 0 AndAlso Now < limit.AddSeconds(-30) OrElse Not settled.Visible AndAlso Now < limit.AddSeconds(-25) Then Return True
                            rows = String.Join(" | ", Enumerable.Range(0, lines.RowCount).Select(Function(r) CStr(lines.GetRowCellValue(r, "ItemName")).Trim() & " " & CDec(lines.GetRowCellValue(r, "FatoraKmia")).ToString("0.##")))
                            paid = If(settled.Visible, settled.Text, "")
                            title = box.Text : box.Close()
                            Return True
                        End Function)
                    Assert.True(title.Contains(customer), shown & " | " & title)
                    Assert.Equal("Rice bag 5kg 3", rows)
                    Assert.Equal("0.000", paid)
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            AdminTests.TakenOff(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString, book)
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub RestaurantOrderSuspendedAfterItsTicketAsksToTellTheKitchenAndItsReceiptWithNoPrinterRaisesTheApprovalAlert()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Dim book = "Receipt book " & Now.Ticks Mod 100000
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim invoice = OnBook(main, book, "Fatora_Resturant", "PrintFatoraDirect")
                Try
                    Assert.DoesNotContain("تعذر", Lines(invoice, {"6221000000066", "2", "30"})(0))
                    ' The order's ticket sent to the kitchen, then the order suspended: the group's order print right (1) has the
                    ' invoice ask whether to send the kitchen its suspend notice (answered No, nothing is printed).
                    Scalar("UPDATE TblFatora SET FatoraPrinted=1 WHERE FatoraID=@p0 AND DocumentType=@p1", CLng(Field(invoice, "FatoraID").Text), invoice.DocumentType_Sheet)
                    Assert.Contains("رسالة التعليق للمطـبخ", Boxes(AddressOf CType(Field(invoice, "BtnDocumentWait"), Button).PerformClick, answer:=DialogResult.No))
                    Dim said = Click(invoice, "BtnFatoraDon", Function() Posted(invoice))
                    Assert.True(Posted(invoice), said)
                    ' The receipt paper (80*80) picked in the paper box, then the print button: with no printer on this
                    ' machine the cashier receipt fails and the approval alert lists the invoice as not printed.
                    Dim paper = CType(Field(invoice, "ReportFatoraType"), DevExpress.XtraEditors.ComboBoxEdit)
                    paper.SelectedIndex = 2
                    Assert.Equal("80*80", paper.Text)
                    Dim id = CLng(Field(invoice, "FatoraID").Text), print = Field(invoice, "BtnPrint")
                    Dim alert = Function() Application.OpenForms.OfType(Of FrmApprovalAlert)().FirstOrDefault()
                    Dim shown = Boxes(Sub() print.GetType().GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(print, {New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0)}),
                                      Function() alert() IsNot Nothing)
                    Assert.True(alert() IsNot Nothing, shown)
                    Dim rows = CType(Member(alert(), "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim row = Enumerable.Range(0, rows.RowCount).Single(Function(r) CLng(rows.GetRowCellValue(r, "FatoraID")) = id)
                    Assert.Equal("تعذرت الطباعة", CStr(rows.GetRowCellValue(row, "AlertKind")))
                    alert().Close()
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            AdminTests.TakenOff(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString, book)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>A yearly prefixed book of its own (deleted, so no screen lists it): a document dated the year before the
    ''' book's year, between two of this year, never takes a number already given.</summary>
    <Fact>
    Public Sub YearlyBookGivesADocumentOfAnEarlierYearANumberOfItsOwn()
        SignedInCompany.Ensure()
        Dim sheet = CLng(Scalar("INSERT INTO dbo.TblSheet(SheetName,DocumentType,Del,NumberPrefix,NumberPadding,NumberYearly,NumberYear,NextNumber) OUTPUT inserted.SheetID VALUES(N'Yearly book',1,1,N'YB-',5,1,0,1)"))
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        Dim numbers = {Date.Today, Date.Today.AddYears(-1), Date.Today}.Select(Function(d) VelratoDocumentNumbering.TryAllocate(company, sheet, d)).ToList()
        Assert.True(numbers.Distinct().Count() = 3, String.Join(", ", numbers))
    End Sub

    ''' <summary>One value from the company's tables; the arguments are @p0, @p1, ….</summary>
    Friend Shared Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using c As New SqlClient.SqlConnection(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString), cmd As New SqlClient.SqlCommand(sql, c)
            For i = 0 To values.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, values(i)) : Next
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Friend Shared ReadOnly StoreConnector As New Guid("5a1e0000-0000-4000-8000-000000000031")

    ''' <summary>The online store set up (the product already the Velrato one); its repository.</summary>
    Friend Shared Function StoreSetUp(main As FrmMain) As VelratoStoreRepository
        ' The store's guest customer, saved on the customer card (once a run: the item card's store test sets the store up too).
        If CInt(Scalar("SELECT COUNT(*) FROM dbo.TblTree WHERE TreeName=@p0 AND ISNULL(Del,0)=0", "Web store guests")) = 0 Then
            Dim card = AccountCard(main)
            Try
                Field(card, "TreeName").Text = "Web store guests"
                Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
            Finally
                card.Close()
            End Try
        End If
        ' The store set up as its setup sets it: installed, the main store, the quotation book for its preliminaries,
        ' the sales book, the guest customer at the items' first price, linked to its connector, the items' state
        ' confirmed, switched on.
        Dim setup As New VelratoStoreRepository(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString, 0)
        setup.Install()
        setup.SaveBooks(1, CLng(Scalar("SELECT MIN(SheetID) FROM dbo.TblSheet WHERE DocumentType=5 AND ISNULL(Del,0)=0")), CLng(Scalar("SELECT MIN(SheetID) FROM dbo.TblSheet WHERE DocumentType=1 AND ISNULL(Del,0)=0")),
                        CLng(Scalar("SELECT MAX(TreeID) FROM dbo.TblTree WHERE TreeName=@p0 AND ISNULL(Del,0)=0", "Web store guests")), 1, 1)
        setup.SaveConnection("shop.example", StoreConnector, False)
        setup.SetBootstrap(True, 1)
        setup.SetEnabled(True)
        Return setup
    End Function

    <Fact>
    Public Sub SavedDraftSalesInvoiceTakesAnOrderPathStageAndShowsItWithItsHistoryWhenLoadedAgain()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                ' The path, on the invoice's second details page as the user opens it.
                Dim page = Function(f As FrmFatora)
                               CType(Field(f, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(f, "XtraTabPageFatoraDetails2"), DevExpress.XtraTab.XtraTabPage)
                               Return CType(Field(f, "OrderPathCombo"), DevExpress.XtraEditors.ComboBoxEdit)
                           End Function
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    Dim path = page(invoice)
                    Assert.True(path.Visible AndAlso Not path.Enabled)
                    ' Saved as a draft by its line, it takes the first stage, the question answered Yes.
                    Lines(invoice, {"6221000000066", "1", "30"})
                    Boxes(Sub() Return, Function() path.Enabled)
                    Dim asked = False
                    Dim shown = Boxes(Sub() path.SelectedIndex = 0, Function() Field(invoice, "BtnOrderPathHistory").Enabled, pick:=
                        Function(question)
                            If question.Text <> "تغيير مسار الطلب" Then Return False
                            asked = True
                            question.DialogResult = DialogResult.Yes
                            question.Close()
                            Return True
                        End Function)
                    Assert.True(asked AndAlso Field(invoice, "BtnOrderPathHistory").Enabled AndAlso path.Text = "تم استلام الطلب", shown)
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
                ' A new screen's "previous" shows the draft at that stage with its history, and, unchanged, closes without asking.
                invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Dim closed = "not closed"
                Try
                    Dim path = page(invoice), history = Field(invoice, "BtnOrderPathHistory"), prev = Field(invoice, "BtnPrev")
                    Boxes(Sub() prev.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(prev, {EventArgs.Empty}), Function() history.Enabled)
                    Assert.Equal("تم استلام الطلب", path.Text)
                    Dim listed = ""
                    Boxes(AddressOf CType(history, IButtonControl).PerformClick, Function() listed <> "", pick:=
                        Function(box)
                            If Not TypeOf box Is FrmFatoraOrderPathHistory Then Return False
                            Dim rows = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                            listed = String.Join(" | ", Enumerable.Range(0, rows.RowCount).Select(Function(r) rows.GetRowCellValue(r, "PreviousStatusCaption") & " > " & rows.GetRowCellValue(r, "NewStatusCaption")))
                            box.Close()
                            Return True
                        End Function)
                    Assert.Equal("بلا حالة > تم استلام الطلب", listed)
                    closed = Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                Finally
                    If Not invoice.IsDisposed Then Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
                Assert.Equal("", closed)
            End Using
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub OnlineStoreOrderIsApprovedFromTheStoreOrdersScreenAsASalesInvoice()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        ' The online store is the Velrato product's: the product as the company screen sets it for such a company, only inside the test.
        Dim product = GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("SystemTypeName"), was = product.GetValue(Nothing)
        product.SetValue(Nothing, SignedInCompany.Session("VelratoName"))
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                ' Stock for the order: 20 of each bought.
                Dim buy = Open(Of FrmFatora)(main, "BarFatoraShra")
                Try
                    Lines(buy, {"6221000000066", "20", "20"}, {"6221000000073", "20", "35"})
                    Assert.Equal("", Click(buy, "BtnFatoraDon", Function() Posted(buy)))
                Finally
                    Boxes(AddressOf buy.Close, answer:=DialogResult.No)
                End Try
                ' The store set up; both items published.
                Dim setup = StoreSetUp(main), connector = StoreConnector
                Dim item = Function(barcode As String) CLng(Scalar("SELECT ItemID FROM dbo.TblItem WHERE ItemBarcode=@p0", barcode))
                Dim rice = item("6221000000066"), oil = item("6221000000073")
                setup.SaveProducts({rice, oil}, True, Nothing, Nothing, 0D)
                ' An order from the store as its connector submits it: rice 2 × 28 (the card says 30) and oil 1 × 45, 101 in all.
                Dim unit = Function(id As Long) CLng(Scalar("SELECT UnitID FROM dbo.TblUnity WHERE ItemID=@p0 AND UnitDefult=1", id))
                Dim currency = CLng(Scalar("SELECT ItemCurrID FROM dbo.TblItem WHERE ItemID=@p0", rice))
                Dim order = "WEB-" & (Now.Ticks Mod 1000000).ToString()
                Dim payload = New Newtonsoft.Json.Linq.JObject From {
                    {"version", "1"}, {"order_id", order}, {"occurred_at", DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ")},
                    {"customer", New Newtonsoft.Json.Linq.JObject From {{"name", "Huda Salem"}, {"phone", "0912345678"}, {"address", "Gargaresh, Tripoli"}}},
                    {"currency_id", currency}, {"discount", 0}, {"shipping", 0}, {"total", 101}, {"payment_reference", "COD"}, {"note", "Leave at the door"},
                    {"lines", New Newtonsoft.Json.Linq.JArray(
                        New Newtonsoft.Json.Linq.JObject From {{"line_id", "1"}, {"item_id", rice}, {"unit_id", unit(rice)}, {"quantity", 2}, {"price", 28}, {"currency_id", currency}},
                        New Newtonsoft.Json.Linq.JObject From {{"line_id", "2"}, {"item_id", oil}, {"unit_id", unit(oil)}, {"quantity", 1}, {"price", 45}, {"currency_id", currency}})}}
                Assert.Equal("pending", Scalar("CREATE TABLE #r(request_id nvarchar(36), order_id nvarchar(100), state nvarchar(20), status nvarchar(20)); INSERT #r EXEC velrato_store.v1_submit_order @p0, @p1, @p2, @p3; SELECT state FROM #r", Guid.NewGuid(), connector, order, payload.ToString()))
                ' The store's worker takes it in as a preliminary quotation and notes it for those who review store orders;
                ' sending to the store's server (which isn't here) then stops at the connector's key, which this machine lacks.
                VelratoStoreWorker.Tick(company, Threading.CancellationToken.None).GetAwaiter().GetResult()
                Assert.Equal("أدخل مفتاح الموصل على الجهاز الرئيسي", VelratoStoreWorker.LastState)
                Assert.Equal("imported ", Scalar("SELECT State + ' ' + ISNULL(ErrorCode,'') FROM sila_store.Inbox WHERE OrderID=@p0", order))
                Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM dbo.TblReminder WHERE SourceKind=N'StoreOrder' AND Title=@p0 AND TargetUserNo=@p1", "طلب جديد من المتجر: " & order, CLng(SignedInCompany.AdminUser))))
                ' The sales invoice screen offers the store's orders; its button opens them.
                Dim invoice = Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    Dim ordersButton = Field(invoice, "BtnStoreOrders")
                    Boxes(Sub() Return, Function() ordersButton.Visible)
                    Assert.True(ordersButton.Visible)
                    Dim screen As Form = Nothing, listed = "", details = "", refused = "", approved = "", billed = ""
                    Dim shown = Boxes(AddressOf CType(ordersButton, IButtonControl).PerformClick, Function() screen IsNot Nothing AndAlso screen.IsDisposed, pick:=
                        Function(box)
                            If screen IsNot Nothing OrElse Not TypeOf box Is FrmStoreOrders Then Return screen IsNot Nothing
                            screen = box
                            Dim press = Function(name As String) CType(Field(box, name), IButtonControl)
                            Dim view = CType(Member(box, "OrdersView"), DevExpress.XtraGrid.Views.Grid.GridView)
                            Dim row = view.LocateByValue("OrderID", order)
                            view.FocusedRowHandle = row
                            Dim state = Function() String.Join(" ", {"State", "Status"}.Select(Function(c) view.GetRowCellDisplayText(view.LocateByValue("OrderID", order), c)))
                            listed = state() & " " & (Convert.ToString(view.GetRowCellValue(row, "PreliminaryNo")) <> "")
                            ' Its details: the customer, the lines with the order's and the current price.
                            Boxes(AddressOf press("DetailsButton").PerformClick, Function() details <> "", pick:=
                                Function(d)
                                    If Not TypeOf d Is FrmStoreOrderDetails Then Return False
                                    Dim lines = CType(Member(d, "LinesView"), DevExpress.XtraGrid.Views.Grid.GridView)
                                    details = String.Join(" ", {"OrderValue", "CustomerValue", "PhoneValue", "TotalValue", "LinesCountValue"}.Select(Function(n) Field(d, n).Text)) & " | " &
                                              String.Join(" | ", Enumerable.Range(0, lines.RowCount).Select(Function(r) String.Join(" ", {"ItemName", "Quantity", "OrderPrice", "CurrentPrice"}.Select(Function(c) Convert.ToString(lines.GetRowCellValue(r, c)))))) & " | " & Field(d, "StatusLabel").Text
                                    d.Close()
                                    Return True
                                End Function)
                            ' Approved as it stands: refused, its price differs from the current one.
                            refused = Boxes(AddressOf press("ApproveButton").PerformClick)
                            ' Approved at the order's price, the question answered Yes: a sales invoice.
                            approved = Boxes(AddressOf press("ApprovePriceButton").PerformClick, Function() Field(box, "StatusLabel").Text.StartsWith("اعتُمد"), pick:=
                                Function(question)
                                    If question.Text <> "اعتماد السعر" Then Return False
                                    question.DialogResult = DialogResult.Yes
                                    question.Close()
                                    Return True
                                End Function) & Field(box, "StatusLabel").Text & " | " & state()
                            Dim number = Convert.ToString(view.GetRowCellValue(view.LocateByValue("OrderID", order), "SalesNo"))
                            ' Its invoice opened from the list.
                            Boxes(AddressOf press("InvoiceButton").PerformClick, Function() billed <> "", pick:=
                                Function(f)
                                    If Not TypeOf f Is FrmFatora Then Return False
                                    Dim grid = CType(Member(f, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                    Boxes(Sub() Return, Function() grid.RowCount = 2)
                                    billed = String.Join(" ", {"LblTitel", "DocumentWait", "CurrFatoraTotal"}.Select(Function(n) Field(f, n).Text)) & " " & (Field(f, "DocumentNo").Text = number) & " " & (CDec("0" & Field(f, "QaidID").Text) <> 0) & " | " &
                                             String.Join(" | ", Enumerable.Range(0, grid.RowCount).Select(Function(r) CStr(grid.GetRowCellValue(r, "ItemName")).Trim() & " " & CDec(grid.GetRowCellValue(r, "FatoraKmia")).ToString("0.##") & " " & CDec(grid.GetRowCellValue(r, "CurrSar")).ToString("0.##")))
                                    Boxes(AddressOf f.Close, answer:=DialogResult.No, pick:=Function(b) b Is f)
                                    Return True
                                End Function)
                            box.Close()
                            Return True
                        End Function)
                    ' Listed as a preliminary awaiting approval; its details show the customer, both lines, and the one whose
                    ' price has changed since.
                    Assert.True(listed = "مبدئية بانتظار المعالجة True", listed & " | " & shown)
                    Assert.Equal(order & " Huda Salem 0912345678 101 2 | Rice bag 5kg 2 28 30.000 | Olive oil 1L 1 45 45.000 | " &
                                 "يختلف السعر الحالي عن سعر الطلب في 1 صنف؛ راجع الفاتورة ثم استعمل «اعتماد السعر».", details)
                    Assert.Contains("STORE_PRICE_CHANGED_REVIEW_REQUIRED", refused)
                    Assert.Equal("اعتُمد الطلب " & order & " بسعر الفاتورة المراجع. | تم الاعتماد مؤكد", approved)
                    ' The invoice: a sales invoice of the list's number, approved with its journal entry, both lines at the
                    ' order's prices.
                    Assert.Equal("فاتورة مبيعات 0 101.000 True True | Rice bag 5kg 2 28 | Olive oil 1L 1 45", billed)
                Finally
                    Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            product.SetValue(Nothing, was)
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub OnlineStoreOrderForAnItemWithNoCostIsApprovedAsASalesInvoice()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        Dim product = GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("SystemTypeName"), was = product.GetValue(Nothing)
        product.SetValue(Nothing, SignedInCompany.Session("VelratoName"))
        Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim buy = Open(Of FrmFatora)(main, "BarFatoraShra")
                Try
                    Lines(buy, {"6221000000073", "5", "35"})
                    Assert.Equal("", Click(buy, "BtnFatoraDon", Function() Posted(buy)))
                Finally
                    Boxes(AddressOf buy.Close, answer:=DialogResult.No)
                End Try
                Dim setup = StoreSetUp(main)
                Dim oil = CLng(Scalar("SELECT ItemID FROM dbo.TblItem WHERE ItemBarcode=@p0", "6221000000073"))
                setup.SaveProducts({oil}, True, Nothing, Nothing, 0D)
                ' An order of one oil at its card's price, for an item whose cost is empty (as an import may leave it).
                Dim order = "WEB-" & (Now.Ticks Mod 1000000).ToString()
                Dim payload = New Newtonsoft.Json.Linq.JObject From {
                    {"version", "1"}, {"order_id", order}, {"occurred_at", DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ")},
                    {"customer", New Newtonsoft.Json.Linq.JObject From {{"name", "Omar Fathi"}, {"phone", "0923456789"}, {"address", "Souq Al Jumaa, Tripoli"}}},
                    {"currency_id", CLng(Scalar("SELECT ItemCurrID FROM dbo.TblItem WHERE ItemID=@p0", oil))}, {"discount", 0}, {"shipping", 0}, {"total", 45}, {"payment_reference", "COD"}, {"note", ""},
                    {"lines", New Newtonsoft.Json.Linq.JArray(
                        New Newtonsoft.Json.Linq.JObject From {{"line_id", "1"}, {"item_id", oil}, {"unit_id", CLng(Scalar("SELECT UnitID FROM dbo.TblUnity WHERE ItemID=@p0 AND UnitDefult=1", oil))}, {"quantity", 1}, {"price", 45}, {"currency_id", CLng(Scalar("SELECT ItemCurrID FROM dbo.TblItem WHERE ItemID=@p0", oil))}})}}
                Scalar("CREATE TABLE #r(request_id nvarchar(36), order_id nvarchar(100), state nvarchar(20), status nvarchar(20)); INSERT #r EXEC velrato_store.v1_submit_order @p0, @p1, @p2, @p3; SELECT state FROM #r", Guid.NewGuid(), StoreConnector, order, payload.ToString())
                VelratoStoreWorker.Tick(company, Threading.CancellationToken.None).GetAwaiter().GetResult()
                Scalar("UPDATE dbo.TblItem SET ItemCost=NULL WHERE ItemID=@p0; SELECT 1", oil)
                Dim request = Guid.Parse(Convert.ToString(Scalar("SELECT RequestID FROM sila_store.Inbox WHERE OrderID=@p0", order)))
                Dim saved = SilaStoreOrders.Approve(SilaStoreDesktop.Repository(), request, False)
                Assert.True(saved.FatoraID > 0)
                Assert.Equal("approved", Scalar("SELECT State FROM sila_store.Inbox WHERE OrderID=@p0", order))
            End Using
        Finally
            product.SetValue(Nothing, was)
            Licence(Nothing)
        End Try
    End Sub
End Class

' The sales order, on a company of its own where the order workflow is switched on (OrderCompany).
Public Class SalesOrderTests
    Implements IClassFixture(Of OrderCompany)

    Public Sub New(company As OrderCompany)
    End Sub

    ''' <summary>A quotation of the lines, approved, makes a sales order from its workflow strip; the order approved and confirmed.
    ''' The quotation's and the order's screens, both left open.</summary>
    Private Shared Function ConfirmedOrder(main As FrmMain, ParamArray lines()() As String) As FrmFatora()
        Dim quote = SalesTests.Open(Of FrmFatora)(main, "BarFatoraTempPay")
        SalesTests.Lines(quote, lines)
        Assert.Equal("", SalesTests.Click(quote, "BtnFatoraDon", Function() Field(quote, "DocumentWait").Text = "0"))
        Dim create = CType(Member(quote, "BtnOrderWfCreateOrder"), Control)
        SalesTests.Boxes(Sub() Return, Function() create.Visible)
        Assert.Equal("إنشاء أمر بيع", create.Text)
        Dim said = SalesTests.Click(quote, "BtnOrderWfCreateOrder", Function() Application.OpenForms.OfType(Of FrmFatora)().Any(Function(f) f IsNot quote))
        Dim order = Application.OpenForms.OfType(Of FrmFatora)().FirstOrDefault(Function(f) f IsNot quote)
        Assert.True(order IsNot Nothing, said)
        ' Before the order is approved, its confirm button is shown disabled, its tip saying why.
        Dim confirm = CType(Member(order, "BtnOrderWfConfirm"), DevExpress.XtraEditors.SimpleButton)
        SalesTests.Boxes(Sub() Return, Function() confirm.Visible)
        Assert.Equal("False اعتمد الأمر أولًا ثم أكّده", confirm.Enabled & " " & confirm.ToolTip)
        Assert.Equal("", SalesTests.Click(order, "BtnFatoraDon", Function() Field(order, "DocumentWait").Text = "0"))
        SalesTests.Boxes(Sub() Return, Function() confirm.Enabled)
        said = SalesTests.Click(order, "BtnOrderWfConfirm", Function() Not confirm.Visible)
        Assert.Equal("الأمر: مؤكَّد", CType(Member(order, "OrderWfStateBadge"), Control).Text & If(confirm.Visible, said, ""))
        Return {quote, order}
    End Function

    ''' <summary>The order's strip read again until it shows the button (what an approval brings is shown once the approval is
    ''' in), at most 20 s; whether it shows it.</summary>
    Private Shared Function Shown(order As FrmFatora, button As String) As Boolean
        Dim target = CType(Member(order, button), Control)
        SalesTests.Boxes(Sub() Return, Function()
                                              If Not target.Visible AndAlso Not CBool(Member(order, "_orderWfRefreshQueued")) AndAlso Not CBool(Member(order, "_orderWfStripLoading")) Then
                                                  GetType(FrmFatora).GetMethod("QueueOrderWorkflowRefresh", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(order, Nothing)
                                              End If
                                              Return target.Visible
                                          End Function)
        Return target.Visible
    End Function

    ''' <summary>The order's document behind its strip's list button (or, with none, the one its create button makes) opened,
    ''' approved and closed.</summary>
    Private Shared Sub ApprovedFromStrip(order As FrmFatora, list As String, Optional create As String = Nothing)
        Dim before = Application.OpenForms.OfType(Of FrmFatora)().ToList()
        Dim others = Function() Application.OpenForms.OfType(Of FrmFatora)().FirstOrDefault(Function(f) Not before.Contains(f))
        Dim listed = Shown(order, list)
        Dim said = SalesTests.Click(order, If(listed, list, create), Function() others() IsNot Nothing)
        Dim opened = others()
        Assert.True(opened IsNot Nothing, said & " | " & listed & " " & CType(Member(order, list), Control).Text)
        Try
            Dim busy = GetType(FrmFatora).GetProperty("IsItemEntryBusy", BindingFlags.Instance Or BindingFlags.NonPublic)
            SalesTests.Boxes(Sub() Return, Function() Not CBool(busy.GetValue(opened)) AndAlso Field(opened, "FatoraID").Text <> "")
            said = SalesTests.Click(opened, "BtnFatoraDon", Function() Field(opened, "DocumentWait").Text = "0")
            Assert.True(Field(opened, "DocumentWait").Text = "0", Field(opened, "LblTitel").Text & " " & said)
        Finally
            SalesTests.Boxes(AddressOf opened.Close, answer:=DialogResult.No)
        End Try
    End Sub

    ''' <summary>The confirmed order's delivery permit (the one confirming made, or one its delivery button makes) opened and
    ''' approved, then the sales invoice its invoice button makes, left open.</summary>
    Private Shared Function Invoiced(order As FrmFatora) As FrmFatora
        ApprovedFromStrip(order, "BtnOrderWfFulfilList", "BtnOrderWfCreateFulfil")
        Dim before = Application.OpenForms.OfType(Of FrmFatora)().ToList()
        Shown(order, "BtnOrderWfCreateBill")
        Dim said = SalesTests.Click(order, "BtnOrderWfCreateBill", Function() Application.OpenForms.OfType(Of FrmFatora)().Any(Function(f) Not before.Contains(f)))
        Dim bill = Application.OpenForms.OfType(Of FrmFatora)().FirstOrDefault(Function(f) Not before.Contains(f))
        Assert.True(bill IsNot Nothing, said)
        Return bill
    End Function

    <Fact>
    Public Sub ApprovedQuotationBecomesAConfirmedSalesOrderWhoseInvoiceTakesItsLines()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                OrderWorkflowTests.EnsureItems(main)
                Dim quote As FrmFatora = Nothing, order As FrmFatora = Nothing, bill As FrmFatora = Nothing
                Try
                    ' A quotation of two lines makes a sales order, approved and confirmed.
                    Dim pair = ConfirmedOrder(main, {"6221000000509", "4", "65"}, {"6221000000516", "12", "27"})
                    quote = pair(0) : order = pair(1)
                    ' Delivered, its invoice button makes a sales invoice in the billing book (فواتير التسليم) with the order's lines.
                    bill = Invoiced(order)
                    Dim grid = CType(Member(bill, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    SalesTests.Boxes(Sub() Return, Function() grid.RowCount = 2)
                    Assert.Equal({"فواتير التسليم", "584"}, {Field(bill, "LblTitel").Text, CDec("0" & Field(bill, "CurrFatoraTotal").Text).ToString("0.##")})
                    Assert.Equal({"Sugar sack 10kg 4 65", "Tea box 100 12 27"}, Enumerable.Range(0, grid.RowCount).Select(Function(r) CStr(grid.GetRowCellValue(r, "ItemName")).Trim() & " " & CDec(grid.GetRowCellValue(r, "FatoraKmia")).ToString("0.##") & " " & CDec(grid.GetRowCellValue(r, "CurrSar")).ToString("0.##")))
                Finally
                    For Each f In Application.OpenForms.OfType(Of FrmFatora)().ToList()
                        SalesTests.Boxes(AddressOf f.Close, answer:=DialogResult.No)
                    Next
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DeliveredSalesOrderWaitsInTheSalesBillingQueueWithItsValue()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                OrderWorkflowTests.EnsureItems(main)
                Dim number As String
                Try
                    ' A confirmed sales order of 3 at 66, delivered (its delivery permit approved from its strip).
                    Dim order = ConfirmedOrder(main, {"6221000000509", "3", "66"})(1)
                    number = Field(order, "DocumentNo").Text
                    ApprovedFromStrip(order, "BtnOrderWfFulfilList", "BtnOrderWfCreateFulfil")
                Finally
                    For Each f In Application.OpenForms.OfType(Of FrmFatora)().ToList()
                        SalesTests.Boxes(AddressOf f.Close, answer:=DialogResult.No)
                    Next
                End Try
                ' The sales billing queue (BarOrderQueueBillPay) lists it with its value, waiting for its invoice.
                Dim queue = SalesTests.Open(Of FrmOrderQueue)(main, "BarOrderQueueBillPay")
                Try
                    Dim view = CType(Member(queue, "QueueView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim listed = Function() Enumerable.Range(0, view.RowCount).Select(Function(r) view.GetRowCellValue(r, "DocumentNo") & " " & view.GetRowCellValue(r, "OrderedValue")).ToArray()
                    SalesTests.Boxes(Sub() Return, Function() listed().Any(Function(row) row.StartsWith(number & " ")))
                    Assert.Contains(number & " 198.000", listed())
                Finally
                    queue.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Runs body on the main screen with work orders under sales orders, an industrial company's (type 2), with
    ''' production valued at the order's price: the company's type and those two settings (through the settings screen) for
    ''' body only; body is given what saving the settings said.</summary>
    Private Shared Sub Industrial(body As Action(Of FrmMain, String))
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Dim was = CStr(SalesTests.Scalar("SELECT CONVERT(nvarchar(20), ISNULL(SystemType,0)) + ',' + CONVERT(nvarchar(20), ISNULL(UseOrderWorkOrder,0)) + ',' + CONVERT(nvarchar(20), ISNULL(OrderProductionValuation,1)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0")).Split(","c)
        SalesTests.Scalar("UPDATE dbo.TblProgSetting SET SystemType=2 WHERE ISNULL(ProgGroupNo,0)=0")
        Try
            Dim setting As New FrmSetting()
            ClinicTests.Boxes(AddressOf setting.Show)
            CType(Field(setting, "OrderWorkOrderToggle"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
            CType(Field(setting, "OrderProductionValuationEditor"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 1
            Dim saved = ClinicTests.Boxes(AddressOf CType(Field(setting, "btn_save"), Button).PerformClick)
            setting.Close()
            Using main As New FrmMain()
                body(main, saved)
            End Using
        Finally
            SalesTests.Scalar("UPDATE dbo.TblProgSetting SET SystemType=@p0, UseOrderWorkOrder=@p1, OrderProductionValuation=@p2 WHERE ISNULL(ProgGroupNo,0)=0", CLng(was(0)), CLng(was(1)), CLng(was(2)))
            VelratoOrderWorkflowSettings.Invalidate()
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub UnpricedProductOnASalesOrderIsPricedOnceProducedAndInvoicedAtThatPrice()
        Industrial(
            Sub(main, saved)
                ' A made product (type 3) with no price, on a confirmed sales order at 0.
                StoresTests.SaveItem(main, "Oak cabinet door", "0", "6221000000530", 3)
                Try
                    Dim order = ConfirmedOrder(main, {"6221000000530", "3", "0"})(1)
                    ' Its production recorded from the order's strip: the order's 3 as a production receipt awaiting the storekeeper.
                    Dim strip = Function(name As String) CType(Member(order, name), Control)
                    SalesTests.Boxes(Sub() Return, Function() strip("BtnOrderWfProduce").Visible)
                    Assert.True(strip("BtnOrderWfProduce").Visible, saved)
                    Dim produce As Form = Nothing, produced = ""
                    Dim said = SalesTests.Boxes(AddressOf CType(strip("BtnOrderWfProduce"), IButtonControl).PerformClick, Function() produce IsNot Nothing AndAlso produce.IsDisposed, pick:=
                        Function(box)
                            If produce IsNot Nothing OrElse Not TypeOf box Is FrmOrderProduce Then Return produce IsNot Nothing
                            produce = box
                            Dim view = CType(Member(box, "ProduceView"), DevExpress.XtraGrid.Views.Grid.GridView)
                            SalesTests.Boxes(Sub() Return, Function() view.RowCount > 0)
                            ' Made (the dialog's buttons run through their click handlers: unfocused on the dialog, a click through the
                            ' base button is not taken here), it asks whether to open the receipt: No.
                            Dim asked = False
                            produced = SalesTests.Boxes(Sub() box.GetType().GetMethod("BtnCreate_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Field(box, "BtnCreate"), EventArgs.Empty}),
                                                           Function() asked, answer:=DialogResult.No, pick:=
                                Function(b)
                                    asked = asked OrElse b IsNot box
                                    Return b Is box
                                End Function)
                            box.Close()
                            Return True
                        End Function)
                    ' The order now needs a price: its pricing button opens the pricing screen.
                    SalesTests.Boxes(Sub() GetType(FrmFatora).GetMethod("QueueOrderWorkflowRefresh", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(order, Nothing), Function() strip("BtnOrderWfPrice").Visible)
                    Assert.True(strip("BtnOrderWfPrice").Visible, produced & " | " & said)
                    Assert.Contains("أُنشئ إذن استلام الإنتاج رقم", produced)
                    Dim pricing As Form = Nothing, zero = "", priced = "", shown = ""
                    said = SalesTests.Boxes(AddressOf CType(strip("BtnOrderWfPrice"), IButtonControl).PerformClick, Function() pricing IsNot Nothing AndAlso pricing.IsDisposed, pick:=
                        Function(box)
                            If pricing IsNot Nothing OrElse Not TypeOf box Is FrmOrderPricing Then Return pricing IsNot Nothing
                            pricing = box
                            Dim view = CType(Member(box, "PricingView"), DevExpress.XtraGrid.Views.Grid.GridView)
                            SalesTests.Boxes(Sub() Return, Function() view.RowCount > 0)
                            shown = String.Join(" ", {"ItemName", "DeliveredQty", "ProducedQty"}.Select(Function(c) Convert.ToString(view.GetRowCellValue(0, c)))) & " | " & Field(box, "StatusLabel").Text
                            ' Saved with no price: the screen's message.
                            Dim save = Sub() box.GetType().GetMethod("BtnSave_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Field(box, "BtnSave"), EventArgs.Empty})
                            zero = SalesTests.Boxes(save, pick:=Function(b) b Is box)
                            view.SetRowCellValue(0, "Price", 85D)
                            priced = SalesTests.Boxes(save, Function() CBool(Member(box, "Priced")), pick:=Function(b) b Is box) & " " & CBool(Member(box, "Priced"))
                            If Not box.IsDisposed Then box.Close()
                            Return True
                        End Function)
                    ' The pricing screen lists the product with the 3 produced and none delivered; saved without a price it asks for
                    ' one; with 85 it is saved, and the order's line takes 85 and needs no pricing any more.
                    Assert.Equal("Oak cabinet door 0 3", shown.Split("|"c)(0).Trim())
                    Assert.Contains("أدخل سعرًا أكبر من صفر للصنف «Oak cabinet door».", zero)
                    Assert.True(priced.EndsWith("True"), priced & " | " & said)
                    SalesTests.Boxes(Sub() GetType(FrmFatora).GetMethod("QueueOrderWorkflowRefresh", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(order, Nothing), Function() Not strip("BtnOrderWfPrice").Visible)
                    Assert.False(strip("BtnOrderWfPrice").Visible)
                    Assert.Equal(85D, CDec(SalesTests.Scalar("SELECT MAX(CurrSar) FROM dbo.TblFatoraHaraka WHERE DocumentType=@p0 AND FatoraID=@p1", CLng(Member(order, "OrderWfSheet")), CLng(Member(order, "OrderWfDocument")))))
                    ' Its production receipt approved (the storekeeper's step) and the product delivered, the priced order's invoice
                    ' button makes its sales invoice with the line at 85.
                    ApprovedFromStrip(order, "BtnOrderWfProduceList")
                    Dim bill = Invoiced(order)
                    Dim grid = CType(Member(bill, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    SalesTests.Boxes(Sub() Return, Function() grid.RowCount = 1)
                    Assert.Equal("Oak cabinet door 3 85 255", CStr(grid.GetRowCellValue(0, "ItemName")).Trim() & " " & CDec(grid.GetRowCellValue(0, "FatoraKmia")).ToString("0.##") & " " & CDec(grid.GetRowCellValue(0, "CurrSar")).ToString("0.##") & " " & CDec("0" & Field(bill, "CurrFatoraTotal").Text).ToString("0.##"))
                Finally
                    For Each f In Application.OpenForms.OfType(Of FrmFatora)().ToList()
                        SalesTests.Boxes(AddressOf f.Close, answer:=DialogResult.No)
                    Next
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub ProductionTrackingRecordsPartOfAnOrdersProductAndShowsItProduced()
        Industrial(
            Sub(main, saved)
                ' A made product on a confirmed sales order of 5.
                StoresTests.SaveItem(main, "Walnut table top", "0", "6221000000547", 3)
                Dim number As String
                Try
                    Dim order = ConfirmedOrder(main, {"6221000000547", "5", "120"})(1)
                    number = Field(order, "DocumentNo").Text
                Finally
                    For Each f In Application.OpenForms.OfType(Of FrmFatora)().ToList()
                        SalesTests.Boxes(AddressOf f.Close, answer:=DialogResult.No)
                    Next
                End Try
                ' The production tracking lists the order's line, nothing produced yet.
                Dim tracking = SalesTests.Open(Of FrmOrderProductionTracking)(main, "BarOrderProductionTracking")
                Try
                    Dim view = CType(Member(tracking, "TrackingView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim line = Function() Enumerable.Range(0, view.RowCount).Where(Function(r) CStr(view.GetRowCellValue(r, "OrderNo")) = number).DefaultIfEmpty(-1).First()
                    Dim shown = Function() String.Join(" ", {"ItemName", "Ordered", "Produced", "Remaining"}.Select(Function(c) If(TypeOf view.GetRowCellValue(line(), c) Is Decimal, CDec(view.GetRowCellValue(line(), c)).ToString("0.##"), Convert.ToString(view.GetRowCellValue(line(), c)))))
                    SalesTests.Boxes(Sub() Return, Function() line() >= 0)
                    Assert.True(line() >= 0, saved & " | " & CType(Field(tracking, "StatusLabel"), Control).Text)
                    Assert.Equal("Walnut table top 5 0 5", shown())
                    ' Its production recorded from the tracking screen: none entered is refused with the dialog's message;
                    ' 2 made as a production receipt (not opened).
                    view.FocusedRowHandle = line()
                    Dim produce As Form = Nothing, refused = "", produced = ""
                    Dim said = SalesTests.Boxes(AddressOf CType(Field(tracking, "BtnProduce"), IButtonControl).PerformClick, Function() produce IsNot Nothing AndAlso produce.IsDisposed, pick:=
                        Function(box)
                            If produce IsNot Nothing OrElse Not TypeOf box Is FrmOrderProduce Then Return produce IsNot Nothing
                            produce = box
                            Dim lines = CType(Member(box, "ProduceView"), DevExpress.XtraGrid.Views.Grid.GridView)
                            SalesTests.Boxes(Sub() Return, Function() lines.RowCount > 0 AndAlso CType(Field(box, "BtnCreate"), Control).Enabled)
                            Dim create = Sub() box.GetType().GetMethod("BtnCreate_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Field(box, "BtnCreate"), EventArgs.Empty})
                            lines.SetRowCellValue(0, "ThisQty", 0D)
                            refused = SalesTests.Boxes(create, pick:=Function(b) b Is box)
                            lines.SetRowCellValue(0, "ThisQty", 2D)
                            Dim asked = False
                            produced = SalesTests.Boxes(create, Function() asked, answer:=DialogResult.No, pick:=
                                Function(b)
                                    asked = asked OrElse b IsNot box
                                    Return b Is box
                                End Function)
                            box.Close()
                            Return True
                        End Function)
                    Assert.Contains("أدخل كمية لصنف واحد على الأقل في عمود «هذا الاستلام».", refused)
                    Assert.True(produced.Contains("أُنشئ إذن استلام الإنتاج رقم"), produced & " | " & said)
                    ' Reloaded, the tracking shows the 2 produced and 3 remaining.
                    SalesTests.Boxes(Sub() Return, Function() line() >= 0 AndAlso shown() = "Walnut table top 5 2 3")
                    Assert.Equal("Walnut table top 5 2 3", shown())
                Finally
                    tracking.Close()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub ClosedOrdersWorkOrderKeepsTheDayItWasClosedWhenItsStateIsSyncedLater()
        Industrial(
            Sub(main, saved)
                ' A made product on a confirmed sales order of 4, with its work order.
                StoresTests.SaveItem(main, "Cedar shelf", "0", "6221000000561", 3)
                Dim sheet, document As Long
                Try
                    Dim order = ConfirmedOrder(main, {"6221000000561", "4", "60"})(1)
                    sheet = CLng(Member(order, "OrderWfSheet")) : document = CLng(Member(order, "OrderWfDocument"))
                Finally
                    For Each f In Application.OpenForms.OfType(Of FrmFatora)().ToList()
                        SalesTests.Boxes(AddressOf f.Close, answer:=DialogResult.No)
                    Next
                End Try
                Dim company = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString
                Dim inTransaction = Sub(work As Action(Of SqlClient.SqlConnection, SqlClient.SqlTransaction))
                                        Using c As New SqlClient.SqlConnection(company)
                                            c.Open()
                                            Using tx = c.BeginTransaction()
                                                work(c, tx)
                                                tx.Commit()
                                            End Using
                                        End Using
                                    End Sub
                Dim workOrder As Long
                Dim stateAndDay = Function() CInt(SalesTests.Scalar("SELECT GarmetraAmalState FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=@p0", workOrder)) & " " &
                                             CDate(SalesTests.Scalar("SELECT GarmetraAmalDateClose FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=@p0", workOrder)).ToString("yyyy-MM-dd")
                ' The order closed short: its work order closes with it, dated today.
                inTransaction(Sub(c, tx)
                                  workOrder = SilaOrderWorkOrderService.EnsureForOrder(c, tx, sheet, document, 1)
                                  Dim closed = SilaOrderStateService.Close(c, tx, sheet, document, 1, Function(key) True)
                                  Assert.True(closed.Outcome = SilaOrderCommandOutcome.Done, closed.Message)
                              End Sub)
                Assert.Equal("3 " & Date.Today.ToString("yyyy-MM-dd"), stateAndDay())
                ' As if that was three days ago, the state synced again today keeps the day it was closed.
                SalesTests.Scalar("UPDATE dbo.TblGarmetraAmal SET GarmetraAmalDateClose=@p1 WHERE GarmetraAmalID=@p0", workOrder, Date.Today.AddDays(-3))
                inTransaction(Sub(c, tx) SilaOrderWorkOrderService.SyncState(c, tx, sheet, document, 1))
                Assert.Equal("3 " & Date.Today.AddDays(-3).ToString("yyyy-MM-dd"), stateAndDay())
            End Sub)
    End Sub
End Class
