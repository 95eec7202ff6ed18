' Drives the stores, manufacturing, import and order screens as a user would, through reflection
' on their non-public controls, properties and handlers, one test after another on the company
' that SignedInCompany signs in. Every user action goes through Boxes, whose WinForms timer
' answers the modal boxes the action opens while it runs and collects their texts, which the tests
' then assert on; Open, Click, Press and Raise are short ways into it, and Pick and PickRow are
' pick callbacks that choose a row in a search box instead of letting Boxes answer it. Most tests
' start with SignedInMain, which stores a licence answer in a static field of the program, and
' clear it in Finally with Licence(Nothing) so that no answer outlives its test. Items, stores and
' documents saved by one test stay in the company for the rest of the run, so each test uses its
' own names and barcodes and looks for its own rows among others. Pick's typing times live in two
' shared dictionaries keyed by the search box.
Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The stores tasks as a user runs them: signed in on a company made from the template (SignedInCompany), each screen
' opened from FrmMain's ribbon item, on the SQL Server stand-in. The licence check (which refuses here) stays in the
' program; the tests begin behind it, with the licence's answer for the inventory and work-order modules.
Public Class StoresTests

    ''' <summary>
    ''' Ensure returns at once after the first call, so each test can call it. The licence answer
    ''' grants the inventory and work-order tags and gives no answer (Nothing) for any other tag, so
    ''' a test whose screen asks under another tag sets Licence(Function(tag) True) after this. The
    ''' main window is made but never shown; Open reaches its ribbon items through their properties.
    ''' </summary>
    Private Shared Function SignedInMain() As FrmMain
        SignedInCompany.Ensure()
        ' The two tags are matched exactly; CType(Nothing, Boolean?) is the empty answer that the
        ' If needs to give both branches the type Boolean?.
        Licence(Function(tag) If(tag = "المخزون" OrElse tag = "أوامر العمل", True, CType(Nothing, Boolean?)))
        Return New FrmMain()
    End Function

    ''' <summary>
    ''' Writes the program's ReferenceLicenceAnswer static field by reflection; the answer holds for
    ''' every screen opened afterwards, in this test or the next, until Licence(Nothing) clears it.
    ''' </summary>
    Private Shared Sub Licence(answer As Func(Of String, Boolean?))
        GetType(FrmMain).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer").SetValue(Nothing, answer)
    End Sub

    ''' <summary>Runs act and waits until done (a screen's search runs on); answers each box it opens (Yes/OK; an input box
    ''' gets typed first) and returns their texts. A window open before act (the dialog its caller works in) is not its to answer.</summary>
    Private Shared Function Boxes(act As Action, Optional typed As String = "", Optional done As Func(Of Boolean) = Nothing, Optional pick As Func(Of Form, Boolean) = Nothing) As String
        ' The forms already open before act are never answered here: a screen opened earlier, or
        ' the dialog whose pick callback is running this nested Boxes, must stay open while act
        ' works in it.
        Dim seen As New List(Of String), before = Application.OpenForms.Cast(Of Form)().ToList()
        ' A WinForms timer ticks on this thread whenever messages are pumped, including inside the
        ' message loop of a modal dialog that act shows, so the tick can close that dialog and let
        ' act's ShowDialog return.
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' Only modal forms that appeared after the snapshot are
                                        ' taken; ToList copies them first because closing a form
                                        ' changes Application.OpenForms during the loop.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not before.Contains(f)).ToList()
                                            ' A pick callback returning True claims the box: it is
                                            ' left open and untouched here, and the callback is
                                            ' asked again on each later tick while the box stays
                                            ' open, which is why the callbacks below keep a flag
                                            ' so their work runs once. False hands the box to the
                                            ' default answer below.
                                            If pick IsNot Nothing AndAlso pick(box) Then Continue For
                                            ' An input box is known by any plain TextBox in its
                                            ' control tree; the first one in All's pre-order walk
                                            ' gets the typed text, e.g. a barcode for the item
                                            ' card's barcode search.
                                            Dim input = All(box).OfType(Of TextBox)().FirstOrDefault()
                                            If input IsNot Nothing Then input.Text = typed
                                            ' The box's text is its private String fields followed
                                            ' by the Text of every control in it, the form's
                                            ' caption first; these texts, joined by spaces, are
                                            ' what the tests look for with Assert.Contains.
                                            seen.Add(String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)).Concat(All(box).Select(Function(c) c.Text))))
                                            ' A box with an accept button or an input is closed
                                            ' with OK, any other with Yes, so a question is
                                            ' answered as agreed and an input box as submitted.
                                            box.DialogResult = If(box.AcceptButton IsNot Nothing OrElse input IsNot Nothing, DialogResult.OK, DialogResult.Yes)
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            ' act runs on this thread; a dialog it shows blocks here until a tick closes it.
            act()
            ' The wait after act is at most 20 seconds from here, not from the start.
            Dim limit = Now.AddSeconds(20)
            ' Messages are pumped until done holds or 20 seconds pass, letting background work
            ' finish and its boxes be answered; with no done the loop makes one pass and stops.
            ' Running out of time raises nothing here: the caller's asserts see the unfinished
            ' state.
            Do : Application.DoEvents() : Loop Until done Is Nothing OrElse done() OrElse Now > limit
        End Using
        ' An empty string means no box appeared, which is how many asserts below check that a save
        ' raised no message; several boxes come back joined by " | ".
        Return String.Join(" | ", seen)
    End Function

    ''' <summary>
    ''' Pre-order walk of a control and all its descendants, the control itself first.
    ''' </summary>
    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    ''' <summary>
    ''' The ribbon items are non-public properties of FrmMain (BarItem, BarItemJard and so on); the
    ''' click runs through Boxes so a message it raises is answered and kept for the error.
    ''' </summary>
    Private Shared Function Open(Of T As Form)(main As FrmMain, bar As String) As T
        Dim item = CType(GetType(FrmMain).GetProperty(bar, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
        Dim shown = Boxes(AddressOf item.PerformClick)
        ' The first open form of type T is taken, so one of that type still open from earlier
        ' would be returned instead; none, or a hidden one, throws with the texts the click
        ' showed, e.g. a licence refusal.
        Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault()
        If form Is Nothing OrElse Not form.Visible Then Throw New InvalidOperationException(bar & ": " & shown)
        Return form
    End Function

    ''' <summary>
    ''' Presses the named control as a WinForms Button through Boxes and returns the texts of the
    ''' boxes it raised; typed, done and pick go straight to Boxes.
    ''' </summary>
    Private Shared Function Click(form As Control, button As String, Optional typed As String = "", Optional done As Func(Of Boolean) = Nothing, Optional pick As Func(Of Form, Boolean) = Nothing) As String
        Return Boxes(AddressOf CType(Field(form, button), Button).PerformClick, typed, done, pick)
    End Function

    ''' <summary>
    ''' The card refuses a save with nothing typed, lays out its tab headers and settings page so
    ''' their captions and buttons can be reached, saves two items without a message and brings the
    ''' first back by its barcode.
    ''' </summary>
    <Fact>
    Public Sub ItemCardSavesTwoItemsWithUnitBarcodeAndPriceAndFindsThemAgain()
        Dim main = SignedInMain()
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            ' Nothing typed yet, so the card's required-data message must be among the texts of
            ' the boxes that save raised.
            Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(card, "BtnSave"))
            ' The lower tabs' headers carry their captions (and the settings page's check boxes theirs), and a click on the barcode's header opens its page.
            Dim tabs = CType(Field(card, "XtraTabControl1"), TabControl), barcodes = CType(Field(card, "XtraTabPageBarcode"), TabPage), header = tabs.GetTabRect(tabs.TabPages.IndexOf(barcodes))
            ' GetTabRect gives the barcode tab's header bounds; a header lower than one line of
            ' the control's font could not show its caption.
            Assert.True(barcodes.Text = "الباركود" AndAlso header.Height >= tabs.Font.Height, "header " & header.ToString())
            ' The names of any check boxes on the settings page with no caption; the list must be
            ' empty.
            Assert.Empty(Field(card, "XtraTabPageSetting").Controls.OfType(Of DevExpress.XtraEditors.CheckEdit)().Where(Function(c) c.Text = "").Select(Function(c) c.Name))
            ' (the settings page scrolls to its lowest buttons)
            Dim settings = CType(Field(card, "XtraTabPageSetting"), TabPage)
            ' The settings page is brought to the front before it is measured.
            tabs.SelectedTab = settings
            ' The page's display rectangle must reach the bottom of its lowest visible control, so
            ' the lowest buttons can be scrolled to.
            Assert.True(settings.DisplayRectangle.Height >= settings.Controls.Cast(Of Control)().Where(Function(c) c.Visible).Max(Function(c) c.Bottom), "page " & settings.DisplayRectangle.ToString())
            ' OnMouseDown is protected, so it is called by reflection with a left click at the
            ' header's centre: a header at X 120, Y 2, 80 wide and 20 high gives the point (160,
            ' 12).
            GetType(Control).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tabs, {New MouseEventArgs(MouseButtons.Left, 1, header.X + header.Width \ 2, header.Y + header.Height \ 2, 0)})
            Assert.Same(barcodes, tabs.SelectedTab)
            ' Each entry is name, unit, selling price and barcode.
            For Each item In {({"Cement bag 50kg", "كيس", "12.5", "6221000000011"}), ({"Steel rod 12mm", "قطعة", "80", "6221000000028"})}
                ' The new button is pressed twice before each entry, as before every fresh entry
                ' on the card in this file.
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Field(card, "ItemName").Text = item(0) : Field(card, "DefultUnitName").Text = item(1)
                Field(card, "ItemSar").Text = item(2) : Field(card, "ItemBarcode").Text = item(3)
                ' An empty text means the save raised no box.
                Assert.Equal("", Click(card, "BtnSave"))
            Next
            ' The list shows both; the barcode search brings the first back onto the card with its price.
            Dim list = CType(card.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(card), DevExpress.XtraGrid.Views.Grid.GridView)
            ' (the list refreshes after the save runs on; items other tests saved may be listed already)
            Dim names = Function() Enumerable.Range(0, list.RowCount).Select(Function(r) Convert.ToString(list.GetRowCellValue(r, "ItemName"))).ToHashSet()
            ' Each poll reads every listed name into a set; the loop pumps messages and sleeps 50
            ' ms until both new names show or 20 seconds pass.
            Dim until = Now.AddSeconds(20)
            While Not names().IsSupersetOf({"Cement bag 50kg", "Steel rod 12mm"}) AndAlso Now < until : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
            ' The listed names are the superset: both new items must be among them, and any other
            ' test's items may be listed too.
            Assert.Subset(names(), New HashSet(Of String) From {"Cement bag 50kg", "Steel rod 12mm"})
            Click(card, "BtnNew") : Click(card, "BtnNew")
            ' A click on TxtItemBarcode opens the barcode search; its input box is answered with
            ' the first item's barcode.
            Boxes(Sub() Field(card, "TxtItemBarcode").GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Field(card, "TxtItemBarcode"), {EventArgs.Empty}), "6221000000011")
            Assert.Equal("Cement bag 50kg", Field(card, "ItemName").Text)
            ' Compared as a decimal, so a price shown as 12.5 or 12.500 passes.
            Assert.Equal(12.5D, CDec(Field(card, "ItemSar").Text))
            card.Close()
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' One item saved with one barcode; its barcode row is loaded for editing, given a code no item
    ''' has and saved, and the list must then hold that one new code.
    ''' </summary>
    <Fact>
    Public Sub ItemCardChangesTheSelectedBarcodeToANewOneInsteadOfAddingARow()
        Dim main = SignedInMain()
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Field(card, "ItemName").Text = "Grout bag 5kg" : Field(card, "DefultUnitName").Text = "كيس"
                Field(card, "ItemBarcode").Text = "6221000000806"
                Assert.Equal("", Click(card, "BtnSave"))
                ' The item's barcode row opened for editing (as a double-click on it does), given a barcode no item has, saved.
                Dim list = CType(Member(card, "GridView3"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' Reads the ItemBarcode column of the barcode grid (GridView3) into an array on
                ' each call.
                Dim codes = Function() Enumerable.Range(0, list.RowCount).Select(Function(r) Convert.ToString(list.GetRowCellValue(r, "ItemBarcode"))).ToArray()
                Dim until = Now.AddSeconds(20)
                ' Pumps until the saved item's barcode row has loaded, for at most 20 seconds.
                While codes().Length = 0 AndAlso Now < until : Application.DoEvents() : End While
                ' LoadBarcodeEditor(0) loads grid row 0 into the barcode editor and returns True
                ' when it did.
                Assert.True(CBool(GetType(FrmItem).GetMethod("LoadBarcodeEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(card, {0})))
                Field(card, "ItemBarcode").Text = "6221000000813"
                ' The barcode page is in front, as when a user edits there.
                CType(Field(card, "XtraTabControl1"), TabControl).SelectedTab = CType(Field(card, "XtraTabPageBarcode"), TabPage)
                ' The barcode save runs on, so the wait ends when the new code shows in the list.
                Click(card, "BtnSaveBarcode", done:=Function() codes().Contains("6221000000813"))
                ' Exactly one code: the row of 6221000000806 was changed in place, not kept beside
                ' a new row.
                Assert.Equal({"6221000000813"}, codes())
            Finally
                card.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A name pasted from a sheet with a trailing tab must still find its item with Enter in the
    ''' card's name field.
    ''' </summary>
    <Fact>
    Public Sub ItemCardSearchFindsTheItemWhenItsNameComesWithATrailingTab()
        Dim main = SignedInMain()
        Try
            ' The tick count modulo 100000 as five digits, e.g. ticks ending in 04217 give the tag
            ' 04217, so the items are "Tile glue 04217" with barcode 6221104217 and "Floor wax
            ' 04217" with 6221204217, apart from other tests' items in the shared company.
            Dim tag = (Now.Ticks Mod 100000).ToString("00000")
            SaveItem(main, "Tile glue " & tag, "5", "62211" & tag)
            ' A second item of the same run, which the name search must leave out.
            SaveItem(main, "Floor wax " & tag, "7", "62212" & tag)
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                ' The name pasted from a sheet keeps its tab; Enter lists the one item it names.
                Field(card, "ItemName").Text = "Tile glue " & tag & vbTab
                ' Rows with Nothing lists every row of the card's GridView1, each reduced to its
                ' ItemName.
                Dim shown = Function() Rows(card, Nothing, "ItemName")
                ' Enter in the name field runs the search; the wait ends when the list holds only
                ' the tile glue.
                Press(card, "ItemName", Keys.Enter, done:=Function() shown().SequenceEqual({"Tile glue " & tag}))
                Assert.Equal({"Tile glue " & tag}, shown())
            Finally
                card.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>A key pressed in the form's field (its KeyDown), answering what it opens.</summary>
    Private Shared Sub Press(form As Control, name As String, key As Keys, Optional done As Func(Of Boolean) = Nothing, Optional pick As Func(Of Form, Boolean) = Nothing)
        ' OnKeyDown is protected, so the key is raised by reflection as if typed in the field;
        ' Boxes answers anything the key opens.
        Dim c = Field(form, name)
        Boxes(Sub() c.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {New KeyEventArgs(key)}), done:=done, pick:=pick)
    End Sub

    ''' <summary>
    ''' Raises the named control's protected On&lt;event&gt; method with empty EventArgs, e.g.
    ''' "Click" calls OnClick and "Leave" calls OnLeave, so only events whose method takes plain
    ''' EventArgs fit.
    ''' </summary>
    Private Shared Sub Raise(form As Control, name As String, [event] As String, Optional typed As String = "", Optional done As Func(Of Boolean) = Nothing, Optional pick As Func(Of Form, Boolean) = Nothing)
        Dim c = Field(form, name)
        Boxes(Sub() c.GetType().GetMethod("On" & [event], BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {EventArgs.Empty}), typed, done, pick)
    End Sub

    ''' <summary>The rows of a screen's list that name the item (all with Nothing): the columns' values, one string a row.</summary>
    Private Shared Function Rows(form As Form, item As String, ParamArray columns() As String) As String()
        ' GridView1 is a non-public property of the screen, read by reflection.
        Dim list = CType(form.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form), DevExpress.XtraGrid.Views.Grid.GridView)
        ' Rows are kept when item is Nothing or their ItemName equals it; each kept row's column
        ' values are joined by single spaces through their own ToString, so decimals keep their
        ' scale, e.g. "40.000". With no columns each row gives "", so Rows(form, Nothing).Length
        ' just counts the rows.
        Return Enumerable.Range(0, list.RowCount).Where(Function(r) item Is Nothing OrElse Convert.ToString(list.GetRowCellValue(r, "ItemName")) = item).Select(Function(r) String.Join(" ", columns.Select(Function(c) list.GetRowCellValue(r, c)))).ToArray()
    End Function

    ''' <summary>
    ''' Saves one new item on its own card and closes it. The unit is always the same fixed unit
    ''' name; type is an index into the ItemType list and is left as the card sets it while -1;
    ''' price is typed only when given. Friend, as SalesOrderTests saves its made product with it.
    ''' </summary>
    Friend Shared Sub SaveItem(main As FrmMain, name As String, cost As String, barcode As String, Optional type As Integer = -1, Optional price As String = "")
        Dim card = Open(Of FrmItem)(main, "BarItem")
        Click(card, "BtnNew") : Click(card, "BtnNew")
        Field(card, "ItemName").Text = name : Field(card, "DefultUnitName").Text = "متر"
        Field(card, "ItemCost").Text = cost : Field(card, "ItemBarcode").Text = barcode
        If type >= 0 Then CType(Field(card, "ItemType"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = type
        If price <> "" Then Field(card, "ItemSar").Text = price
        ' A save that raised any box fails here with that box's text.
        Assert.Equal("", Click(card, "BtnSave"))
        card.Close()
    End Sub

    ''' <summary>Counts the barcode's item on the stock count screen: the quantity typed, then saved; returns the shortage or
    ''' surplus the screen worked out and its value.</summary>
    Private Shared Function Count(screen As FrmItemJard, barcode As String, quantity As String) As String
        ' The barcode goes in through the search box that a click on TxtItemBarcode opens,
        ' answered with the barcode.
        Raise(screen, "TxtItemBarcode", "Click", barcode)
        Field(screen, "FatoraKmia").Text = quantity
        ' Leaving the quantity field makes the screen work out the count's type, shortage, surplus
        ' and value from the typed quantity and the item's book balance.
        Raise(screen, "FatoraKmia", "Leave")
        ' The four results are read before the save, in the order type, shortage, surplus, value:
        ' a first count of 40 at cost 250 against a book balance of 0 reads shortage 0, surplus 40
        ' and value 10000.
        Dim worked = String.Join(" ", {"KmiaType", "Ajez", "Zyada", "AljardQema"}.Select(Function(f) Field(screen, f).Text))
        Assert.Equal("", Click(screen, "BtnSave"))
        Return worked
    End Function

    ''' <summary>A new item (cost 250) counted at 40, then at 35.</summary>
    Private Shared Sub Counted(main As FrmMain, name As String, barcode As String)
        ' Cost 250 and two counts: 40 against a book balance of 0 is a surplus of 40, then 35
        ' against 40 is a shortage of 5, so the item ends at 35, which the movement and balance
        ' tests below expect.
        SaveItem(main, name, "250", barcode)
        Dim screen = Open(Of FrmItemJard)(main, "BarItemJard")
        Count(screen, barcode, "40") : Count(screen, barcode, "35")
        screen.Close()
    End Sub

    ''' <summary>
    ''' A count above the book balance posts a surplus and one below it a shortage, each valued at
    ''' the item's cost, and both show in the screen's list.
    ''' </summary>
    <Fact>
    Public Sub StockCountPostsTheSurplusThenTheShortageAtTheItemsCost()
        Dim main = SignedInMain()
        Try
            SaveItem(main, "Marble slab 2cm", "250", "6221000000035")
            Dim screen = Open(Of FrmItemJard)(main, "BarItemJard")
            Try
                ' Saved before any item is chosen: the screen's item error.
                Assert.Contains("خطـأ في إدخال الصنــف", Click(screen, "BtnSave"))
                ' Book 0, counted 40: shortage 0, surplus 40, value 40 × 250 = 10000.
                Assert.Equal("زيـادة 0.000 40.000 10000.000", Count(screen, "6221000000035", "40"))
                ' Book now 40, counted 35: shortage 5, surplus 0, value 5 × 250 = 1250. The list
                ' rows are then put in a fixed order by sorting the row holding "40.000 40.000"
                ' (counted 40, surplus 40) first, as True sorts above False in OrderByDescending.
                Assert.Equal("عـجـز 5.000 0.000 1250.000", Count(screen, "6221000000035", "35"))
                ' The screen's list of counts (in either order; the list sets none): counted, surplus (in), shortage (out), value.
                Assert.Equal({"زيادة 40.000 40.000 0.000 10000.000", "عجز 35.000 0.000 5.000 1250.000"}, Rows(screen, "Marble slab 2cm", "Note", "KmiaJard", "KmiaShra", "KmiaPay", "Sum").OrderByDescending(Function(r) r.Contains("40.000 40.000")))
            Finally
                screen.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A count dated yesterday, followed only by a sales order of today that moves no stock, is
    ''' deleted with the deletion confirmation alone.
    ''' </summary>
    <Fact>
    Public Sub StockCountOfYesterdayIsDeletedWithoutALaterMovementWarningWhenOnlyASalesOrderFollowsIt()
        Dim main = SignedInMain()
        ' Every tag answered True, replacing SignedInMain's answer for the rest of this test.
        Licence(Function(tag) True) ' (the order screen asks the licence by its own tag)
        Try
            SaveItem(main, "Marble slab 5cm", "250", "6221000000915", price:="300")
            Dim screen = Open(Of FrmItemJard)(main, "BarItemJard")
            Try
                ' The count is dated yesterday, so today's order comes after it.
                CType(Field(screen, "DocumentDate"), DevExpress.XtraEditors.DateEdit).EditValue = Now.Date.AddDays(-1)
                Assert.Equal("زيـادة 0.000 40.000 10000.000", Count(screen, "6221000000915", "40"))
            Finally
                screen.Close()
            End Try
            ' A sales order today names the item in the store; it moves no stock.
            Document(main, "BarFatoraGarmetraPayNo", {"6221000000915", "3"})
            screen = Open(Of FrmItemJard)(main, "BarItemJard")
            Try
                ' The list starts two days back, so yesterday's count is in range.
                CType(Field(screen, "FromDate"), DevExpress.XtraEditors.DateEdit).EditValue = Now.Date.AddDays(-2)
                Dim list = CType(Member(screen, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' Index of the count's row, or -1 once the list has none; the deletion is judged
                ' by it turning -1.
                Dim row = Function() Enumerable.Range(0, list.RowCount).Where(Function(r) Convert.ToString(list.GetRowCellValue(r, "ItemName")) = "Marble slab 5cm").DefaultIfEmpty(-1).First()
                ' FillGrid is called directly so the list loads with the new period.
                screen.GetType().GetMethod("FillGrid").Invoke(screen, {0L})
                Dim until = Now.AddSeconds(20)
                While row() < 0 AndAlso Now < until : Application.DoEvents() : End While
                ' The count deleted with a double-click on its row: the confirmation only, no warning of later movements.
                Dim grid = CType(Member(list.GridControl, "grid"), DataGridView)
                ' The row is focused and the cursor put over its centre on the list's inner
                ' DataGridView before the double-click is raised, so the double-click lands on
                ' that row; the wait ends when the row is gone.
                Dim said = Boxes(Sub()
                                     list.FocusedRowHandle = row()
                                     Application.DoEvents()
                                     Dim r = grid.GetRowDisplayRectangle(row(), True)
                                     Cursor.Position = grid.PointToScreen(New Drawing.Point(r.Left + r.Width \ 2, r.Top + r.Height \ 2))
                                     GetType(Control).GetMethod("OnDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {EventArgs.Empty})
                                 End Sub, done:=Function() row() < 0)
                ' The deletion confirmation (answered Yes by Boxes) must be among the boxes, and
                ' the warning of later movements must not be.
                Assert.Contains("هـل تريد تأكيد حذف الـبيانات", said)
                Assert.DoesNotContain("بعد هذا الجرد حركات على الصنف", said)
                Assert.Equal(-1, row())
            Finally
                screen.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The two counts of Counted show in the item movement as one movement in and one out, each
    ''' with the balance after it.
    ''' </summary>
    <Fact>
    Public Sub ItemMovementShowsTheCountsInAndOutWithTheRunningBalance()
        Dim main = SignedInMain()
        Try
            Counted(main, "Marble slab 3cm", "6221000000042")
            Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
            Try
                ' Searching before an item is chosen: the screen's message.
                Assert.Contains("اختر الصنف أولاً.", Click(report, "BtnSearch"))
                ' The barcode is typed into the search box the click opens; the wait ends when the
                ' item's name fills.
                Raise(report, "TxtItemBarcode", "Click", "6221000000042", Function() Field(report, "ItemName").Text <> "")
                ' The rows should be brought forward with 0 in, 0 out and balance 0; the first
                ' count 40 in, balance 0 + 40 = 40; the second 5 out, balance 40 − 5 = 35.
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

    ''' <summary>
    ''' The counted balance shows with its value, and the screen's comparison filter refuses a word
    ''' and leaves out an item whose balance isn't over the figure.
    ''' </summary>
    <Fact>
    Public Sub ItemBalancesShowTheCountedBalanceAndItsValue()
        Dim main = SignedInMain()
        Try
            Counted(main, "Marble slab 4cm", "6221000000059")
            Dim report = Open(Of FrmMakhzonMelsavel)(main, "BarItemMelsavel")
            ' The screen starts a search as it opens and keeps its button off till then, so the
            ' first wait needs the button enabled again and the item listed. The counted item
            ' should then read 35 at cost 250, worth 35 × 250 = 8750, in the main store.
            Try
                ' (the search the screen starts as it opens keeps its inputs off until it ends)
                Assert.Equal("", Click(report, "BtnSearch", done:=Function() Field(report, "BtnSearch").Enabled AndAlso Rows(report, "Marble slab 4cm").Length > 0))
                ' The items in stock as the screen opens: the counted balance, the item's cost, the stock value, the store.
                Assert.Equal({"35.000 250.000000 8750.0000 المخزن الرئيسي"}, Rows(report, "Marble slab 4cm", "ItemMelsavel", "ItemCost", "ItemQema", "StoreName"))
                ' Balances over a figure: a word is refused with the screen's message; over 35 leaves the item out.
                CType(Field(report, "CmbItemMelsavel"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 4
                ' Index 4 of the comparison list with the figure typed next: a word can't be read
                ' as a number and gets the screen's message; with 35 typed, the item's balance of
                ' exactly 35 isn't over it, so its row must go.
                Field(report, "TxtItemMelsavel").Text = "thirty"
                Assert.Contains("أدخل قيمة رقمية لمقارنة الرصيد", Click(report, "BtnSearch"))
                Field(report, "TxtItemMelsavel").Text = "35"
                ' The wait ends when the item's row is gone.
                Click(report, "BtnSearch", done:=Function() Rows(report, "Marble slab 4cm").Length = 0)
                Assert.Empty(Rows(report, "Marble slab 4cm"))
            Finally
                report.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A work order with only its name saves and shows among the open orders.
    ''' </summary>
    <Fact>
    Public Sub WorkOrderSavesAndIsListedPending()
        Dim main = SignedInMain()
        Try
            Dim order = Open(Of FrmGarmetraAmal)(main, "BarGarmetraAmal")
            Try
                ' The order's own page (the screen opens on its costs page).
                CType(Field(order, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Field(order, "XtraTabPageGarmetraAmal"), DevExpress.XtraTab.XtraTabPage)
                ' Saved with no name: the required-data message.
                Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(order, "BtnSave"))
                Field(order, "GarmetraAmalName").Text = "Kitchen worktop, villa 7"
                ' Saved with its name only, the order must show as one whole row of name, pending
                ' state and industrial type.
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
    Friend Shared Sub Document(main As FrmMain, bar As String, ParamArray lines()() As String)
        ' The ribbon item given opens a FrmFatora of that document type.
        Dim doc = Open(Of FrmFatora)(main, bar)
        Try
            ' IsItemEntryBusy is True while the screen works on a line; the waits below need it
            ' False.
            Dim busy = GetType(FrmFatora).GetProperty("IsItemEntryBusy", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim idle = Function() Not CBool(busy.GetValue(doc))
            Dim box = Field(doc, "ItemBarcode")
            ' Types the barcode and raises Enter; the wait ends when the screen is idle and, for a
            ' barcode that should exist, the line's ItemID has filled. Returns the boxes' texts.
            Dim enter = Function(barcode As String, found As Boolean)
                            box.Text = barcode
                            Return Boxes(Sub() box.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New KeyEventArgs(Keys.Enter)}), done:=Function() idle() AndAlso (Not found OrElse Field(doc, "ItemID").Text <> ""))
                        End Function
            ' A barcode no item has is refused with the screen's message.
            Assert.Contains("هذا الصنف غير موجود", enter("6221000009999", False))
            ' Each line is a barcode and a quantity, e.g. {"6221000000097", "50"}.
            For Each line In lines
                enter(line(0), True)
                Field(doc, "FatoraKmia").Text = line(1)
                ' The line is saved when the screen is idle and ItemID is cleared for the next
                ' line; any box fails the test with its text.
                Dim saved = Click(doc, "BtnSaveItem", done:=Function() idle() AndAlso Field(doc, "ItemID").Text = "") : Assert.True(saved = "", saved)
            Next
            ' Approval is done when DocumentWait reads 0.
            Dim approved = Click(doc, "BtnFatoraDon", done:=Function() Field(doc, "DocumentWait").Text = "0") : Assert.True(approved = "", approved)
        Finally
            ' Closed through Boxes so a question on closing gets the default answer.
            Boxes(AddressOf doc.Close)
        End Try
    End Sub

    ''' <summary>
    ''' Opening stock and an issue permit move the quantities that the item movement and the
    ''' balances show.
    ''' </summary>
    <Fact>
    Public Sub StockDocumentsMoveTheQuantitiesThatTheItemMovementAndBalancesShow()
        Dim main = SignedInMain()
        Licence(Function(tag) True) ' (the opening stock screen asks the licence by its own tag)
        Try
            SaveItem(main, "Granite tile 60x60", "100", "6221000000097")
            SaveItem(main, "Tile adhesive 25kg", "40", "6221000000103")
            ' Opening stock: 50 tiles and 30 bags of adhesive.
            Document(main, "BarFatoraFirst", {"6221000000097", "50"}, {"6221000000103", "30"})
            ' An issue permit of 20 tiles.
            Document(main, "BarFatoraSarf", {"6221000000097", "20"})
            Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
            Try
                Raise(report, "TxtItemBarcode", "Click", "6221000000097", Function() Field(report, "ItemName").Text <> "")
                ' More than two rows means the brought-forward row and both documents are listed;
                ' the tile should read 50 in, balance 50, then 20 out, balance 50 − 20 = 30.
                Click(report, "BtnSearch", done:=Function() Rows(report, Nothing).Length > 2)
                ' Brought forward, the opening stock in, the issue permit out, each with the balance after it.
                Assert.Equal({"رصيد سابق 0 0 0", "مخزون أول المدة 50.000 0.000 50.000", "إذن صرف 0.000 20.000 30.000"}, Rows(report, Nothing, "DocumentTypeName", "KmiaShra", "KmiaPay", "Melsavel"))
            Finally
                report.Close()
            End Try
            Dim balances = Open(Of FrmMakhzonMelsavel)(main, "BarItemMelsavel")
            Try
                ' Waits for the screen's own opening search and the adhesive's row. Each item
                ' should read 30 left: tiles 30 × 100 = 3000, adhesive 30 × 40 = 1200, both in the
                ' main store, the tile's row first as SelectMany takes the items in order.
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

    ''' <summary>
    ''' With the large-unit option, the item movement shows the base quantities divided by the large
    ''' unit's size.
    ''' </summary>
    <Fact>
    Public Sub ItemMovementInTheLargeUnitShowsTheMovementInThatUnitAsItsBalance()
        Dim main = SignedInMain()
        Licence(Function(tag) True)
        Try
            SaveItem(main, "Grout 1kg", "5", "6221000000997")
            ' 24 taken in as opening stock in the base unit.
            Document(main, "BarFatoraFirst", {"6221000000997", "24"})
            ' A box of 12 added to the item's units.
            SalesTests.Scalar("INSERT INTO dbo.TblUnity(ItemID, UnitName, UnitKmia, UnitDefult) SELECT ItemID, N'box', 12, 0 FROM dbo.TblItem WHERE ItemBarcode=@p0", "6221000000997")
            Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
            Try
                Raise(report, "TxtItemBarcode", "Click", "6221000000997", Function() Field(report, "ItemName").Text <> "")
                CType(Field(report, "ChReportWithBigUnity"), DevExpress.XtraEditors.CheckEdit).Checked = True
                ' Two rows expected: 24 ÷ 12 = 2 boxes in, balance 2. The brought-forward row has
                ' an empty ItemHarak, hence the two spaces in its string.
                Click(report, "BtnSearch", done:=Function() Rows(report, Nothing).Length > 1)
                ' 24 in the base unit are 2 boxes: the movement, the quantity in and the balance after it.
                Assert.Equal({"رصيد سابق  0 0 0", "مخزون أول المدة 2.000000 2.000000 0.000000 2.000000"}, Rows(report, Nothing, "DocumentTypeName", "ItemHarak", "KmiaShra", "KmiaPay", "Melsavel"))
            Finally
                report.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Whether the work order's production receipt is approved in the company: the approval goes on in the
    ''' background after the receipt's screen shows it done.</summary>
    Private Shared Function Approved(order As FrmGarmetraAmal) As Boolean
        ' FindReceipt looks up the order's receipt with the company's connection string, the order
        ' id on the screen and the signed-in user; no receipt yet counts as not approved.
        Dim receipt = VelratoProductionReceiptService.FindReceipt(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString, CLng(Field(order, "GarmetraAmalID").Text), CLng(SignedInCompany.Session("User")))
        Return receipt IsNot Nothing AndAlso receipt.IsApproved
    End Function

    ''' <summary>
    ''' Per search box: when Pick last typed the name into it and when it first did. Both are shared
    ''' and keyed by the form instance, so entries stay for the run and each new box starts fresh.
    ''' </summary>
    Private Shared ReadOnly typed As New Dictionary(Of Form, Date), firstTyped As New Dictionary(Of Form, Date)

    ''' <summary>A pick in a search box the screen opens: the row naming the item, else the first row, chosen with Enter.</summary>
    Friend Shared Function Pick(box As Form, item As String) As Boolean
        ' Only item searches and list searches are handled; any other box returns False and gets
        ' the caller's default answer.
        If Not TypeOf box Is FrmSearchItem AndAlso Not TypeOf box Is FrmSearch Then Return False
        Dim list = CType(box.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(box), DevExpress.XtraGrid.Views.Grid.GridView)
        ' In a list search (FrmSearch) the first row is taken whatever it holds; in an item search
        ' the row whose ItemName equals the item; -1 when no row fits yet.
        Dim row = Enumerable.Range(0, list.RowCount).Where(Function(r) TypeOf box Is FrmSearch OrElse Convert.ToString(list.GetRowCellValue(r, "ItemName")) = item).DefaultIfEmpty(-1).First()
        Dim typedAt As Date
        ' The name is typed again when the search field doesn't hold it, when this box was never
        ' typed into, or when the last typing is over 3 seconds old: typed at 0 s with the list
        ' still empty, the ticks up to 3 s only wait and the next one types again.
        If row < 0 AndAlso TypeOf box Is FrmSearchItem AndAlso (Field(box, "ItemName").Text <> item OrElse Not typed.TryGetValue(box, typedAt) OrElse Now > typedAt.AddSeconds(3)) Then
            ' The name typed into the box's search field, then Enter (again after a while: a search typed while the list
            ' still loads, or while the box restores its remembered search, may not be run); given up after a minute.
            If Not typed.ContainsKey(box) Then firstTyped(box) = Now
            ' 60 seconds after the first typing the pick gives up with False, so Boxes answers the
            ' box by default.
            If Now > firstTyped(box).AddSeconds(60) Then Return False
            typed(box) = Now
            Dim search = Field(box, "ItemName")
            search.Text = item
            search.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(search, {New KeyEventArgs(Keys.Enter)})
        End If
        ' No row yet: True leaves the box open for the next tick to try again.
        If row < 0 Then Return True
        list.FocusedRowHandle = row
        ' RaiseKeyDown is non-public on BaseView; Enter on the focused row chooses it as a user's
        ' Enter does.
        GetType(DevExpress.XtraGrid.Views.Base.BaseView).GetMethod("RaiseKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, {New KeyEventArgs(Keys.Enter)})
        Return True
    End Function

    ''' <summary>
    ''' A work order takes its product and store from their search boxes and a cost line, and
    ''' closing it creates a production receipt that, approved, moves the product in.
    ''' </summary>
    <Fact>
    Public Sub WorkOrderTakesItsProductAndStoreFromTheSearchBoxesAndIsCompletedIntoAnApprovedProductionReceipt()
        Dim main = SignedInMain()
        Try
            ' Cost 0, so the receipt's value plays no part.
            SaveItem(main, "Vanity top 120cm", "0", "6221000000110")
            Dim order = Open(Of FrmGarmetraAmal)(main, "BarGarmetraAmal")
            ' Selects the order's own tab; called again wherever the screen has moved to another
            ' page.
            Dim page = Sub() CType(Field(order, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Field(order, "XtraTabPageGarmetraAmal"), DevExpress.XtraTab.XtraTabPage)
            Try
                ' The order typed in: its name, the product picked in its search box, the quantity; saved.
                page()
                Field(order, "GarmetraAmalName").Text = "Vanity tops, hotel 3"
                ' A click on BtnEntajSearchItem opens the product search, which Pick answers; the
                ' wait ends when ItemName fills.
                Raise(order, "BtnEntajSearchItem", "Click", pick:=Function(box) Pick(box, "Vanity top 120cm"), done:=Function() Field(order, "ItemName").Text <> "")
                Assert.Equal("Vanity top 120cm", Field(order, "ItemName").Text)
                Field(order, "FatoraKmia").Text = "4"
                ' Saved with name, product and quantity 4.
                Assert.Equal("", Click(order, "BtnSave"))
                ' Brought back with its product; completing it before the finished goods store is picked is refused with the
                ' screen's message, and the store's search box then gives the store.
                page()
                ' The previous-record button brings back the order just saved; the wait ends when
                ' its id fills.
                Click(order, "BtnPrev", done:=Function() Field(order, "GarmetraAmalID").Text <> "")
                ' Replace drops the three decimal places, so "4.000" compares as "4"; the store
                ' must still be empty.
                Assert.Equal({"Vanity tops, hotel 3", "Vanity top 120cm", "4", ""}, {"GarmetraAmalName", "ItemName", "FatoraKmia", "StoreName"}.Select(Function(f) Field(order, f).Text.Replace(".000", "")))
                ' A cost account picked in its search box (the add button opens it while none is chosen), then added: the
                ' order's cost list shows it.
                CType(Field(order, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Field(order, "XtraTabPageAmalCost"), DevExpress.XtraTab.XtraTabPage)
                ' The order's cost list (GridView2).
                Dim costs = CType(Member(order, "GridView2"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' With no account chosen the add button opens the account search, which
                ' TradeTests.Chosen answers; the wait ends when AmalTreeID fills.
                Dim searched = Click(order, "BtnAddAmalCost", pick:=Function(box) TypeOf box Is FrmSearchTree AndAlso TradeTests.Chosen(CType(box, FrmSearchTree), "الخزينة الرئيسية"), done:=Function() Field(order, "AmalTreeID").Text <> "")
                ' The second press adds the chosen account as the one cost line.
                Dim added = Click(order, "BtnAddAmalCost", done:=Function() costs.RowCount = 1)
                ' On failure both presses' box texts are shown.
                Assert.True(costs.RowCount = 1, searched & " / " & added)
                page()
                ' Closing the order with no finished-goods store: the screen's message.
                Assert.Contains("الرجاء التأكد من إختيار مخزن الإنتاج التام أولا", Click(order, "BtnGarmetraAmalClose"))
                Dim store = Field(order, "StoreName")
                ' Down in the store field opens a list search; Pick with Nothing takes its first
                ' row, which must be the main store.
                Boxes(Sub() store.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(store, {New KeyEventArgs(Keys.Down)}), pick:=Function(box) Pick(box, Nothing), done:=Function() Field(order, "StoreID").Text <> "")
                Assert.Equal("المخزن الرئيسي", store.Text)
                ' The store is saved onto the reopened order (asked first; its creator is the one loaded).
                Assert.DoesNotContain("تغيرت هوية منشئ أمر العمل", Click(order, "BtnSave"))
                ' Completed: confirmed, its draft production receipt opens as a dialog with the product's line and is approved
                ' there; the order is then done and leaves the list of open orders.
                Dim receipt As Form = Nothing, line = ""
                ' After the store is saved (with no message about the order's creator), closing is
                ' confirmed by default and opens the draft receipt as a dialog. The pick takes the
                ' first FrmFatora as the receipt and returns True for it on later ticks, so the
                ' work on it runs once; other boxes get the default answer.
                Dim shown = Click(order, "BtnGarmetraAmalClose", pick:=Function(box)
                                                                          If Not TypeOf box Is FrmFatora OrElse receipt Is box Then Return receipt Is box
                                                                          receipt = box
                                                                          Dim lines = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                          Dim limit = Now.AddSeconds(10)
                                                                          ' Pumps up to 10 seconds for the receipt's lines to
                                                                          ' load.
                                                                          Do : Application.DoEvents() : Loop Until lines.RowCount > 0 OrElse Now > limit
                                                                          ' The first line's trimmed name and its quantity as
                                                                          ' stored, e.g. "Vanity top 120cm 4.000".
                                                                          line = Convert.ToString(lines.GetRowCellValue(0, "ItemName")).Trim() & " " & lines.GetRowCellValue(0, "FatoraKmia")
                                                                          ' Approved on the receipt; the wait also needs
                                                                          ' Approved(order) because the approval finishes in
                                                                          ' the background. The pick claims the receipt so
                                                                          ' this nested Boxes leaves it open.
                                                                          Click(box, "BtnFatoraDon", done:=Function() Field(box, "DocumentWait").Text = "0" AndAlso Approved(order), pick:=Function(b) b Is box)
                                                                          ' (a question on closing is answered: this tick's own timer can't tick again under it)
                                                                          Boxes(AddressOf box.Close)
                                                                          ' True: the receipt was handled and closed above.
                                                                          Return True
                                                                      End Function)
                ' The draft's creation message is among the close's boxes.
                Assert.Contains("تم إنشاء مسودة [ إذن استلام ]", shown)
                Assert.Equal("Vanity top 120cm 4.000", line)
                ' The order now reads as done and has left the list of open orders.
                Assert.Equal("أمر عمل مـنجز", Field(order, "GarmetraAmalState").Text)
                Assert.DoesNotContain("Vanity tops, hotel 3", Rows(order, Nothing, "GarmetraAmalName"))
                ' The item movement shows the receipt's 4 in.
                Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
                ' The movement report for the product, by its barcode.
                Raise(report, "TxtItemBarcode", "Click", "6221000000110", Function() Field(report, "ItemName").Text <> "")
                Click(report, "BtnSearch", done:=Function() Rows(report, Nothing).Length > 1)
                Dim moved = Rows(report, Nothing, "DocumentTypeName", "KmiaShra", "KmiaPay", "Melsavel")
                report.Close()
                ' 4 in from the receipt, balance 0 + 4 = 4.
                Assert.Equal({"رصيد سابق 0 0 0", "إذن استلام 4.000 0.000 4.000"}, moved)
            Finally
                ' Closed through Boxes so a question on closing is answered.
                Boxes(AddressOf order.Close)
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub
    ''' <summary>A template (FrmTarkeba) for 2 of a product made on the item card with its parts (name, cost, barcode,
    ''' quantity), typed in and saved: by default 2 shower trays of 3 bags of cement at 20 and 4 of grit at 45.</summary>
    Private Shared Function Template(main As FrmMain, Optional product As String = "Shower tray 90cm", Optional barcode As String = "6221000000134", Optional parts()() As String = Nothing) As FrmTarkeba
        ' Each part is name, cost, barcode and quantity for the template's 2 products: by default
        ' 3 bags of cement at 20 and 4 of grit at 45.
        parts = If(parts, {({"White cement 5kg", "20", "6221000000141", "3"}), ({"Quartz grit 25kg", "45", "6221000000158", "4"})})
        ' The product is saved with cost 0 and type index 3.
        SaveItem(main, product, "0", barcode, 3)
        For Each part In parts : SaveItem(main, part(0), part(1), part(2)) : Next
        Dim screen = Open(Of FrmTarkeba)(main, "BarTarkeba")
        ' Enter in MontajName opens the item search; Pick picks the product and the wait ends when
        ' MontajID fills.
        Press(screen, "MontajName", Keys.Enter, pick:=Function(box) Pick(box, product), done:=Function() Field(screen, "MontajID").Text <> "")
        ' The template makes 2; the part quantities are for those 2.
        Field(screen, "MontajItemKmia").Text = "2"
        Dim lines = CType(Member(screen, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        For Each line In parts.Select(Function(p) {p(0), p(3)})
            ' add_item_1 opens the item search for the part; the wait ends when the grid's last
            ' row names it, and that last row gets the part's quantity next.
            Click(screen, "add_item_1", pick:=Function(box) Pick(box, line(0)), done:=Function() lines.RowCount > 0 AndAlso Convert.ToString(lines.GetRowCellValue(lines.RowCount - 1, "ItemName")) = line(0))
            lines.SetRowCellValue(lines.RowCount - 1, "EnterKmia", line(1))
        Next
        ' Left open for the caller to close; with the defaults its total cost is 3 × 20 + 4 × 45 =
        ' 240.
        Dim saved = Click(screen, "BtnSave") : Assert.True(saved = "", saved)
        Return screen
    End Function

    ''' <summary>
    ''' A template saves its parts with their costs and loads them back per product when its product
    ''' is picked again.
    ''' </summary>
    <Fact>
    Public Sub ManufacturingTemplateSavesItsComponentsWithTheirCostAndLoadsThemBack()
        Dim main = SignedInMain()
        Dim screen As FrmTarkeba = Nothing
        Try
            screen = Open(Of FrmTarkeba)(main, "BarTarkeba")
            ' A component before the product: the screen's message.
            Assert.Contains("يجب إختيار المنتج أولاً", Click(screen, "add_item_1"))
            ' That screen refused a part before its product; it is closed and Template opens its
            ' own.
            screen.Close()
            screen = Template(main)
            ' Cost: 3 x 20 + 4 x 45 = 240 for 2 trays, 120 a tray.
            Assert.Equal({"240.000", "120.000"}, {Field(screen, "TarkebaTotalCost").Text, Field(screen, "TarkebaPieceCost").Text})
            ' A new screen, the product picked again: the saved components come back, per tray.
            Click(screen, "BtnNew")
            ' A new screen, the product picked again so the saved parts load.
            Press(screen, "MontajName", Keys.Enter, pick:=Function(box) Pick(box, "Shower tray 90cm"), done:=Function() Field(screen, "MontajID").Text <> "")
            Dim lines = CType(Member(screen, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Per line: quantity typed, quantity per piece and line cost: cement 3 for 2 trays is
            ' 3 ÷ 2 = 1.5 a tray at 3 × 20 = 60; grit 4 is 2 a tray at 4 × 45 = 180.
            Assert.Equal({"White cement 5kg 3.0000 1.5 60.000", "Quartz grit 25kg 4.0000 2 180.000"},
                         Enumerable.Range(0, lines.RowCount).Select(Function(r) String.Join(" ", {"ItemName", "EnterKmia", "ItemKmia", "TarkebaItemCost"}.Select(Function(c) Convert.ToString(lines.GetRowCellValue(r, c))))))
            ' The product quantity 2 and total 240 come back too.
            Assert.Equal({"2.0000", "240.000"}, {Field(screen, "MontajItemKmia").Text, Field(screen, "TarkebaTotalCost").Text})
        Finally
            If screen IsNot Nothing Then screen.Close()
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A part line deleted on the grid itself and the template saved again leaves only the other
    ''' line.
    ''' </summary>
    <Fact>
    Public Sub ManufacturingTemplateSavedAfterAComponentLineIsDeletedOnTheGridKeepsTheOtherLine()
        Dim main = SignedInMain()
        Dim screen As FrmTarkeba = Nothing
        Try
            ' Boards 2 at 30 and brackets 4 at 5 for 2 shelves.
            screen = Template(main, "Corner shelf 40cm", "6221000000965", {({"Pine board 1m", "30", "6221000000972", "2"}), ({"Shelf bracket", "5", "6221000000989", "4"})})
            Dim lines = CType(Member(screen, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' A new screen and the product picked again, so the saved lines load.
            Dim reload = Sub()
                             Click(screen, "BtnNew")
                             Press(screen, "MontajName", Keys.Enter, pick:=Function(box) Pick(box, "Corner shelf 40cm"), done:=Function() Field(screen, "MontajID").Text <> "")
                         End Sub
            ' Loaded back, the bracket line deleted on the grid itself (as the grid's own Ctrl+Del does) and saved again: the
            ' board line stays, alone.
            reload()
            ' Row 1 is the bracket line, the second part in order, deleted through the grid view
            ' itself.
            lines.DeleteRow(1)
            ' Saving a loaded template asks first; Boxes answers Yes.
            Assert.Contains("تأكيد تعديل", Click(screen, "BtnSave"))
            reload()
            ' Only the board line comes back.
            Assert.Equal({"Pine board 1m"}, Enumerable.Range(0, lines.RowCount).Select(Function(r) Convert.ToString(lines.GetRowCellValue(r, "ItemName"))))
        Finally
            If screen IsNot Nothing Then screen.Close()
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A typed part quantity changes the cost, which is saved and read back, and the template's
    ''' expense editor keeps a line with its account and note.
    ''' </summary>
    <Fact>
    Public Sub ManufacturingTemplateCostFollowsATypedQuantityAndKeepsAnExpenseLineTypedInItsEditor()
        Dim main = SignedInMain()
        Dim screen As FrmTarkeba = Nothing
        ' The template's expense lines are a perpetual-inventory company's (the settings' stock accounting, as the session
        ' holds it); the company's own setting is put back.
        Dim settings = CType(SignedInCompany.Session("ProgDr"), DataRow), was = settings("TreeJardType")
        ' 1 as the stock accounting setting in the session's settings row; the old value is put
        ' back in Finally.
        settings("TreeJardType") = 1
        Try
            ' The expense lines of a template with no product yet: the screen's message.
            screen = Open(Of FrmTarkeba)(main, "BarTarkeba")
            Dim expenses = Function() CType(Field(screen, "BtnTemplateExpenseLines"), DevExpress.XtraEditors.SimpleButton)
            ' The expense button with no product yet: the screen's message.
            Assert.Contains("اختر المنتج أولاً.", Boxes(AddressOf expenses().PerformClick))
            ' That screen is closed; Template opens its own.
            screen.Close()
            screen = Template(main, "Dining table 160cm", "6221000000710", {({"Oak board 2m", "85", "6221000000727", "6"}), ({"Table leg kit", "40", "6221000000734", "2"})})
            ' The total and per-piece cost fields as text.
            Dim cost = Function() {Field(screen, "TarkebaTotalCost").Text, Field(screen, "TarkebaPieceCost").Text}
            ' 6 x 85 + 2 x 40 = 590 for 2 tables, 295 a table; 8 boards typed instead: 760, 380.
            Assert.Equal({"590.000", "295.000"}, cost())
            ' 6 × 85 + 2 × 40 = 510 + 80 = 590 for 2 tables, 590 ÷ 2 = 295 a table.
            Dim lines = CType(Member(screen, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' 8 boards typed instead: 8 × 85 + 80 = 760, 380 a table.
            lines.SetRowCellValue(0, "EnterKmia", "8")
            Assert.Equal({"760.000", "380.000"}, cost())
            ' Saving the changed template asks first.
            Dim saved = Click(screen, "BtnSave") : Assert.Contains("تأكيد تعديل", saved)
            ' A new screen, the product picked again: its components and cost come back as saved.
            Click(screen, "BtnNew")
            Press(screen, "MontajName", Keys.Enter, pick:=Function(box) Pick(box, "Dining table 160cm"), done:=Function() Field(screen, "MontajID").Text <> "")
            ' Reloaded, the cost is still 760 and 380.
            Assert.Equal({"760.000", "380.000"}, cost())
            ' Its expense lines editor: a line added with an account picked from the account search and a note typed, saved;
            ' opened again, the line is read back.
            Dim account = "", kept As String() = Nothing
            ' Opens the expense editor from its button and gives it to use once. The account
            ' search the editor opens is claimed here so the Boxes inside use answers it; later
            ' ticks claim the editor without calling use again, and done ends the wait after use.
            Dim editor = Function(use As Action(Of Form)) As String
                             Dim used = False
                             Return Boxes(AddressOf expenses().PerformClick, done:=Function() used, pick:=Function(box)
                                 If TypeOf box Is FrmSearchTree Then Return True ' (the editor's own search, picked below)
                                 If Not TypeOf box Is FrmInvoiceExpenseEditor Then Return False
                                 If used Then Return True
                                 used = True
                                 use(box)
                                 Return True
                             End Function)
                         End Function
            Dim said = editor(Sub(box)
                                  ' The editor's expense grid is reached through its _entry
                                  ' member.
                                  Dim view = CType(Member(Member(box, "_entry"), "ExpenseView"), DevExpress.XtraGrid.Views.Grid.GridView)
                                  Dim add = CType(Field(box, "InvoiceExpenseAdd"), DevExpress.XtraEditors.SimpleButton)
                                  ' Add opens the account search, which PickRow answers with
                                  ' account 3221; the editor is claimed so this Boxes leaves it
                                  ' open.
                                  Boxes(AddressOf add.PerformClick, pick:=Function(b) b Is box OrElse PickRow(b, "TreeNum", "3221"))
                                  ' The new line's account name, which must not be empty.
                                  account = Convert.ToString(view.GetFocusedRowCellValue("TreeName"))
                                  view.SetRowCellValue(view.FocusedRowHandle, "Note", "Machine hours")
                                  ' The editor's accept button saves; again the editor is claimed.
                                  Boxes(AddressOf CType(box.AcceptButton, DevExpress.XtraEditors.SimpleButton).PerformClick, pick:=Function(b) b Is box)
                              End Sub)
            Assert.True(said = "" AndAlso account <> "", said & " | " & account)
            ' Opened again, its lines are read back and it is cancelled.
            editor(Sub(box)
                       Dim view = CType(Member(Member(box, "_entry"), "ExpenseView"), DevExpress.XtraGrid.Views.Grid.GridView)
                       kept = Enumerable.Range(0, view.RowCount).Select(Function(r) Convert.ToString(view.GetRowCellValue(r, "TreeName")) & " | " & Convert.ToString(view.GetRowCellValue(r, "Note"))).ToArray()
                       box.DialogResult = DialogResult.Cancel
                       box.Close()
                   End Sub)
            ' One line: the account shown with its number, then the note.
            Assert.Equal({"3221-مصروفات نقل مشتريات | Machine hours"}, kept)
        Finally
            ' The company's setting put back.
            settings("TreeJardType") = was
            If screen IsNot Nothing Then screen.Close()
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A sale of a made product, ticked on the stock movement report, opens the manufacturing
    ''' demand preview with the quantity to make.
    ''' </summary>
    <Fact>
    Public Sub StockMovementSaleOfAProductOpensTheManufacturingDemandPreviewWithTheQuantityToMake()
        Dim main = SignedInMain()
        Licence(Function(tag) True) ' (the sales invoice asks the licence by its own tag)
        ' Manufacturing demand is a manufacturing company's (the settings' system type, trading and manufacturing here, as the
        ' session holds it); the company's own type is put back.
        Dim settings = CType(SignedInCompany.Session("ProgDr"), DataRow), was = settings("SystemType")
        ' 3 as the session's system type for this test; put back in Finally.
        settings("SystemType") = 3
        Try
            ' A bench template, closed at once.
            Template(main, "Garden bench 120cm", "6221000000741", {({"Teak slat 1.2m", "30", "6221000000758", "10"}), ({"Bench bolt set", "12", "6221000000765", "2"})}).Close()
            ' 3 benches sold at 900 and approved.
            SalesTests.Approved(main, "BarFatoraPay", {"6221000000741", "3", "900"})
            Dim stock = Open(Of FrmMakhzonHaraka)(main, "BarMakhzonHaraka")
            Try
                ' Waits for the bench's line in the report.
                Click(stock, "BtnSearch", done:=Function() Rows(stock, "Garden bench 120cm").Length > 0)
                ' The sale's line ticked in the report, its manufacturing demand button opens the preview: the product with the
                ' quantity sold and still to make, in its unit, ready for a draft by its template.
                Dim list = CType(Member(stock, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' SelectRow ticks the bench's line.
                list.SelectRow(Enumerable.Range(0, list.RowCount).First(Function(r) Convert.ToString(list.GetRowCellValue(r, "ItemName")) = "Garden bench 120cm"))
                Dim listed As String() = Nothing, refused = ""
                ' The preview is handled once: its product rows read, a quantity of 5 tried, its
                ' status read, then cancelled; done ends the wait once the rows were read.
                Dim shown = Boxes(AddressOf CType(Field(stock, "BtnManufacturingDemand"), DevExpress.XtraEditors.SimpleButton).PerformClick, done:=Function() listed IsNot Nothing, pick:=Function(box)
                    If Not TypeOf box Is FrmManufacturingDemandPreview Then Return False
                    If listed IsNot Nothing Then Return True
                    Dim products = CType(Member(box, "_productsView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    ' Per row: name, gross quantity, available base quantity, quantity to make and
                    ' status.
                    listed = Enumerable.Range(0, products.RowCount).Select(Function(r) String.Join(" ", {"ItemName", "GrossQuantity", "AvailableBaseQuantity", "Quantity", "Status"}.Select(Function(c) Convert.ToString(products.GetRowCellValue(r, c))))).ToArray()
                    ' More than was sold is refused with the screen's message.
                    products.SetRowCellValue(0, "Quantity", 5D)
                    ' 5 against 3 sold is more than the available base quantity, so the status
                    ' carries the screen's message.
                    refused = CType(Member(box, "_status"), Control).Text
                    box.DialogResult = DialogResult.Cancel
                    box.Close()
                    Return True
                End Function)
                Assert.True(listed IsNot Nothing, shown)
                ' 3 sold, 3 available, 3 to make, ready for a draft.
                Assert.Equal({"Garden bench 120cm 3.000 3.000 3 جاهز للمسودة"}, listed)
                Assert.Contains("كمية الإنتاج يجب أن تكون موجبة ولا تتجاوز الكمية الأساسية المتاحة.", refused)
            Finally
                stock.Close()
            End Try
        Finally
            settings("SystemType") = was
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The price checker shows an unknown barcode's text and a known item's price and name.
    ''' </summary>
    <Fact>
    Public Sub PriceCheckerShowsTheScannedItemsPriceAndSaysWhenABarcodeIsUnknown()
        Dim main = SignedInMain()
        Try
            SaveItem(main, "Grout 2kg", "6", "6221000000165", price:="9.75")
            ' The checker opens as a dialog; an unknown barcode, then the item's, each with Enter.
            Dim shown As New List(Of String)
            ' The checker's ribbon item; the checker opens as a dialog.
            Dim item = CType(GetType(FrmMain).GetProperty("BarBarcodeReader", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
            Boxes(AddressOf item.PerformClick, pick:=Function(box)
                                                          If Not TypeOf box Is FrmBarcodeReader Then Return False
                                                          For Each code In {"6221000009999", "6221000000165"}
                                                              Field(box, "ItemBarcode").Text = code
                                                              ' Enter through Press; the checker is claimed so the
                                                              ' nested Boxes leaves it open.
                                                              Press(box, "ItemBarcode", Keys.Enter, pick:=Function(b) b Is box)
                                                              ' The price field's trimmed text and the name
                                                              ' field's text.
                                                              shown.Add(Field(box, "ItemSar").Text.Trim() & " " & Field(box, "ItemName").Text)
                                                          Next
                                                          box.Close()
                                                          Return True
                                                      End Function)
            ' An unknown barcode leaves the screen's not-found text in the price field beside the
            ' name field's own text; the item shows 9.750 and its name.
            Assert.Equal({"غيـر موجـود!! اسم الصنف", "9.750 Grout 2kg"}, shown)
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A production invoice loads its product's template parts scaled to the quantity and,
    ''' approved, moves the product in and the parts out.
    ''' </summary>
    <Fact>
    Public Sub ProductionInvoiceLoadsItsTemplatesPartsAndApprovedMovesTheProductInAndThePartsOut()
        Dim main = SignedInMain()
        Try
            ' 5 resin and 2 waste kits make 2 basins.
            Template(main, "Basin 60cm", "6221000000172", {({"Cast resin 1kg", "30", "6221000000189", "5"}), ({"Basin waste kit", "12", "6221000000196", "2"})}).Close()
            ' Every tag answered True only now, after the template.
            Licence(Function(tag) True) ' (the opening stock screen asks the licence by its own tag)
            ' Opening stock: 20 resin and 10 kits.
            Document(main, "BarFatoraFirst", {"6221000000189", "20"}, {"6221000000196", "10"})
            Dim doc = Open(Of FrmFatora)(main, "BarFatoraEntaj")
            Try
                ' The product picked in the products page's search box: one piece, and the template's parts for it (5 of resin
                ' and 2 kits make 2 basins).
                Dim ui = Member(doc, "_manufacturingProductsUi")
                Dim products = CType(Member(ui, "ProductsView"), DevExpress.XtraGrid.Views.Grid.GridView)
                Dim parts = CType(Member(doc, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                Dim shown = Function(view As DevExpress.XtraGrid.Views.Grid.GridView, column As String) Enumerable.Range(0, view.RowCount).Select(Function(r) Convert.ToString(view.GetRowCellValue(r, "ItemName")).Trim() & " " & Convert.ToString(view.GetRowCellValue(r, column))).ToArray()
                ' The product added from the products page's search; done needs the two part
                ' lines, the batch snapshot ready and ManufacturingBatchCanInteract True. No box
                ' expected.
                Assert.Equal("", Click(doc, "ManufacturingProductAdd", pick:=Function(box) Pick(box, "Basin 60cm"), done:=Function() parts.RowCount = 2 AndAlso CBool(Member(doc, "ManufacturingBatchSnapshotReady")) AndAlso CBool(GetType(FrmFatora).GetMethod("ManufacturingBatchCanInteract", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(doc, Nothing))))
                Assert.Equal({"Basin 60cm 1.000"}, shown(products, "QuantityText"))
                ' For 1 basin: 5 ÷ 2 = 2.5 resin and 2 ÷ 2 = 1 kit.
                Assert.Equal({"Cast resin 1kg 2.500", "Basin waste kit 1.000"}, shown(parts, "FatoraKmia"))
                ' A quantity of nothing is refused with the screen's message; 4 (confirmed) reloads the parts for 4 basins.
                Dim row = products.GetRow(0)
                ' Sets QuantityText on the grid's row object as typing in the cell would.
                Dim quantity = Sub(typed As String) row.GetType().GetProperty("QuantityText").SetValue(row, typed)
                ' RequestAction("Quantity", row) applies the typed quantity as the products page
                ' does.
                Dim request = ui.GetType().GetMethod("RequestAction", BindingFlags.Instance Or BindingFlags.NonPublic)
                ' 0 is refused; the wait ends when the batch action is no longer busy.
                quantity("0")
                ' (the draft is read again after each change; the screen takes no edit until then)
                Assert.Contains("أدخل كمية أو معادلة صحيحة أكبر من صفر.", Boxes(Sub() request.Invoke(ui, {"Quantity", row}), done:=Function() Not CBool(Member(doc, "_manufacturingBatchActionBusy"))))
                quantity("4")
                Dim asked = ""
                Boxes(Sub() request.Invoke(ui, {"Quantity", row}), done:=Function() Not CBool(Member(doc, "_manufacturingBatchActionBusy")) AndAlso shown(parts, "FatoraKmia").Contains("Cast resin 1kg 10.000"),
                      pick:=Function(box)
                                ' The question to reload the template is answered Yes and its
                                ' caption kept.
                                asked = box.Text : box.DialogResult = DialogResult.Yes : box.Close()
                                Return True
                            End Function)
                Assert.Equal("تأكيد إعادة قالب المنتج", asked)
                Assert.Equal({"Basin 60cm 4.000"}, shown(products, "QuantityText"))
                ' 4 basins: 4 × 2.5 = 10 resin and 4 × 1 = 4 kits.
                Assert.Equal({"Cast resin 1kg 10.000", "Basin waste kit 4.000"}, shown(parts, "FatoraKmia"))
                ' Approved with the screen's approve button.
                Dim approved = Click(doc, "BtnFatoraDon", done:=Function() Field(doc, "DocumentWait").Text = "0") : Assert.True(approved = "", approved)
            Finally
                Boxes(AddressOf doc.Close)
            End Try
            ' The movement report, checked for the basin then the resin.
            Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
            Try
                ' Approved, the item movement shows the 4 basins in and the resin's 10 out of its opening 20.
                Dim moved = Function() Rows(report, Nothing, "DocumentTypeName", "KmiaShra", "KmiaPay", "Melsavel")
                ' Basin: 4 in, balance 4. Resin: 20 in as opening stock, then 10 out, balance 20 −
                ' 10 = 10.
                For Each item In {({"6221000000172", "Basin 60cm", "فاتورة تصنيع 4.000 0.000 4.000"}), ({"6221000000189", "Cast resin 1kg", "مخزون أول المدة 20.000 0.000 20.000", "فاتورة تصنيع 0.000 10.000 10.000"})}
                    ' The wait compares the name, so the previous item's name left on the report
                    ' can't end it early.
                    Raise(report, "TxtItemBarcode", "Click", item(0), Function() Field(report, "ItemName").Text.Trim() = item(1))
                    Dim expected = {"رصيد سابق 0 0 0"}.Concat(item.Skip(2)).ToArray()
                    ' The wait ends when the rows equal the expected ones, the brought-forward row
                    ' first.
                    Click(report, "BtnSearch", done:=Function() moved().SequenceEqual(expected))
                    Assert.Equal(expected, moved())
                Next
            Finally
                report.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' An approved production note saved again with a changed output quantity ends approved with
    ''' that quantity.
    ''' </summary>
    <Fact>
    Public Sub ProductionInvoiceApprovedAndSavedWithAChangedProductQuantityIsReapprovedWithIt()
        Dim main = SignedInMain()
        Try
            ' One part: 5 marble dust for 2 vanity tops.
            Template(main, "Vanity top 100cm", "6221000001501", {({"Marble dust 1kg", "30", "6221000001518", "5"})}).Close()
            Licence(Function(tag) True)
            Document(main, "BarFatoraFirst", {"6221000001518", "20"})
            Dim doc = Open(Of FrmFatora)(main, "BarFatoraEntaj")
            Try
                Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
                Dim ready = Function() CBool(Member(doc, "ManufacturingBatchSnapshotReady")) AndAlso CBool(GetType(FrmFatora).GetMethod("ManufacturingBatchCanInteract", flags).Invoke(doc, Nothing))
                Dim parts = CType(Member(doc, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' The product added; one part line expected.
                Assert.Equal("", Click(doc, "ManufacturingProductAdd", pick:=Function(box) Pick(box, "Vanity top 100cm"), done:=Function() parts.RowCount = 1 AndAlso ready()))
                ' Approved, and ready again before the edit.
                Dim approved = Click(doc, "BtnFatoraDon", done:=Function() Field(doc, "DocumentWait").Text = "0" AndAlso ready()) : Assert.True(approved = "", approved)
                ' The approved note saved again with its product's quantity changed to 3 (confirmed): reapproved with 3.
                Dim outputs = CType(GetType(FrmFatora).GetMethod("GetManufacturingBatchOutputs", flags).Invoke(doc, Nothing), List(Of SilaManufacturingBatchOutput))
                ' The one output's quantity set to 3 in the list passed below.
                outputs.Single().Quantity = 3D
                Dim connection = CType(GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("OBJ").GetValue(Nothing), SilaDataAccess).SQLconn.ConnectionString
                Dim saving As Task(Of VelratoManufacturingBatchDocument) = Nothing
                ' ExecuteApprovedManufacturingEditAsync is invoked with the read version, the
                ' connection string, the document id and type, Nothing, the outputs and False; its
                ' task is kept and done waits for it. The edit confirmation is known by its
                ' caption and answered Yes.
                Dim said = Boxes(Sub() saving = CType(GetType(FrmFatora).GetMethod("ExecuteApprovedManufacturingEditAsync", flags).Invoke(doc, {CInt(Member(doc, "_manufacturingBatchReadVersion")), connection, CLng(Field(doc, "FatoraID").Text), CLng(doc.DocumentType_Sheet), Nothing, outputs, False}), Task(Of VelratoManufacturingBatchDocument)),
                                 done:=Function() saving IsNot Nothing AndAlso saving.IsCompleted,
                                 pick:=Function(box)
                                           If box.Text <> "تعديل مذكرة معتمدة" Then Return False
                                           box.DialogResult = DialogResult.Yes : box.Close()
                                           Return True
                                       End Function)
                Assert.True(saving.Result IsNot Nothing, said)
                ' DocumentWait 0 means approved again; the output holds 3.
                Assert.Equal({0, 3D}, {CDec(saving.Result.DocumentWait), saving.Result.Outputs.Single().Quantity})
            Finally
                Boxes(AddressOf doc.Close)
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' With no account root on the production book, the new-party button opens the supplier card
    ''' under the supplier root.
    ''' </summary>
    <Fact>
    Public Sub ProductionInvoiceWithNoAccountRootOnItsBookAddsItsPartyOnTheSupplierCard()
        Dim main = SignedInMain()
        Licence(Function(tag) True)
        Try
            Dim doc = Open(Of FrmFatora)(main, "BarFatoraEntaj")
            Try
                ' The book names no account root, so the new-party button takes the supplier root, and the card it opens is the
                ' supplier card (cancelled here).
                Assert.Equal(0L, CLng(Member(doc, "Sheet_TreeID_FatoraTree")))
                Dim card = ""
                ' BtnAddTreeName_Click raised directly; the card it opens is read and cancelled.
                Boxes(Sub() GetType(FrmFatora).GetMethod("BtnAddTreeName_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(doc, {Nothing, EventArgs.Empty}), done:=Function() card <> "",
                      pick:=Function(box)
                                If Not TypeOf box Is FrmTree Then Return False
                                ' The card's licence permission and the parent id it was given.
                                card = CType(box, FrmTree).EntryLicensePermission & " " & CType(box, FrmTree).TempParentTreeID
                                box.DialogResult = DialogResult.Cancel : box.Close()
                                Return True
                            End Function)
                ' The supplier item and the document's supplier root id.
                Assert.Equal("BarSupplier " & CLng(Member(doc, "Sheet_TreeID_Supplier")), card)
            Finally
                Boxes(AddressOf doc.Close)
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A receipt permit moves its quantities into the item movement and the stock movement report.
    ''' </summary>
    <Fact>
    Public Sub ReceiptPermitMovesTheQuantityThatTheItemMovementAndTheStockMovementReportShow()
        Dim main = SignedInMain()
        Licence(Function(tag) True)
        Try
            SaveItem(main, "Ceramic tile 30x30", "15", "6221000000202")
            SaveItem(main, "Tile spacers 3mm", "2", "6221000000219")
            ' Receipt permit: 25 tiles and 60 spacers.
            Document(main, "BarFatoraEstelam", {"6221000000202", "25"}, {"6221000000219", "60"})
            Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
            Try
                Raise(report, "TxtItemBarcode", "Click", "6221000000202", Function() Field(report, "ItemName").Text <> "")
                Click(report, "BtnSearch", done:=Function() Rows(report, Nothing).Length > 1)
                ' 25 in, balance 25.
                Assert.Equal({"رصيد سابق 0 0 0", "إذن استلام 25.000 0.000 25.000"}, Rows(report, Nothing, "DocumentTypeName", "KmiaShra", "KmiaPay", "Melsavel"))
            Finally
                report.Close()
            End Try
            ' The stock movement report lists each line of the permit with its quantity in, cost and value.
            Dim stock = Open(Of FrmMakhzonHaraka)(main, "BarMakhzonHaraka")
            Try
                ' No box; waits for the spacers' row. Expected: 25 × 15 = 375 and 60 × 2 = 120.
                Assert.Equal("", Click(stock, "BtnSearch", done:=Function() Rows(stock, "Tile spacers 3mm").Length > 0))
                Assert.Equal({"إذن استلام 25.000 0.000 15.000000 375.000000", "إذن استلام 60.000 0.000 2.000000 120.000000"},
                             {"Ceramic tile 30x30", "Tile spacers 3mm"}.SelectMany(Function(item) Rows(stock, item, "DocumentTypeName", "KmiaShra", "KmiaPay", "ItemCost", "Sum")))
            Finally
                stock.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>A store saved on the item card's stores page.</summary>
    Private Shared Sub SaveStore(main As FrmMain, name As String)
        ' The store is made on the card's item-definitions page.
        Dim card = Open(Of FrmItem)(main, "BarItem")
        Try
            CType(Field(card, "XtraTabControlItem"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(card, "XtraTabPageItemMaster"), DevExpress.XtraTab.XtraTabPage)
            Dim masters = CType(Member(card, "UcItemMasterManagement1"), UcItemMasterManagement)
            ' The store section of the definitions control.
            masters.SelectSection(UcItemMasterSection.Store)
            Field(masters, "TxtStoreName").Text = name
            ' Its stock account (the company keeps one a store): the goods stock account.
            Press(masters, "CboStoreTree", Keys.Enter, pick:=Function(box) PickRow(box, "TreeName", "المخزون السلعي"), done:=Function() Field(masters, "TxtStoreTreeID").Text <> "")
            ' Its account is chosen by Enter on CboStoreTree, answered by PickRow with the goods
            ' stock account; the save's success box must show.
            Assert.Contains("تم حفظ التعريف بنجاح.", Click(masters, "BtnStoreSave"))
        Finally
            Boxes(AddressOf card.Close)
        End Try
    End Sub

    ''' <summary>A pick in a list search (FrmSearch) or an account search (FrmSearchTree) once its rows are read: the row
    ''' whose column shows the text, alone or after its number ("1142 - ..."), chosen as Enter chooses it.</summary>
    Private Shared Function PickRow(box As Form, column As String, text As String) As Boolean
        ' Only list searches and account searches are handled.
        If Not TypeOf box Is FrmSearch AndAlso Not TypeOf box Is FrmSearchTree Then Return False
        Dim list = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        ' The row whose column equals text or ends with " - " and text, e.g. "1142 - X" for X; -1
        ' otherwise.
        Dim found = Function() Enumerable.Range(0, list.RowCount).Where(Function(r) Convert.ToString(list.GetRowCellValue(r, column)) = text OrElse Convert.ToString(list.GetRowCellValue(r, column)).EndsWith(" - " & text)).DefaultIfEmpty(-1).First()
        ' 20 seconds in all; the search field is typed into at most once.
        Dim limit = Now.AddSeconds(20), typed = False
        ' The loop pumps messages inside the tick, so the box's rows can load while the timer's
        ' handler waits here.
        Do
            Application.DoEvents()
            ' limit − 15 s is 5 seconds after the start: an account search with no match by then
            ' gets the text typed into TxtSearch and Enter, once.
            If found() < 0 AndAlso Not typed AndAlso TypeOf box Is FrmSearchTree AndAlso Now > limit.AddSeconds(-15) Then
                ' (an account search may open empty until it is searched)
                Dim search = Field(box, "TxtSearch")
                search.Text = text
                search.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(search, {New KeyEventArgs(Keys.Enter)})
                typed = True
            End If
        Loop Until found() >= 0 OrElse Now > limit
        ' No match after 20 seconds: the box is closed and True stops Boxes from answering it as
        ' well.
        If found() < 0 Then box.Close() : Return True
        list.FocusedRowHandle = found()
        ' GridView1_KeyDown, invoked with Nothing arguments, chooses the focused row.
        box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
        Return True
    End Function

    ''' <summary>
    ''' A stock memo takes both stores from their searches, saves two lines with Enter and,
    ''' approved, moves the tile from the main store to the new one.
    ''' </summary>
    <Fact>
    Public Sub StockMemoTakesBothStoresFromTheirSearchBoxesAndMovesTwoLinesWhenApproved()
        Dim main = SignedInMain()
        Licence(Function(tag) True)
        Try
            SaveItem(main, "Porcelain tile 60x120", "90", "6221000000226")
            SaveItem(main, "Grout float", "7", "6221000000233")
            ' A second store to move into.
            SaveStore(main, "Showroom store")
            ' Opening stock in the main store: 40 tiles and 15 floats.
            Document(main, "BarFatoraFirst", {"6221000000226", "40"}, {"6221000000233", "15"})
            Dim doc = Open(Of FrmFatora)(main, "BarFatoraStore")
            Try
                Dim busy = GetType(FrmFatora).GetProperty("IsItemEntryBusy", BindingFlags.Instance Or BindingFlags.NonPublic)
                Dim idle = Function() Not CBool(busy.GetValue(doc))
                Dim box = Field(doc, "ItemBarcode")
                ' The same barcode entry as in Document.
                Dim enter = Function(barcode As String, found As Boolean)
                                box.Text = barcode
                                Return Boxes(Sub() box.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New KeyEventArgs(Keys.Enter)}), done:=Function() idle() AndAlso (Not found OrElse Field(doc, "ItemID").Text <> ""))
                            End Function
                ' The store to take from and the store to put in, each from its search box.
                Press(doc, "FromStoreName", Keys.Down, pick:=Function(b) PickRow(b, "name", "المخزن الرئيسي"), done:=Function() Field(doc, "FromStoreID").Text <> "")
                ' Both stores picked in their list searches by the name column.
                Press(doc, "ToStoreName", Keys.Down, pick:=Function(b) PickRow(b, "name", "Showroom store"), done:=Function() Field(doc, "ToStoreID").Text <> "")
                Assert.Equal({"المخزن الرئيسي", "Showroom store"}, {Field(doc, "FromStoreName").Text, Field(doc, "ToStoreName").Text})
                ' A barcode no item has is refused with the screen's message.
                Assert.Contains("هذا الصنف غير موجود", enter("6221000009999", False))
                ' Each line saved with Enter on its quantity (the memo hides the panel that holds the line's save button).
                Dim lines = CType(Member(doc, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' Each line saved with Enter on its quantity; the wait ends when idle and one more
                ' row is listed.
                For Each line In {({"6221000000226", "12"}), ({"6221000000233", "5"})}
                    Assert.Equal("", enter(line(0), True))
                    Field(doc, "FatoraKmia").Text = line(1)
                    Dim n = lines.RowCount
                    Press(doc, "FatoraKmia", Keys.Enter, done:=Function() idle() AndAlso lines.RowCount > n)
                Next
                ' 12 tiles and 5 floats.
                Assert.Equal({"Porcelain tile 60x120 12.000", "Grout float 5.000"}, Enumerable.Range(0, lines.RowCount).Select(Function(r) Convert.ToString(lines.GetRowCellValue(r, "ItemName")).Trim() & " " & Convert.ToString(lines.GetRowCellValue(r, "FatoraKmia"))))
                ' Still waiting for approval: DocumentWait 1.
                Assert.Equal("1", Field(doc, "DocumentWait").Text)
                Dim approved = Click(doc, "BtnFatoraDon", done:=Function() Field(doc, "DocumentWait").Text = "0") : Assert.True(approved = "", approved)
            Finally
                Boxes(AddressOf doc.Close)
            End Try
            ' Approved, the transfer shows in the tile's movement: out of the main store and into the showroom store.
            Dim report = Open(Of FrmItemHaraka)(main, "BarItemHaraka")
            Try
                Raise(report, "TxtItemBarcode", "Click", "6221000000226", Function() Field(report, "ItemName").Text <> "")
                Dim moved = Function() Rows(report, Nothing, "DocumentTypeName", "KmiaShra", "KmiaPay", "Melsavel")
                ' Main store: 40 opening, 12 out, balance 40 − 12 = 28. Showroom: 12 in, balance
                ' 12.
                For Each store In {({"المخزن الرئيسي", "مخزون أول المدة 40.000 0.000 40.000", "مذكرة مخزون 0.000 12.000 28.000"}), ({"Showroom store", "مذكرة مخزون 12.000 0.000 12.000"})}
                    ' The report's store picked; the wait ends when its name shows.
                    Press(report, "StoreName", Keys.Down, pick:=Function(b) PickRow(b, "name", store(0)), done:=Function() Field(report, "StoreName").Text = store(0))
                    Dim expected = {"رصيد سابق 0 0 0"}.Concat(store.Skip(1)).ToArray()
                    Click(report, "BtnSearch", done:=Function() moved().SequenceEqual(expected))
                    Assert.Equal(expected, moved())
                Next
            Finally
                report.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A count memo saves two counted lines against their book balances and reads the draft back.
    ''' </summary>
    <Fact>
    Public Sub StockCountMemoSavesTwoCountedItemsAndReadsTheMemoBack()
        Dim main = SignedInMain()
        Licence(Function(tag) True) ' (the opening stock screen asks the licence by its own tag)
        Try
            ' The memo counts the items its store holds: two items with opening stock of 20 and 5.
            SaveItem(main, "Wall tile 25x40", "30", "6221000000240")
            SaveItem(main, "Tile trim 10mm", "4", "6221000000257")
            Document(main, "BarFatoraFirst", {"6221000000240", "20"}, {"6221000000257", "5"})
            Dim memo = Open(Of FrmItemJardMemo)(main, "BarItemJardMemo")
            Try
                ' Saving has ended when no save runs and the save queue is empty.
                Dim saved = Function() Not CBool(Member(memo, "_saveRunning")) AndAlso CType(Member(memo, "_saveQueue"), System.Collections.ICollection).Count = 0
                Dim lines = CType(Member(memo, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' The memo's lines for the two items: book, counted, difference, its value and the line's state.
                Dim counted = Function() Enumerable.Range(0, lines.RowCount).Select(Function(r) String.Join(" ", {"ItemName", "BookUnit", "PhysicalKmia", "DiffUnit", "DiffValue", "CountStatus"}.Select(Function(c) Convert.ToString(lines.GetRowCellValue(r, c))))).Where(Function(r) r.StartsWith("Wall tile 25x40 ") OrElse r.StartsWith("Tile trim 10mm ")).OrderBy(Function(r) r).ToArray()
                ' Types a barcode into Txt_Barcode and raises Enter; returns the boxes' texts.
                Dim scan = Function(code As String)
                               Dim box = Field(memo, "Txt_Barcode")
                               box.Text = code
                               Return Boxes(Sub() box.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New KeyEventArgs(Keys.Enter)}))
                           End Function
                ' A barcode no item has is refused with the screen's message.
                Assert.Contains("لم يتم العثور على صنف بهذا الباركود.", scan("6221000009999"))
                ' Each item scanned, its count typed and the line saved (the first line makes the memo's draft).
                For Each line In {({"6221000000240", "18"}), ({"6221000000257", "7"})}
                    ' Each known barcode scans without a box.
                    Assert.Equal("", scan(line(0)))
                    Field(memo, "PhysicalKmia").Text = line(1)
                    ' The first saved line makes the memo's draft; done waits for the save queue.
                    Assert.Equal("", Click(memo, "BtnSaveLine", done:=saved))
                Next
                ' Trim: book 5, counted 7, difference +2, value 2 × 4 = 8, a surplus. Wall tile:
                ' book 20, counted 18, difference −2, value −2 × 30 = −60, a shortage. counted
                ' sorts by text, so the trim's line comes first.
                Dim expected = {"Tile trim 10mm 5 7.000 2 8.000 زيادة", "Wall tile 25x40 20 18.000 -2 -60.000 عجز"}
                Assert.Equal(expected, counted())
                ' A new memo, then the previous one read back from the book with its counts.
                Click(memo, "BtnNew", done:=Function() Field(memo, "SessionID").Text = "")
                ' New leaves SessionID empty.
                Dim session = CType(Field(memo, "SessionID"), DevExpress.XtraEditors.ButtonEdit)
                ' The previous-record button is found by its Tag "Prev".
                Dim previous = session.Properties.Buttons.Cast(Of DevExpress.XtraEditors.Controls.EditorButton)().First(Function(b) Convert.ToString(b.Tag) = "Prev")
                ' The wait needs a session id, no rows loading and the two lines.
                Boxes(Sub() session.PerformClick(previous), done:=Function() Field(memo, "SessionID").Text <> "" AndAlso Not CBool(Member(memo, "_loadingRows")) AndAlso counted().Length = 2)
                ' The memo read back is still a draft.
                Assert.Equal("مسودة", Field(memo, "SessionStatusName").Text)
                Assert.Equal(expected, counted())
                ' The count value audit opens on its list (its permission is a bit column on the user's security row).
                Dim audit = Click(memo, "BtnValueAudit", pick:=Function(box)
                                                                   ' The value audit opens and is closed.
                                                                   If Not TypeOf box Is FrmItemJardValueAudit Then Return False
                                                                   box.Close()
                                                                   Return True
                                                               End Function)
                ' No box on the way.
                Assert.Equal("", audit)
            Finally
                Boxes(AddressOf memo.Close)
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A memo draft stored as an older one, with SheetID 0, takes another line through
    ''' SilaItemJardMemoService.
    ''' </summary>
    <Fact>
    Public Sub StockCountMemoDraftWhoseBookIsHeldInItsDocumentTypeTakesAnotherLine()
        Dim main = SignedInMain()
        Licence(Function(tag) True) ' (the opening stock screen asks the licence by its own tag)
        Try
            SaveItem(main, "Grout white 5kg", "12", "6221000000731")
            Document(main, "BarFatoraFirst", {"6221000000731", "10"})
            Dim memo = Open(Of FrmItemJardMemo)(main, "BarItemJardMemo")
            Try
                Dim saved = Function() Not CBool(Member(memo, "_saveRunning")) AndAlso CType(Member(memo, "_saveQueue"), System.Collections.ICollection).Count = 0
                Dim box = Field(memo, "Txt_Barcode")
                box.Text = "6221000000731"
                ' Scanned without a box; counted 9 and saved.
                Assert.Equal("", Boxes(Sub() box.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New KeyEventArgs(Keys.Enter)})))
                Field(memo, "PhysicalKmia").Text = "9"
                Assert.Equal("", Click(memo, "BtnSaveLine", done:=saved))
            Finally
                Boxes(AddressOf memo.Close)
            End Try
            ' The draft as an older one is stored: no SheetID, its book in DocumentType; a line saved on it again.
            Dim session = CLng(SalesTests.Scalar("SELECT MAX(JardSessionID) FROM dbo.TblItemJardMemo"))
            ' SheetID set to 0 on the latest memo; the trailing SELECT 1 gives Scalar a value to
            ' return.
            SalesTests.Scalar("UPDATE dbo.TblItemJardMemo SET SheetID=0 WHERE JardSessionID=@p0; SELECT 1", session)
            Dim item = CLng(SalesTests.Scalar("SELECT ItemID FROM dbo.TblItem WHERE ItemBarcode=@p0", "6221000000731"))
            ' The item's default unit.
            Dim unit = CLng(SalesTests.Scalar("SELECT UnitID FROM dbo.TblUnity WHERE ItemID=@p0 AND UnitDefult=1", item))
            ' Quantity 8 at cost 12; nothing is asserted after it, so the test passes when
            ' SaveLine returns without throwing.
            SilaItemJardMemoService.SaveLine(session, item, unit, 8D, "", "Manual", "", "Grout white 5kg", "", "", "", 12D)
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The report route for the manufacturing module opens the work-order movement report, which
    ''' refuses a reversed period and lists the order.
    ''' </summary>
    <Fact>
    Public Sub WorkOrderMovementReportListsTheOrderWithItsStateAndRefusesAReversedPeriod()
        Dim main = SignedInMain()
        Try
            Dim order = Open(Of FrmGarmetraAmal)(main, "BarGarmetraAmal")
            Try
                CType(Field(order, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Field(order, "XtraTabPageGarmetraAmal"), DevExpress.XtraTab.XtraTabPage)
                Field(order, "GarmetraAmalName").Text = "Reception counter, clinic 2"
                Assert.Equal("", Click(order, "BtnSave"))
            Finally
                order.Close()
            End Try
            ' The workspace's report route for the manufacturing module opens the work-order movement report.
            Boxes(Sub() GetType(FrmMain).GetMethod("FrmSearchFatora_ModuleReportRequested", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, {main, "Manufacturing", 0}))
            ' The route, invoked above with "Manufacturing" and 0, must have opened exactly one
            ' such report.
            Dim report = Application.OpenForms.OfType(Of FrmGarmetraAmalHaraka)().Single()
            Try
                Dim from = CType(Member(report, "FromDate"), DevExpress.XtraEditors.DateEdit), until = CType(Member(report, "ToDate"), DevExpress.XtraEditors.DateEdit)
                ' A period from tomorrow to today is refused with the screen's message; from yesterday it lists the order.
                from.EditValue = Now.Date.AddDays(1) : until.EditValue = Now.Date
                ' From tomorrow to today: the screen's message.
                Assert.Contains("تاريخ البداية يجب ألا يتجاوز تاريخ النهاية.", Click(report, "BtnSearch"))
                from.EditValue = Now.Date.AddDays(-1)
                ' From yesterday the order is listed.
                Click(report, "BtnSearch", done:=Function() Rows(report, Nothing, "GarmetraAmalName").Contains("Reception counter, clinic 2"))
                Assert.Contains("Reception counter, clinic 2 أمر عمل معلق أمر عمل صناعي", Rows(report, Nothing, "GarmetraAmalName", "GarmetraAmalStateName", "GarmetraAmalTypeName"))
            Finally
                report.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' An order with no invoice and no costs shows a profit of 0.
    ''' </summary>
    <Fact>
    Public Sub WorkOrderMovementReportShowsAZeroProfitForAnOrderWithNoInvoiceOrCosts()
        Dim main = SignedInMain()
        Try
            Dim order = Open(Of FrmGarmetraAmal)(main, "BarGarmetraAmal")
            Try
                CType(Field(order, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Field(order, "XtraTabPageGarmetraAmal"), DevExpress.XtraTab.XtraTabPage)
                Field(order, "GarmetraAmalName").Text = "Shelf unit, store 4"
                Assert.Equal("", Click(order, "BtnSave"))
            Finally
                order.Close()
            End Try
            Boxes(Sub() GetType(FrmMain).GetMethod("FrmSearchFatora_ModuleReportRequested", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, {main, "Manufacturing", 0}))
            Dim report = Application.OpenForms.OfType(Of FrmGarmetraAmalHaraka)().Single()
            Try
                ' The period from yesterday.
                CType(Member(report, "FromDate"), DevExpress.XtraEditors.DateEdit).EditValue = Now.Date.AddDays(-1)
                Click(report, "BtnSearch", done:=Function() Rows(report, Nothing, "GarmetraAmalName").Contains("Shelf unit, store 4"))
                ' Nothing sold and nothing spent: the profit is 0, not empty.
                Dim profit = Rows(report, Nothing, "GarmetraAmalName", "AlRebah").First(Function(r) r.StartsWith("Shelf unit, store 4 ")).Substring(20)
                ' The name and a space, "Shelf unit, store 4 ", are 20 characters, so
                ' Substring(20) is the profit; Decimal.Parse throws on an empty one and reads
                ' "0.00" as 0.
                Assert.Equal(0D, Decimal.Parse(profit))
            Finally
                report.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The print cell of the item's barcode row opens the label maker filled from the item, whose
    ''' right-clicked print saves and previews the label.
    ''' </summary>
    <Fact>
    Public Sub BarcodeLabelMadeFromTheItemCardPreviewsTheItemsLabelAndIsKeptAmongTheSavedLabels()
        Dim main = SignedInMain()
        Try
            SaveItem(main, "Label tile 30x30", "30", "6221000000301", price:="55")
            ' The label maker's awaits go on on its window thread, as under Application.Run.
            Dim context = Threading.SynchronizationContext.Current
            ' Set before the card opens; put back in Finally.
            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                Click(card, "BtnNew") : Click(card, "BtnNew")
                ' The item by its barcode; its barcodes page lists its barcodes.
                Dim barcodes = CType(Member(card, "GridView3"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' Index of the barcode's row; FirstOrDefault gives 0 when none matches, so it is
                ' used only after the wait below finds the row.
                Dim row = Function() Enumerable.Range(0, barcodes.RowCount).FirstOrDefault(Function(r) Convert.ToString(barcodes.GetRowCellValue(r, "ItemBarcode")) = "6221000000301")
                ' The barcode search answered with the item's barcode; waits until that barcode is
                ' listed.
                Boxes(Sub() Field(card, "TxtItemBarcode").GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Field(card, "TxtItemBarcode"), {EventArgs.Empty}), "6221000000301",
                      done:=Function() Enumerable.Range(0, barcodes.RowCount).Any(Function(r) Convert.ToString(barcodes.GetRowCellValue(r, "ItemBarcode")) = "6221000000301"))
                ' until gives the maker 30 seconds to fill.
                Dim label = "", filled = "", kept As String() = Nothing, until = Now.AddSeconds(30)
                PageOf(card, "BtnBarcodeCreator")
                ' Its print cell opens the label maker as the card's dialog with the item's barcode, name and price; a right click
                ' on the maker's print button saves the label and previews it.
                Dim printCell = CType(Member(card, "colPrintBarcode"), DevExpress.XtraGrid.Columns.GridColumn)
                ' A left click on the row's print cell.
                Dim clicked = New DevExpress.XtraGrid.Views.Grid.RowCellClickEventArgs(New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0), row(), printCell, Nothing, Nothing)
                ' RaiseRowCellClick is non-public; done once the saved labels are read.
                Boxes(Sub() barcodes.GetType().GetMethod("RaiseRowCellClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(barcodes, {clicked}), done:=Function() kept IsNot Nothing, pick:=Function(box)
                    If Not TypeOf box Is FrmBarcodeCreator Then Return False
                    ' A maker not showing the item's barcode yet, or seen again after the work,
                    ' has its fields recorded in filled for the failure message and stays claimed
                    ' for up to 30 seconds; after that False gives it the default answer.
                    If kept IsNot Nothing OrElse Field(box, "Barcode").Text <> "6221000000301" Then
                        filled = "card " & Field(card, "ItemBarcode").Text & " " & Field(card, "ItemName").Text & "; maker " & String.Join(",", {"Barcode", "Titel", "Text1", "Text2"}.Select(Function(f) Field(box, f).Text))
                        Return kept IsNot Nothing OrElse Now < until
                    End If
                    ' Text1 and Text2: the item's name and its price line.
                    filled = Field(box, "Text1").Text & " | " & Field(box, "Text2").Text
                    Dim print = Field(box, "BtnPrint")
                    ' A right mouse-down on the print button saves the label and previews it.
                    Boxes(Sub() print.GetType().GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(print, {New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)}),
                          done:=Function() label <> "",
                          pick:=Function(preview)
                                    ' The maker is claimed; only the FrmReport preview is read.
                                    If preview Is box Then Return True
                                    If Not TypeOf preview Is FrmReport Then Return False
                                    ' The preview's report exported as text, so its content can be
                                    ' searched.
                                    Dim document = CType(CType(Member(preview, "docViewer"), DevExpress.XtraPrinting.Preview.DocumentViewer).DocumentSource, DevExpress.XtraReports.UI.XtraReport)
                                    Using stream As New IO.MemoryStream()
                                        document.ExportToText(stream, New DevExpress.XtraPrinting.TextExportOptions())
                                        label = System.Text.Encoding.UTF8.GetString(stream.ToArray())
                                    End Using
                                    preview.Close()
                                    Return True
                                End Function)
                    ' The saved labels' list, read again as the screen's new button does.
                    Dim list = CType(box.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim labels = Function() Enumerable.Range(0, list.RowCount).Select(Function(r) Convert.ToString(list.GetRowCellValue(r, "Barcode")) & " " & Convert.ToString(list.GetRowCellValue(r, "Text1"))).ToArray()
                    ' The maker's new button reloads the saved list; the wait ends when the label
                    ' is listed.
                    Boxes(AddressOf CType(Field(box, "BtnNew"), Button).PerformClick, pick:=Function(b) b Is box, done:=Function() labels().Contains("6221000000301 Label tile 30x30"))
                    kept = labels()
                    box.Close()
                    Return True
                End Function)
                ' The price line may show 55 with or without trailing zeros.
                Assert.Matches("^Label tile 30x30 \| سعر البيع: 55(\.0+)?$", filled)
                Assert.Contains("6221000000301", label)
                Assert.Contains("Label tile 30x30", label)
                Assert.Contains("6221000000301 Label tile 30x30", kept)
            Finally
                card.Close()
                Threading.SynchronizationContext.SetSynchronizationContext(context)
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The card's smart import refuses a save with no data and saves a two-item file whose items
    ''' the card then finds.
    ''' </summary>
    <Fact>
    Public Sub SmartImportFromTheItemCardSavesTwoItemsFromAFileThatTheCardThenFinds()
        Dim main = SignedInMain()
        Licence(Function(tag) True) ' (the import asks the licence by its own tag)
        ' The import's awaits go on on its window thread, as under Application.Run.
        Dim context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' A file name of its own in the temp folder.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "items-" & Guid.NewGuid().ToString("N") & ".csv")
        ' UTF-8 with a byte order mark and LF line ends: a header and two items.
        IO.File.WriteAllText(file, "Item Name,Barcode,Unit,Cost,Price" & vbLf & "Cabinet hinge 35mm,6221000000410,قطعة,4,7.5" & vbLf & "Drawer handle 128mm,6221000000427,قطعة,9,15" & vbLf, New Text.UTF8Encoding(True))
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                Dim empty = "", saved = "", done = False
                ' The import button on the card's settings page opens the import as the card's dialog; the file is handed to it
                ' as its file chooser does.
                PageOf(card, "BtnExcel")
                ' The import is handled once: done is set first; while it isn't shown yet it stays
                ' claimed.
                Dim shown = Click(card, "BtnExcel", done:=Function() done, pick:=Function(box)
                    If Not TypeOf box Is FrmSmartImport Then Return False
                    If done OrElse Not box.Visible Then Return True
                    done = True
                    Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
                    ' Save before any file: the no-data message.
                    empty = Boxes(AddressOf CType(Field(box, "BtnSave"), Button).PerformClick, pick:=Function(b) b Is box)
                    ' OpenFile is given the path, as its file chooser does.
                    Boxes(Sub() GetType(FrmSmartImport).GetMethod("OpenFile", flags).Invoke(box, {file}), pick:=Function(b) b Is box)
                    ' No backup before the save.
                    CType(Field(box, "ChkBackupBefore"), DevExpress.XtraEditors.CheckEdit).Checked = False
                    Dim progress = Field(box, "LblProgress")
                    ' Checked with «تحقق» first (its buttons are off while the screen revalidates by itself after the file).
                    Dim busy = Function() CBool(Member(box, "_busy"))
                    Dim validated = Function() CBool(Member(Member(box, "_engine"), "IsValidated"))
                    ' Up to three rounds: wait while busy, stop once validated, otherwise press
                    ' validate and wait for it.
                    For n = 1 To 3
                        Boxes(Sub() Return, pick:=Function(b) b Is box, done:=Function() Not busy())
                        If validated() Then Exit For
                        Boxes(AddressOf CType(Field(box, "BtnValidate"), Button).PerformClick, pick:=Function(b) b Is box, done:=Function() Not busy() AndAlso validated())
                    Next
                    ' done needs the screen idle and a progress text that no longer shows the
                    ' in-progress prefix.
                    saved = Boxes(AddressOf CType(Field(box, "BtnSave"), Button).PerformClick, pick:=Function(b) b Is box,
                                  done:=Function() Not busy() AndAlso progress.Text <> "" AndAlso Not progress.Text.StartsWith("جاري"))
                    saved &= " | " & progress.Text
                    Boxes(AddressOf box.Close, pick:=Function(b) b Is box)
                    Return True
                End Function)
                Assert.True(empty.Contains("لا توجد بيانات للحفظ."), shown & " | " & empty)
                ' The save's confirmation names 2 rows.
                Assert.Contains("سيتم حفظ 2 سطر", saved)
                ' The card finds each imported item by its barcode, with its unit and price.
                For Each item In {({"6221000000410", "Cabinet hinge 35mm", "7.5"}), ({"6221000000427", "Drawer handle 128mm", "15"})}
                    ' Each item found again by its barcode.
                    Click(card, "BtnNew") : Click(card, "BtnNew")
                    Boxes(Sub() Field(card, "TxtItemBarcode").GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Field(card, "TxtItemBarcode"), {EventArgs.Empty}), item(0))
                    Assert.Equal(item(1), Field(card, "ItemName").Text)
                    ' The price compared as a decimal: 7.5 and 15.
                    Assert.Equal(CDec(item(2)), CDec(Field(card, "ItemSar").Text))
                    Assert.Equal("قطعة", Field(card, "DefultUnitName").Text)
                Next
            Finally
                card.Close()
            End Try
        Finally
            IO.File.Delete(file)
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Unknown headers open the mapping dialog, which refuses two columns tied to one field and,
    ''' mapped column by column, saves both items.
    ''' </summary>
    <Fact>
    Public Sub SmartImportMappingTiesAFilesOwnHeadersToTheItemFieldsAndTheCardFindsTheItems()
        Dim main = SignedInMain()
        Licence(Function(tag) True) ' (the import asks the licence by its own tag)
        Dim context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' A supplier's list whose headers the import doesn't know: the mapping dialog opens.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "supplier-" & Guid.NewGuid().ToString("N") & ".csv")
        ' Headers Article, EAN, Pack, Buy and Sell.
        IO.File.WriteAllText(file, "Article,EAN,Pack,Buy,Sell" & vbLf & "Tile spacer 3mm,6221000000611,كيس,2,3.5" & vbLf & "Rubber grout float,6221000000628,قطعة,11,18" & vbLf, New Text.UTF8Encoding(True))
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                Dim twice = "", mapped = "", saved = "", done = False
                PageOf(card, "BtnExcel")
                Dim shown = Click(card, "BtnExcel", done:=Function() done, pick:=Function(box)
                    ' The mapping dialog is claimed here and answered inside the Boxes around
                    ' OpenFile.
                    If TypeOf box Is FrmSmartImportMapping Then Return True ' (answered below)
                    If Not TypeOf box Is FrmSmartImport Then Return False
                    If done OrElse Not box.Visible Then Return True
                    done = True
                    Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
                    Dim dialog As Form = Nothing
                    mapped = Boxes(Sub() GetType(FrmSmartImport).GetMethod("OpenFile", flags).Invoke(box, {file}), pick:=Function(b)
                        ' The import and the dialog already handled stay claimed.
                        If b Is box OrElse b Is dialog Then Return True
                        If Not TypeOf b Is FrmSmartImportMapping Then Return False
                        dialog = b
                        ' Two columns tied to the item name: the dialog's message; then each column to its field, and OK.
                        Dim rows = CType(Member(b, "_rows"), DataTable)
                        ' BtnOk_Click invoked directly.
                        Dim ok = Sub() b.GetType().GetMethod("BtnOk_Click", flags).Invoke(b, {Field(b, "BtnOk"), EventArgs.Empty})
                        ' Rows 0 and 1, Article and EAN, both tied to ItemName.
                        rows.Rows(0)("Target") = "ItemName" : rows.Rows(1)("Target") = "ItemName"
                        ' Refused; its message kept in twice.
                        twice = Boxes(ok, pick:=Function(x) x Is b OrElse x Is box)
                        ' The index pairs each column with a field: Article → ItemName, EAN →
                        ' ItemBarcode, Pack → UnitName, Buy → ItemCost, Sell → ItemSar.
                        For Each target In {"ItemName", "ItemBarcode", "UnitName", "ItemCost", "ItemSar"}.Select(Function(t, i) New With {t, i})
                            rows.Rows(target.i)("Target") = target.t
                        Next
                        ' (not remembered: a remembered mapping is applied without the dialog next time)
                        CType(Field(b, "ChkRemember"), DevExpress.XtraEditors.CheckEdit).Checked = False
                        Boxes(ok, pick:=Function(x) x Is b OrElse x Is box)
                        Return True
                    End Function)
                    CType(Field(box, "ChkBackupBefore"), DevExpress.XtraEditors.CheckEdit).Checked = False
                    Dim progress = Field(box, "LblProgress")
                    Dim busy = Function() CBool(Member(box, "_busy"))
                    Dim validated = Function() CBool(Member(Member(box, "_engine"), "IsValidated"))
                    For n = 1 To 3
                        Boxes(Sub() Return, pick:=Function(b) b Is box, done:=Function() Not busy())
                        If validated() Then Exit For
                        Boxes(AddressOf CType(Field(box, "BtnValidate"), Button).PerformClick, pick:=Function(b) b Is box, done:=Function() Not busy() AndAlso validated())
                    Next
                    saved = Boxes(AddressOf CType(Field(box, "BtnSave"), Button).PerformClick, pick:=Function(b) b Is box,
                                  done:=Function() Not busy() AndAlso progress.Text <> "" AndAlso Not progress.Text.StartsWith("جاري"))
                    saved &= " | " & progress.Text
                    Boxes(AddressOf box.Close, pick:=Function(b) b Is box)
                    Return True
                End Function)
                ' The message names both columns tied to the name.
                Assert.True(twice.Contains("لا يمكن ربط عمودين بنفس الحقل: «Article» و «EAN»."), shown & " | " & twice & " | " & mapped)
                Assert.True(saved.Contains("سيتم حفظ 2 سطر"), mapped & " | " & saved)
                ' The card finds each item by its barcode, with its unit, cost and price from the mapped columns.
                For Each item In {({"6221000000611", "Tile spacer 3mm", "كيس", "2", "3.5"}), ({"6221000000628", "Rubber grout float", "قطعة", "11", "18"})}
                    Click(card, "BtnNew") : Click(card, "BtnNew")
                    Boxes(Sub() Field(card, "TxtItemBarcode").GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Field(card, "TxtItemBarcode"), {EventArgs.Empty}), item(0))
                    ' Formatted with 0.##, so 2.000 reads 2 and 3.500 reads 3.5.
                    Assert.Equal({item(1), item(2), item(3), item(4)}, {Field(card, "ItemName").Text, Field(card, "DefultUnitName").Text, CDec(Field(card, "ItemCost").Text).ToString("0.##"), CDec(Field(card, "ItemSar").Text).ToString("0.##")})
                Next
            Finally
                card.Close()
            End Try
        Finally
            IO.File.Delete(file)
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Remapping after two files reloads only the second file's rows and keeps the first file's.
    ''' </summary>
    <Fact>
    Public Sub SmartImportRemappingReloadsOnlyTheLastFilesRowsAndKeepsTheEarlierFiles()
        Dim main = SignedInMain()
        Licence(Function(tag) True) ' (the import asks the licence by its own tag)
        Dim context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' Two files: 2 rows, then 1.
        Dim first = IO.Path.Combine(IO.Path.GetTempPath(), "items-" & Guid.NewGuid().ToString("N") & ".csv"), second = IO.Path.Combine(IO.Path.GetTempPath(), "items-" & Guid.NewGuid().ToString("N") & ".csv")
        IO.File.WriteAllText(first, "Item Name,Barcode,Unit,Cost,Price" & vbLf & "Corner bead 2.5m,6221000000700,قطعة,3,5" & vbLf & "Tile edge trim,6221000000717,قطعة,6,10" & vbLf, New Text.UTF8Encoding(True))
        IO.File.WriteAllText(second, "Item Name,Barcode,Unit,Cost,Price" & vbLf & "Wall plug 8mm,6221000000724,كيس,2,4" & vbLf, New Text.UTF8Encoding(True))
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                Dim before = -1, after = -1, done = False
                PageOf(card, "BtnExcel")
                Dim shown = Click(card, "BtnExcel", done:=Function() done, pick:=Function(box)
                    If TypeOf box Is FrmSmartImportMapping Then Return True ' (answered below)
                    If Not TypeOf box Is FrmSmartImport Then Return False
                    If done OrElse Not box.Visible Then Return True
                    done = True
                    Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
                    Dim busy = Function() CBool(Member(box, "_busy"))
                    ' The total rows the import engine holds.
                    Dim rows = Function() CType(Member(box, "_engine"), SilaImportEngine).Summarize().Total
                    ' Two files opened one after the other: their rows together; then the second one remapped as it stands.
                    For Each file In {first, second}
                        ' Each file opened in turn, with a wait while the screen is busy.
                        Boxes(Sub() GetType(FrmSmartImport).GetMethod("OpenFile", flags).Invoke(box, {file}), pick:=Function(b) b Is box)
                        Boxes(Sub() Return, pick:=Function(b) b Is box, done:=Function() Not busy())
                    Next
                    ' 2 + 1 = 3.
                    before = rows()
                    Boxes(AddressOf CType(Field(box, "BtnMapping"), Button).PerformClick, pick:=Function(b)
                        If b Is box Then Return True
                        If Not TypeOf b Is FrmSmartImportMapping Then Return False
                        ' The mapping dialog accepted as it stands.
                        b.GetType().GetMethod("BtnOk_Click", flags).Invoke(b, {Field(b, "BtnOk"), EventArgs.Empty})
                        Return True
                    End Function)
                    Boxes(Sub() Return, pick:=Function(b) b Is box, done:=Function() Not busy())
                    after = rows()
                    Boxes(AddressOf box.Close, pick:=Function(b) b Is box)
                    Return True
                End Function)
                ' Still 3 after the remap: the second file's 1 row replaced, not added twice, and
                ' the first file's 2 kept.
                Assert.True(before = 3, shown)
                Assert.Equal(3, after)
            Finally
                card.Close()
            End Try
        Finally
            IO.File.Delete(first) : IO.File.Delete(second)
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The card's shortcut manager puts the item on a new page and, opened again, focuses that page
    ''' and button.
    ''' </summary>
    <Fact>
    Public Sub ItemShortcutManagerFromTheItemCardPutsTheItemOnANewPageAndFocusesItWhenOpenedAgain()
        Dim main = SignedInMain()
        Dim context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        ' Saved before the Try, under SignedInMain's licence answer.
        SaveItem(main, "Espresso cup 90ml", "6", "6221000000635", price:="9")
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                Boxes(Sub() Field(card, "TxtItemBarcode").GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Field(card, "TxtItemBarcode"), {EventArgs.Empty}), "6221000000635")
                PageOf(card, "BtnShorCut")
                ' The card's shortcut button opens the manager as its dialog, on the shown item; use is given it once loaded.
                Dim manager = Function(use As Action(Of Form)) As String
                                  ' Opens the manager from the card once, waits for _loadedSet and
                                  ' no selection change, gives it to use and closes it.
                                  Dim used = False
                                  Return Click(card, "BtnShorCut", done:=Function() used, pick:=Function(box)
                                      If Not TypeOf box Is FrmItemShortcutManager Then Return False
                                      If used Then Return True
                                      used = True
                                      Boxes(Sub() Return, done:=Function() Member(box, "_loadedSet") IsNot Nothing AndAlso Not CBool(Member(box, "_selectionChanging")), pick:=Function(b) b Is box)
                                      use(box)
                                      box.Close()
                                      Return True
                                  End Function)
                              End Function
                Dim blank = "", paged = "", added = "", before = False, buttons As String() = Nothing, focused = ""
                Dim shown = manager(Sub(box)
                    Dim status = Field(box, "StatusLabel")
                    Dim busy = Function() CBool(Member(box, "_busy"))
                    Dim pages = CType(Member(box, "_pagesTable"), DataTable)
                    ' No page yet: items can't be added; a blank page name adds no page.
                    before = Field(box, "BtnAddItems").Enabled OrElse pages.Rows.Count > 0
                    ' The new page's name box answered with spaces.
                    Click(box, "BtnNewPage", "  ", pick:=Function(b) b Is box)
                    ' The page count, then the status text.
                    blank = pages.Rows.Count & " " & status.Text
                    ' A page named Coffee bar; the wait ends on the added-page status.
                    Click(box, "BtnNewPage", "Coffee bar", done:=Function() Not busy() AndAlso status.Text = "أُضيفت صفحة جديدة.", pick:=Function(b) b Is box)
                    paged = String.Join(",", pages.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("PageName")))) & " " & status.Text
                    ' The item picked in the item search (it opens again until closed with none).
                    Dim searches As New List(Of Form)
                    ' The item search opens again after each pick until one is closed with none;
                    ' the first picks the cup, later ones are closed.
                    Click(box, "BtnAddItems", done:=Function() Not busy() AndAlso status.Text = "أُضيفت الأصناف إلى الصفحة.", pick:=Function(b)
                        If b Is box Then Return True
                        If Not TypeOf b Is FrmSearchItem Then Return False
                        If Not searches.Contains(b) Then searches.Add(b)
                        If searches(0) Is b Then Return Pick(b, "Espresso cup 90ml")
                        b.Close()
                        Return True
                    End Function)
                    added = status.Text
                End Sub)
                ' Opened again from the card: the item's page and its button are focused.
                manager(Sub(box)
                            Dim view = CType(Field(box, "ButtonsGrid"), DevExpress.XtraGrid.GridControl).MainView
                            Dim rows = CType(Member(box, "_buttonsTable"), DataTable)
                            ' The item names on the page's buttons.
                            buttons = rows.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("ItemName"))).ToArray()
                            ' The focused page and button.
                            focused = CStr(CType(Member(box, "PagesView"), DevExpress.XtraGrid.Views.Grid.GridView).GetFocusedDataRow()("PageName")) & " | " &
                                      CStr(CType(Member(box, "ButtonsView"), DevExpress.XtraGrid.Views.Grid.GridView).GetFocusedDataRow()("ItemName"))
                        End Sub)
                Assert.False(before, shown)
                Assert.StartsWith("0 ", blank)
                Assert.Equal("Coffee bar أُضيفت صفحة جديدة.", paged)
                Assert.Equal("أُضيفت الأصناف إلى الصفحة.", added)
                Assert.Equal({"Espresso cup 90ml"}, buttons)
                Assert.Equal("Coffee bar | Espresso cup 90ml", focused)
            Finally
                card.Close()
            End Try
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Brings the item card's tab page that holds the named field to the front.</summary>
    Private Shared Sub PageOf(card As FrmItem, name As String)
        ' Walks up from the named field to the XtraTabPage holding it and selects that page in its
        ' parent tab control.
        Dim c = Field(card, name)
        While c IsNot Nothing AndAlso Not TypeOf c Is DevExpress.XtraTab.XtraTabPage : c = c.Parent : End While
        CType(c.Parent, DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(c, DevExpress.XtraTab.XtraTabPage)
    End Sub

    ''' <summary>
    ''' Categories made on the card's definitions page refuse a duplicate name, and one picked for a
    ''' new item is read back with it.
    ''' </summary>
    <Fact>
    Public Sub ItemCategoriesMadeOnTheItemCardArePickedForAnItemThatReadsItsCategoryBack()
        Dim main = SignedInMain()
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                ' Two categories on the card's item definitions page; the second name again is refused.
                PageOf(card, "UcItemMasterManagement1")
                Dim master = Field(card, "UcItemMasterManagement1")
                Dim said As New List(Of String)
                ' The third name repeats the second.
                For Each name In {"Wall tiles", "Floor tiles", "Floor tiles"}
                    Click(master, "BtnCategoryNew")
                    Field(master, "TxtCategoryName").Text = name
                    said.Add(Click(master, "BtnCategorySave"))
                Next
                Assert.DoesNotContain("يوجد اسم فئة مماثل", said(0) & said(1))
                Assert.Contains("يوجد اسم فئة مماثل تحت نفس الفئة الأصل.", said(2))
                ' A new item given the first category from the category tree, saved, and found again with it.
                PageOf(card, "ItemName")
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Field(card, "ItemName").Text = "Glazed wall tile 20x30" : Field(card, "DefultUnitName").Text = "متر"
                Field(card, "ItemSar").Text = "18" : Field(card, "ItemBarcode").Text = "6221000000434"
                Dim until = Now.AddSeconds(30)
                ' Down opens the category tree; the node whose CategoryName is Wall tiles is
                ' chosen; until it loads the selector stays claimed for up to 30 seconds.
                Press(card, "ItemCategoryName", Keys.Down, pick:=Function(box)
                    If Not TypeOf box Is FrmItemCategoryTreeSelector Then Return False
                    Dim tree = CType(Member(box, "TreeListCategories"), DevExpress.XtraTreeList.TreeList)
                    Dim node = tree.FindNode(Function(n) TypeOf tree.GetDataRecordByNode(n) Is VelratoItemCategoryLookup AndAlso CType(tree.GetDataRecordByNode(n), VelratoItemCategoryLookup).CategoryName = "Wall tiles")
                    If node Is Nothing Then Return Now < until
                    tree.FocusedNode = node
                    CType(Member(box, "BtnSelect"), Button).PerformClick()
                    Return True
                End Function, done:=Function() Field(card, "ItemCategoryName").Text <> "")
                Assert.Contains("Wall tiles", Field(card, "ItemCategoryName").Text)
                Assert.Equal("", Click(card, "BtnSave"))
                ' A new entry clears the category.
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Assert.Equal("", Field(card, "ItemCategoryName").Text)
                Boxes(Sub() Field(card, "TxtItemBarcode").GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Field(card, "TxtItemBarcode"), {EventArgs.Empty}), "6221000000434")
                Assert.Equal("Glazed wall tile 20x30", Field(card, "ItemName").Text)
                Assert.Contains("Wall tiles", Field(card, "ItemCategoryName").Text)
            Finally
                card.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The series box's plus on a new item starts a new series on the definitions page.
    ''' </summary>
    <Fact>
    Public Sub CodeSeriesPlusOnANewItemStartsANewCodeSeriesOnTheItemDefinitionsPage()
        Dim main = SignedInMain()
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Dim series = Member(card, "ItemCodeSeriesName")
                ' The series box's plus, as its button press reaches the card.
                Dim plus = New DevExpress.XtraEditors.Controls.ButtonPressedEventArgs(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Plus))
                ' ItemCodeSeriesName_ButtonClick invoked with the series box as sender.
                Boxes(Sub() GetType(FrmItem).GetMethod("ItemCodeSeriesName_ButtonClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(card, {series, plus}))
                Dim master = Member(card, "UcItemMasterManagement1")
                ' The series id reads "0" and the category id doesn't.
                Assert.Equal("0", CType(Member(master, "TxtSeriesID"), Control).Text)
                Assert.NotEqual("0", CType(Member(master, "TxtCategoryID"), Control).Text)
            Finally
                card.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A series made from a category's plus gives the category's new item its code and offers the
    ''' next number.
    ''' </summary>
    <Fact>
    Public Sub CodeSeriesMadeForACategoryOnTheItemCardGivesTheNewItemItsCode()
        Dim main = SignedInMain()
        Try
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                ' A category on the item definitions page given a new code series from its series box's plus button: 50 digits
                ' after the prefix are refused by the series card, 4 digits from 7001 are saved and the category keeps it.
                PageOf(card, "UcItemMasterManagement1")
                Dim master = Field(card, "UcItemMasterManagement1")
                Click(master, "BtnCategoryNew")
                Field(master, "TxtCategoryName").Text = "Mosaic tiles"
                ' stage counts the card's steps; preview keeps its preview text; quit ends the
                ' handling after 40 seconds.
                Dim stage = 0, preview = "", quit = Now.AddSeconds(40)
                Dim series = CType(Field(master, "CboCategorySeries"), DevExpress.XtraEditors.ButtonEdit)
                Dim said = Boxes(Sub() series.PerformClick(series.Properties.Buttons.Cast(Of DevExpress.XtraEditors.Controls.EditorButton)().First(Function(b) b.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Plus)), done:=Function() stage = 3, pick:=Function(box)
                    ' After 40 seconds the card gets the default answer.
                    If Not TypeOf box Is FrmItemCodeSeriesCard OrElse Now > quit Then Return False
                    ' While a message is over the card, the card stays claimed and the message
                    ' gets the default answer.
                    If Application.OpenForms.Cast(Of Form)().Any(Function(f) f IsNot box AndAlso f.Modal) Then Return True
                    ' BeginInvoke posts the save so it runs after this tick returns, and the
                    ' message it shows is answered on a later tick.
                    Dim save As MethodInvoker = AddressOf CType(Field(box, "BtnSave"), DevExpress.XtraEditors.SimpleButton).PerformClick
                    Select Case stage
                        ' The 4-character prefix MOS- with 50 digits gives a 54-character preview,
                        ' refused by the card with a message naming its 50-character limit.
                        Case 0
                            Field(box, "TxtSeriesName").Text = "Mosaic tile codes" : Field(box, "TxtSeriesPrefix").Text = "MOS-"
                            CType(Field(box, "SpnSeriesDigitCount"), DevExpress.XtraEditors.SpinEdit).EditValue = 50
                            CType(Field(box, "SpnSeriesNextNumber"), DevExpress.XtraEditors.SpinEdit).EditValue = 7001
                            box.BeginInvoke(save)
                        ' 4 digits from 7001: preview MOS-7001, saved.
                        Case 1
                            CType(Field(box, "SpnSeriesDigitCount"), DevExpress.XtraEditors.SpinEdit).EditValue = 4
                            preview = Field(box, "LblSeriesPreview").Text
                            box.BeginInvoke(save)
                        Case Else
                            Return True
                    End Select
                    stage += 1
                    Return True
                End Function)
                Assert.Contains("معاينة كود الصنف تتجاوز الحد المسموح (50 حرفاً).", said)
                Assert.Equal("كود الصنف التالي: MOS-7001", preview)
                Dim until = Now.AddSeconds(20)
                ' Waits until the category's series box shows the new series.
                While Field(master, "CboCategorySeries").Text = "" AndAlso Now < until : Application.DoEvents() : End While
                Assert.Contains("MOS-7001", Field(master, "CboCategorySeries").Text)
                said = Click(master, "BtnCategorySave")
                Assert.DoesNotContain("يوجد", said)
                ' A new item given that category from the tree takes its code from the series when saved, and the next new
                ' item of the category is offered the following number.
                PageOf(card, "ItemName")
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Field(card, "ItemName").Text = "Glass mosaic sheet" : Field(card, "DefultUnitName").Text = "متر"
                Field(card, "ItemSar").Text = "95" : Field(card, "ItemBarcode").Text = "6221000000458"
                ' Picks Mosaic tiles in the category tree, as in the test above.
                Dim category = Sub()
                                   until = Now.AddSeconds(30)
                                   Press(card, "ItemCategoryName", Keys.Down, pick:=Function(box)
                                       If Not TypeOf box Is FrmItemCategoryTreeSelector Then Return False
                                       Dim tree = CType(Member(box, "TreeListCategories"), DevExpress.XtraTreeList.TreeList)
                                       Dim node = tree.FindNode(Function(n) TypeOf tree.GetDataRecordByNode(n) Is VelratoItemCategoryLookup AndAlso CType(tree.GetDataRecordByNode(n), VelratoItemCategoryLookup).CategoryName = "Mosaic tiles")
                                       If node Is Nothing Then Return Now < until
                                       tree.FocusedNode = node
                                       CType(Member(box, "BtnSelect"), Button).PerformClick()
                                       Return True
                                   End Function, done:=Function() Field(card, "ItemCategoryName").Text <> "")
                               End Sub
                category()
                Assert.Equal("Mosaic tile codes", Field(card, "ItemCodeSeriesName").Text)
                Assert.Equal("", Click(card, "BtnSave"))
                ' The saved item's code: MOS-7001.
                Assert.Equal("MOS-7001", Field(card, "ItemCode").Text)
                Click(card, "BtnNew") : Click(card, "BtnNew")
                category()
                ' The next new item of the category is offered MOS-7002.
                Assert.Equal("تلقائي: Mosaic tile codes (MOS-7002)", CType(Field(card, "ItemCode"), DevExpress.XtraEditors.TextEdit).Properties.NullValuePrompt)
                Click(card, "BtnNew") : Click(card, "BtnNew")
            Finally
                card.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The cost repair preview lists an item whose card cost differs from what its movements give.
    ''' </summary>
    <Fact>
    Public Sub CostRepairPreviewFromTheItemCardListsAnItemWhoseCostWasChangedAfterItsOpeningStock()
        Dim main = SignedInMain()
        Licence(Function(tag) True) ' (the opening stock screen asks the licence by its own tag)
        ' The repair's awaits go on on its window thread, as under Application.Run.
        Dim context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            ' Opening stock of 20 taken in at the item's cost of 100; the cost typed on the card then is 130.
            SaveItem(main, "Porcelain tile 45x45", "100", "6221000000472")
            ' 20 taken in at cost 100.
            Document(main, "BarFatoraFirst", {"6221000000472", "20"})
            Dim card = Open(Of FrmItem)(main, "BarItem")
            Try
                Click(card, "BtnNew") : Click(card, "BtnNew")
                Raise(card, "TxtItemBarcode", "Click", "6221000000472")
                Assert.Equal("Porcelain tile 45x45", Field(card, "ItemName").Text)
                ' Cost 130 typed on the card.
                Field(card, "ItemCost").Text = "130"
                Click(card, "BtnSave")
                ' The cost repair button previews what it would repair: the item at 130 where its movements give 100. The
                ' preview is left without applying anything.
                Dim listed As String() = Nothing, summary = ""
                PageOf(card, "BtnRefreshItemCost")
                Dim shown = Function(box As Form)
                    If Not TypeOf box Is FrmItemCostRepairPreview Then Return False
                    Dim list = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    ' Decimals formatted with 0.###, so 130.000 reads 130.
                    listed = Enumerable.Range(0, list.RowCount).Where(Function(r) Convert.ToString(list.GetRowCellValue(r, "ItemName")) = "Porcelain tile 45x45").Select(Function(r) String.Join(" ", {"CurrentCost", "ExpectedCost", "Difference", "ItemMelsavel", "Status"}.Select(Function(c) If(TypeOf list.GetRowCellValue(r, c) Is Decimal, CDec(list.GetRowCellValue(r, c)).ToString("0.###"), Convert.ToString(list.GetRowCellValue(r, c)))))).ToArray()
                    summary = Field(box, "LblApplicable").Text
                    box.DialogResult = DialogResult.Cancel
                    box.Close()
                    Return True
                End Function
                ' (the preview reads every item of the company, which other tests fill: waited for up to a minute)
                Dim said = Click(card, "BtnRefreshItemCost", done:=Function() listed IsNot Nothing AndAlso Field(card, "BtnRefreshItemCost").Enabled, pick:=shown)
                For wait = 1 To 2
                    If listed Is Nothing Then said &= Boxes(Sub() Return, done:=Function() listed IsNot Nothing AndAlso Field(card, "BtnRefreshItemCost").Enabled, pick:=shown)
                Next
                Assert.True(listed IsNot Nothing, said)
                ' Card 130, movements 100, difference 100 − 130 = −30, balance 20.
                Assert.Equal({"130 100 -30 20 فرق تكلفة"}, listed)
                Assert.StartsWith("القابل للتصحيح: ", summary)
            Finally
                Click(card, "BtnNew") : Click(card, "BtnNew")
                card.Close()
            End Try
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' An item ticked for the online store saves once named and reads as published when found
    ''' again.
    ''' </summary>
    <Fact>
    Public Sub ItemPublishedToTheOnlineStoreFromTheItemCardReadsPublishedWhenFoundAgain()
        SignedInCompany.Ensure()
        Licence(Function(tag) True)
        ' The online store is the Velrato product's: the product set so only inside the test, the store set up as the online
        ' store order test sets it; its switch put back as it was.
        Dim product = GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("SystemTypeName"), was = product.GetValue(Nothing)
        ' SystemTypeName set to the session's VelratoName for the test; put back in Finally.
        product.SetValue(Nothing, SignedInCompany.Session("VelratoName"))
        ' Read only when the settings table exists; no result converts to an empty string, so
        ' false.
        Dim enabled = Convert.ToString(SalesTests.Scalar("IF OBJECT_ID('velrato_store.Settings') IS NOT NULL SELECT CONVERT(int,Enabled) FROM velrato_store.Settings WHERE Id=1")) = "1"
        Dim setup As VelratoStoreRepository = Nothing
        Try
            Using main As New FrmMain()
                ' The store set up; its repository kept for Finally.
                setup = SalesTests.StoreSetUp(main)
                Dim card = Open(Of FrmItem)(main, "BarItem")
                Try
                    ' The card's online store tab: its show-in-store box ticked on a new item whose name was left out, the
                    ' save refused; the name typed, saved.
                    Dim store = CType(Member(card, "storeItem"), SilaStoreItemControl)
                    Assert.True(store IsNot Nothing)
                    Click(card, "BtnNew") : Click(card, "BtnNew")
                    Field(card, "DefultUnitName").Text = "متر" : Field(card, "ItemSar").Text = "64" : Field(card, "ItemBarcode").Text = "6221000000496"
                    PageOf(card, "XtraTabPageStoreOnline")
                    Dim published = CType(Member(store, "published"), DevExpress.XtraEditors.CheckEdit)
                    ' Ticked on an item with no name: the save is refused.
                    published.Checked = True
                    Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(card, "BtnSave"))
                    Field(card, "ItemName").Text = "Marble sill 120cm"
                    Assert.Equal("", Click(card, "BtnSave"))
                    ' Found again by its barcode, the card's store tab shows it in the store.
                    Click(card, "BtnNew") : Click(card, "BtnNew")
                    ' New clears the tick.
                    Assert.False(published.Checked)
                    Raise(card, "TxtItemBarcode", "Click", "6221000000496")
                    ' Found again: ticked, with its stock and price lines.
                    Assert.Equal("Marble sill 120cm", Field(card, "ItemName").Text)
                    ' (no stock taken in yet: the balance unknown, none available; the guest and member prices are the card's)
                    Assert.Equal("True | المتاح 0 متر من رصيد غير معروف | غير متوفر | الضيف 64 | المسجل 64 دينار ليبي | احفظ التعديلات من زر حفظ الصنف.",
                                 published.Checked & " | " & CType(Member(store, "stockInfo"), Control).Text & " | " & CType(Member(store, "priceInfo"), Control).Text)
                Finally
                    Click(card, "BtnNew") : Click(card, "BtnNew")
                    card.Close()
                End Try
            End Using
        Finally
            ' Turned off again only when it was off before.
            If setup IsNot Nothing AndAlso Not enabled Then setup.SetEnabled(False)
            product.SetValue(Nothing, was)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A sales order and a purchase order each refuse a zero quantity, save two lines, approve and
    ''' read back with the same title, lines and total.
    ''' </summary>
    <Fact>
    Public Sub SalesAndPurchaseOrdersTypedOnTheirRibbonItemsAreApprovedAndReadBackWithTheirLines()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                SalesTests.EnsureItems(main)
                ' Per side: ribbon item and the prices of the two items.
                For Each side In {({"BarFatoraGarmetraPayNo", "30", "44"}), ({"BarFatoraGarmetraShraNo", "25", "35"})}
                    Dim order = SalesTests.Open(Of FrmFatora)(main, side(0)), title = ""
                    Try
                        ' A quantity of 0 is refused with the screen's message; two lines typed after it save.
                        Dim said = SalesTests.Lines(order, {"6221000000066", "0", side(1)}, {"6221000000066", "5", side(1)}, {"6221000000073", "2", side(2)})
                        ' The zero line refused; the next two save.
                        Assert.Contains("الـرجـاء إدخـال الوحـدة والكميـة", said(0))
                        Assert.Equal({"", ""}, said.Skip(1))
                        title = Field(order, "LblTitel").Text
                        Assert.Equal("", SalesTests.Click(order, "BtnFatoraDon", Function() Field(order, "DocumentWait").Text = "0"))
                    Finally
                        ' Closing answered No.
                        SalesTests.Boxes(AddressOf order.Close, answer:=DialogResult.No)
                    End Try
                    ' A new screen of the same item shows it again with the previous-record button: its title, lines and total.
                    order = SalesTests.Open(Of FrmFatora)(main, side(0))
                    Try
                        Dim grid = CType(Member(order, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                        Dim prev = Field(order, "BtnPrev")
                        ' The previous-record button; waits for the two lines.
                        SalesTests.Boxes(Sub() prev.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(prev, {EventArgs.Empty}), Function() grid.RowCount = 2)
                        Assert.Equal(title, Field(order, "LblTitel").Text)
                        Assert.Equal({"Rice bag 5kg 5 " & side(1), "Olive oil 1L 2 " & side(2)},
                                     Enumerable.Range(0, grid.RowCount).Select(Function(r) CStr(grid.GetRowCellValue(r, "ItemName")).Trim() & " " & String.Join(" ", {"FatoraKmia", "CurrSar"}.Select(Function(c) CDec(grid.GetRowCellValue(r, c)).ToString("0.##")))))
                        ' Sales 5 × 30 + 2 × 44 = 150 + 88 = 238; purchases 5 × 25 + 2 × 35 = 125
                        ' + 70 = 195.
                        Assert.Equal(5 * CDec(side(1)) + 2 * CDec(side(2)), CDec(Field(order, "CurrFatoraTotal").Text))
                    Finally
                        SalesTests.Boxes(AddressOf order.Close, answer:=DialogResult.No)
                    End Try
                Next
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub
End Class

' The production queue on the order company's fixture (SalesTests.vb holds the class's other tests and its helpers).
Partial Public Class SalesOrderTests

    ''' <summary>
    ''' A confirmed order's made product is listed in the production queue, and producing 1 of 4
    ''' leaves 3.
    ''' </summary>
    <Fact>
    Public Sub ProductionQueueListsAConfirmedOrdersProductAndRecordsPartOfIt()
        Industrial(
            Sub(main, saved)
                ' A made product on a confirmed sales order of 4.
                StoresTests.SaveItem(main, "Pine shelf 80cm", "0", "6221000000642", 3)
                Dim number As String
                Try
                    number = Field(ConfirmedOrder(main, {"6221000000642", "4", "70"})(1), "DocumentNo").Text
                Finally
                    ' Every FrmFatora left open is closed, answering No.
                    For Each f In Application.OpenForms.OfType(Of FrmFatora)().ToList()
                        SalesTests.Boxes(AddressOf f.Close, answer:=DialogResult.No)
                    Next
                End Try
                ' The production queue (بانتظار التصنيع) lists the order's line, none of it made yet.
                Dim queue = SalesTests.Open(Of FrmOrderQueue)(main, "BarOrderQueueProduce")
                Try
                    Dim view = CType(Member(queue, "QueueView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    ' Index of the queue row with the order's number, or -1.
                    Dim line = Function() Enumerable.Range(0, view.RowCount).Where(Function(r) Convert.ToString(view.GetRowCellValue(r, "DocumentNo")) = number).DefaultIfEmpty(-1).First()
                    ' Name, ordered and remaining; decimals formatted with 0.##, so 4.000 reads 4.
                    Dim shown = Function() String.Join(" ", {"ItemName", "OrderedQty", "RemainingQty"}.Select(Function(c) If(TypeOf view.GetRowCellValue(line(), c) Is Decimal, CDec(view.GetRowCellValue(line(), c)).ToString("0.##"), Convert.ToString(view.GetRowCellValue(line(), c)))))
                    SalesTests.Boxes(Sub() Return, Function() line() >= 0)
                    Assert.True(line() >= 0, saved & " | " & Field(queue, "StatusLabel").Text)
                    Assert.Equal("Pine shelf 80cm 4 4", shown())
                    ' Its production recorded from the queue: none entered is refused with the dialog's message; 1 made as a
                    ' production receipt (not opened).
                    view.FocusedRowHandle = line()
                    Dim produce As Form = Nothing, refused = "", produced = ""
                    ' The produce dialog is handled once; done waits for it to be disposed.
                    Dim said = SalesTests.Boxes(AddressOf CType(Field(queue, "BtnProduce"), IButtonControl).PerformClick, Function() produce IsNot Nothing AndAlso produce.IsDisposed, pick:=
                        Function(box)
                            If produce IsNot Nothing OrElse Not TypeOf box Is FrmOrderProduce Then Return produce IsNot Nothing
                            produce = box
                            Dim lines = CType(Member(box, "ProduceView"), DevExpress.XtraGrid.Views.Grid.GridView)
                            ' Waits for its lines and an enabled create button.
                            SalesTests.Boxes(Sub() Return, Function() lines.RowCount > 0 AndAlso CType(Field(box, "BtnCreate"), Control).Enabled)
                            Dim create = Sub() box.GetType().GetMethod("BtnCreate_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Field(box, "BtnCreate"), EventArgs.Empty})
                            ' A quantity of 0 is refused with the dialog's message.
                            lines.SetRowCellValue(0, "ThisQty", 0D)
                            refused = SalesTests.Boxes(create, pick:=Function(b) b Is box)
                            lines.SetRowCellValue(0, "ThisQty", 1D)
                            Dim asked = False
                            ' 1 made; any other box marks asked and is answered No; the dialog
                            ' itself stays claimed.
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
                    ' The queue, reloaded after the dialog, shows 3 still to make.
                    SalesTests.Boxes(Sub() Return, Function() line() >= 0 AndAlso shown() = "Pine shelf 80cm 4 3")
                    ' Reloaded: 4 − 1 = 3 still to make.
                    Assert.Equal("Pine shelf 80cm 4 3", shown())
                Finally
                    queue.Close()
                End Try
            End Sub)
    End Sub
End Class
