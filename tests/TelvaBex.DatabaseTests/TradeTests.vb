Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The trade screens (marble workshop, cement booking and transport, rooms) as a user runs them: signed in on a company
' made from the template (SignedInCompany), each screen opened from FrmMain's ribbon item, on the SQL Server stand-in.
' The licence check (which refuses here) stays in the program; the tests begin behind it (SalesTests.Licence).
Public Class TradeTests

    Private Shared Function Open(Of T As Form)(main As FrmMain, bar As String) As T
        Return SalesTests.Open(Of T)(main, bar)
    End Function

    Private Shared Function Click(form As Control, button As String, Optional done As Func(Of Boolean) = Nothing) As String
        Return SalesTests.Click(form, button, done)
    End Function

    ''' <summary>The values of a column of a grid view of the form, one a row.</summary>
    Private Shared Function Column(form As Form, view As String, name As String) As String()
        Dim list = CType(Member(form, view), DevExpress.XtraGrid.Views.Grid.GridView)
        Return Enumerable.Range(0, list.RowCount).Select(Function(r) Convert.ToString(list.GetRowCellValue(r, name))).ToArray()
    End Function

    <Fact>
    Public Sub DriverCardSavesTwoDriversAndListsThemNumbered()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim card = Open(Of FrmWelvezoDriver)(main, "BarWelvezoDriver")
                Try
                    ' A driver without a name is refused with the card's message.
                    Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(card, "BtnSave"))
                    For Each driver In {({"Driver Saleh", "4411"}), ({"Driver Omar", "5522"})}
                        Field(card, "WelvezoDriverName").Text = driver(0) : Field(card, "DriverCarNo").Text = driver(1)
                        Dim said = Click(card, "BtnSave")
                        Assert.True(said = "", said)
                    Next
                    ' The card's list shows both drivers, each with its number and car.
                    Dim names = Column(card, "GridView1", "WelvezoDriverName")
                    Assert.Subset(names.ToHashSet(), New HashSet(Of String) From {"Driver Saleh", "Driver Omar"})
                    Dim numbers = Column(card, "GridView1", "WelvezoDriverNo")
                    Assert.NotEqual("", numbers(Array.IndexOf(names, "Driver Omar")))
                    Assert.Equal("5522", Column(card, "GridView1", "DriverCarNo")(Array.IndexOf(names, "Driver Omar")))
                Finally
                    card.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub RoomsCardSavesTwoRoomsWithFloorCapacityAndPriceAndListsThem()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim card = Open(Of FrmRoom)(main, "BarRoom")
                Try
                    ' A room without its capacity is refused with the card's message.
                    Field(card, "ItemName").Text = "Room 101"
                    Assert.Contains("الرجـاء التأكد من إدخال سـعـة الغرفــة", Click(card, "BtnSave"))
                    For Each room In {({"Room 101", "First", "2", "150"}), ({"Room 102", "First", "3", "210"})}
                        Field(card, "ItemName").Text = room(0) : Field(card, "RoomFloor").Text = room(1)
                        CType(Field(card, "RoomCount"), DevExpress.XtraEditors.SpinEdit).Value = CDec(room(2))
                        Field(card, "ItemSar").Text = room(3)
                        Dim said = Click(card, "BtnSave")
                        Assert.True(said = "", said)
                    Next
                    ' The rooms list (filled as the card is cleared after the save) shows both with floor, capacity and price.
                    Dim listed = Function() Enumerable.Range(0, Column(card, "GridView1", "ItemName").Length).Select(Function(r) String.Join(" ", {"ItemName", "RoomFloor", "RoomCount", "ItemSar"}.Select(Function(c) Plain(Column(card, "GridView1", c)(r))))).ToArray()
                    SalesTests.Boxes(Sub()
                                        End Sub, Function() listed().Count(Function(l) l.StartsWith("Room 10")) = 2)
                    Assert.Subset(listed().ToHashSet(), New HashSet(Of String) From {"Room 101 First 2 150", "Room 102 First 3 210"})
                Finally
                    card.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DailyRoomBookingsListTheSavedRoomsForTheMonthDayByDay()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim card = Open(Of FrmRoom)(main, "BarRoom")
                Try
                    For Each room In {({"Suite 301", "Third", "4", "300"}), ({"Suite 302", "Third", "2", "180"})}
                        Field(card, "ItemName").Text = room(0) : Field(card, "RoomFloor").Text = room(1)
                        CType(Field(card, "RoomCount"), DevExpress.XtraEditors.SpinEdit).Value = CDec(room(2))
                        Field(card, "ItemSar").Text = room(3)
                        Dim said = Click(card, "BtnSave")
                        Assert.True(said = "", said)
                    Next
                Finally
                    card.Close()
                End Try
                ' The month's bookings (a PIVOT of each room's days): a row a room, a column a day of the month.
                Dim report = Open(Of FrmRoomHajeHaraka)(main, "BarRoomHaraka")
                Try
                    Dim names = Column(report, "GridView1", "ItemName")
                    Dim row = Array.IndexOf(names, "Suite 302")
                    Assert.True(row >= 0 AndAlso names.Contains("Suite 301"), String.Join(",", names))
                    Assert.Equal("Third 2", Column(report, "GridView1", "RoomFloor")(row) & " " & Plain(Column(report, "GridView1", "RoomCount")(row)))
                    Dim grid = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Assert.Equal(Date.DaysInMonth(Today.Year, Today.Month), grid.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Count(Function(c) c.FieldName.StartsWith("colDay")))
                    Assert.Equal("", Column(report, "GridView1", "colDay" & Today.Day)(row))
                Finally
                    report.Close()
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub HotelInvoiceBookingARoomWithAServiceShowsOnTheDailyRoomBookings()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Dim data = CType(SignedInCompany.Session("OBJ"), SilaDataAccess), book = "Hotel book " & Now.Ticks Mod 100000
        Try
            Using main As New FrmMain()
                SalesTests.EnsureItems(main)
                Dim guest = "Guest Amal " & Now.Ticks Mod 100000, room = "Lodge " & Now.Ticks Mod 100000
                Dim card = SalesTests.AccountCard(main)
                Try
                    Field(card, "TreeName").Text = guest
                    Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
                Finally
                    card.Close()
                End Try
                Dim rooms = Open(Of FrmRoom)(main, "BarRoom")
                Try
                    Field(rooms, "ItemName").Text = room : Field(rooms, "RoomFloor").Text = "Fifth"
                    CType(Field(rooms, "RoomCount"), DevExpress.XtraEditors.SpinEdit).Value = 2D
                    Field(rooms, "ItemSar").Text = "120"
                    Dim said = Click(rooms, "BtnSave")
                    Assert.True(said = "", said)
                Finally
                    rooms.Close()
                End Try
                ' A sales book of its own with the hotel switch on (the books screen).
                Dim books = Open(Of FrmSheet)(main, "BarSheet")
                Try
                    ' The type as its picker sets it, its pages shown as the screen shows them for it (the picker itself opens
                    ' the type's first book, which a save would change).
                    Field(books, "DocumentType").Text = "1"
                    Field(books, "DocumentTypeName").Text = data.GetValue("SELECT DocumentTypeName FROM TblDocumentType WHERE DocumentType=1", "DocumentTypeName")
                    books.ApplyDocumentTypePages()
                    Field(books, "SheetName").Text = book
                    CType(Field(books, "Fatora_Hotel"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
                    Click(books, "BtnSave")
                Finally
                    books.Close()
                End Try
                ' The sales invoice asks for its book; the hotel book is picked.
                Dim item = CType(Member(main, "BarFatoraPay"), DevExpress.XtraBars.BarItem)
                Dim opened = SalesTests.Boxes(AddressOf item.PerformClick, Function() Application.OpenForms.OfType(Of FrmFatora)().Any(), pick:=Function(box) TypeOf box Is FrmSearch AndAlso Listed(box, "name", book, "GridView1_KeyDown"))
                Dim invoice = Application.OpenForms.OfType(Of FrmFatora)().FirstOrDefault(), booked = ""
                Assert.True(invoice IsNot Nothing, opened)
                Try
                    Dim busy = GetType(FrmFatora).GetProperty("IsItemEntryBusy", BindingFlags.Instance Or BindingFlags.NonPublic)
                    Dim idle = Function() Not CBool(busy.GetValue(invoice))
                    SalesTests.Boxes(Sub() Return, Function() idle() AndAlso Field(invoice, "StoreID").Text <> "")
                    ' On the invoice's booking page (the hotel group) the room is picked in the rooms screen (as a picker), then the guest in the account search.
                    CType(Member(invoice, "XtraTabControl1"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(invoice, "XtraTabPageFatoraDetails2"), DevExpress.XtraTab.XtraTabPage)
                    Assert.True(Field(invoice, "GroupHotel").Visible)
                    Dim picked = SalesTests.Boxes(AddressOf CType(Field(invoice, "BtnRoomName"), Button).PerformClick, Function() Field(invoice, "RoomID").Text <> "",
                        pick:=Function(box) (TypeOf box Is FrmRoom AndAlso Listed(box, "ItemName", room, "GridView1_KeyDown")) OrElse (TypeOf box Is FrmSearchTree AndAlso Chosen(CType(box, FrmSearchTree), guest)))
                    If Val(Field(invoice, "TreeID").Text) = 0 Then picked &= Pick(invoice, "TreeName", guest)
                    Assert.True(Field(invoice, "RoomName").Text = room AndAlso Val(Field(invoice, "TreeID").Text) <> 0, picked & " / " & Field(invoice, "RoomName").Text)
                    ' Two nights from today: the room by its number (as approval adds it itself) and a minibar service.
                    Dim arrive = CType(Field(invoice, "CheckInDate"), DevExpress.XtraEditors.DateEdit), leave = CType(Field(invoice, "CheckOutDate"), DevExpress.XtraEditors.DateEdit)
                    arrive.EditValue = Date.Today : leave.EditValue = Date.Today.AddDays(2)
                    Assert.Equal("2", Field(invoice, "HajezDay").Text)
                    Dim lines = SalesTests.Lines(invoice, {Field(invoice, "RoomID").Text, "2", "120"}, {"6221000000073", "1", "45"})
                    Assert.DoesNotContain("تعذر", String.Join(" ", lines))
                    ' Leaving the same day it arrives: the screen's own message.
                    leave.EditValue = Date.Today
                    Dim answered = False, approve = CType(Field(invoice, "BtnFatoraDon"), Button)
                    Dim refused = SalesTests.Boxes(AddressOf approve.PerformClick, Function() answered,
                        pick:=Function(box)
                                  answered = True
                                  Return False
                              End Function)
                    Assert.True(refused.Contains("تاريخ الخروج أصغر من أو يساوي تاريخ الدخول"), refused)
                    leave.EditValue = Date.Today.AddDays(2)
                    Dim shown = Click(invoice, "BtnFatoraDon", Function() Field(invoice, "DocumentWait").Text = "0" AndAlso Val(Field(invoice, "QaidID").Text) <> 0)
                    Assert.True(Field(invoice, "DocumentWait").Text = "0", shown & " | " & String.Join(" | ", lines))
                    Assert.Equal(285D, CDec(Field(invoice, "CurrFatoraTotal").Text))
                    Assert.Equal(Field(invoice, "FatoraID").Text, Field(invoice, "HajezID").Text)
                    Assert.Equal("محـجـوزة", Field(invoice, "RoomStatus").Text)
                    booked = Field(invoice, "FatoraID").Text
                Finally
                    SalesTests.Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
                ' The rooms screen, with a second room saved: the booked room's status cell double-clicked opens its invoice,
                ' the free room's opens none.
                rooms = Open(Of FrmRoom)(main, "BarRoom")
                Try
                    Field(rooms, "ItemName").Text = room & " b" : Field(rooms, "RoomFloor").Text = "Fifth"
                    CType(Field(rooms, "RoomCount"), DevExpress.XtraEditors.SpinEdit).Value = 2D
                    Field(rooms, "ItemSar").Text = "120"
                    Dim grid = CType(Member(rooms, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Click(rooms, "BtnSave", Function() grid.LocateByValue("ItemName", room & " b") >= 0)
                    Dim statusOf = Function(name As String)
                                       grid.FocusedRowHandle = grid.LocateByValue("ItemName", name) : grid.MakeRowVisible(grid.FocusedRowHandle)
                                       Dim cell = CType(grid.GetViewInfo(), DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo).GetGridCellInfo(grid.FocusedRowHandle, CType(Member(rooms, "colStatus"), DevExpress.XtraGrid.Columns.GridColumn)).Bounds
                                       Dim shown = ""
                                       Dim said = SalesTests.Boxes(Sub() rooms.GetType().GetMethod("GridView1_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(rooms, {grid, New DevExpress.Utils.DXMouseEventArgs(MouseButtons.Left, 2, cell.X + 2, cell.Y + 2, 0)}),
                                           pick:=Function(box)
                                                     If Not TypeOf box Is FrmFatora OrElse shown <> "" Then Return False
                                                     shown = CStr(CType(box, FrmFatora).SelectedFatoraID)
                                                     Return False
                                                 End Function)
                                       Return shown & said
                                   End Function
                    Assert.StartsWith(booked, statusOf(room))
                    Assert.Equal("", statusOf(room & " b"))
                Finally
                    rooms.Close()
                End Try
                ' The daily bookings: the room's row shows the guest arriving today.
                Dim report = Open(Of FrmRoomHajeHaraka)(main, "BarRoomHaraka")
                Try
                    Dim row = Array.IndexOf(Column(report, "GridView1", "ItemName"), room)
                    Assert.True(row >= 0, room)
                    Dim shownToday = Column(report, "GridView1", "colDay" & Date.Today.Day)(row)
                    Assert.True(shownToday.StartsWith("دخـول: ") AndAlso shownToday.EndsWith(guest), shownToday)
                Finally
                    report.Close()
                End Try
            End Using
        Finally
            ' The book is taken off again, so the other invoices open on the company's own books.
            AdminTests.TakenOff(data.SQLconn.ConnectionString, book)
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>In a picker: the row whose column shows text focused and taken as Enter takes it (True while the picker is to stay open).</summary>
    Friend Shared Function Listed(box As Form, column As String, text As String, take As String) As Boolean
        Dim list = CType(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        Dim row = Enumerable.Range(0, list.RowCount).Where(Function(r) Convert.ToString(list.GetRowCellValue(r, column)).Trim() = text).DefaultIfEmpty(-1).First()
        If row < 0 Then Return True
        list.FocusedRowHandle = row
        box.GetType().GetMethod(take, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
        Return True
    End Function

    ''' <summary>A listed value as the test compares it: numbers without trailing zeros.</summary>
    Friend Shared Function Plain(value As String) As String
        Dim number As Decimal
        Return If(Decimal.TryParse(value, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, number), number.ToString("0.##", Globalization.CultureInfo.InvariantCulture), value)
    End Function

    ''' <summary>In the account search: the row of the account picked as Enter picks it (True while the search is to stay open).</summary>
    Friend Shared Function Chosen(search As FrmSearchTree, account As String) As Boolean
        Dim list = CType(Member(search, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        Dim row = Enumerable.Range(0, list.RowCount).Where(Function(r) Convert.ToString(list.GetRowCellValue(r, "TreeName")).EndsWith(account)).DefaultIfEmpty(-1).First()
        Dim typed = search.Controls.Find("TxtSearch", True).Single()
        If row < 0 AndAlso typed.Text <> account Then
            ' The search lists what is typed in its box (Enter).
            typed.Text = account
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(typed, {New KeyEventArgs(Keys.Enter)})
        End If
        If row < 0 Then Return True
        list.FocusedRowHandle = row
        search.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(search, {Nothing, Nothing})
        Return True
    End Function

    ''' <summary>An editor's button pressed (its ButtonClick), picking the row showing pick in the search it opens.</summary>
    Private Shared Function Pick(form As Control, editor As String, shown As String) As String
        Dim c = CType(Field(form, editor), DevExpress.XtraEditors.ButtonEdit), limit = Now.AddSeconds(30)
        Return SalesTests.Boxes(Sub() c.PerformClick(New DevExpress.XtraEditors.Controls.EditorButton()), pick:=Function(box) TypeOf box Is FrmSearchTree AndAlso Chosen(CType(box, FrmSearchTree), shown) AndAlso Now < limit)
    End Function

    <Fact>
    Public Sub CementBookingReceiptSavesIntoTheCashBoxAndReadsBackByItsNumber()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim receipt = Open(Of FrmEsalHajez)(main, "BarWelvezoEsalHajez")
                Try
                    ' Nothing entered: the receipt's message; a mobile number too short: its own message. The accounts are picked
                    ' in their account searches: the main cash box receives, the other revenues account is credited.
                    Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(receipt, "BtnSave"))
                    Dim picked = Pick(receipt, "TreeName_ma", "الخزينة الرئيسية") & Pick(receipt, "TreeName_da", "إيرادات من خارج النشاط")
                    Assert.True(Val(Field(receipt, "TreeID_ma").Text) > 0 AndAlso Val(Field(receipt, "TreeID_da").Text) > 0, picked & " / " & Field(receipt, "TreeName_ma").Text & " / " & Field(receipt, "TreeName_da").Text)
                    Field(receipt, "TreeMobile1").Text = "0791234"
                    Field(receipt, "EsalAlQema").Text = "500"
                    Field(receipt, "EsalNote").Text = "Booking 20 t cement"
                    Assert.Contains("الرجـاء التأكد من إدخال رقم الهاتف بشكل كامل", Click(receipt, "BtnSave"))
                    Field(receipt, "TreeMobile1").Text = "0791234567"
                    Dim said = Click(receipt, "BtnSave", Function() Val(Field(receipt, "EsalID").Text) > 0)
                    Dim number = Field(receipt, "EsalID").Text
                    Assert.True(Val(number) > 0, said)
                    ' The screen opened again from the ribbon, the saved receipt typed in by its number: the accounts, amount and
                    ' note come back.
                    SalesTests.Boxes(AddressOf receipt.Close)
                    receipt = Open(Of FrmEsalHajez)(main, "BarWelvezoEsalHajez")
                    Assert.Equal("", Field(receipt, "EsalNote").Text)
                    Field(receipt, "EsalID").Text = number
                    Dim box = Field(receipt, "EsalID")
                    SalesTests.Boxes(Sub() box.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New KeyEventArgs(Keys.Enter)}), Function() Field(receipt, "EsalNote").Text <> "")
                    Assert.Equal({"Booking 20 t cement", "500"}, {Field(receipt, "EsalNote").Text, CDec(Field(receipt, "EsalAlQema").Text).ToString("0.##")})
                    Assert.EndsWith("الخزينة الرئيسية", Field(receipt, "TreeName_ma").Text)
                    Assert.EndsWith("إيرادات من خارج النشاط", Field(receipt, "TreeName_da").Text)
                Finally
                    SalesTests.Boxes(AddressOf receipt.Close)
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>In the city list (FrmSearchListEditor): the city's row picked, added first from the search box when it
    ''' is not listed yet (True while the list is to stay open).</summary>
    Private Shared Function CityPicked(editor As FrmSearchListEditor, name As String) As Boolean
        Dim list = CType(Member(editor, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
        Dim row = Enumerable.Range(0, list.RowCount).Where(Function(r) Convert.ToString(list.GetRowCellValue(r, "name")) = name).DefaultIfEmpty(-1).First()
        If row < 0 Then
            Field(editor, "SearchText").Text = name
            CType(Field(editor, "BtnAdd"), Button).PerformClick()
            Return True
        End If
        list.FocusedRowHandle = row
        CType(Field(editor, "BtnPick"), Button).PerformClick()
        Return True
    End Function

    <Fact>
    Public Sub TransportListSavesTwoCitiesWithLoadAndPriceAndListsThem()
        SignedInCompany.Ensure()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim list = Open(Of FrmWelvezoNaqlList)(main, "BarWelvezoNaqlList")
                Try
                    ' A city before the list is saved: the screen's message.
                    Assert.Contains("يجب إختيار قائمة النقل أولاً", Click(list, "BtnAddWelvezoNaqlCity"))
                    ' A list without a name is refused with the screen's message.
                    Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(list, "BtnSave"))
                    Field(list, "WelvezoNaqlListName").Text = "Bulk cement routes"
                    CType(Field(list, "WelvezoHajezType"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 1
                    Dim said = Click(list, "BtnSave")
                    Assert.True(Val(Field(list, "WelvezoNaqlListID").Text) > 0, said)
                    ' Each city is added to the cities list (FrmSearchListEditor) and picked there; its load and price typed, it
                    ' is added to the list (the city list opening again after that is closed).
                    For Each city In {({"Zarqa", "12", "35"}), ({"Irbid", "20", "60"}), ({"Zarqa", "5", "15"})}
                        Dim name = city(0)
                        SalesTests.Boxes(AddressOf CType(Field(list, "BtnAddWelvezoNaqlCity"), Button).PerformClick, Function() Val(Field(list, "WelvezoNaqlCityID").Text) > 0,
                                            pick:=Function(box) TypeOf box Is FrmSearchListEditor AndAlso CityPicked(CType(box, FrmSearchListEditor), name))
                        Assert.Equal(name, Field(list, "WelvezoNaqlCityName").Text)
                        Field(list, "WelvezoHajezKmia").Text = city(1) : Field(list, "WelvezoNaqlQema").Text = city(2)
                        said = SalesTests.Boxes(AddressOf CType(Field(list, "BtnAddWelvezoNaqlCity"), Button).PerformClick, pick:=Function(box) False)
                        ' Zarqa a second time: the screen's message.
                        If city(1) = "5" Then Assert.Contains("اسم المدينة موجود مسبقاً في هذه القائمة", said)
                    Next
                    ' The list's grid (read again from the company) shows both cities with the load and price typed, once each.
                    Dim names = Column(list, "GridView1", "WelvezoNaqlCityName")
                    Dim shown = Enumerable.Range(0, names.Length).Select(Function(r) String.Join(" ", names(r), Plain(Column(list, "GridView1", "WelvezoHajezKmia")(r)), Plain(Column(list, "GridView1", "WelvezoNaqlQema")(r)))).ToArray()
                    Assert.Equal({"Irbid 20 60", "Zarqa 12 35"}, shown.OrderBy(Function(l) l).ToArray())
                    ' Picked as a picker picks (Enter on a row): the list's name goes back with its number.
                    list.FormBorderStyle = FormBorderStyle.FixedToolWindow
                    list.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, {Nothing, Nothing})
                    Assert.Equal("Bulk cement routes", list.ReturnedName)
                Finally
                    SalesTests.Boxes(AddressOf list.Close)
                End Try
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub
End Class

''' <summary>A company of the marble tests' own, made through the new company wizard with the marble workshop chosen as
''' its activity in FrmSetting (which provisions the marble accounts), signed in; dropped afterwards.</summary>
Public Class MarbleCompany
    Implements IDisposable

    Friend ReadOnly Database As String = "JobMarble" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Friend ReadOnly Saved As String

    Public Sub New()
        HospitalCompany.MadeInWizard("Marble job test", Database)
        HospitalCompany.SignIn(Database)
        ' The activity page is shown to the maintenance session (user 0) only: the session is that one meanwhile.
        Dim user = GetType(FrmLogin).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetProperty("User"), was = user.GetValue(Nothing)
        user.SetValue(Nothing, "0")
        Try
            Dim setting As New FrmSetting()
            ClinicTests.Boxes(AddressOf setting.Show)
            Dim choice = CType(Field(setting, "ActivityChoice"), DevExpress.XtraEditors.RadioGroup)
            choice.SelectedIndex = choice.Properties.Items.GetItemIndexByValue("SystemEdit_Marble")
            Saved = ClinicTests.Boxes(AddressOf CType(Field(setting, "btn_save"), Button).PerformClick)
            setting.Close()
        Finally
            user.SetValue(Nothing, was)
        End Try
        ' The marble flags are read as the admin signs in.
        HospitalCompany.SignIn(Database)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HospitalCompany.SignIn(SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())("Database"))
        HospitalCompany.Dropped(Database)
    End Sub
End Class

''' <summary>The marble workshop's screens, on the marble company (MarbleCompany).</summary>
Public Class MarbleTests
    Implements IClassFixture(Of MarbleCompany)

    Private ReadOnly _company As MarbleCompany

    Public Sub New(company As MarbleCompany)
        _company = company
    End Sub

    ''' <summary>A dialog of the marble tools opened from the ribbon item; work runs on each tick while it is open (what
    ''' opens a box is posted to the dialog, so that the boxes are answered) until it returns True or 90 s pass, then the
    ''' dialog is closed. An account search met meanwhile picks account, an item search the item. Returns the boxes' texts.</summary>
    Private Shared Function Modal(Of T As Form)(main As FrmMain, bar As String, work As Func(Of T, Boolean), Optional account As String = "", Optional item As String = "", Optional other As Func(Of Form, Boolean) = Nothing) As String
        Dim ribbon = CType(GetType(FrmMain).GetProperty(bar, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
        Dim busy = False, finished = False, limit = Now.AddSeconds(90), said As New List(Of String)
        Dim pick = Function(box As Form)
                       If TypeOf box Is FrmSearchTree Then Return TradeTests.Chosen(CType(box, FrmSearchTree), account) AndAlso Now < limit
                       If TypeOf box Is FrmSearchItem Then Return Picked(CType(box, FrmSearchItem), item) AndAlso Now < limit
                       If other IsNot Nothing AndAlso other(box) Then Return Now < limit
                       Dim dialog = TryCast(box, T)
                       If dialog Is Nothing OrElse busy Then Return dialog IsNot Nothing
                       busy = True
                       Try
                           If work(dialog) OrElse Now > limit Then dialog.Close() : finished = True
                       Finally
                           busy = False
                       End Try
                       Return True
                   End Function
        ' (the catalogue opens after its reads: the click returns first)
        said.Add(SalesTests.Boxes(AddressOf ribbon.PerformClick, Function() finished, pick:=pick))
        While Not finished AndAlso Now < limit.AddSeconds(10)
            said.Add(SalesTests.Boxes(Sub() Return, Function() finished, pick:=pick))
        End While
        Return String.Join(" | ", said)
    End Function

    ''' <summary>In the item search: the item's row taken as Enter takes it (True while the search is to stay open).</summary>
    Private Shared Function Picked(search As FrmSearchItem, item As String) As Boolean
        Dim list = CType(Member(search, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        Dim row = Enumerable.Range(0, list.RowCount).Where(Function(r) Convert.ToString(list.GetRowCellValue(r, "ItemName")) = item).DefaultIfEmpty(-1).First()
        If row < 0 Then Return True
        list.FocusedRowHandle = row
        search.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(search, {Nothing, Nothing})
        Return True
    End Function

    ''' <summary>The dialog idle: loaded or saved, its save button on again, no box open over it.</summary>
    Private Shared Function Idle(dialog As Form) As Boolean
        Return Field(dialog, "BtnSave").Enabled AndAlso Not Field(dialog, "StatusLabel").Text.StartsWith("جارٍ") AndAlso
               Not Application.OpenForms.Cast(Of Form)().Any(Function(f) f IsNot dialog AndAlso f.Modal)
    End Function

    <Fact>
    Public Sub MarbleSettingsKeepTheWageExpenseAccountChosenFromTheAccountSearch()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                Dim stage = 0
                Dim said = Modal(Of FrmMarbleSettings)(main, "BarMarbleSettings", Function(dialog)
                                              If Not Idle(dialog) Then Return False
                                              Select Case stage
                                                  Case 0
                                                      ' The expense account taken off (Delete in its box): saving is refused with the screen's message.
                                                      Dim box = Field(dialog, "ExpenseAccountName")
                                                      box.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New KeyEventArgs(Keys.Delete)})
                                                      dialog.BeginInvoke(New MethodInvoker(AddressOf CType(Field(dialog, "BtnSave"), DevExpress.XtraEditors.SimpleButton).PerformClick))
                                                  Case 1
                                                      ' Chosen again from the account search, then stored.
                                                      Dim c = CType(Field(dialog, "ExpenseAccountName"), DevExpress.XtraEditors.ButtonEdit)
                                                      dialog.BeginInvoke(New MethodInvoker(Sub() c.PerformClick(New DevExpress.XtraEditors.Controls.EditorButton())))
                                                  Case 2
                                                      If Not Field(dialog, "ExpenseAccountName").Text.EndsWith("مكافآت نقدية") Then Return False
                                                      dialog.BeginInvoke(New MethodInvoker(AddressOf CType(Field(dialog, "BtnSave"), DevExpress.XtraEditors.SimpleButton).PerformClick))
                                                  Case Else
                                                      Return Field(dialog, "StatusLabel").Text = "تم تخزين حسابات مصنعيات الرخام."
                                              End Select
                                              stage += 1
                                              Return False
                                          End Function, "مكافآت نقدية")
                Assert.Contains("حدد حساب مصروف المصنعيات ودفتر القيود قبل الحفظ.", said)
                Assert.Contains("تم تخزين حسابات مصنعيات الرخام.", said)
                ' Opened again, the dialog reads the stored account and journal book back.
                Dim read = ""
                Modal(Of FrmMarbleSettings)(main, "BarMarbleSettings", Function(dialog)
                                   If Not Idle(dialog) Then Return False
                                   read = Field(dialog, "ExpenseAccountName").Text & " | " & Field(dialog, "JournalBookName").Text
                                   Return True
                               End Function)
                Assert.EndsWith("مكافآت نقدية", read.Split("|"c)(0).Trim())
                Assert.NotEqual("", read.Split("|"c)(1).Trim())
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MarbleCatalogTakesAServiceItemAtATypedPriceAndShowsItAgain()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                StoresTests.SaveItem(main, "Cutting 2cm", "0", "6221000000943", 1, "30")
                Dim stage = 0, status = "", refused = "", price = ""
                Dim services = Function(view As FrmMarbleCatalog) CType(Member(view, "GridViewServices"), DevExpress.XtraGrid.Views.Grid.GridView)
                Dim row = Function(view As FrmMarbleCatalog) Enumerable.Range(0, services(view).RowCount).Where(Function(r) Convert.ToString(services(view).GetRowCellValue(r, "ServiceName")) = "Cutting 2cm").DefaultIfEmpty(-1).First()
                Dim said = Modal(Of FrmMarbleCatalog)(main, "BarMarbleCatalog", Function(view)
                                                                                  status = Field(view, "StatusLabel").Text
                                                                                  If Not Idle(view) OrElse CBool(Member(view, "IsSaving")) Then Return False
                                                                                  Select Case stage
                                                                                      Case 0
                                                                                          ' A new service: the service item taken in the item search.
                                                                                          view.BeginInvoke(New MethodInvoker(AddressOf CType(Field(view, "BtnNewService"), DevExpress.XtraEditors.SimpleButton).PerformClick))
                                                                                      Case 1
                                                                                          If row(view) < 0 Then Return False
                                                                                          ' A negative price typed is refused with the screen's status; 45 is taken and saved.
                                                                                          Dim grid = services(view)
                                                                                          grid.FocusedRowHandle = row(view)
                                                                                          grid.SetRowCellValue(row(view), "SellingPrice", -5D)
                                                                                          grid.UpdateCurrentRow()
                                                                                          refused = Field(view, "StatusLabel").Text
                                                                                          grid.SetRowCellValue(row(view), "SellingPrice", 45D)
                                                                                          grid.UpdateCurrentRow()
                                                                                          view.BeginInvoke(New MethodInvoker(AddressOf CType(Field(view, "BtnSave"), DevExpress.XtraEditors.SimpleButton).PerformClick))
                                                                                      Case 2
                                                                                          ' Saved: the catalogue read again from the company (its refresh button).
                                                                                          view.BeginInvoke(New MethodInvoker(AddressOf CType(Field(view, "BtnRefresh"), DevExpress.XtraEditors.SimpleButton).PerformClick))
                                                                                      Case Else
                                                                                          If row(view) < 0 Then Return False
                                                                                          price = Convert.ToDecimal(services(view).GetRowCellValue(row(view), "SellingPrice")).ToString("0.##")
                                                                                          Return True
                                                                                  End Select
                                                                                  stage += 1
                                                                                  Return False
                                                                              End Function, item:="Cutting 2cm")
                Assert.True(stage = 3, stage & " " & status & " | " & said)
                Assert.Equal("السعر لا يكون سالبًا.", refused)
                ' Read again after the save, the catalogue lists the service at the price typed.
                Assert.Equal("45", price)
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub
    <Fact>
    Public Sub TechnicianDailyWageIsSavedAndShownOnHisWageStatement()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                ' The technician: an employee made on the employee card; the service he is paid for: an item made on the item card.
                SalesTests.Boxes(AddressOf CType(Member(main, "BarEmployee"), DevExpress.XtraBars.BarItem).PerformClick, Function() Application.OpenForms.Cast(Of Form)().Any(Function(f) f.GetType().Name = "FrmAccountCard"))
                Dim card = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.GetType().Name = "FrmAccountCard")
                Field(card, "TreeName").Text = "Technician Karim"
                SalesTests.Boxes(AddressOf CType(Member(card, "SaveAccount"), Button).PerformClick)
                card.Close()
                StoresTests.SaveItem(main, "Edging 3cm", "0", "6221000000967", 1, "20")
                ' In the marble catalogue the service is added and the technician given a rate on it (picked in the account search).
                Dim stage = 0, status = ""
                Dim services = Function(view As FrmMarbleCatalog) CType(Member(view, "GridViewServices"), DevExpress.XtraGrid.Views.Grid.GridView)
                Dim rates = Function(view As FrmMarbleCatalog) CType(Member(view, "GridViewRates"), DevExpress.XtraGrid.Views.Grid.GridView)
                Dim row = Function(view As FrmMarbleCatalog) Enumerable.Range(0, services(view).RowCount).Where(Function(r) Convert.ToString(services(view).GetRowCellValue(r, "ServiceName")) = "Edging 3cm").DefaultIfEmpty(-1).First()
                Dim said = Modal(Of FrmMarbleCatalog)(main, "BarMarbleCatalog", Function(view)
                                                                                  status = Field(view, "StatusLabel").Text
                                                                                  If Not Idle(view) OrElse CBool(Member(view, "IsSaving")) Then Return False
                                                                                  Select Case stage
                                                                                      Case 0
                                                                                          view.BeginInvoke(New MethodInvoker(AddressOf CType(Field(view, "BtnNewService"), DevExpress.XtraEditors.SimpleButton).PerformClick))
                                                                                      Case 1
                                                                                          If row(view) < 0 Then Return False
                                                                                          services(view).FocusedRowHandle = row(view)
                                                                                          ' A new rate row begun on the service (its new-item row).
                                                                                          rates(view).AddNewRow()
                                                                                          ' The technician column's search button (its lookup's ellipsis).
                                                                                          view.BeginInvoke(New MethodInvoker(Sub() view.GetType().GetMethod("ChooseTechnicianFromTree", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(view, Nothing)))
                                                                                      Case 2
                                                                                          Dim grid = rates(view)
                                                                                          If Val(Convert.ToString(grid.GetRowCellValue(grid.FocusedRowHandle, "TechnicianTreeID"))) <= 0 Then Return False
                                                                                          grid.SetRowCellValue(grid.FocusedRowHandle, "WageRateText", "15")
                                                                                          grid.UpdateCurrentRow()
                                                                                      Case Else
                                                                                          Return CType(Member(view, "_rates"), DataTable).Rows.Cast(Of DataRow)().Any(Function(r) CInt(r("SaveState")) = 0 AndAlso CLng(r("TechnicianTreeID")) > 0)
                                                                                  End Select
                                                                                  stage += 1
                                                                                  Return False
                                                                              End Function, "Technician Karim", "Edging 3cm")
                Assert.True(stage = 3, stage & " " & status & " | " & said)
                ' The catalogue's session ends as its changes are read back (one marble screen at a time).
                Dim session = GetType(FrmMain).Assembly.GetType("TelvaBex.SilaMarbleTools", True).GetField("_busy", BindingFlags.Static Or BindingFlags.NonPublic)
                SalesTests.Boxes(Sub() Return, Function() Not CBool(session.GetValue(Nothing)))
                ' The wage statement: the daily wage pressed with no technician chosen asks for him (the account search), then
                ' the daily wage screen refuses zero days with its message and saves two days at 120.
                Dim wage = 0, statement = "", total = ""
                Dim daily = Function(box As Form)
                                Dim dialog = TryCast(box, FrmMarbleDailyWage)
                                If dialog Is Nothing Then Return False
                                If Not Field(dialog, "BtnSave").Enabled OrElse Application.OpenForms.Cast(Of Form)().Any(Function(f) f IsNot dialog AndAlso f.Modal AndAlso Not TypeOf f Is FrmMarbleWorkerStatement) Then Return True
                                Dim save As MethodInvoker = AddressOf CType(Field(dialog, "BtnSave"), DevExpress.XtraEditors.SimpleButton).PerformClick
                                Select Case wage
                                    Case 0
                                        Field(dialog, "DayCount").Text = "0" : Field(dialog, "DayRate").Text = "120"
                                        dialog.BeginInvoke(save)
                                    Case 1
                                        Field(dialog, "DayCount").Text = "2" : Field(dialog, "WageNote").Text = "Edging crew"
                                        dialog.BeginInvoke(save)
                                End Select
                                wage += 1
                                Return True
                            End Function
                Dim pressed = False
                said = Modal(Of FrmMarbleWorkerStatement)(main, "BarMarbleWorkerStatement", Function(view)
                                                                                              Dim grid = CType(Member(view, "GridViewStatement"), DevExpress.XtraGrid.Views.Grid.GridView)
                                                                                              If Not pressed Then
                                                                                                  pressed = True
                                                                                                  view.BeginInvoke(New MethodInvoker(AddressOf CType(Field(view, "BtnDailyWage"), DevExpress.XtraEditors.SimpleButton).PerformClick))
                                                                                                  Return False
                                                                                              End If
                                                                                              If grid.RowCount = 0 Then Return False
                                                                                              statement = String.Join(" ", {"SourceKind", "WageAmount"}.Select(Function(c) TradeTests.Plain(Convert.ToString(grid.GetRowCellValue(0, c)))))
                                                                                              total = Field(view, "LblTotal").Text & " / " & Field(view, "WorkerName").Text
                                                                                              Return True
                                                                                          End Function, "Technician Karim", other:=daily)
                Assert.True(statement <> "", wage & " | " & said & " | " & total)
                Assert.Contains("اختر الفني والتاريخ وأدخل عدد الأيام وأجر اليوم بقيم موجبة.", said)
                ' One line: a day wage (source kind 1) of 240.
                Assert.Equal("1 240", statement)
                Assert.Contains("240.000", total)
                Assert.EndsWith("Technician Karim", total)
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MarbleSlabsAddThreeSlabsToAPackAndListThem()
        SalesTests.Licence(Function(tag) True)
        Try
            Using main As New FrmMain()
                StoresTests.SaveItem(main, "Carrara slab 2cm", "40", "6221000000950")
                Dim stage = 0, refused = "", added = "", rows As DataRow() = {}
                Dim said = Modal(Of FrmSlabEditor)(main, "BarMarbleSlabs", Function(editor)
                                                                             If Not Idle(editor) OrElse Not CType(Field(editor, "BtnAddDimensions"), Button).Enabled Then Return False
                                                                             Dim add As MethodInvoker = AddressOf CType(Field(editor, "BtnAddDimensions"), DevExpress.XtraEditors.SimpleButton).PerformClick
                                                                             Select Case stage
                                                                                 Case 0
                                                                                     ' No length: the screen's status.
                                                                                     Field(editor, "LengthEditor").Text = "" : Field(editor, "WidthEditor").Text = "1.6"
                                                                                     editor.BeginInvoke(add)
                                                                                 Case 1
                                                                                     refused = Field(editor, "StatusLabel").Text
                                                                                     ' Three slabs of 2.8 × 1.6 m added to a new pack.
                                                                                     Field(editor, "LengthEditor").Text = "2.8" : Field(editor, "WidthEditor").Text = "1.6"
                                                                                     CType(Field(editor, "CountEditor"), DevExpress.XtraEditors.SpinEdit).Value = 3
                                                                                     editor.BeginInvoke(add)
                                                                                 Case Else
                                                                                     added = Field(editor, "StatusLabel").Text
                                                                                     If Not added.StartsWith("تمت إضافة") Then Return False
                                                                                     rows = CType(CType(Field(editor, "Grid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable).Select()
                                                                                     Return True
                                                                             End Select
                                                                             stage += 1
                                                                             Return False
                                                                         End Function, item:="Carrara slab 2cm")
                Assert.True(stage = 2, stage & " " & added & " | " & said)
                Assert.Equal("اكتب طول اللوح بالمتر أولًا.", refused)
                Assert.StartsWith("تمت إضافة 3 لوح إلى الحزمة", added)
                ' The item's slab list (read again after the addition) shows the three slabs, each 2.8 × 1.6 with its own barcode.
                Assert.Equal(3, rows.Length)
                Assert.All(rows, Sub(r) Assert.Equal("2.8 1.6", CDec(r("Altol")).ToString("0.##", Globalization.CultureInfo.InvariantCulture) & " " & CDec(r("Alard")).ToString("0.##", Globalization.CultureInfo.InvariantCulture)))
                Assert.Equal(3, rows.Select(Function(r) Convert.ToString(r("ItemBarcode"))).Distinct().Count())
            End Using
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SlabsOfAPackPickedOnABarcodeBookInvoiceAreSavedAtTheirArea()
        SalesTests.Licence(Function(tag) True)
        Dim book = "Slab book " & Now.Ticks Mod 100000
        Try
            Using main As New FrmMain()
                StoresTests.SaveItem(main, "Travertine slab 2cm", "40", "6221000000974")
                ' Two slabs of 2 × 1.5 m added to a new pack in the slab editor; the pack's code.
                Dim pack = ""
                Modal(Of FrmSlabEditor)(main, "BarMarbleSlabs", Function(editor)
                                                                    If Not Idle(editor) OrElse Not CType(Field(editor, "BtnAddDimensions"), Button).Enabled Then Return False
                                                                    If pack = "" Then
                                                                        Field(editor, "LengthEditor").Text = "2" : Field(editor, "WidthEditor").Text = "1.5"
                                                                        CType(Field(editor, "CountEditor"), DevExpress.XtraEditors.SpinEdit).Value = 2
                                                                        editor.BeginInvoke(New MethodInvoker(AddressOf CType(Field(editor, "BtnAddDimensions"), Button).PerformClick))
                                                                        pack = "-"
                                                                        Return False
                                                                    End If
                                                                    If Not Field(editor, "StatusLabel").Text.StartsWith("تمت إضافة") Then Return False
                                                                    pack = Convert.ToString(CType(CType(Field(editor, "Grid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable).Rows(0)("Alhozma"))
                                                                    Return True
                                                                End Function, item:="Travertine slab 2cm")
                ' A sales book of its own with the dimension and barcode switches on (the books screen).
                Dim books = SalesTests.Open(Of FrmSheet)(main, "BarSheet")
                Field(books, "DocumentType").Text = "1"
                Field(books, "DocumentTypeName").Text = CType(SignedInCompany.Session("OBJ"), SilaDataAccess).GetValue("SELECT DocumentTypeName FROM TblDocumentType WHERE DocumentType=1", "DocumentTypeName")
                books.ApplyDocumentTypePages()
                Field(books, "SheetName").Text = book
                CType(Field(books, "ShowAlbaad"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
                CType(Field(books, "ChFatoraBarcode"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
                SalesTests.Click(books, "BtnSave")
                books.Close()
                ' A sales invoice on that book (picked as the invoice asks for its book); its lines: item and quantity.
                Dim item = CType(Member(main, "BarFatoraPay"), DevExpress.XtraBars.BarItem)
                Dim opened = Function()
                                 SalesTests.Boxes(AddressOf item.PerformClick, Function() Application.OpenForms.OfType(Of FrmFatora)().Any(), pick:=Function(box) TypeOf box Is FrmSearch AndAlso TradeTests.Listed(box, "name", book, "GridView1_KeyDown"))
                                 Return Application.OpenForms.OfType(Of FrmFatora)().Single()
                             End Function
                Dim lines = Function(view As DevExpress.XtraGrid.Views.Grid.GridView) Enumerable.Range(0, view.RowCount).Select(Function(r) CStr(view.GetRowCellValue(r, "ItemName")).Trim() & " " & CDec(view.GetRowCellValue(r, "FatoraKmia")).ToString("0.##")).ToArray()
                Dim invoice = opened()
                Dim grid = CType(Member(invoice, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                SalesTests.Boxes(Sub() Return, Function() Field(invoice, "StoreID").Text <> "")
                ' The pack's code typed: not the whole pack (the pack's question answered No); in the slab pick the available
                ' slabs are selected and inserted, a line each at its area.
                Dim entry = Field(invoice, "ItemBarcode")
                entry.Text = pack
                Dim said = SalesTests.Boxes(Sub() entry.GetType().GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(entry, {New KeyEventArgs(Keys.Enter)}), Function() grid.RowCount = 2,
                    pick:=Function(f)
                              If f.Text = "ألواح الحزمة" Then f.DialogResult = DialogResult.No : f.Close() : Return True
                              If Not TypeOf f Is FrmSlabSelection Then Return False
                              ' (a tick apart: the selection's own work runs before the insert closes the pick)
                              If f.Tag Is Nothing Then f.Tag = f : CType(Member(f, "SelectAvailable"), Button).PerformClick() Else CType(Member(f, "InsertSelected"), Button).PerformClick()
                              Return True
                          End Function)
                Assert.True(grid.RowCount = 2, said & " / " & pack)
                Dim saved = SalesTests.Click(invoice, "BtnFatoraDon", Function() Field(invoice, "DocumentWait").Text = "0" AndAlso Val(Field(invoice, "QaidID").Text) <> 0)
                Assert.True(Field(invoice, "DocumentWait").Text = "0", saved)
                SalesTests.Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                ' Read back on a new invoice of the book ("previous"): both slabs, 2 × 1.5 = 3 m² each.
                invoice = opened()
                grid = CType(Member(invoice, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                Dim prev = Field(invoice, "BtnPrev")
                SalesTests.Boxes(Sub() prev.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(prev, {EventArgs.Empty}), Function() grid.RowCount = 2)
                Assert.Equal({"Travertine slab 2cm 3", "Travertine slab 2cm 3"}, lines(grid))
                SalesTests.Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
            End Using
        Finally
            AdminTests.TakenOff(CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.ConnectionString, book)
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MarbleDimensionsOfAnInvoiceLineKeepTheirSizeAndASketchNote()
        SalesTests.Licence(Function(tag) True)
        ' The editor opens after the invoice's awaits, which go on on its window thread, as under Application.Run.
        Dim context = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Try
            Using main As New FrmMain()
                StoresTests.SaveItem(main, "Galala slab 2cm", "40", "6221000000981", price:="90")
                Dim invoice = SalesTests.Open(Of FrmFatora)(main, "BarFatoraPay")
                Try
                    ' A draft line of the slab; the line's marble dimensions (its menu item) open the editor, given to use.
                    SalesTests.Lines(invoice, {"6221000000981", "1", "90"})
                    Dim grid = CType(Member(invoice, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                    Dim dimensions = CType(Member(invoice, "BarMarbleDimensions"), DevExpress.XtraBars.BarItem)
                    Dim editor = Function(use As Action(Of FrmMarbleEditor)) As String
                                     Dim used = False
                                     grid.FocusedRowHandle = 0
                                     Return SalesTests.Boxes(AddressOf dimensions.PerformClick, Function() used AndAlso Not Application.OpenForms.OfType(Of FrmMarbleEditor)().Any(), pick:=Function(box)
                                         If TypeOf box Is FrmMarbleSketchNotes Then Return True ' (answered below)
                                         If Not TypeOf box Is FrmMarbleEditor OrElse Not box.Visible Then Return False
                                         If used Then Return True
                                         used = True
                                         use(CType(box, FrmMarbleEditor))
                                         Return True
                                     End Function)
                                 End Function
                    Dim before = "", after = "", noted = ""
                    Dim said = editor(Sub(box)
                        Dim sketch = CType(Field(box, "BtnSketchNotes"), DevExpress.XtraEditors.SimpleButton)
                        ' No size yet: the sketch notes wait for the length and width, as the button says.
                        before = sketch.Enabled & " " & sketch.ToolTip
                        Dim lines = CType(Member(box, "GridViewLines"), DevExpress.XtraGrid.Views.Grid.GridView)
                        lines.SetRowCellValue(0, "LengthCm", 120D) : lines.SetRowCellValue(0, "WidthCm", 60D)
                        after = sketch.Enabled.ToString()
                        ' A text note written on the piece in the sketch notes, saved there, then the editor confirmed.
                        noted = SalesTests.Boxes(AddressOf sketch.PerformClick, Function() Not Application.OpenForms.OfType(Of FrmMarbleSketchNotes)().Any(), pick:=Function(b)
                            If b Is box Then Return True
                            If Not TypeOf b Is FrmMarbleSketchNotes Then Return False
                            Dim canvas = CType(Member(b, "SketchCanvas"), VelratoMarbleSketchCanvas)
                            canvas.Tool = SilaMarbleSketchTool.Text
                            canvas.ClickCm(60, 30)
                            Field(b, "TextNote").Text = "Drill 35mm hole"
                            b.GetType().GetMethod("SaveClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(b, {Nothing, EventArgs.Empty})
                            Return True
                        End Function)
                        SalesTests.Boxes(Sub() box.GetType().GetMethod("ConfirmDraft", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, EventArgs.Empty}), Function() box.IsDisposed OrElse Not box.Visible, pick:=Function(b) b Is box)
                    End Sub)
                    Assert.True(before = "False اكتب الطول والعرض أولًا", before & " | " & said & " | " & dimensions.Enabled & " " & dimensions.Visibility.ToString())
                    Assert.Equal("True", after)
                    ' Saved with the invoice (it now has marble details); opened again, the line reads back its size and the note.
                    ' (the invoice's save after the editor ends its entry session first: till then a click on the item does nothing)
                    Dim pending = invoice.GetType().GetMethod("HasPendingItemEntry", BindingFlags.Instance Or BindingFlags.NonPublic)
                    SalesTests.Boxes(Sub() Return, Function() Field(invoice, "HasMarbleDetails").Text = "1" AndAlso Not CBool(pending.Invoke(invoice, Nothing)))
                    Assert.True(Field(invoice, "HasMarbleDetails").Text = "1", said & " | " & noted)
                    Dim size = "", markup = ""
                    Dim reopened = editor(Sub(box)
                               Dim lines = CType(Member(box, "GridViewLines"), DevExpress.XtraGrid.Views.Grid.GridView)
                               size = CDec(lines.GetRowCellValue(0, "LengthCm")).ToString("0.##") & " × " & CDec(lines.GetRowCellValue(0, "WidthCm")).ToString("0.##")
                               markup = CStr(box.GetType().GetMethod("CurrentSketchMarkup", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, Nothing))
                               box.Close()
                           End Sub)
                    Assert.True(size = "120 × 60", size & " | " & reopened)
                    Assert.Contains("Drill 35mm hole", markup)
                Finally
                    SalesTests.Boxes(AddressOf invoice.Close, answer:=DialogResult.No)
                End Try
            End Using
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(context)
            SalesTests.Licence(Nothing)
        End Try
    End Sub
End Class
