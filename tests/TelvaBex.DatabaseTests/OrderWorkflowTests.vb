Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' Purchases and order workflow tests on the signed-in company (SignedInCompany), on the SQL Server stand-in, behind the
' licence check (which refuses here): the licence's answer for the screens they open is what an activated licence gives.
' A company of its own for the order workflow (the shared one's books stay as the sales tests expect them), made through
' the new company wizard, its admin signed in through FrmLogin and the workflow switched on in FrmSetting (which sets up
' the order books and the admin group's grants on save); the shared company is signed in again and this one dropped
' when the class is done.
Public Class OrderCompany
    Implements IDisposable

    Friend ReadOnly Database As String = "JobOrder" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Friend ReadOnly Saved As String

    Public Sub New()
        HospitalCompany.MadeInWizard("Order job test", Database)
        HospitalCompany.SignIn(Database)
        Dim setting As New FrmSetting()
        ClinicTests.Boxes(AddressOf setting.Show)
        CType(Field(setting, "OrderWorkflowToggle"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
        Saved = ClinicTests.Boxes(AddressOf CType(Field(setting, "btn_save"), Button).PerformClick)
        setting.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HospitalCompany.SignIn(SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())("Database"))
        HospitalCompany.Dropped(Database)
    End Sub
End Class

Public Class OrderWorkflowTests

    Private Shared ReadOnly _itemsMade As New HashSet(Of String)

    ''' <summary>The two items these tests buy, made once a company on the item card: name, unit, sale price and barcode.</summary>
    Friend Shared Sub EnsureItems(main As FrmMain)
        If Not _itemsMade.Add(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.Database) Then Return
        Dim card = SalesTests.Open(Of FrmItem)(main, "BarItem")
        For Each item In {({"Sugar sack 10kg", "كيس", "60", "6221000000509"}), ({"Tea box 100", "علبة", "25", "6221000000516"})}
            SalesTests.Click(card, "BtnNew") : SalesTests.Click(card, "BtnNew")
            Field(card, "ItemName").Text = item(0) : Field(card, "DefultUnitName").Text = item(1)
            Field(card, "ItemSar").Text = item(2) : Field(card, "ItemBarcode").Text = item(3)
            Assert.Equal("", SalesTests.Click(card, "BtnSave"))
        Next
        card.Close()
    End Sub

    <Fact>
    Public Sub PurchaseRequestSavedAsFinalBecomesAPurchaseInvoice()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureItems(main)
                Dim request = SalesTests.Open(Of FrmFatora)(main, "BarFatoraTempShra"), made As FrmFatora = Nothing
                Try
                    Dim said = SalesTests.Lines(request, {"6221000000509", "0", "50"}, {"6221000000509", "6", "50"}, {"6221000000516", "10", "18"})
                    Assert.Equal("طلب شراء", Field(request, "LblTitel").Text)
                    ' A quantity of 0 is refused with the screen's message; the two lines after it save.
                    Assert.Contains("الـرجـاء إدخـال الوحـدة والكميـة", said(0))
                    Assert.Equal({"", ""}, said.Skip(1))
                    ' Saved as final (the question answered Yes): a purchase invoice opens with the request's lines as a draft.
                    Dim shown = SalesTests.Click(request, "BtnSaveAsFinalFatora", Function() Application.OpenForms.OfType(Of FrmFatora)().Any(Function(f) f IsNot request))
                    made = Application.OpenForms.OfType(Of FrmFatora)().FirstOrDefault(Function(f) f IsNot request)
                    Assert.True(made IsNot Nothing, shown)
                    Dim grid = CType(Member(made, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    SalesTests.Boxes(Sub() Return, Function() grid.RowCount = 2)
                    Assert.Equal({"فاتورة مشتريات", "1", "480"}, {Field(made, "LblTitel").Text, Field(made, "DocumentWait").Text, CDec(Field(made, "CurrFatoraTotal").Text).ToString("0.##")})
                    Assert.Equal({"Sugar sack 10kg 6 50", "Tea box 100 10 18"}, Enumerable.Range(0, grid.RowCount).Select(Function(r) CStr(grid.GetRowCellValue(r, "ItemName")).Trim() & " " & CDec(grid.GetRowCellValue(r, "FatoraKmia")).ToString("0.##") & " " & CDec(grid.GetRowCellValue(r, "CurrSar")).ToString("0.##")))
                    ' The request now names the invoice it became and can't be saved as final again.
                    Assert.Equal("رُحّلت إلى فاتورة مشتريات رقم " & Field(made, "FatoraID").Text, CType(Member(request, "BtnConvertedLink"), Control).Text)
                    Assert.False(CType(Member(request, "BtnSaveAsFinalFatora"), Control).Enabled)
                Finally
                    If made IsNot Nothing Then SalesTests.Boxes(AddressOf made.Close, answer:=DialogResult.No)
                    SalesTests.Boxes(AddressOf request.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub
End Class

' The order workflow's screens, on the company of its own (OrderCompany) where the workflow is switched on.
Public Class OrderCycleTests
    Implements IClassFixture(Of OrderCompany)

    Private ReadOnly _company As OrderCompany

    Public Sub New(company As OrderCompany)
        _company = company
    End Sub

    Private Shared Function Rows(view As Object, ParamArray columns() As String) As String()
        Dim v = CType(view, DevExpress.XtraGrid.Views.Grid.GridView)
        Return Enumerable.Range(0, v.RowCount).Select(Function(r) String.Join(" ", columns.Select(Function(c) v.GetRowCellValue(r, c)))).ToArray()
    End Function

    ''' <summary>An approved purchase request of two lines turned into a purchase order from its workflow strip, the order
    ''' approved and confirmed; the order's screen, open (unapproved sees its confirm button before the approval).</summary>
    Private Shared Function ConfirmedOrder(main As FrmMain, Optional unapproved As Action(Of DevExpress.XtraEditors.SimpleButton) = Nothing, Optional supplier As String = Nothing) As FrmFatora
        Dim request = ApprovedRequest(main), said As String
        Try
            If supplier Is Nothing Then
                Dim create = CType(Member(request, "BtnOrderWfCreateOrder"), Control)
                SalesTests.Boxes(Sub() Return, Function() create.Visible)
                Assert.Equal("إنشاء أمر شراء", create.Text)
                said = SalesTests.Click(request, "BtnOrderWfCreateOrder", Function() Application.OpenForms.OfType(Of FrmFatora)().Any(Function(f) f IsNot request))
            Else
                ' The supplier's bid (45 and 16, 3 days) on the quotes dialog makes the one order, which opens.
                said = String.Join(" ## ", Quoted(request, {supplier}, {New Decimal() {45, 16}}, Nothing))
                SalesTests.Boxes(Sub() Return, Function() Application.OpenForms.OfType(Of FrmFatora)().Any(Function(f) f IsNot request))
            End If
            Dim order = Application.OpenForms.OfType(Of FrmFatora)().FirstOrDefault(Function(f) f IsNot request)
            Assert.True(order IsNot Nothing, said)
            Dim confirm = CType(Member(order, "BtnOrderWfConfirm"), DevExpress.XtraEditors.SimpleButton)
            SalesTests.Boxes(Sub() Return, Function() confirm.Visible)
            If unapproved IsNot Nothing Then unapproved(confirm)
            Assert.Equal("", SalesTests.Click(order, "BtnFatoraDon", Function() Field(order, "DocumentWait").Text = "0"))
            SalesTests.Boxes(Sub() Return, Function() confirm.Enabled)
            said = SalesTests.Click(order, "BtnOrderWfConfirm", Function() Not confirm.Visible)
            Assert.Equal("الأمر: مؤكَّد", CType(Member(order, "OrderWfStateBadge"), Control).Text & If(confirm.Visible, said, ""))
            Return order
        Finally
            SalesTests.Boxes(AddressOf request.Close, answer:=DialogResult.No)
        End Try
    End Function

    Private Shared ReadOnly _suppliersMade As New HashSet(Of String)

    ''' <summary>Two suppliers of this class's own, saved once a company on the supplier card (BarSupplier).</summary>
    Private Shared ReadOnly OwnSuppliers As String() = {"Amber Grain Suppliers", "Basma Tea Traders", "Cedar Packaging Co"}

    Private Shared Sub EnsureSuppliers(main As FrmMain)
        If Not _suppliersMade.Add(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.Database) Then Return
        For Each name In OwnSuppliers
            Dim card = SalesTests.AccountCard(main, "BarSupplier")
            Try
                Field(card, "TreeName").Text = name
                Dim said = SalesTests.Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
                Assert.True(CDec("0" & Field(card, "TreeID").Text) <> 0, said)
            Finally
                card.Close()
            End Try
        Next
    End Sub

    ''' <summary>A purchase request of two lines (6 sugar sacks at 50, 10 tea boxes at 18), approved; its screen, open.</summary>
    Private Shared Function ApprovedRequest(main As FrmMain) As FrmFatora
        OrderWorkflowTests.EnsureItems(main)
        Dim request = SalesTests.Open(Of FrmFatora)(main, "BarFatoraTempShra")
        SalesTests.Lines(request, {"6221000000509", "6", "50"}, {"6221000000516", "10", "18"})
        Assert.Equal("", SalesTests.Click(request, "BtnFatoraDon", Function() Field(request, "DocumentWait").Text = "0"))
        Return request
    End Function

    ''' <summary>The order's pending receipt permit found in the receipt queue (BarOrderQueueFulfil), opened and approved; its queue row.</summary>
    Private Shared Function Received(main As FrmMain, number As String) As String
        Dim queue = SalesTests.Open(Of FrmOrderQueue)(main, "BarOrderQueueFulfil"), permit As FrmFatora = Nothing
        Try
            Dim list = Member(queue, "QueueView")
            SalesTests.Boxes(Sub() Return, Function() Rows(list, "OrderNumbers").Contains(number))
            Dim row = Array.IndexOf(Rows(list, "OrderNumbers"), number)
            CType(list, DevExpress.XtraGrid.Views.Grid.GridView).FocusedRowHandle = row
            SalesTests.Click(queue, "BtnOpen", Function() Application.OpenForms.OfType(Of FrmFatora)().Any())
            permit = Application.OpenForms.OfType(Of FrmFatora)().Single()
            Dim busy = GetType(FrmFatora).GetProperty("IsItemEntryBusy", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            SalesTests.Boxes(Sub() Return, Function() Not CBool(busy.GetValue(permit)) AndAlso Field(permit, "FatoraID").Text <> "")
            Dim said = SalesTests.Click(permit, "BtnFatoraDon", Function() Field(permit, "DocumentWait").Text = "0")
            Assert.True(Field(permit, "DocumentWait").Text = "0", said)
            Return Rows(list, "TypeCaption", "TotalQty", "StoreName")(row)
        Finally
            If permit IsNot Nothing Then SalesTests.Boxes(AddressOf permit.Close, answer:=DialogResult.No)
            queue.Close()
        End Try
    End Function

    <Fact>
    Public Sub PurchaseOrderFromARequestIsConfirmedAndTrackedWithItsQuantitiesAndValue()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                ' Before it is approved, the order's confirm button is shown disabled, its tip saying why.
                Dim order = ConfirmedOrder(main, Sub(confirm) Assert.Equal("False اعتمد الأمر أولًا ثم أكّده", confirm.Enabled & " " & confirm.ToolTip))
                Dim number = Field(order, "DocumentNo").Text
                SalesTests.Boxes(AddressOf order.Close, answer:=DialogResult.No)
                Dim tracking = SalesTests.Open(Of FrmOrderTracking)(main, "BarOrderTrackingShra")
                Try
                    Dim list = Member(tracking, "OrdersView")
                    SalesTests.Boxes(Sub() Return, Function() Rows(list, "DocumentNo").Contains(number))
                    Assert.Contains(number & " أمر شراء مؤكَّد 480.000 16.000 0.000 2", Rows(list, "DocumentNo", "SheetName", "StateCaption", "OrderedValue", "OrderedQty", "BilledQty", "LineCount"))
                Finally
                    tracking.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ConfirmedOrdersReceiptWaitsInTheReceiptQueueAndOnceApprovedTheOrderWaitsForItsInvoice()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim order = ConfirmedOrder(main)
                Dim number = Field(order, "DocumentNo").Text
                SalesTests.Boxes(AddressOf order.Close, answer:=DialogResult.No)
                ' The confirmation made a pending receipt permit; the receipt queue lists it with the order it comes from.
                Assert.Equal("إذن استلام 16.000 المخزن الرئيسي", Received(main, number))
                ' Received in full, the order waits in the purchase billing queue.
                Dim queue = SalesTests.Open(Of FrmOrderQueue)(main, "BarOrderQueueBillShra")
                Try
                    Dim list = Member(queue, "QueueView")
                    SalesTests.Boxes(Sub() Return, Function() Rows(list, "DocumentNo").Contains(number))
                    Assert.Contains(number & " 480.000", Rows(list, "DocumentNo", "OrderedValue"))
                Finally
                    queue.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub InvoicePricedAboveItsOrderIsApprovedOnlyWithAVarianceReason()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim order = ConfirmedOrder(main)
                Dim number = Field(order, "DocumentNo").Text
                SalesTests.Boxes(AddressOf order.Close, answer:=DialogResult.No)
                Received(main, number)
                ' The received order billed from the purchase billing queue: its invoice opens as a draft of the order's lines.
                Dim queue = SalesTests.Open(Of FrmOrderQueue)(main, "BarOrderQueueBillShra"), invoice As FrmFatora = Nothing
                Try
                    Dim list = Member(queue, "QueueView")
                    SalesTests.Boxes(Sub() Return, Function() Rows(list, "DocumentNo").Contains(number))
                    CType(list, DevExpress.XtraGrid.Views.Grid.GridView).FocusedRowHandle = Array.IndexOf(Rows(list, "DocumentNo"), number)
                    Dim said = SalesTests.Click(queue, "BtnInvoice", Function() Application.OpenForms.OfType(Of FrmFatora)().Any())
                    invoice = Application.OpenForms.OfType(Of FrmFatora)().FirstOrDefault()
                    Assert.True(invoice IsNot Nothing, said)
                    Dim grid = CType(Member(invoice, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    SalesTests.Boxes(Sub() Return, Function() grid.RowCount = 2 AndAlso Member(invoice, "_orderWfSnapshot") IsNot Nothing)
                    ' The sugar sack's price raised from 50 to 75 on its line (the price cell's prompt).
                    grid.FocusedRowHandle = Enumerable.Range(0, grid.RowCount).First(Function(r) CStr(grid.GetRowCellValue(r, "ItemName")).Trim() = "Sugar sack 10kg")
                    SalesTests.Boxes(Sub() GetType(FrmFatora).GetMethod("GridView1_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(invoice, {grid, Nothing, "colCurrSar", False, Nothing}),
                                        Function() CDec(grid.GetRowCellValue(grid.FocusedRowHandle, "CurrSar")) = 75, typed:="75")
                    ' Approving shows the variance; accepting it without a reason is refused with the screen's message.
                    Dim variance As New List(Of String)
                    said = SalesTests.Boxes(AddressOf CType(Field(invoice, "BtnFatoraDon"), Button).PerformClick, Function() Field(invoice, "DocumentWait").Text = "0" AndAlso CDec("0" & Field(invoice, "QaidID").Text) <> 0,
                        pick:=Function(box)
                                  If Not TypeOf box Is FrmPurchaseVarianceAccept Then Return False
                                  If Not box.Visible OrElse variance.Count > 0 Then Return True
                                  variance.AddRange(Rows(Member(box, "LinesView"), "ItemName", "OrderPrice", "InvoicePrice").Select(Function(r) System.Text.RegularExpressions.Regex.Replace(r, "(\d+)(\.0+)?", "$1")))
                                  Dim accept = CType(Field(box, "BtnAccept"), DevExpress.XtraEditors.SimpleButton)
                                  accept.PerformClick()
                                  variance.Add(Field(box, "StatusLabel").Text)
                                  Field(box, "ReasonEditor").Text = "Supplier raised the sugar price"
                                  accept.PerformClick()
                                  Return True
                              End Function)
                    Assert.Equal({"Sugar sack 10kg 50 75", "اكتب «سبب قبول الفرق» أولًا؛ لا تُعتمد الفاتورة ولا تُحفظ بانتظار الاعتماد بلا سبب."}, variance)
                    ' With the reason, the invoice is approved and posted.
                    Assert.True(CDec("0" & Field(invoice, "QaidID").Text) <> 0, said)
                Finally
                    If invoice IsNot Nothing Then SalesTests.Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                    queue.Close()
                End Try
                ' The order's tracking shows both lines billed.
                Dim tracking = SalesTests.Open(Of FrmOrderTracking)(main, "BarOrderTrackingShra")
                Try
                    Dim list = Member(tracking, "OrdersView")
                    SalesTests.Boxes(Sub() Return, Function() Rows(list, "DocumentNo").Contains(number))
                    Assert.Contains(number & " 16.000", Rows(list, "DocumentNo", "BilledQty"))
                Finally
                    tracking.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PurchaseAnalysisRefusesAReversedPeriodThenCountsTheConfirmedOrderPerItem()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                SalesTests.Boxes(AddressOf ConfirmedOrder(main).Close, answer:=DialogResult.No)
                Dim analysis = SalesTests.Open(Of FrmPurchaseAnalysis)(main, "BarPurchaseAnalysis")
                Try
                    Dim list = Member(analysis, "View")
                    ' A period that ends before it starts is refused with the screen's message.
                    CType(Field(analysis, "DateFrom"), DevExpress.XtraEditors.DateEdit).EditValue = Date.Today
                    CType(Field(analysis, "DateTo"), DevExpress.XtraEditors.DateEdit).EditValue = Date.Today.AddDays(-1)
                    SalesTests.Click(analysis, "BtnSearch")
                    Assert.Equal("تاريخ النهاية قبل تاريخ البداية.", Field(analysis, "StatusLabel").Text)
                    ' Today's analysis by item lists both ordered items with their orders (what other tests of the company invoiced
                    ' today stands beside them).
                    CType(Field(analysis, "DateTo"), DevExpress.XtraEditors.DateEdit).EditValue = Date.Today
                    Dim shown = SalesTests.Click(analysis, "BtnSearch", Function() Rows(list, "DimName").Length = 2)
                    Dim items = Rows(list, "DimName", "Value", "InvoiceCount", "OrderCount")
                    Assert.True(items.Length = 2, shown & " | " & Field(analysis, "StatusLabel").Text)
                    Assert.All(items, Sub(r) Assert.Matches("^(Sugar sack 10kg|Tea box 100) [0-9.]+ [0-9]+ [1-9]", r))
                Finally
                    analysis.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SupplierPriceAgreementsRefuseAMissingSupplierThenListTwoItemsPrices()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                OrderWorkflowTests.EnsureItems(main)
                Dim data = CType(SignedInCompany.Session("OBJ"), SilaDataAccess)
                Dim supplier As DataRow
                Using connection As New SqlClient.SqlConnection(data.SQLconn.ConnectionString)
                    connection.Open()
                    supplier = SilaRfqService.SupplierCandidates(connection, Nothing).Rows(0)
                End Using
                Dim prices = SalesTests.Open(Of FrmSupplierPriceList)(main, "BarSupplierPriceList")
                Try
                    Dim list = Member(prices, "View")
                    SalesTests.Boxes(Sub() Return, Function() Field(prices, "StatusLabel").Text.StartsWith("الاتفاقيات"))
                    ' No supplier chosen: the screen's message.
                    Assert.Contains("اختر المورد.", SalesTests.Click(prices, "BtnSave"))
                    ' The supplier and each item as their pickers set them, a price and a minimum quantity typed.
                    For Each line In {({"Sugar sack 10kg", "48", "5"}), ({"Tea box 100", "17", "10"})}
                        SalesTests.Click(prices, "BtnNew")
                        Field(prices, "SupplierID").Text = CStr(supplier("i")) : Field(prices, "SupplierName").Text = CStr(supplier("name"))
                        Field(prices, "ItemID").Text = data.GetValue("SELECT ItemID FROM TblItem WHERE ItemName=N'" & line(0) & "'", "ItemID").ToString()
                        Field(prices, "ItemName").Text = line(0)
                        CType(Field(prices, "PriceEditor"), DevExpress.XtraEditors.BaseEdit).EditValue = CDec(line(1))
                        CType(Field(prices, "MinQtyEditor"), DevExpress.XtraEditors.BaseEdit).EditValue = CDec(line(2))
                        Dim said = SalesTests.Click(prices, "BtnSave", Function() Field(prices, "StatusLabel").Text.StartsWith("تم حفظ الاتفاقية"))
                        Assert.True(Field(prices, "StatusLabel").Text.StartsWith("تم حفظ الاتفاقية"), said & " | " & Field(prices, "StatusLabel").Text)
                    Next
                    Dim listed = Rows(list, "SupplierTreeID", "ItemName", "Price", "MinQty", "StateCaption")
                    For Each expected In {"Sugar sack 10kg 48", "Tea box 100 17"}
                        Assert.Contains(listed, Function(r) r.StartsWith(CStr(supplier("i")) & " " & expected))
                    Next
                    ' With the database out of reach, the other agreement focused says its item's units could not be read.
                    prices.ConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=2"
                    Dim view = CType(list, DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim failed = SalesTests.Boxes(Sub() view.FocusedRowHandle = If(view.FocusedRowHandle = 0, 1, 0), Function() Field(prices, "StatusLabel").Text.StartsWith("تعذر"))
                    Assert.True(Field(prices, "StatusLabel").Text.StartsWith("تعذر قراءة وحدات الصنف"), failed & " | " & Field(prices, "StatusLabel").Text)
                Finally
                    prices.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub
    <Fact>
    Public Sub AgreedPriceTakesTheHighestTierCountedInBaseUnits()
        ' For one item, 2 dozens (of 12) at 60 a dozen and 10 pieces at 6 each; 30 pieces reach both, and the dozens' tier
        ' (24 pieces) is the higher one: 5 a piece. Nothing is kept.
        Using connection As New SqlClient.SqlConnection(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString)
            connection.Open()
            Using tx = connection.BeginTransaction(), made As New SqlClient.SqlCommand("INSERT dbo.TblUnity(ItemID,UnitKmia) VALUES(987654321,12);" &
                    "INSERT dbo.TblSupplierPriceList(ItemID,UnitID,SupplierTreeID,Price,MinQty,Del) VALUES(987654321,SCOPE_IDENTITY(),987654321,60,2,0),(987654321,NULL,987654321,6,10,0)", connection, tx)
                made.ExecuteNonQuery()
                Assert.Equal(5D, VelratoSupplierPriceListService.AgreedPrice(connection, tx, 987654321, 987654321, 1D, 30D, 0, 1D, Date.Today).Value)
            End Using
        End Using
    End Sub
    ''' <summary>On the comparison dialog: two suppliers added from its picker, cheapest asked for before any price (the
    ''' screen's message), each supplier's prices and lead days typed, the bids saved, the cheapest chosen per line and the
    ''' orders generated; the boxes it showed and the status lines met on the way.</summary>
    Private Shared Function Compared(compare As FrmRfqCompare, names As String(), prices As Decimal()(), ByRef suppliers As String()) As List(Of String)
        Dim seen As New List(Of String)
        Dim status = Field(compare, "StatusLabel"), keep = Function(b As Form) b Is compare
        SalesTests.Boxes(Sub() Return, Function() status.Text.StartsWith("الموردون"))
        For added = 1 To prices.Length
            Dim count = added
            seen.Add(SalesTests.Boxes(Pressing(compare, "BtnAddSupplier"),
                Function() Rows(Member(compare, "SuppliersView"), "SupplierName").Length = count,
                pick:=Function(b)
                          If b Is compare Then Return True
                          If Not TypeOf b Is FrmSearch Then Return False
                          Dim list = CType(Member(b, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                          Dim row = Enumerable.Range(0, list.RowCount).Where(Function(r) CStr(list.GetRowCellValue(r, "name")).EndsWith(names(count - 1))).DefaultIfEmpty(-1).First()
                          If row < 0 Then Return True
                          list.FocusedRowHandle = row
                          b.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(b, {Nothing, Nothing})
                          Return True
                      End Function))
        Next
        Dim supplierView = CType(Member(compare, "SuppliersView"), DevExpress.XtraGrid.Views.Grid.GridView)
        Dim lineView = CType(Member(compare, "LinesView"), DevExpress.XtraGrid.Views.Grid.GridView)
        suppliers = Rows(supplierView, "SupplierName")
        Assert.True(suppliers.Length = prices.Length, String.Join(" / ", seen) & " / " & status.Text)
        ' Cheapest per line before any price: the screen says how many lines nobody priced.
        seen.Add(SalesTests.Boxes(Pressing(compare, "BtnCheapest"), pick:=keep))
        seen.Add(status.Text)
        For s = 0 To prices.Length - 1
            Dim id = CType(Member(compare, "_quotes"), List(Of SilaRfqSupplierQuote))(s).SupplierTreeID
            supplierView.SetRowCellValue(s, "LeadDays", 3 + 4 * s)
            For line = 0 To lineView.RowCount - 1
                lineView.SetRowCellValue(line, "P_" & id, prices(s)(line))
            Next
        Next
        seen.Add(SalesTests.Boxes(Pressing(compare, "BtnSaveQuotes"), pick:=keep))
        seen.Add(status.Text)
        seen.Add(SalesTests.Boxes(Pressing(compare, "BtnCheapest"), pick:=keep))
        seen.Add(String.Join(" ", Rows(lineView, "ItemName", "ChosenID")))
        seen.Add(SalesTests.Boxes(Pressing(compare, "BtnGenerate"), Function() Not compare.Visible, pick:=Function(b) b Is compare OrElse Yes(b, seen)))
        Return seen
    End Function

    ''' <summary>A question box answered Yes (the box helper answers a box with a default button OK); its text noted.</summary>
    Private Shared Function Yes(box As Form, seen As List(Of String)) As Boolean
        Dim texts = {box.Text}.Concat(AdminTests.Texts(box)).ToList()
        If Not texts.Contains("Yes") Then Return False
        seen.Add(String.Join(" ", texts))
        box.DialogResult = DialogResult.Yes
        box.Close()
        Return True
    End Function

    ''' <summary>The button's click handler run, as a click on it does (the button takes no focus on the dialog, so it can't be
    ''' clicked through the base button here).</summary>
    Private Shared Function Pressing(form As Form, button As String) As Action
        Return Sub() form.GetType().GetMethod(button & "_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {Field(form, button), EventArgs.Empty})
    End Function

    ''' <summary>The request's quotes button pressed and the comparison dialog worked through (Compared).</summary>
    Private Shared Function Quoted(request As FrmFatora, names As String(), prices As Decimal()(), ByRef suppliers As String()) As List(Of String)
        Dim quotes = CType(Member(request, "BtnOrderWfQuotes"), DevExpress.XtraEditors.SimpleButton)
        SalesTests.Boxes(Sub() Return, Function() CType(Member(request, "BtnOrderWfCreateOrder"), Control).Visible)
        Assert.True(quotes.Enabled, quotes.ToolTip)
        Dim seen As List(Of String) = Nothing, named As String() = Nothing, inside = False
        Dim said = SalesTests.Boxes(AddressOf quotes.PerformClick, Function() seen IsNot Nothing AndAlso Not inside,
            pick:=Function(box)
                      If inside Then Return True
                      If Not TypeOf box Is FrmRfqCompare Then Return False
                      If Not box.Visible Then Return True
                      inside = True
                      Try
                          seen = Compared(CType(box, FrmRfqCompare), names, prices, named)
                      Finally
                          inside = False
                      End Try
                      Return True
                  End Function)
        Assert.True(seen IsNot Nothing, said)
        suppliers = named
        Return seen
    End Function

    <Fact>
    Public Sub SupplierQuotesAreComparedAndEachLineIsOrderedFromItsCheapestSupplier()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                EnsureSuppliers(main)
                Dim request = ApprovedRequest(main)
                Try
                    Dim suppliers As String() = Nothing
                    Dim seen = Quoted(request, OwnSuppliers.Take(2).ToArray(), {New Decimal() {48, 19}, New Decimal() {51, 17}}, suppliers)
                    ' Suppliers are added from the picker; cheapest per line before any price is refused with the count of unpriced lines.
                    Assert.Equal(OwnSuppliers.Take(2), suppliers.Select(Function(n) n.Substring(n.IndexOf(" - ") + 3)))
                    Assert.EndsWith("أصناف بلا سعر من أي مورد: 2", seen(3))
                    Assert.StartsWith("تم حفظ العروض.", seen(5))
                    ' Priced, the cheapest per line is chosen: sugar from the first supplier (48 < 51), tea from the second (17 < 19);
                    ' generated, one pending order per supplier.
                    Dim made = Text.RegularExpressions.Regex.Match(seen.Last(), "تم إنشاء 2 أمر شراء معلّق: (\S+)، (\S+)\.")
                    Assert.True(made.Success, String.Join(" ## ", seen))
                    Dim tracking = SalesTests.Open(Of FrmOrderTracking)(main, "BarOrderTrackingShra")
                    Try
                        Dim list = Member(tracking, "OrdersView")
                        SalesTests.Boxes(Sub() Return, Function() Rows(list, "DocumentNo").Contains(made.Groups(2).Value))
                        Dim listed = Rows(list, "DocumentNo", "PartyName", "OrderedValue", "OrderedQty", "LineCount")
                        Assert.Contains(made.Groups(1).Value & " " & OwnSuppliers(0) & " 288.000 6.000 1", listed)
                        Assert.Contains(made.Groups(2).Value & " " & OwnSuppliers(1) & " 170.000 10.000 1", listed)
                    Finally
                        tracking.Close()
                    End Try
                Finally
                    SalesTests.Boxes(AddressOf request.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SupplierPerformanceRefusesAReversedPeriodThenCountsTheSuppliersConfirmedOrder()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                ' An order of this test's own supplier, from its bid on the quotes dialog (three days' lead), approved and confirmed.
                EnsureSuppliers(main)
                SalesTests.Boxes(AddressOf ConfirmedOrder(main, supplier:=OwnSuppliers(2)).Close, answer:=DialogResult.No)
                Dim performance = SalesTests.Open(Of FrmSupplierPerformance)(main, "BarSupplierPerformance")
                Try
                    Dim list = Member(performance, "View")
                    ' A period that ends before it starts is refused with the screen's message.
                    CType(Field(performance, "DateTo"), DevExpress.XtraEditors.DateEdit).EditValue = Date.Today.AddYears(-1)
                    SalesTests.Click(performance, "BtnSearch")
                    Assert.Equal("تاريخ النهاية قبل تاريخ البداية.", Field(performance, "StatusLabel").Text)
                    ' The supplier picked from the screen's picker; this year's performance lists it alone.
                    CType(Field(performance, "DateTo"), DevExpress.XtraEditors.DateEdit).EditValue = Date.Today
                    Dim supplier = CType(Field(performance, "SupplierName"), DevExpress.XtraEditors.ButtonEdit)
                    SalesTests.Boxes(Sub() supplier.PerformClick(New DevExpress.XtraEditors.Controls.EditorButton()), Function() Field(performance, "SupplierID").Text <> "",
                        pick:=Function(b)
                                  If Not TypeOf b Is FrmSearch Then Return False
                                  Dim names = CType(Member(b, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                  Dim row = Enumerable.Range(0, names.RowCount).Where(Function(r) CStr(names.GetRowCellValue(r, "name")).EndsWith(OwnSuppliers(2))).DefaultIfEmpty(-1).First()
                                  If row < 0 Then Return True
                                  names.FocusedRowHandle = row
                                  b.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(b, {Nothing, Nothing})
                                  Return True
                              End Function)
                    Dim shown = SalesTests.Click(performance, "BtnSearch", Function() Rows(list, "SupplierName").Length > 0)
                    ' Its one order is counted; due in three days and not yet received, it is not evaluated, so the score says the data
                    ' are too few.
                    Assert.True(shown = "" AndAlso Rows(list, "SupplierName").Length = 1, shown & " | " & Field(performance, "StatusLabel").Text)
                    Assert.Equal({OwnSuppliers(2) & " 1 0 0 0.000 True"}, Rows(list, "SupplierName", "Orders", "Evaluated", "OnTime", "PurchaseValue", "InsufficientData"))
                Finally
                    performance.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SalesOrderTrackingShowsTheSalesSideWithoutThePurchaseOrderUntilPurchasesAreChosen()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim order = ConfirmedOrder(main)
                Dim number = Field(order, "DocumentNo").Text
                SalesTests.Boxes(AddressOf order.Close, answer:=DialogResult.No)
                Dim tracking = SalesTests.Open(Of FrmOrderTracking)(main, "BarOrderTrackingPay")
                Try
                    Dim list = Member(tracking, "OrdersView"), side = CType(Field(tracking, "SideEditor"), DevExpress.XtraEditors.ComboBoxEdit)
                    SalesTests.Boxes(Sub() Return, Function() Field(tracking, "StatusLabel").Text.StartsWith("الأوامر:"))
                    ' Opened for sales orders, the purchase order is not among them.
                    Assert.Equal(2, side.SelectedIndex)
                    Assert.DoesNotContain(number, Rows(list, "DocumentNo"))
                    ' The purchase side chosen and shown again, it is listed confirmed with its value.
                    side.SelectedIndex = 1
                    SalesTests.Click(tracking, "BtnShow", Function() Rows(list, "DocumentNo").Contains(number))
                    Assert.Contains(number & " مؤكَّد 480.000", Rows(list, "DocumentNo", "StateCaption", "OrderedValue"))
                Finally
                    tracking.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub
End Class
