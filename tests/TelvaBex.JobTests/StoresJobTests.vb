Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The stores jobs as a user runs them: signed in on a company made from the template (SignedInCompany), each screen
' opened from FrmMain's ribbon item, on the SQL Server stand-in. The licence check (which refuses here) stays in the
' program; the tests begin behind it, with the licence's answer for the inventory and work-order modules.
Public Class StoresJobTests

    Private Shared Function SignedInMain() As FrmMain
        SignedInCompany.Ensure()
        Licence(Function(tag) If(tag = "المخزون" OrElse tag = "أوامر العمل", True, CType(Nothing, Boolean?)))
        Return New FrmMain()
    End Function

    Private Shared Sub Licence(answer As Func(Of String, Boolean?))
        GetType(FrmMain).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer").SetValue(Nothing, answer)
    End Sub

    ''' <summary>Runs act and waits until done (a screen's search runs on); answers each box it opens (Yes/OK; an input box
    ''' gets typed first) and returns their texts.</summary>
    Private Shared Function Boxes(act As Action, Optional typed As String = "", Optional done As Func(Of Boolean) = Nothing, Optional pick As Func(Of Form, Boolean) = Nothing) As String
        Dim seen As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                            If pick IsNot Nothing AndAlso pick(box) Then Continue For
                                            Dim input = All(box).OfType(Of TextBox)().FirstOrDefault()
                                            If input IsNot Nothing Then input.Text = typed
                                            seen.Add(String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)).Concat(All(box).Select(Function(c) c.Text))))
                                            box.DialogResult = If(box.AcceptButton IsNot Nothing OrElse input IsNot Nothing, DialogResult.OK, DialogResult.Yes)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Dim limit = Now.AddSeconds(20)
            Do : Application.DoEvents() : Loop Until done Is Nothing OrElse done() OrElse Now > limit
        End Using
        Return String.Join(" | ", seen)
    End Function

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    Private Shared Function Open(Of T As Form)(main As FrmMain, bar As String) As T
        Dim item = CType(GetType(FrmMain).GetProperty(bar, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
        Dim shown = Boxes(AddressOf item.PerformClick)
        Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault()
        If form Is Nothing OrElse Not form.Visible Then Throw New InvalidOperationException(bar & ": " & shown)
        Return form
    End Function

    Private Shared Function Click(form As Control, button As String, Optional typed As String = "", Optional done As Func(Of Boolean) = Nothing, Optional pick As Func(Of Form, Boolean) = Nothing) As String
        Return Boxes(AddressOf CType(Field(form, button), Button).PerformClick, typed, done, pick)
    End Function

    <Fact>
    Public Sub ItemCardSavesTwoItemsWithUnitBarcodeAndPriceAndFindsThemAgain()
        Dim main = SignedInMain()
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(card, "BtnSave"))
            For Each item In {({"Cement bag 50kg", "كيس", "12.5", "6221000000011"}), ({"Steel rod 12mm", "قطعة", "80", "6221000000028"})}
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Field(card, "ItemName").Text = item(0) : Field(card, "DefultUnitName").Text = item(1)
                Field(card, "ItemSar").Text = item(2) : Field(card, "ItemBarcode").Text = item(3)
                Assert.Equal("", Click(card, "BtnSave"))
            Next
            ' The list shows both; the barcode search brings the first back onto the card with its price.
            Dim list = CType(card.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(card), DevExpress.XtraGrid.Views.Grid.GridView)
            ' (the list refreshes after the save runs on; items other tests saved may be listed already)
            Dim names = Function() Enumerable.Range(0, list.RowCount).Select(Function(r) Convert.ToString(list.GetRowCellValue(r, "ItemName"))).ToHashSet()
            Dim until = Now.AddSeconds(20)
            While Not names().IsSupersetOf({"Cement bag 50kg", "Steel rod 12mm"}) AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
            Assert.Subset(names(), New HashSet(Of String) From {"Cement bag 50kg", "Steel rod 12mm"})
            Click(card, "BtnNew") : Click(card, "BtnNew")
            Boxes(Sub() Field(card, "TxtItemBarcode").GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Field(card, "TxtItemBarcode"), {EventArgs.Empty}), "6221000000011")
            Assert.Equal("Cement bag 50kg", Field(card, "ItemName").Text)
            Assert.Equal(12.5D, CDec(Field(card, "ItemSar").Text))
            card.Close()
        Finally
            Licence(Nothing)
        End Try
    End Sub

    Private Shared Sub Raise(form As Control, name As String, [event] As String, Optional typed As String = "", Optional done As Func(Of Boolean) = Nothing, Optional pick As Func(Of Form, Boolean) = Nothing)
        Dim c = Field(form, name)
        Boxes(Sub() c.GetType().GetMethod("On" & [event], BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {EventArgs.Empty}), typed, done, pick)
    End Sub

    ''' <summary>The rows of a screen's list that name the item (all with Nothing): the columns' values, one string a row.</summary>
    Private Shared Function Rows(form As Form, item As String, ParamArray columns() As String) As String()
        Dim list = CType(form.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), DevExpress.XtraGrid.Views.Grid.GridView)
        Return Enumerable.Range(0, list.RowCount).Where(Function(r) item Is Nothing OrElse Convert.ToString(list.GetRowCellValue(r, "ItemName")) = item).Select(Function(r) String.Join(" ", columns.Select(Function(c) list.GetRowCellValue(r, c)))).ToArray()
    End Function

    Private Shared Sub SaveItem(main As FrmMain, name As String, cost As String, barcode As String)
        Dim card = Open(Of FrmItem)(main, "BarItem")
        Click(card, "BtnNew") : Click(card, "BtnNew")
        Field(card, "ItemName").Text = name : Field(card, "DefultUnitName").Text = "متر"
        Field(card, "ItemCost").Text = cost : Field(card, "ItemBarcode").Text = barcode
        Assert.Equal("", Click(card, "BtnSave"))
        card.Close()
    End Sub

    ''' <summary>Counts the barcode's item on the stock count screen: the quantity typed, then saved; returns the shortage or
    ''' surplus the screen worked out and its value.</summary>
    Private Shared Function Count(screen As FrmItemJard, barcode As String, quantity As String) As String
        Raise(screen, "TxtItemBarcode", "Click", barcode)
        Field(screen, "FatoraKmia").Text = quantity
        Raise(screen, "FatoraKmia", "Leave")
        Dim worked = String.Join(" ", {"KmiaType", "Ajez", "Zyada", "AljardQema"}.Select(Function(f) Field(screen, f).Text))
        Assert.Equal("", Click(screen, "BtnSave"))
        Return worked
    End Function

    ''' <summary>A new item (cost 250) counted at 40, then at 35.</summary>
    Private Shared Sub Counted(main As FrmMain, name As String, barcode As String)
        SaveItem(main, name, "250", barcode)
        Dim screen = Open(Of FrmItemJard)(main, "BarItemJard")
        Count(screen, barcode, "40") : Count(screen, barcode, "35")
        screen.Close()
    End Sub

    <Fact>
    Public Sub StockCountPostsTheSurplusThenTheShortageAtTheItemsCost()
        Dim main = SignedInMain()
        Try
            SaveItem(main, "Marble slab 2cm", "250", "6221000000035")
            Dim screen = Open(Of FrmItemJard)(main, "BarItemJard")
            Try
                Assert.Contains("خطـأ في إدخال الصنــف", Click(screen, "BtnSave"))
                Assert.Equal("زيـادة 0.000 40.000 10000.000", Count(screen, "6221000000035", "40"))
                Assert.Equal("عـجـز 5.000 0.000 1250.000", Count(screen, "6221000000035", "35"))
                ' The screen's list of counts: counted, surplus (in), shortage (out), value.
                Assert.Equal({"زيادة 40.000 40.000 0.000 10000.000", "عجز 35.000 0.000 5.000 1250.000"}, Rows(screen, "Marble slab 2cm", "Note", "KmiaJard", "KmiaShra", "KmiaPay", "Sum"))
            Finally
                screen.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ItemMovementShowsTheCountsInAndOutWithTheRunningBalance()
        Dim main = SignedInMain()
        Try
            Counted(main, "Marble slab 3cm", "6221000000042")
            Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
            Try
                Assert.Contains("اختر الصنف أولاً.", Click(report, "BtnSearch"))
                Raise(report, "TxtItemBarcode", "Click", "6221000000042", Function() Field(report, "ItemName").Text <> "")
                Click(report, "BtnSearch", done:=Function() Rows(report, Nothing).Length > 0)
                ' The balance brought forward, then each count in or out with the balance after it.
                Assert.Equal({"رصيد سابق 0 0 0", "تسويات جردية 40.000 0.000 40.000", "تسويات جردية 0.000 5.000 35.000"}, Rows(report, Nothing, "DocumentTypeName", "KmiaShra", "KmiaPay", "Melsavel"))
            Finally
                report.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ItemBalancesShowTheCountedBalanceAndItsValue()
        Dim main = SignedInMain()
        Try
            Counted(main, "Marble slab 4cm", "6221000000059")
            Dim report = Open(Of FrmMakhzonMelsavel)(main, "BarItemMelsavel")
            Try
                ' (the search the screen starts as it opens keeps its inputs off until it ends)
                Assert.Equal("", Click(report, "BtnSearch", done:=Function() Field(report, "BtnSearch").Enabled AndAlso Rows(report, "Marble slab 4cm").Length > 0))
                ' The items in stock as the screen opens: the counted balance, the item's cost, the stock value, the store.
                Assert.Equal({"35.000 250.000000 8750.0000 المخزن الرئيسي"}, Rows(report, "Marble slab 4cm", "ItemMelsavel", "ItemCost", "ItemQema", "StoreName"))
                ' Balances over a figure: a word is refused with the screen's message; over 35 leaves the item out.
                CType(Field(report, "CmbItemMelsavel"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 4
                Field(report, "TxtItemMelsavel").Text = "thirty"
                Assert.Contains("أدخل قيمة رقمية لمقارنة الرصيد", Click(report, "BtnSearch"))
                Field(report, "TxtItemMelsavel").Text = "35"
                Click(report, "BtnSearch", done:=Function() Rows(report, "Marble slab 4cm").Length = 0)
                Assert.Empty(Rows(report, "Marble slab 4cm"))
            Finally
                report.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub WorkOrderSavesAndIsListedPending()
        Dim main = SignedInMain()
        Try
            Dim order = Open(Of FrmGarmetraAmal)(main, "BarGarmetraAmal")
            Try
                ' The order's own page (the screen opens on its costs page).
                CType(Field(order, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Field(order, "XtraTabPageGarmetraAmal"), DevExpress.XtraTab.XtraTabPage)
                Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(order, "BtnSave"))
                Field(order, "GarmetraAmalName").Text = "Kitchen worktop, villa 7"
                Assert.Equal("", Click(order, "BtnSave"))
                ' The screen's list of open orders: name, state and type.
                Assert.Contains("Kitchen worktop, villa 7 أمر عمل معلق أمر عمل صناعي", Rows(order, Nothing, "GarmetraAmalName", "GarmetraAmalStateName", "GarmetraAmalTypeName"))
            Finally
                order.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>A stock document (FrmFatora) opened from its ribbon item: a line for each barcode with the quantity typed,
    ''' then approved.</summary>
    Private Shared Sub Document(main As FrmMain, bar As String, ParamArray lines()() As String)
        Dim doc = Open(Of FrmFatora)(main, bar)
        Try
            Dim busy = GetType(FrmFatora).GetProperty("IsItemEntryBusy", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim idle = Function() Not CBool(busy.GetValue(doc))
            Dim box = Field(doc, "ItemBarcode")
            Dim enter = Function(barcode As String, found As Boolean)
                            box.Text = barcode
                            Return Boxes(Sub() box.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New KeyEventArgs(Keys.Enter)}), done:=Function() idle() AndAlso (Not found OrElse Field(doc, "ItemID").Text <> ""))
                        End Function
            ' A barcode no item has is refused with the screen's message.
            Assert.Contains("هذا الصنف غير موجود", enter("6221000009999", False))
            For Each line In lines
                enter(line(0), True)
                Field(doc, "FatoraKmia").Text = line(1)
                Dim saved = Click(doc, "BtnSaveItem", done:=Function() idle() AndAlso Field(doc, "ItemID").Text = "") : Assert.True(saved = "", saved)
            Next
            Dim approved = Click(doc, "BtnFatoraDon", done:=Function() Field(doc, "DocumentWait").Text = "0") : Assert.True(approved = "", approved)
        Finally
            Boxes(AddressOf doc.Close)
        End Try
    End Sub

    <Fact>
    Public Sub StockDocumentsMoveTheQuantitiesThatTheItemMovementAndBalancesShow()
        Dim main = SignedInMain()
        Licence(Function(tag) True) ' (the opening stock screen asks the licence by its own tag)
        Try
            SaveItem(main, "Granite tile 60x60", "100", "6221000000097")
            SaveItem(main, "Tile adhesive 25kg", "40", "6221000000103")
            Document(main, "BarFatoraFirst", {"6221000000097", "50"}, {"6221000000103", "30"})
            Document(main, "BarFatoraSarf", {"6221000000097", "20"})
            Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
            Try
                Raise(report, "TxtItemBarcode", "Click", "6221000000097", Function() Field(report, "ItemName").Text <> "")
                Click(report, "BtnSearch", done:=Function() Rows(report, Nothing).Length > 2)
                ' Brought forward, the opening stock in, the issue permit out, each with the balance after it.
                Assert.Equal({"رصيد سابق 0 0 0", "مخزون أول المدة 50.000 0.000 50.000", "إذن صرف 0.000 20.000 30.000"}, Rows(report, Nothing, "DocumentTypeName", "KmiaShra", "KmiaPay", "Melsavel"))
            Finally
                report.Close()
            End Try
            Dim balances = Open(Of FrmMakhzonMelsavel)(main, "BarItemMelsavel")
            Try
                Click(balances, "BtnSearch", done:=Function() Field(balances, "BtnSearch").Enabled AndAlso Rows(balances, "Tile adhesive 25kg").Length > 0)
                ' Each item's balance in the store at its cost, and the stock value.
                Assert.Equal({"30.000 100.000000 3000.0000 المخزن الرئيسي", "30.000 40.000000 1200.0000 المخزن الرئيسي"},
                             {"Granite tile 60x60", "Tile adhesive 25kg"}.SelectMany(Function(item) Rows(balances, item, "ItemMelsavel", "ItemCost", "ItemQema", "StoreName")))
            Finally
                balances.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>A pick in a search box the screen opens: the row naming the item, else the first row, chosen with Enter.</summary>
    Private Shared Function Pick(box As Form, item As String) As Boolean
        If Not TypeOf box Is FrmSearchItem AndAlso Not TypeOf box Is FrmSearch Then Return False
        Dim list = CType(box.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(box), DevExpress.XtraGrid.Views.Grid.GridView)
        Dim row = Enumerable.Range(0, list.RowCount).Where(Function(r) TypeOf box Is FrmSearch OrElse Convert.ToString(list.GetRowCellValue(r, "ItemName")) = item).DefaultIfEmpty(-1).First()
        If row < 0 AndAlso TypeOf box Is FrmSearchItem AndAlso Field(box, "ItemName").Text <> item Then
            ' The name typed into the box's search field, then Enter.
            Dim search = Field(box, "ItemName")
            search.Text = item
            search.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(search, {New KeyEventArgs(Keys.Enter)})
        End If
        If row < 0 Then Return True
        list.FocusedRowHandle = row
        GetType(DevExpress.XtraGrid.Views.Base.BaseView).GetMethod("RaiseKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, {New KeyEventArgs(Keys.Enter)})
        Return True
    End Function

    <Fact>
    Public Sub WorkOrderTakesItsProductFromTheSearchBoxAndIsNotCompletedWithoutTheFinishedGoodsStore()
        Dim main = SignedInMain()
        Try
            SaveItem(main, "Vanity top 120cm", "0", "6221000000110")
            Dim order = Open(Of FrmGarmetraAmal)(main, "BarGarmetraAmal")
            Dim page = Sub() CType(Field(order, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Field(order, "XtraTabPageGarmetraAmal"), DevExpress.XtraTab.XtraTabPage)
            Try
                ' The order typed in: its name, the product picked in its search box, the quantity; saved.
                page()
                Field(order, "GarmetraAmalName").Text = "Vanity tops, hotel 3"
                Raise(order, "BtnEntajSearchItem", "Click", pick:=Function(box) Pick(box, "Vanity top 120cm"), done:=Function() Field(order, "ItemName").Text <> "")
                Assert.Equal("Vanity top 120cm", Field(order, "ItemName").Text)
                Field(order, "FatoraKmia").Text = "4"
                Assert.Equal("", Click(order, "BtnSave"))
                ' Brought back with its product; completing it before the finished goods store is picked is refused with the
                ' screen's message, and the store's search box then gives the store.
                page()
                Click(order, "BtnPrev", done:=Function() Field(order, "GarmetraAmalID").Text <> "")
                Assert.Equal({"Vanity tops, hotel 3", "Vanity top 120cm", "4", ""}, {"GarmetraAmalName", "ItemName", "FatoraKmia", "StoreName"}.Select(Function(f) Field(order, f).Text.Replace(".000", "")))
                page()
                Assert.Contains("الرجاء التأكد من إختيار مخزن الإنتاج التام أولا", Click(order, "BtnGarmetraAmalClose"))
                Dim store = Field(order, "StoreName")
                Boxes(Sub() store.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(store, {New KeyEventArgs(Keys.Down)}), pick:=Function(box) Pick(box, Nothing), done:=Function() Field(order, "StoreID").Text <> "")
                Assert.Equal("المخزن الرئيسي", store.Text)
                ' The store is saved onto the reopened order (asked first; its creator is the one loaded).
                Assert.DoesNotContain("تغيرت هوية منشئ أمر العمل", Click(order, "BtnSave"))
            Finally
                Boxes(AddressOf order.Close)
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub
End Class
