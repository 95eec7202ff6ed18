' Runs the hospital program's screens end to end on a hospital company made for the class.
' HospitalCompany creates that company through the new company wizard and signs its admin in. On
' disposal it signs the shared company back in and drops the database. ClinicTests opens screens
' through FrmMain's bar items, fills controls by name and calls private handlers by reflection.
' Boxes runs a WinForms timer that answers the modal windows raised while an action runs and
' returns their texts, and Picked builds list picking on it. Registered, PricedDoctor, Linked,
' Admitted and Operated build patients, doctors, links, admissions and operations in the order the
' screens require. Most tests clear the licence answer in their Finally.
Imports System.Configuration
Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' A hospital company (system type 6) made for these tests through the new company wizard, which runs the program's
' medical bootstrap (HospitalBootstrapUi, answered Yes: the full catalogue), its admin signed in through FrmLogin.
' The shared company (SignedInCompany) is a trading one, where the hospital screens have no clinics, rooms or
' analyses; it is signed in again and the hospital company dropped when the class is done.
Public Class HospitalCompany
    Implements IDisposable

    ''' <summary>
    ''' Each fixture instance gets a fresh database name, "JobHosp" plus eight hex characters of a
    ''' new GUID, so every class's company has its own database.
    ''' </summary>
    Friend ReadOnly Database As String = "JobHosp" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Holds the box texts the wizard showed while creating the company.
    ''' </summary>
    Friend ReadOnly Made As String

    ''' <summary>
    ''' xUnit builds one instance of this fixture for each class that declares it and disposes it
    ''' after that class's tests. Creation and sign-in therefore run once, before the class's first
    ''' test; the tests never receive the instance and rely only on the session it leaves signed in.
    ''' </summary>
    Public Sub New()
        Made = MadeInWizard("Clinic job test", Database, 6)
        SignIn(Database)
    End Sub

    ''' <summary>Makes a company through the new company wizard (systemType: the activity's index, else the wizard's own);
    ''' returns the boxes it showed.</summary>
    Friend Shared Function MadeInWizard(name As String, database As String, Optional systemType As Integer = -1) As String
        ' The wizard works on the connection settings the company screen keeps (an earlier test may have reloaded them).
        SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())
        ' Using disposes the wizard both when creation throws and when it returns.
        Using wizard As New FrmNewCompany()
            ' The wizard is shown inside Boxes, so any box raised while it loads is answered.
            ClinicTests.Boxes(AddressOf wizard.Show)
            wizard.Controls.Find("TXT_NAME", True).Single().Text = name
            wizard.Controls.Find("TXT_DATABASE", True).Single().Text = database
            ' A negative systemType leaves the combo at the wizard's own choice; any other value
            ' is the activity's index.
            If systemType >= 0 Then CType(wizard.Controls.Find("SystemType", True).Single(), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = systemType
            CType(wizard.Controls.Find("NextButton", True).Single(), Button).PerformClick()
            ' Finish runs inside Boxes, which answers the questions raised during creation and
            ' collects their text.
            Dim shown = ClinicTests.Boxes(Sub() CType(wizard.Controls.Find("FinishButton", True).Single(), Button).PerformClick())
            ' A wizard still visible after Finish means creation stopped. Its status label and the
            ' collected boxes go into the exception, so the fixture's failure says why.
            If wizard.Visible Then Throw New InvalidOperationException(wizard.Controls.Find("StatusLabel", True).Single().Text & " | " & shown)
            Return shown
        End Using
    End Function

    ''' <summary>Drops a company the tests made: its database and its row in the company list.</summary>
    Friend Shared Sub Dropped(database As String)
        ' Pooled connections are cleared first, because SQL Server refuses DROP DATABASE while
        ' another connection is using the database.
        SqlClient.SqlConnection.ClearAllPools()
        ' SQLSERVER_PORT, when set, is appended after a comma, the SqlClient form for a server and
        ' port; when unset, the default port is used.
        Dim server = "127.0.0.1" & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("SQLSERVER_PORT"))
        Using connection As New SqlClient.SqlConnection("Data Source=" & server & ";Initial Catalog=master;User ID=sa;Password=Telva.Local1"),
              drop As New SqlClient.SqlCommand("DELETE A_TelvaBex.dbo.COMPANY WHERE databasename = @Name; IF DB_ID(@Name) IS NOT NULL EXEC(N'DROP DATABASE [' + @Name + N']')", connection)
            ' The name is passed as a parameter. The DELETE removes the company's row from the
            ' central list, and the DROP runs only when DB_ID finds the database, so a database
            ' that was never created is not an error.
            drop.Parameters.AddWithValue("@Name", database)
            connection.Open()
            drop.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Signs in on the company as the admin, or as the user given.</summary>
    Friend Shared Sub SignIn(database As String, Optional user As String = Nothing, Optional password As String = Nothing)
        ' The program's settings object is reached by reflection through its My.MySettings type,
        ' and its Database value is set so the login works on the named company.
        Dim settings = CType(GetType(FrmLogin).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        settings("Database") = database
        ' The login connects only where the session's connection is closed, as the company screen leaves it on a switch.
        CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.Close()
        Using login As New FrmLogin() With {.UseAtomicStartup = True, .ReturnToCompanySelectionOnCancel = True}
            Noting(login, AddressOf login.Show)
            ' With no user given, the admin name and password from SignedInCompany are typed.
            login.Controls.Find("UserNo", True).Single().Text = If(user, SignedInCompany.AdminUser)
            login.Controls.Find("UserPass", True).Single().Text = If(password, SignedInCompany.AdminPassword)
            Dim shown = Noting(login, Sub() CType(login.Controls.Find("BtnEnter", True).Single(), Button).PerformClick())
            ' Any DialogResult other than OK counts as a failed sign-in; the exception joins the
            ' shown texts with every label text found in the login window.
            If login.DialogResult <> DialogResult.OK Then Throw New InvalidOperationException("sign-in: " & String.Join(" | ", shown) & String.Join(" | ", ClinicTests.All(login).OfType(Of DevExpress.XtraEditors.LabelControl)().Select(Function(l) l.Text)))
        End Using
    End Sub

    ''' <summary>
    ''' The shared company is signed in again before the drop, so the session no longer works on the
    ''' hospital database when it is removed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SignIn(SignedInCompany.Ensure())
        Dropped(Database)
    End Sub
End Class

''' <summary>
''' This class declares the same fixture, so it gets a hospital company of its own and uses it only
''' through the signed-in session.
''' </summary>
Public Class ClinicTests
    Implements IClassFixture(Of HospitalCompany)

    ''' <summary>
    ''' Writes the delegate into the program's static ReferenceLicenceAnswer field by reflection.
    ''' The delegate maps a tag to True, False or Nothing, and passing Nothing clears the field.
    ''' </summary>
    Private Shared Sub Licence(answer As Func(Of String, Boolean?))
        GetType(FrmMain).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer").SetValue(Nothing, answer)
    End Sub

    ''' <summary>Runs act; answers each box it shows (Yes where it asks, else OK; not the bootstrap's progress window) and returns their texts.
    ''' A window open before act (the dialog a caller works in) is not its to answer: a tick that came once a slow act was done closed it.</summary>
    Friend Shared Function Boxes(act As Action, Optional pick As Func(Of Form, Boolean) = Nothing) As String
        ' before is a snapshot of the windows open when Boxes starts. Only modal windows opened
        ' later are answered, so neither the caller's dialog nor an outer Boxes' window is
        ' touched.
        Dim seen As New List(Of String), before = Application.OpenForms.Cast(Of Form)().ToList()
        ' A Windows Forms timer ticks only while messages are pumped, as inside a modal window's
        ' own loop or during DoEvents. An act that blocks on a modal window therefore has its
        ' boxes answered every 100 ms.
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' Non-modal windows are skipped, so screens opened through
                                        ' bar items stay open; the bootstrap progress window is
                                        ' skipped too. ToList takes a snapshot, so answering,
                                        ' which may close forms, does not change the sequence
                                        ' being looped.
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso Not before.Contains(f) AndAlso f.GetType().Name <> "FrmHospitalBootstrapProgress").ToList()
                                            ' A pick returning True takes over the window. It is
                                            ' asked again on every tick while that window stays
                                            ' open, which is why callers guard their work with
                                            ' flags.
                                            If pick IsNot Nothing AndAlso pick(box) Then Continue For
                                            ' The box's text is gathered from its private String
                                            ' fields and then the Text of every control in it,
                                            ' with empty values dropped.
                                            seen.Add(String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)).Concat(All(box).Select(Function(c) c.Text)).Where(Function(t) t <> "")))
                                            ' Yes wins over OK: ordered by text, "OK" sorts before
                                            ' "Yes", and the last is taken. A box with neither
                                            ' button is closed.
                                            Dim answer = All(box).OfType(Of Button)().Where(Function(b) b.Text = "Yes" OrElse b.Text = "OK").OrderBy(Function(b) b.Text).LastOrDefault()
                                            If answer IsNot Nothing Then answer.PerformClick() Else box.Close()
                                        Next
                                    End Sub
            closer.Start()
            ' act runs on the calling thread, and a modal window it shows keeps it here until that
            ' window closes.
            act()
            ' One more pump after act lets a tick answer a box raised at the very end of it.
            Application.DoEvents()
        End Using
        ' An empty string means no window was recorded, which the tests use as their clean-result
        ' check.
        Return String.Join(" | ", seen)
    End Function

    ''' <summary>
    ''' Returns the control and all its descendants depth first, starting with the control itself;
    ''' Boxes uses it to find texts, buttons and labels.
    ''' </summary>
    Friend Shared Function All(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    ''' <summary>
    ''' Presses the named button inside Boxes and returns the texts of the boxes it raised.
    ''' </summary>
    Private Shared Function Click(form As Control, button As String) As String
        Return Boxes(AddressOf CType(Field(form, button), Button).PerformClick)
    End Function

    ''' <summary>Runs handler of the form, which opens one of the program's list pickers, and picks there the row that shows
    ''' text (Nothing: the first row); a picker that never shows it is closed after 20 seconds.</summary>
    Friend Shared Sub Picking(form As Control, handler As String, text As String)
        ' The handler is found by name and invoked with Nothing for sender and args; Picked then
        ' handles the picker it opens.
        Picked(Sub() form.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {Nothing, Nothing}), text)
    End Sub

    ''' <summary>Runs act, which opens a list picker (FrmSearch's or FrmSearchTree's GridView1, FrmSearchListEditor's View), and picks the row
    ''' that shows text as Picking does.</summary>
    Private Shared Sub Picked(act As Action, text As String)
        ' giveUp bounds the whole pick at 20 seconds. typed starts at Date.MinValue, so the first
        ' search can be typed at once.
        Dim giveUp = Now.AddSeconds(20), typed = Date.MinValue
        Boxes(act,
              Function(box)
                  ' Pickers are recognised by member name, GridView1 or View, declared on the
                  ' window's own type at any visibility.
                  Dim view = {"GridView1", "View"}.FirstOrDefault(Function(n) box.GetType().GetMember(n, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Length > 0)
                  ' A window with neither member is not a picker and is left to Boxes' normal
                  ' answering.
                  If view Is Nothing Then Return False
                  Dim list = TryCast(Member(box, view), DevExpress.XtraGrid.Views.Grid.GridView)
                  ' A grid without columns is not treated as ready, and its window is handled like
                  ' any other box.
                  If list Is Nothing OrElse list.Columns.Count = 0 Then Return False
                  ' The row taken is the first whose cell, in any column, either equals text after
                  ' trimming or ends with " - " and text; with text "Ward B", a cell "3 - Ward B"
                  ' matches. A Nothing text matches every row, so the first row is taken, and no
                  ' match gives -1.
                  Dim row = Enumerable.Range(0, list.RowCount).Where(Function(r) text Is Nothing OrElse list.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Any(Function(c) Convert.ToString(list.GetRowCellValue(r, c)).Trim() = text OrElse Convert.ToString(list.GetRowCellValue(r, c)).EndsWith(" - " & text))).DefaultIfEmpty(-1).First()
                  ' The account search (FrmSearchTree) lists nothing until its text is searched for.
                  Dim search = box.Controls.Find("TxtSearch", True).FirstOrDefault()
                  ' The search text is retyped at most every three seconds while nothing matches,
                  ' giving a slow search time to fill before it is sent again.
                  If row < 0 AndAlso search IsNot Nothing AndAlso text IsNot Nothing AndAlso Now > typed.AddSeconds(3) Then
                      typed = Now
                      search.Text = text
                      ' Control.OnKeyDown is protected, so it is invoked by reflection with Enter
                      ' to run the search box's KeyDown handlers.
                      GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(search, {New KeyEventArgs(Keys.Enter)})
                  End If
                  ' While nothing matches, True keeps the picker until giveUp. After that, False
                  ' lets Boxes answer or close it, and the calling handler returns without a pick.
                  If row < 0 Then Return Now < giveUp
                  list.FocusedRowHandle = row
                  ' The row is both focused and selected before the pick is confirmed.
                  list.SelectRow(row)
                  ' A picker with a BtnPick button is confirmed by that button; the others by
                  ' their GridView1_KeyDown handler called with Nothing arguments.
                  If box.Controls.Find("BtnPick", True).Any() Then CType(Field(box, "BtnPick"), Button).PerformClick() Else box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                  ' If a confirmed picker is met again on a later tick, the same row is found and
                  ' confirmed again.
                  Return True
              End Function)
    End Sub

    ''' <summary>A price class (BarHospitalPriceNisba) and a doctor's card with it (BarHospitalDoctor; share: his percentage
    ''' of what he bills): the service invoice lists only priced doctors.</summary>
    Friend Shared Sub PricedDoctor(main As FrmMain, doctor As String, specialty As String, priceClass As String, increase As String, Optional share As String = Nothing)
        Dim prices = Open(Of FrmPrice)(main, "BarHospitalPriceNisba")
        Try
            Field(prices, "PriceName").Text = priceClass
            Field(prices, "PriceNisba").Text = increase
            ' A new class with the increase of another is refused («توجد فئة سعرية بنفس نسبة الزيادة»), and the card then
            ' finds no class of this name: each caller its own increase.
            Click(prices, "BtnSave")
        Finally
            prices.Close()
        End Try
        Dim card = Open(Of FrmDoctor)(main, "BarHospitalDoctor")
        Try
            Field(card, "DocName").Text = doctor
            Field(card, "takhasos").Text = specialty
            If share IsNot Nothing Then Field(card, "DocNisba").Text = share
            ' The class is picked by name in the card's picker, and the assertion stops the helper
            ' early if the picker did not set it.
            Picking(card, "PriceName_ButtonClick", priceClass)
            Assert.Equal(priceClass, Field(card, "PriceName").Text)
            ' The card's save result is not checked here; callers find the doctor through later
            ' pickers.
            Click(card, "BtnSave")
        Finally
            card.Close()
        End Try
    End Sub

    Friend Shared Function SignedInMain() As FrmMain
        ' The licence delegate returns True for the one tag given and Nothing for every other tag;
        ' it is set before FrmMain is constructed.
        Licence(Function(tag) If(tag = "إدارة المستشفيات", True, CType(Nothing, Boolean?)))
        Return New FrmMain()
    End Function

    Private Shared Function Open(Of T As Form)(main As FrmMain, bar As String) As T
        ' Bar items are private properties of FrmMain, read by name through reflection as
        ' DevExpress BarItems.
        Dim item = CType(GetType(FrmMain).GetProperty(bar, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
        Dim shown = Boxes(AddressOf item.PerformClick)
        ' This is the first open window of type T, so screens of the same type are closed in
        ' Finally blocks before the type is opened again.
        Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault()
        ' If the click opened no such window, the exception carries the bar name and the texts of
        ' the boxes the click raised.
        If form Is Nothing Then Throw New InvalidOperationException(bar & ": " & shown)
        Return form
    End Function

    Friend Shared Function Key(form As Control, handler As String) As String
        ' Enter is sent to the named private KeyDown handler with a Nothing sender inside Boxes,
        ' and the box texts are returned.
        Return Boxes(Sub() form.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {Nothing, New KeyEventArgs(Keys.Enter)}))
    End Function

    ''' <summary>Registers a private patient on FrmSick (BarHospitalSick) and returns his file number.</summary>
    Friend Shared Function Registered(main As FrmMain, names As String(), mobile As String) As String
        Dim card = Open(Of FrmSick)(main, "BarHospitalSick")
        Try
            ' names must hold at least four entries, one for each field from name_1 to name_4.
            For i = 0 To 3
                Field(card, "name_" & (i + 1)).Text = names(i)
            Next
            ' Sex takes index 1 here; the patient-card test uses index 0.
            CType(Field(card, "Sex"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 1
            CType(Field(card, "ChPrivate"), DevExpress.XtraEditors.CheckEdit).Checked = True
            Field(card, "Mobile").Text = mobile
            ' A clean save with no box at all is required before the number is read.
            Assert.Equal("", Click(card, "BtnSave"))
            ' The save fills SickNo, and it is read before the Finally closes the card.
            Return Field(card, "SickNo").Text
        Finally
            card.Close()
        End Try
    End Function

    ''' <summary>Links the doctor to the department of the type (else the first of each) on FrmDocEiada (BarHospitalDoctorEiada);
    ''' returns the type and department names.</summary>
    Friend Shared Function Linked(main As FrmMain, doctor As String, Optional type As String = Nothing, Optional department As String = Nothing) As String()
        Dim links = Open(Of FrmDocEiada)(main, "BarHospitalDoctorEiada")
        Try
            ' A Nothing type or department takes the first row of each picker.
            Picking(links, "EiadaTypeName_ButtonClick", type)
            Picking(links, "EiadaName_ButtonClick", department)
            ' btn_add_doc_Click opens the doctor picker like the other handlers, so the same
            ' Picking call adds him.
            Picking(links, "btn_add_doc_Click", doctor)
            Assert.Equal("", Click(links, "BtnSave"))
            Dim list = CType(Member(links, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' The saved link list must contain his name in its DocName column.
            Assert.Contains(doctor, Enumerable.Range(0, list.RowCount).Select(Function(r) CStr(list.GetRowCellValue(r, "DocName"))))
            ' The names are read back from the fields, whatever the first rows were, and later
            ' screens pick by these names.
            Return {Field(links, "EiadaTypeName").Text, Field(links, "EiadaName").Text}
        Finally
            links.Close()
        End Try
    End Function

    ''' <summary>
    ''' The card must refuse the first mobile with the screen's message and save with the second. It
    ''' must clear on new and then load the patient back by his number, with the four names joined.
    ''' </summary>
    <Fact>
    Public Sub PatientCardRegistersAPatientAndLoadsItBackByItsNumber()
        Dim main = SignedInMain()
        Dim card = Open(Of FrmSick)(main, "BarHospitalSick")
        Try
            For Each part In {({"name_1", "Ahmed"}), ({"name_2", "Salem"}), ({"name_3", "Omar"}), ({"name_4", "Fitouri"})}
                Field(card, part(0)).Text = part(1)
            Next
            CType(Field(card, "Sex"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            CType(Field(card, "ChPrivate"), DevExpress.XtraEditors.CheckEdit).Checked = True
            Field(card, "Mobile").Text = "0812345678"
            Assert.Contains("الرجــاء التـأكـد مـن رقـم هـاتــف الـمـريــض", Click(card, "BtnSave"))
            Field(card, "Mobile").Text = "0912345678"
            Assert.Equal("", Click(card, "BtnSave"))
            Dim number = Field(card, "SickNo").Text
            ' CDec fails on an empty number, so an unsaved card fails here.
            Assert.NotEqual(0D, CDec(number))
            Click(card, "BtnNew")
            ' «جديد» starts a blank patient: no number or name of the last one.
            Assert.Equal("||", Field(card, "SickNo").Text & "|" & Field(card, "SickName").Text & "|" & Field(card, "name_1").Text)
            Field(card, "SickNo").Text = number
            Key(card, "SickNo_KeyDown")
            Assert.Equal("Ahmed Salem Omar Fitouri", Field(card, "SickName").Text)
            ' Brackets, dashes and spaces are stripped first, so a formatted mobile still contains
            ' the typed digits.
            Assert.Contains("0912345678", Field(card, "Mobile").Text.Replace("(", "").Replace(")", "").Replace("-", "").Replace(" ", ""))
        Finally
            card.Close()
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A name alone must be refused. With a specialty the card saves with its accounts message,
    ''' clears on new, and loads the doctor back from a double-click on his list row.
    ''' </summary>
    <Fact>
    Public Sub DoctorCardSavesADoctorWithHisAccountAndListsHim()
        Dim main = SignedInMain()
        Dim card = Open(Of FrmDoctor)(main, "BarHospitalDoctor")
        Try
            Field(card, "DocName").Text = "Dr. Huda Mansour"
            Assert.Contains("الرجـاء التـأكـد مـن إدخـال كـافة الـبـيـانات", Click(card, "BtnSave"))
            Field(card, "takhasos").Text = "Pathology"
            Dim saved = Click(card, "BtnSave")
            Assert.Contains("تم حفظ الحسابات  بنجاح", saved)
            ' «جديد» starts a blank doctor: no number, name or speciality of the last one.
            Click(card, "BtnNew")
            Assert.Equal("||", Field(card, "DocNo").Text & "|" & Field(card, "DocName").Text & "|" & Field(card, "takhasos").Text)
            ' The list shows him; a double-click loads him back, which it does only with his account (the load joins TblTree).
            Dim list = CType(card.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(card), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Single requires exactly one row with this name in the class's database.
            list.FocusedRowHandle = Enumerable.Range(0, list.RowCount).Single(Function(r) CStr(list.GetRowCellValue(r, "DocName")) = "Dr. Huda Mansour")
            ' The load runs inside Boxes, so a box it raises is answered.
            Boxes(Sub() card.GetType().GetMethod("GridView_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(card, {Nothing, EventArgs.Empty}))
            Assert.Equal("Dr. Huda Mansour", Field(card, "DocName").Text)
            Assert.Equal("Pathology", Field(card, "takhasos").Text)
        Finally
            card.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DoctorsAccountIsNumberedAfterTheLastAccountUnderTheDoctorsParent()
        Dim main = SignedInMain()
        ' The doctors' parent (number P) already holds an account numbered P & "0" & P (parent "12": "12012"); the next
        ' doctor's account follows it ("12013").
        Dim parent = CLng(SalesTests.Scalar("SELECT TOP (1) TreeID_HospitalDoctor FROM dbo.TblTreeStatic"))
        Dim parentNum = CStr(SalesTests.Scalar("SELECT TreeNum FROM dbo.TblTree WHERE TreeID=@p0", parent)).Trim()
        Dim last = parentNum & "0" & parentNum
        ' A sibling account numbered last is inserted under the parent, one level deeper, with the
        ' parent's type and currency. The doctor's new account then has that number to follow.
        SalesTests.Scalar("INSERT dbo.TblTree (TreeParentID, TreeLevel, TreeNum, TreeName, TreeType, MelsavelFirstMa, MelsavelFirstDa, HideTree, TreeCurrID, TreeCostID) " &
                             "SELECT TreeID, TreeLevel + 1, @p1, N'Doctors before', TreeType, 0, 0, 0, TreeCurrID, 0 FROM dbo.TblTree WHERE TreeID=@p0", parent, last)
        Dim card = Open(Of FrmDoctor)(main, "BarHospitalDoctor")
        Try
            Field(card, "DocName").Text = "Dr. Sami Numbered"
            Field(card, "takhasos").Text = "Cardiology"
            Assert.Contains("تم حفظ الحسابات  بنجاح", Click(card, "BtnSave"))
            ' CLng requires an all-digit number: "12012" plus 1 gives "12013", the number the
            ' doctor's account must carry.
            Assert.Equal((CLng(last) + 1).ToString(), CStr(SalesTests.Scalar("SELECT TreeNum FROM dbo.TblTree WHERE TreeParentID=@p0 AND TreeName=N'Dr. Sami Numbered'", parent)))
        Finally
            card.Close()
            ' Only the inserted row is deleted, by parent and number; the doctor's own account
            ' stays.
            SalesTests.Scalar("DELETE dbo.TblTree WHERE TreeParentID=@p0 AND TreeNum=@p1", parent, last)
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' An empty save must be refused. A named, numbered and priced double room must save, and its
    ''' list must show it with 2 beds at 150.
    ''' </summary>
    <Fact>
    Public Sub RoomsScreenMakesARoomThatItsListShowsWithBedsAndPrice()
        Dim main = SignedInMain()
        Dim rooms = Open(Of FrmRoom)(main, "BarHospitalRooms")
        Try
            Assert.Contains("الرجـاء التأكد من إدخال كافة البيانات المطلوبة", Click(rooms, "BtnSave"))
            Field(rooms, "ItemName").Text = "Ward A"
            Field(rooms, "ItemNo").Text = "A101"
            Field(rooms, "ItemSar").Text = "150"
            ' A double room: the screen sets its two beds.
            CType(Field(rooms, "RoomType"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 1
            Assert.Equal("", Click(rooms, "BtnSave"))
            ' The list is filled in the background after the save.
            Dim list = CType(Member(rooms, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            Dim listed = Function() Enumerable.Range(0, list.RowCount).Where(Function(r) CStr(list.GetRowCellValue(r, "ItemName")) = "Ward A").ToList()
            ' The wait runs inside Boxes, so a box raised while the list fills is answered and
            ' makes the result non-empty. DoEvents lets the background fill reach the grid.
            Assert.Equal("", Boxes(Sub()
                                       Dim until = Now.AddSeconds(20)
                                       Do While Now < until AndAlso listed().Count = 0
                                           Application.DoEvents()
                                       Loop
                                   End Sub))
            ' Single fails if the room name appears twice.
            Dim row = listed().Single()
            Assert.Equal("A101", CStr(list.GetRowCellValue(row, "ItemNo")))
            Assert.Equal(2D, CDec(list.GetRowCellValue(row, "RoomCount")))
            Assert.Equal(150D, CDec(list.GetRowCellValue(row, "ItemSar")))
        Finally
            rooms.Close()
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Admits a patient registered on FrmSick with a doctor saved on his card and linked to a department, to a bed
    ''' of a double room made on FrmRoom at its price, all picked on FrmSickEwa (BarHospitalFileEnter; no bed first: the
    ''' screen's message). Returns the saved file, still open, with the type and department names.</summary>
    Friend Shared Function Admitted(main As FrmMain, room As String, price As String, names As String(), mobile As String, doctor As String, ByRef unit As String()) As FrmSickEwa
        ' The room is made first at the given price, as a double room, so bed_no later offers two
        ' beds.
        Dim rooms = Open(Of FrmRoom)(main, "BarHospitalRooms")
        Try
            Field(rooms, "ItemName").Text = room
            Field(rooms, "ItemSar").Text = price
            CType(Field(rooms, "RoomType"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 1
            Assert.Equal("", Click(rooms, "BtnSave"))
        Finally
            rooms.Close()
        End Try
        Dim patient = Registered(main, names, mobile)
        Dim card = Open(Of FrmDoctor)(main, "BarHospitalDoctor")
        Try
            Field(card, "DocName").Text = doctor
            Field(card, "takhasos").Text = "Internal medicine"
            ' The doctor's card is saved without a price class, and its result is not checked.
            Click(card, "BtnSave")
        Finally
            card.Close()
        End Try
        ' The admission offers only the doctors linked to its department (FrmDocEiada).
        unit = Linked(main, doctor)
        ' The file is returned open, and the caller must close it.
        Dim file = Open(Of FrmSickEwa)(main, "BarHospitalFileEnter")
        Field(file, "SickNo").Text = patient
        Key(file, "SickNo_KeyDown")
        Picking(file, "EiadaTypeName_ButtonClick", unit(0))
        Picking(file, "EiadaName_ButtonClick", unit(1))
        Picking(file, "DocName_ButtonClick", doctor)
        Picking(file, "ItemName_ButtonClick", room)
        Assert.Contains("يـجــب إدخـال رقـم الـسـريـر أولاً", Click(file, "BtnSave"))
        ' The first entry of bed_no picks a bed for the save that follows.
        CType(Member(file, "bed_no"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
        Assert.Equal("", Click(file, "BtnSave"))
        Return file
    End Function

    Private Shared Sub FromFile(file As FrmSickEwa)
        ' Calls the file's private OpenDischargeDialog; Discharge expects that call to bring up
        ' FrmAdmissionDischarge.
        file.GetType().GetMethod("OpenDischargeDialog", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(file, Nothing)
    End Sub

    ''' <summary>Discharges the patient now (FrmAdmissionDischarge's confirm); a room invoice that follows is passed to
    ''' invoice, else closed.</summary>
    Private Shared Function Discharge(open As Action, Optional invoice As Action(Of FrmSickFatora) = Nothing) As String
        ' confirmed and billed make each step happen once across repeated ticks. giveUp closes the
        ' dialog after 30 seconds, and early holds the status shown for an exit dated before the
        ' entry.
        Dim confirmed = False, billed = False, giveUp = Now.AddSeconds(30), early = ""
        Boxes(open,
              Function(box)
                  ' A room invoice is handed to invoice once, and later ticks that meet it return
                  ' True. Without an invoice callback, the window falls through to the next check
                  ' and Boxes answers or closes it.
                  If TypeOf box Is FrmSickFatora AndAlso invoice IsNot Nothing Then
                      If billed Then Return True
                      billed = True
                      invoice(CType(box, FrmSickFatora))
                      ' The invoice window is closed if it is still visible after the callback.
                      If box.Visible Then box.Close()
                      Return True
                  End If
                  ' Windows other than the discharge dialog are left to Boxes.
                  If Not TypeOf box Is FrmAdmissionDischarge Then Return False
                  Dim confirm = CType(Field(box, "BtnConfirm"), Button)
                  ' After the confirm, or past the deadline, the dialog is closed instead of being
                  ' clicked again.
                  If confirmed OrElse Now > giveUp Then
                      box.Close()
                  ElseIf confirm.Enabled AndAlso early = "" Then
                      ' An exit before the entry first: the dialog's own status, and no confirm.
                      Dim exitDate = CType(Field(box, "ExitDate"), DevExpress.XtraEditors.DateEdit)
                      ' The exit date is set to yesterday, the status is read, and today is
                      ' restored. A confirm still enabled on the early date is marked in the
                      ' recorded text.
                      exitDate.EditValue = Today.AddDays(-1)
                      ' The probe stops only once early is non-empty, so an empty status with a
                      ' disabled confirm lets the probe run again on the next tick.
                      early = Field(box, "StatusLabel").Text & If(confirm.Enabled, " (confirm enabled)", "")
                      exitDate.EditValue = Today
                  ElseIf confirm.Enabled Then
                      confirmed = True
                      ' Confirmation happens on a tick after the probe, once today has been
                      ' restored.
                      confirm.PerformClick()
                  End If
                  Return True
              End Function)
        ' Returns the probe's status, or "" if no probe recorded one.
        Return early
    End Function

    <Fact>
    Public Sub PatientIsAdmittedWithHisDoctorToABedOfARoomMadeOnTheRoomsScreenAndDischarged()
        Dim main = SignedInMain()
        Dim unit As String() = Nothing
        Dim file = Admitted(main, "Ward B", "200", {"Salma", "Ali", "Omar", "Zawi"}, "0923456789", "Dr. Karim Nouri", unit)
        Dim type = unit(0), department = unit(1)
        Dim admission As String
        Try
            Dim bed = CType(Member(file, "bed_no"), DevExpress.XtraEditors.ComboBoxEdit)
            ' The bed's text is kept for comparison after the reload.
            Dim chosen = bed.Text
            admission = Field(file, "EnterNo").Text
            Assert.NotEqual(0D, CDec(admission))
            ' New clears the file, and the admission number with Enter then reloads it.
            file.GetType().GetMethod("BtnNew_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(file, {Nothing, Nothing})
            Field(file, "EnterNo").Text = admission
            Key(file, "EnterNo_KeyDown")
            Assert.Equal("Salma Ali Omar Zawi", Field(file, "SickName").Text)
            Assert.Equal("Dr. Karim Nouri", Field(file, "DocName").Text)
            Assert.Equal("Ward B", Field(file, "ItemName").Text)
            Assert.Equal(chosen, bed.Text)
            ' Discharged from the file (FrmAdmissionDischarge, now): its confirm closes the admission, which the file shows.
            Assert.Equal("وقت الخروج قبل وقت الدخول؛ صحّحه.", Discharge(Sub() FromFile(file)))
            ' Member gives the status label as an Object, so its Text is read through CallByName;
            ' the date is formatted yyyy-MM-dd.
            Assert.Contains("مغلق بالخروج " & Today.ToString("yyyy-MM-dd"), CStr(CallByName(Member(file, "StatusLabel"), "Text", CallType.Get)))
        Finally
            file.Close()
        End Try
        ' His service invoice: the admission's number brings him; a service picked from the department's quick list becomes its line.
        Dim bill = Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
        Try
            ' The admission number with Enter loads the patient into the invoice.
            Field(bill, "EnterNo").Text = admission
            Key(bill, "EnterNo_KeyDown")
            Assert.Equal("Salma Ali Omar Zawi", Field(bill, "SickName").Text)
            ' A save before a period is chosen must be refused.
            Assert.Contains("يـجــب إخـتـيـار الـفـتـرة أولاً", Click(bill, "BtnSave"))
            CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Picking(bill, "EiadaTypeName_ButtonClick", type)
            Picking(bill, "EiadaName_ButtonClick", department)
            Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
            ' The invoice takes the first row of the department's quick list; no doctor is picked
            ' on this invoice.
            Dim service = CType(quick.Properties.DataSource, DataTable).Rows(0)
            quick.EditValue = service("ItemID")
            Assert.Equal("", Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing)))
            Dim lines = CType(Member(bill, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            Assert.Equal(CStr(service("ItemName")), CStr(lines.GetRowCellValue(0, "ItemName")))
        Finally
            bill.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ServiceInvoiceOfADoctorWithAPriceClassIsSavedAndLoadsBackByItsNumber()
        Dim main = SignedInMain()
        ' The price class (BarHospitalPriceNisba), then the doctor's card with it: the invoice lists only priced doctors.
        Dim prices = Open(Of FrmPrice)(main, "BarHospitalPriceNisba")
        Try
            Field(prices, "PriceName").Text = "Outpatient"
            Assert.Contains("الرجـاء إدخـال نـسـبـة الـزيـادة أولاً", Click(prices, "BtnSave"))
            Field(prices, "PriceNisba").Text = "10"
            Assert.Equal("", Click(prices, "BtnSave"))
            Dim list = CType(Member(prices, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Each row joins name, a space and the percentage cell, so that cell must read "10 %".
            Assert.Contains("Outpatient 10 %", Enumerable.Range(0, list.RowCount).Select(Function(r) CStr(list.GetRowCellValue(r, "PriceName") & " " & list.GetRowCellValue(r, "PriceNisba"))))
        Finally
            prices.Close()
        End Try
        Dim card = Open(Of FrmDoctor)(main, "BarHospitalDoctor")
        Try
            Field(card, "DocName").Text = "Dr. Rami Saad"
            Field(card, "takhasos").Text = "Family medicine"
            Picking(card, "PriceName_ButtonClick", "Outpatient")
            Assert.Contains("تم حفظ الحسابات  بنجاح", Click(card, "BtnSave"))
        Finally
            card.Close()
        End Try
        Dim unit = Linked(main, "Dr. Rami Saad")
        Dim patient = Registered(main, {"Mona", "Adel", "Omar", "Tarhuni"}, "0921234567")
        Dim bill = Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
        Dim services As List(Of DataRow), number As String
        Try
            Field(bill, "SickNo").Text = patient
            Key(bill, "SickNo_KeyDown")
            CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Picking(bill, "EiadaTypeName_ButtonClick", unit(0))
            Picking(bill, "EiadaName_ButtonClick", unit(1))
            Picking(bill, "DocName_ButtonClick", "Dr. Rami Saad")
            Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
            ' The invoice takes at most the first two rows of the quick list; the report and
            ' grouped-print checks below expect two.
            services = CType(quick.Properties.DataSource, DataTable).Rows.Cast(Of DataRow)().Take(2).ToList()
            For Each line In services
                quick.EditValue = line("ItemID")
                Assert.Equal("", Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing)))
            Next
            ' A cash invoice asks for its payment; the payment screen's approval saves it.
            Assert.Equal("", Boxes(AddressOf CType(Field(bill, "BtnSave"), Button).PerformClick,
                                   Function(box) TypeOf box Is FrmSadad AndAlso Boxes(AddressOf CType(Field(box, "BtnOk"), Button).PerformClick) = ""))
            ' The number the save filled in; CDec fails if it stayed empty.
            number = Field(bill, "FatoraID").Text
            Assert.NotEqual(0D, CDec(number))
        Finally
            bill.Close()
        End Try
        ' The services movement report (BarHospitalKhedmaHaraka) lists the invoice's lines for the patient.
        Dim report = Open(Of FrmHarakatKhedma)(main, "BarHospitalKhedmaHaraka")
        Try
            Field(report, "SickNo").Text = patient
            Click(report, "btn_Search")
            Dim rows = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Both sides are sorted "service doctor number" strings, so line order in the report
            ' does not matter.
            Assert.Equal(services.Select(Function(r) CStr(r("ItemName")) & " Dr. Rami Saad " & number).OrderBy(Function(t) t),
                         Enumerable.Range(0, rows.RowCount).Select(Function(r) CStr(rows.GetRowCellValue(r, "ItemName") & " " & rows.GetRowCellValue(r, "DocName") & " " & rows.GetRowCellValue(r, "FatoraID"))).OrderBy(Function(t) t))
            ' Printed grouped with only the private box ticked, the report totals the patient's two services; with only the
            ' company box ticked, none of his (private) invoice is left and no report opens.
            Dim grouped = Function(privateOnly As Boolean)
                              ' Both boxes are ticked and then one is cleared, so each call starts
                              ' from the same state; privateOnly True keeps the private box.
                              CType(Member(report, "ch_private"), DevExpress.XtraEditors.CheckEdit).Checked = True
                              CType(Member(report, "ch_company"), DevExpress.XtraEditors.CheckEdit).Checked = True
                              CType(Member(report, If(privateOnly, "ch_company", "ch_private")), DevExpress.XtraEditors.CheckEdit).Checked = False
                              Dim count = 0
                              ' The print is run through ClinicCardTests.Within, and count takes
                              ' the row count of the preview report's DataTable.
                              ClinicCardTests.Within(Of FrmReport)(AddressOf CType(Member(report, "ReportActionBtnPrint_2"), DevExpress.XtraBars.BarItem).PerformClick,
                                  Sub(preview) count = CType(CType(CType(Member(preview, "docViewer"), DevExpress.XtraPrinting.Preview.DocumentViewer).DocumentSource, DevExpress.XtraReports.UI.XtraReport).DataSource, DataTable).Rows.Count)
                              Return count
                          End Function
            ' Private only gives the two lines; company only gives 0, which stays 0 when no
            ' preview opens.
            Assert.Equal({2, 0}, {grouped(True), grouped(False)})
            ' With no birth date (nor recorded age) in his file, the invoice opened by its number and «طباعة» right-clicked
            ' previews it, its age left at 0.
            SalesTests.Scalar("UPDATE dbo.TblSick SET BirthDate=NULL, AgeMonths=NULL WHERE SickNo=@p0", CLng(patient))
            Dim again = Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
            Try
                Field(again, "FatoraID").Text = number
                Key(again, "FatoraID_KeyDown")
                Dim age As Object = Nothing
                ' The print handler is called with right-button mouse args inside Within, and no
                ' box may be shown.
                Assert.Equal("", ClinicCardTests.Within(Of FrmReport)(Sub() again.GetType().GetMethod("BtnPrint_MouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(again, {Nothing, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)}),
                    Sub(preview) age = CType(CType(Member(preview, "docViewer"), DevExpress.XtraPrinting.Preview.DocumentViewer).DocumentSource, DevExpress.XtraReports.UI.XtraReport).Parameters("age").Value))
                ' Convert.ToString keeps the comparison independent of the parameter's value type.
                Assert.Equal("0", Convert.ToString(age))
            Finally
                again.Close()
            End Try
        Finally
            report.Close()
            Licence(Nothing)
        End Try
    End Sub
    <Fact>
    Public Sub ServiceInvoiceLeavesThePatientNumberAsTypedUntilEnter()
        Dim main = SignedInMain()
        Dim bill = Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
        Try
            ' A digit typed after "98765" neither resets the invoice nor empties the number typed so far.
            Field(bill, "SickNo").Text = "98765"
            ' D4 is a digit key, not Enter; the handler must raise no box and leave "98765" in the
            ' field.
            Assert.Equal("", Boxes(Sub() bill.GetType().GetMethod("SickNo_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, {Nothing, New KeyEventArgs(Keys.D4)})))
            Assert.Equal("98765", Field(bill, "SickNo").Text)
        Finally
            bill.Close()
            Licence(Nothing)
        End Try
    End Sub
    <Fact>
    Public Sub DischargeWithTheAutomaticRoomInvoiceSwitchedOnSavesTheRoomInvoiceThatTheFileAndTheServicesMovementShow()
        Dim main = SignedInMain()
        Dim unit As String() = Nothing
        ' Setting returns the texts of the boxes raised by the settings save; none are expected.
        Assert.Equal("", Setting(main, True))
        Dim file As FrmSickEwa = Nothing, invoice As Long
        Try
            file = Admitted(main, "Ward C", "180", {"Huda", "Nuri", "Ali", "Fellah"}, "0924567890", "Dr. Samir Abdalla", unit)
            Dim patient = Field(file, "SickNo").Text
            ' The confirm opens the room invoice ready (a deferred invoice of the stay's days at the room's price); «تخزين» saves it.
            Dim saved = ""
            ' The callback saves the room invoice and records the window caption with the save's
            ' boxes, which appear only in the failure message.
            Discharge(Sub() FromFile(file), Sub(bill)
                                saved = bill.Text & " | " & Click(bill, "BtnSave")
                                ' SavedRoomInvoiceID is read from the invoice window after its
                                ' save, and a value of 0 fails the next assertion.
                                invoice = bill.SavedRoomInvoiceID
                            End Sub)
            Assert.True(invoice > 0, saved)
            Assert.Contains("فاتورة الإيواء رقم " & invoice & " (1 يوم).", CStr(CallByName(Member(file, "StatusLabel"), "Text", CallType.Get)))
            file.Close()
            Dim report = Open(Of FrmHarakatKhedma)(main, "BarHospitalKhedmaHaraka")
            Try
                Field(report, "SickNo").Text = patient
                Click(report, "btn_Search")
                Dim rows = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' Quantity and sum are formatted with "0.###", so one day at 180 reads "1 180".
                Assert.Equal({"Ward C 1 180 " & invoice}, Enumerable.Range(0, rows.RowCount).Select(Function(r) rows.GetRowCellValue(r, "ItemName") & " " & CDec(rows.GetRowCellValue(r, "Kmia")).ToString("0.###") & " " & CDec(rows.GetRowCellValue(r, "Sum")).ToString("0.###") & " " & CStr(rows.GetRowCellValue(r, "FatoraID"))))
            Finally
                report.Close()
            End Try
        Finally
            ' file is Nothing when Admitted threw before returning.
            If file IsNot Nothing Then file.Close()
            ' The automatic room invoice is switched off again, so later Discharge calls in this
            ' class meet no room invoice.
            Setting(main, False)
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub LabRequestMadeFromTheWorklistIsListedThereAndItsResultsEditorAsksForAResult()
        Dim main = SignedInMain()
        Dim patient = Registered(main, {"Rania", "Saleh", "Omar", "Gharyani"}, "0925678901")
        Dim worklist = Open(Of FrmLabWorklist)(main, "BarHospitalLabResult")
        Try
            ' A new request before a lab department is chosen: the worklist's own line.
            Click(worklist, "BtnNewRequest")
            ' The worklist's own status line is expected, with no box.
            Assert.Equal("اختر قسم المختبر أولاً.", Field(worklist, "StatusLabel").Text)
            ' Enter on the department field opens FrmMedicalDepartmentSearch. The pick focuses the
            ' first child of the tree's first root and presses select, returning True so Boxes
            ' leaves that window to its own button.
            Boxes(Sub() worklist.GetType().GetMethod("DepartmentKey", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(worklist, {Nothing, New KeyEventArgs(Keys.Enter)}),
                  Function(box)
                      If Not TypeOf box Is FrmMedicalDepartmentSearch Then Return False
                      Dim tree = CType(Member(box, "DepartmentTree"), DevExpress.XtraTreeList.TreeList)
                      tree.FocusedNode = tree.Nodes(0).Nodes(0)
                      Click(box, "BtnSelect")
                      Return True
                  End Function)
            ' The lab department's new request is a service invoice of its analyses (two from its quick list), paid and saved.
            Dim shown = Click(worklist, "BtnNewRequest")
            ' The request invoice opens non-modally, so Boxes leaves it open and it is found among
            ' the open forms.
            Dim bill = Application.OpenForms.OfType(Of FrmSickFatora)().FirstOrDefault()
            Assert.True(bill IsNot Nothing, shown & " | " & Field(worklist, "StatusLabel").Text)
            Dim tests As List(Of String), number As String
            Try
                Field(bill, "SickNo").Text = patient
                Key(bill, "SickNo_KeyDown")
                CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
                Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
                Dim analyses = CType(quick.Properties.DataSource, DataTable).Rows.Cast(Of DataRow)().Take(2).ToList()
                tests = analyses.Select(Function(r) CStr(r("ItemName"))).ToList()
                For Each line In analyses
                    quick.EditValue = line("ItemID")
                    Assert.Equal("", Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing)))
                Next
                Dim paid = ""
                ' paid records the first payment screen's press; a payment screen met again on a
                ' later tick is closed rather than paid twice.
                Dim saving = Boxes(AddressOf CType(Field(bill, "BtnSave"), Button).PerformClick,
                                   Function(box)
                                       If Not TypeOf box Is FrmSadad Then Return False
                                       If paid <> "" Then box.Close() Else paid = "paid " & Boxes(AddressOf CType(Field(box, "BtnOk"), Button).PerformClick)
                                       Return True
                                   End Function)
                ' A paid value of exactly "paid " means BtnOk raised no box.
                Assert.True(saving = "" AndAlso paid = "paid ", saving & " | " & paid)
                number = Field(bill, "FatoraID").Text
                Assert.NotEqual(0D, CDec(number))
            Finally
                bill.Close()
            End Try
            ' The worklist lists the request; its results editor shows its analyses, refuses a save without a result, saves a result
            ' of each analysis and shows it again, approves them and previews the request's report.
            Click(worklist, "BtnRefresh")
            Dim view = CType(Member(worklist, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Single requires exactly one worklist row for this invoice.
            Dim row = Enumerable.Range(0, view.RowCount).Single(Function(r) CStr(view.GetRowCellValue(r, "FatoraID")) = number)
            Assert.Equal("Rania Saleh Omar Gharyani", CStr(view.GetRowCellValue(row, "SickName")))
            view.FocusedRowHandle = row
            Dim refused = "", entered = False, saved = "", approved = "", printed = "", report = ""
            Dim listed As New List(Of String), shownAgain As New List(Of String)
            Boxes(AddressOf CType(Field(worklist, "BtnResult"), Button).PerformClick,
                  Function(box)
                      If Not TypeOf box Is FrmLabRequestEditor Then Return False
                      ' entered confines the editor work to the first tick; later ticks return
                      ' True and leave the editor alone.
                      If entered Then Return True
                      entered = True
                      Dim grouped = CType(Member(box, "GroupedView"), DevExpress.XtraGrid.Views.Grid.GridView)
                      Dim lines = CType(grouped.DataSource, DataTable)
                      listed.AddRange(lines.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("TestName"))).Distinct())
                      ' (Each press answers the boxes it shows, leaving the editor itself open.)
                      Dim press = Function(button As String) Boxes(AddressOf CType(Field(box, button), Button).PerformClick, Function(f) f Is box) & " " & Field(box, "StatusLabel").Text
                      refused = press("BtnSave")
                      ' The first row of each MedicalServiceID group gets "5", one result per
                      ' analysis, so two analyses give two saved results.
                      For Each first In lines.Rows.Cast(Of DataRow)().GroupBy(Function(r) r("MedicalServiceID")).Select(Function(g) g.First())
                          first("ValueText") = "5"
                      Next
                      saved = press("BtnSave")
                      ' The data source is read again after the save, in case the editor bound a
                      ' new table.
                      lines = CType(grouped.DataSource, DataTable)
                      shownAgain.AddRange(lines.Rows.Cast(Of DataRow)().Where(Function(r) Convert.ToString(r("ValueText")) = "5").Select(Function(r) CStr(r("TestName"))))
                      approved = press("BtnApproveAll")
                      ' The print's pick leaves the editor alone, exports the preview's report to
                      ' text through a memory stream, and closes the preview.
                      printed = Boxes(AddressOf CType(Field(box, "BtnPrint"), Button).PerformClick,
                                      Function(preview)
                                          If preview Is box Then Return True
                                          If Not TypeOf preview Is FrmReport Then Return False
                                          Dim document = CType(CType(Member(preview, "docViewer"), DevExpress.XtraPrinting.Preview.DocumentViewer).DocumentSource, DevExpress.XtraReports.UI.XtraReport)
                                          Using stream As New IO.MemoryStream()
                                              document.ExportToText(stream, New DevExpress.XtraPrinting.TextExportOptions())
                                              report = System.Text.Encoding.UTF8.GetString(stream.ToArray())
                                          End Using
                                          preview.Close()
                                          Return True
                                      End Function) & " " & Field(box, "StatusLabel").Text
                      ' The editor is closed inside Boxes, so boxes raised on closing are
                      ' answered.
                      Boxes(AddressOf box.Close)
                      Return True
                  End Function)
            Assert.Contains("أدخل نتيجة تحليل واحد على الأقل قبل الحفظ.", refused)
            ' The analysis names in the editor must equal, once sorted, the names taken from the
            ' quick list.
            Assert.Equal(tests.OrderBy(Function(t) t), listed.OrderBy(Function(t) t))
            Assert.True(saved.Contains("حُفظت نتائج 2 تحليل"), saved)
            Assert.Equal(listed.OrderBy(Function(t) t), shownAgain.OrderBy(Function(t) t))
            Assert.True(approved.Contains("صودق على 2 تحليل"), approved)
            Assert.True(listed.All(Function(t) report.Contains(t)) AndAlso report.Contains("Rania"), printed & " | " & report)
        Finally
            worklist.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ResultsEditorCopiesThePatientsPreviousResultOfAnAnalysisIntoHisNextRequestOfIt()
        Dim main = SignedInMain()
        Dim patient = Registered(main, {"Huda", "Salem", "Ali", "Zawi"}, "0925678902")
        Dim worklist = Open(Of FrmLabWorklist)(main, "BarHospitalLabResult")
        Try
            Boxes(Sub() worklist.GetType().GetMethod("DepartmentKey", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(worklist, {Nothing, New KeyEventArgs(Keys.Enter)}),
                  Function(box)
                      If Not TypeOf box Is FrmMedicalDepartmentSearch Then Return False
                      Dim tree = CType(Member(box, "DepartmentTree"), DevExpress.XtraTreeList.TreeList)
                      tree.FocusedNode = tree.Nodes(0).Nodes(0)
                      Click(box, "BtnSelect")
                      Return True
                  End Function)
            ' Two paid requests of the same analysis: the first one's result is saved, the second one's editor copies it
            ' from the test's menu (Copy previous result).
            Dim saved = "", copied = ""
            ' The "7" pass makes the first request and saves 7 as its result; the "" pass makes
            ' the second request and copies instead.
            For Each value In {"7", ""}
                Click(worklist, "BtnNewRequest")
                Dim bill = Application.OpenForms.OfType(Of FrmSickFatora)().First()
                Dim number As String
                Try
                    Field(bill, "SickNo").Text = patient
                    Key(bill, "SickNo_KeyDown")
                    CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
                    Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
                    ' Both requests take the first row of the quick list.
                    quick.EditValue = CType(quick.Properties.DataSource, DataTable).Rows(0)("ItemID")
                    Assert.Equal("", Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing)))
                    Dim paid = ""
                    Boxes(AddressOf CType(Field(bill, "BtnSave"), Button).PerformClick,
                          Function(box)
                              If Not TypeOf box Is FrmSadad Then Return False
                              If paid <> "" Then box.Close() Else paid = "paid " & Boxes(AddressOf CType(Field(box, "BtnOk"), Button).PerformClick)
                              Return True
                          End Function)
                    number = Field(bill, "FatoraID").Text
                Finally
                    bill.Close()
                End Try
                Click(worklist, "BtnRefresh")
                Dim view = CType(Member(worklist, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                view.FocusedRowHandle = Enumerable.Range(0, view.RowCount).Single(Function(r) CStr(view.GetRowCellValue(r, "FatoraID")) = number)
                Dim entered = False
                Boxes(AddressOf CType(Field(worklist, "BtnResult"), Button).PerformClick,
                      Function(box)
                          If Not TypeOf box Is FrmLabRequestEditor Then Return False
                          If entered Then Return True
                          entered = True
                          Dim first = CType(CType(Member(box, "GroupedView"), DevExpress.XtraGrid.Views.Grid.GridView).DataSource, DataTable).Rows(0)
                          If value <> "" Then
                              first("ValueText") = value
                              saved = Boxes(AddressOf CType(Field(box, "BtnSave"), Button).PerformClick, Function(f) f Is box) & " " & Field(box, "StatusLabel").Text
                          Else
                              ' The private menuServiceId field is set to the row's
                              ' MedicalServiceID, and the private CopyPreviousClicked handler is
                              ' then called, which fills the row.
                              box.GetType().GetField("menuServiceId", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(box, first("MedicalServiceID"))
                              box.GetType().GetMethod("CopyPreviousClicked", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, EventArgs.Empty})
                              copied = Convert.ToString(first("ValueText")) & " | " & Field(box, "StatusLabel").Text
                          End If
                          Boxes(AddressOf box.Close)
                          Return True
                      End Function)
            Next
            Assert.True(saved.Contains("حُفظت نتائج 1 تحليل"), saved)
            ' The copied value must be the earlier 7.
            Assert.True(copied.StartsWith("7 | "), copied)
        Finally
            worklist.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub InsuranceCompaniesScreenSavesTwoInsuredCompaniesUnderTheirInsurerAndListsThem()
        Dim main = SignedInMain()
        Dim screen = Open(Of FrmCompany)(main, "BarHospitalCompany")
        Try
            ' Both companies share one insurer; each entry holds insurer, company, agent and agent
            ' phone.
            For Each company In {({"Sahara Insurance", "Oasis Oil", "Nadia Fathi", "0917654321"}), ({"Sahara Insurance", "Coastal Cement", "Hadi Salem", "0911112222"})}
                CType(Member(screen, "com_tamen_name"), Control).Text = company(0)
                CType(Member(screen, "ComName"), Control).Text = company(1)
                CType(Member(screen, "mobile"), Control).Text = "0213334444"
                CType(Member(screen, "mandob_name"), Control).Text = company(2)
                ' The first agent's name without his phone first: the screen's message.
                If company(1) = "Oasis Oil" Then Assert.Contains("الرجـاء التـأكـد مـن بـيـانـات الـمنـدوب", Click(screen, "BtnSave"))
                CType(Member(screen, "mandob_mobile"), Control).Text = company(3)
                Assert.Contains("تم حفظ الحسابات  بنجاح", Click(screen, "BtnSave"))
            Next
            Dim list = CType(Member(screen, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Listed under their insurer with the agent and his phone; a company opened from the list shows its phone,
            ' agent and the account made for it.
            Dim listed = Enumerable.Range(0, list.RowCount).Select(Function(r) String.Join(" / ", {"ComTamenName", "ComName", "MandobName", "MandobMobile"}.Select(Function(c) CStr(list.GetRowCellValue(r, c))))).ToList()
            Assert.Contains("Sahara Insurance / Oasis Oil / Nadia Fathi / 0917654321", listed)
            Assert.Contains("Sahara Insurance / Coastal Cement / Hadi Salem / 0911112222", listed)
            list.FocusedRowHandle = listed.IndexOf("Sahara Insurance / Oasis Oil / Nadia Fathi / 0917654321")
            screen.GetType().GetMethod("GridView_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(screen, {Nothing, EventArgs.Empty})
            Assert.Equal("Oasis Oil 0213334444 Nadia Fathi 0917654321", String.Join(" ", {"ComName", "mobile", "mandob_name", "mandob_mobile"}.Select(Function(c) CType(Member(screen, c), Control).Text)))
            ' The "0" prefix keeps CDec from failing on an empty account id.
            Dim account = CDec("0" & CType(Member(screen, "TreeID"), Control).Text)
            Assert.NotEqual(0D, account)
            ' Saved again as an edit: the account keeps its insurer's name.
            Click(screen, "BtnSave")
            ' After the second save, the account's TblTree name must still be the insurer's.
            Assert.Equal("Sahara Insurance", CStr(SalesTests.Scalar("SELECT TreeName FROM dbo.TblTree WHERE TreeID=@p0", account)))
        Finally
            screen.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub AdmissionBoardListsTheResidentPatientInHisBedAndDischargesHim()
        Dim main = SignedInMain()
        Dim unit As String() = Nothing
        Dim file = Admitted(main, "Ward D", "160", {"Khaled", "Fathi", "Ali", "Busaifi"}, "0926789012", "Dr. Laila Ghanem", unit)
        Dim admission = CLng(Field(file, "EnterNo").Text), bed = CType(Member(file, "bed_no"), Control).Text
        file.Close()
        Dim board = Open(Of FrmAdmissionBoard)(main, "BarHospitalAdmissionBoard")
        Try
            Dim residents = CType(Member(board, "AdmissionsView"), DevExpress.XtraGrid.Views.Grid.GridView)
            Dim rooms = CType(Member(board, "RoomsView"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' resident returns the matching rows as a list, which becomes empty after the
            ' discharge.
            Dim resident = Function() Enumerable.Range(0, residents.RowCount).Where(Function(r) CLng(residents.GetRowCellValue(r, "EnterNo")) = admission).ToList()
            Dim ward = Function() Enumerable.Range(0, rooms.RowCount).Single(Function(r) CStr(rooms.GetRowCellValue(r, "RoomName")) = "Ward D")
            Dim row = resident().Single()
            Assert.Equal("Khaled Fathi Ali Busaifi / Dr. Laila Ghanem / Ward D / " & bed, String.Join(" / ", {"SickName", "DocName", "RoomName", "BedNo"}.Select(Function(c) CStr(residents.GetRowCellValue(row, c)))))
            ' Beds, occupied and free read "2 1 1" with the one admission in the double room.
            Assert.Equal("2 1 1", String.Join(" ", {"Beds", "Occupied", "FreeBeds"}.Select(Function(c) CStr(rooms.GetRowCellValue(ward(), c)))))
            ' A search that finds nobody: the board's own line.
            Dim search = Field(board, "SearchText"), status = Field(board, "StatusLabel")
            For Each typed In {"Nobody by this name", ""}
                search.Text = typed
                ' Five seconds of pumping let the board run the search before its status is read;
                ' the empty text then restores the full list.
                Dim until = Now.AddSeconds(5)
                Do While Now < until
                    Application.DoEvents()
                Loop
                If typed <> "" Then Assert.Equal("لا نتيجة للبحث في كل الأقسام.", status.Text)
            Next
            ' Discharged from the board (its «إثبات الخروج»): he leaves the list and his bed is free again.
            residents.FocusedRowHandle = resident().Single()
            ' No invoice callback is given, and the early-date status that Discharge returns is
            ' not checked here.
            Discharge(AddressOf CType(Field(board, "BtnDischarge"), Button).PerformClick)
            Assert.Empty(resident())
            ' After discharge the ward reads "2 0 2".
            Assert.Equal("2 0 2", String.Join(" ", {"Beds", "Occupied", "FreeBeds"}.Select(Function(c) CStr(rooms.GetRowCellValue(ward(), c)))))
        Finally
            board.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub NursingStationRecordsANoteWithItsMeasurementsForTheResidentPatient()
        Dim main = SignedInMain()
        Dim unit As String() = Nothing
        Dim file = Admitted(main, "Ward E", "140", {"Amal", "Younis", "Ali", "Kabir"}, "0927890123", "Dr. Omar Tabet", unit)
        Dim admission = CLng(Field(file, "EnterNo").Text)
        file.Close()
        Dim station = Open(Of FrmNursingStation)(main, "BarHospitalNursing")
        Try
            Dim patients = CType(Member(station, "PatientsView"), DevExpress.XtraGrid.Views.Grid.GridView)
            patients.FocusedRowHandle = Enumerable.Range(0, patients.RowCount).Single(Function(r) CLng(patients.GetRowCellValue(r, "EnterNo")) = admission)
            ' An empty note first: the note window's own line, and it stays open.
            Dim refused = "", entered = False
            Boxes(AddressOf CType(Field(station, "BtnAddNote"), Button).PerformClick,
                  Function(box)
                      If Not TypeOf box Is FrmNursingNote Then Return False
                      If entered Then Return True
                      entered = True
                      ' The empty save leaves the note window open, and its status line is read.
                      Click(box, "BtnSave")
                      refused = Field(box, "StatusLabel").Text
                      For Each pair In {({"BloodPressureEdit", "120/80"}), ({"PulseEdit", "78"}), ({"TemperatureEdit", "37.2"}), ({"NoteTextMemo", "Settled, ate lunch"})}
                          Field(box, pair(0)).Text = pair(1)
                      Next
                      Click(box, "BtnSave")
                      Return True
                  End Function)
            Assert.Equal("اكتب الملاحظة أو واحدًا من القياسات على الأقل.", refused)
            Dim notes = CType(Member(station, "NotesView"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Exactly one note row, with the four values joined.
            Assert.Equal({"120/80 78 37.2 Settled, ate lunch"}, Enumerable.Range(0, notes.RowCount).Select(Function(r) String.Join(" ", {"BloodPressure", "Pulse", "Temperature", "NoteText"}.Select(Function(c) CStr(notes.GetRowCellValue(r, c))))))
        Finally
            station.Close()
            Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Double-clicks the cell of the row and column on the view (a picker opens there), picking the row that shows text.</summary>
    Private Shared Sub CellPicked(form As Control, view As DevExpress.XtraGrid.Views.Grid.GridView, row As Integer, column As String, text As String)
        view.FocusedRowHandle = row
        ' The cell as the grid shows it, once the grid has laid the row out (waited for up to twenty seconds).
        Dim Shown = Function() CType(view.GetViewInfo(), DevExpress.XtraGrid.Views.Grid.ViewInfo.GridViewInfo).GetGridCellInfo(row, view.Columns.ColumnByName(column))
        Dim cell = Shown(), until = Now.AddSeconds(20)
        Do While cell Is Nothing AndAlso Now < until
            view.MakeRowVisible(row)
            Application.DoEvents() : Threading.Thread.Sleep(20)
            cell = Shown()
        Loop
        ' The mouse point is the cell's centre, with a click count of 2: bounds at X 100 and width
        ' 80 give 140.
        Dim at = New DevExpress.Utils.DXMouseEventArgs(MouseButtons.Left, 2, cell.Bounds.X + cell.Bounds.Width \ 2, cell.Bounds.Y + cell.Bounds.Height \ 2, 0)
        ' The handler is the view's name followed by "_DoubleClick", called with the view as
        ' sender, and Picked handles the picker it opens.
        Picked(Sub() form.GetType().GetMethod(view.Name & "_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {view, at}), text)
    End Sub

    ''' <summary>Adds a doctor line of the role on the operation screen («إضافة طبيب»): its role list adds the role where it
    ''' is new («إضافة» with the name typed in its search) and picks it.</summary>
    Private Shared Sub Role(op As Form, role As String)
        ' picking is True while this answerer works inside the list window, so its own ticks
        ' during the nested Click calls leave those windows alone.
        Dim picking = False
        ' A tick of this answerer that comes while it picks (inside the list's own boxes) leaves the windows to that pick.
        Boxes(AddressOf CType(Field(op, "btn_add_doc"), Button).PerformClick,
              Function(box)
                  If picking Then Return True
                  If Not TypeOf box Is FrmSearchListEditor Then Return False
                  ' Picked once it shows (a click on a button of a window not yet shown does nothing).
                  If Not box.Visible Then Return True
                  picking = True
                  Dim list = CType(Member(box, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                  ' at reads the rows afresh on each call and gives -1 when no row holds the role.
                  Dim at = Function() Enumerable.Range(0, list.RowCount).Where(Function(r) CStr(list.GetRowCellValue(r, "name")) = role).DefaultIfEmpty(-1).First()
                  If at() < 0 Then
                      Field(box, "SearchText").Text = role
                      ' BtnAdd adds the role typed into the search box, and at() is read again
                      ' afterwards to find the new row.
                      Click(box, "BtnAdd")
                  End If
                  list.FocusedRowHandle = at()
                  Click(box, "BtnPick")
                  picking = False
                  Return True
              End Function)
    End Sub

    ''' <summary>A patient admitted with his surgeon, an anaesthetist, both linked to the general surgery theatre, and his
    ''' operation there of 1500 (the first of its list) saved on FrmAlamalyat (BarHospitalAmalya) with both doctors' shares
    ''' (900, 400). Returns the screen, still open, with the operation, and the file number in patient(0).</summary>
    Private Shared Function Operated(main As FrmMain, room As String, names As String(), mobile As String, surgeon As String, anaesthetist As String, patient As String()) As FrmAlamalyat
        Dim unit As String() = Nothing
        Dim file = Admitted(main, room, "120", names, mobile, surgeon, unit)
        Dim admission = Field(file, "EnterNo").Text
        ' patient is an array, so the file number can be returned in element 0 while the function
        ' returns the screen.
        patient(0) = Field(file, "SickNo").Text
        file.Close()
        Dim card = Open(Of FrmDoctor)(main, "BarHospitalDoctor")
        Try
            Field(card, "DocName").Text = anaesthetist
            Field(card, "takhasos").Text = "Anaesthesia"
            Click(card, "BtnSave")
        Finally
            card.Close()
        End Try
        For Each doctor In {surgeon, anaesthetist}
            ' Both doctors are linked to the fixed type and department that the operation screen
            ' picks below.
            Linked(main, doctor, "العمليات", "عمليات الجراحة العامة")
        Next
        Dim op = Open(Of FrmAlamalyat)(main, "BarHospitalAmalya")
        Field(op, "EnterNo").Text = admission
        Key(op, "EnterNo_KeyDown")
        Picking(op, "EiadaTypeName_ButtonClick", "العمليات")
        Picking(op, "EiadaName_ButtonClick", "عمليات الجراحة العامة")
        ' The operation screen takes the first operation of the item list.
        Picking(op, "ItemName_ButtonClick", Nothing)
        ' No doctor yet: the screen's own line.
        Click(op, "BtnSave")
        Assert.Equal("أضف طبيبًا مشاركًا واحدًا على الأقل من «إضافة طبيب» (Ins) قبل التخزين.", Field(op, "StatusLabel").Text)
        Field(op, "alqema").Text = "1500"
        Dim lines = CType(Member(op, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        For Each line In {({"Surgeon", surgeon, "900"}), ({"Anaesthetist", anaesthetist, "400"})}
            Role(op, line(0))
            ' The new line is the grid's last row; its doctor is picked in the picker opened by
            ' double-clicking the line's doctor cell.
            CellPicked(op, lines, lines.RowCount - 1, "colDocName", line(1))
            lines.SetRowCellValue(lines.RowCount - 1, "DocAlqema", CDec(line(2)))
        Next
        Dim saved = Click(op, "BtnSave")
        ' The failure message lists each line's role, number, name and share.
        Assert.True(Field(op, "StatusLabel").Text.StartsWith("حُفظت العملية رقم "), saved & " | " & Field(op, "StatusLabel").Text & " | " & String.Join(", ", Enumerable.Range(0, lines.RowCount).Select(Function(r) lines.GetRowCellValue(r, "DocType") & "/" & lines.GetRowCellValue(r, "DocNo") & "/" & lines.GetRowCellValue(r, "DocName") & "/" & lines.GetRowCellValue(r, "DocAlqema"))))
        Return op
    End Function

    <Fact>
    Public Sub OperationOfAnAdmittedPatientIsSavedWithItsTwoDoctorsAndListedInTheRegister()
        Dim main = SignedInMain()
        Dim patient(0) As String
        Dim op = Operated(main, "Ward F", {"Nadia", "Salem", "Ali", "Mabrouk"}, "0928901234", "Dr. Adel Surgeon", "Dr. Rim Anaesthetist", patient)
        Try
            Dim number = CLng(Field(op, "AmalyaNo").Text), operation = Field(op, "ItemName").Text
            ' The "0" prefix makes an empty QaidID read as 0, so a missing value fails the
            ' assertion instead of making CLng throw.
            Assert.NotEqual(0L, CLng("0" & Field(op, "QaidID").Text))
            ' Its register (today) lists it; opened again by its number it shows both doctors with their roles and shares.
            Dim register = CType(Member(op, "RegisterView"), DevExpress.XtraGrid.Views.Grid.GridView)
            Dim row = Enumerable.Range(0, register.RowCount).Single(Function(r) CLng(register.GetRowCellValue(r, "AmalyaNo")) = number)
            Assert.Equal("Nadia Salem Ali Mabrouk / " & operation & " / 1500", String.Join(" / ", CStr(register.GetRowCellValue(row, "SickName")), CStr(register.GetRowCellValue(row, "ItemName")), CDec(register.GetRowCellValue(row, "Alqema")).ToString("0.###")))
            Click(op, "BtnNew")
            Field(op, "AmalyaNo").Text = number.ToString()
            Key(op, "AmalyaNo_KeyDown")
            Dim lines = CType(Member(op, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Sorted, the Anaesthetist line comes before the Surgeon line.
            Assert.Equal({"Anaesthetist Dr. Rim Anaesthetist 400", "Surgeon Dr. Adel Surgeon 900"}, Enumerable.Range(0, lines.RowCount).Select(Function(r) lines.GetRowCellValue(r, "DocType") & " " & lines.GetRowCellValue(r, "DocName") & " " & CDec(lines.GetRowCellValue(r, "DocAlqema")).ToString("0.###")).OrderBy(Function(t) t))
        Finally
            op.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub OperatingRoomIsBookedForAPatientAndHisSurgeonAndAnOverlappingBookingIsSavedWithTheOverlapConfirmed()
        Dim main = SignedInMain()
        Dim unit As String() = Nothing
        ' The admission supplies the room, patient and surgeon that the booking pickers look for;
        ' its file is closed at once.
        Admitted(main, "Theatre G", "300", {"Faraj", "Omar", "Ali", "Sharif"}, "0929012345", "Dr. Hind Booker", unit).Close()
        Dim schedule = Open(Of FrmOperationSchedule)(main, "BarHospitalOperationSchedule")
        Try
            ' filling is True while a booking editor is being filled.
            Dim refused = "", ids As New List(Of Long), answers As New List(Of String), filling = False
            For Each booking In {({"Appendectomy", "8", "9"}), ({"Hernia repair", "8.5", "9.5"})}
                ' While the editor is filled, its own boxes are left to the inner Boxes (this one's timer ticks inside them too).
                Dim prompts = Boxes(AddressOf CType(Field(schedule, "NewButton"), Button).PerformClick,
                      Function(box)
                          ' Other windows are claimed only while filling, so the pickers and
                          ' messages raised during filling are left to the inner calls; at other
                          ' times they are answered normally.
                          If Not TypeOf box Is FrmOperationBooking Then Return filling
                          ' Filled once it shows (a click on a button of a window not yet shown does nothing).
                          If box.Tag IsNot Nothing OrElse Not box.Visible Then Return True
                          box.Tag = "filled" : filling = True
                          Picking(box, "PickRoom", "Theatre G")
                          Picking(box, "PickPatient", "Faraj Omar Ali Sharif")
                          Picking(box, "PickSurgeon", "Dr. Hind Booker")
                          ' Hours are added as a Double to today's date: 8.5 gives 08:30, so the
                          ' second booking, from 08:30 to 09:30, overlaps the first, from 08:00 to
                          ' 09:00, by 30 minutes.
                          CType(Field(box, "StartField"), DevExpress.XtraEditors.TimeEdit).EditValue = Today.AddHours(CDbl(booking(1)))
                          CType(Field(box, "EndField"), DevExpress.XtraEditors.TimeEdit).EditValue = Today.AddHours(CDbl(booking(2)))
                          ' The first without its procedure: the editor's own message, and it stays open.
                          If ids.Count = 0 Then refused = Boxes(AddressOf CType(Field(box, "SaveButton"), Button).PerformClick, Function(f) f Is box)
                          Field(box, "ProcedureField").Text = booking(0)
                          Dim answered = Boxes(AddressOf CType(Field(box, "SaveButton"), Button).PerformClick, Function(f) f Is box)
                          ' A SavedID of 0 means that save stored no booking.
                          ids.Add(CType(box, FrmOperationBooking).SavedID)
                          answers.Add(answered)
                          filling = False
                          If box.Visible Then box.Close()
                          Return True
                      End Function)
            Next
            Assert.Contains("أدخل اسم الإجراء بحد أقصى 500 حرف.", refused)
            Assert.True(Not ids.Contains(0), String.Join(" | ", answers))
            ' The second overlaps the first in the room and the surgeon: the editor asks, answered Yes.
            Assert.Contains("يتداخل هذا الموعد مع حجوزات أخرى", answers(1))
            ' The day's schedule shows both in the room's column; the second carries the overlap it was saved with.
            Dim storage = CType(Member(schedule, "SchedulerStorage1"), DevExpress.XtraScheduler.SchedulerDataStorage)
            ' Appointments are selected by a Location equal to the surgeon's name, with their
            ' start times formatted HH:mm.
            Dim shown = storage.Appointments.Items.Where(Function(a) a.Location = "Dr. Hind Booker").Select(Function(a) a.Subject & " " & a.Start.ToString("HH:mm")).ToList()
            Assert.Equal({"Appendectomy — Faraj Omar Ali Sharif 08:00", "Hernia repair — Faraj Omar Ali Sharif 08:30"}, shown)
            Dim rows = CType(Member(schedule, "bookings"), DataTable).Rows.Cast(Of DataRow)().Where(Function(r) ids.Contains(CLng(r("IDNumber")))).OrderBy(Function(r) CLng(r("IDNumber"))).ToList()
            ' Rows ordered by id must give OverlapAck 0 for the first booking and 1 for the
            ' confirmed second.
            Assert.Equal("0 1", String.Join(" ", rows.Select(Function(r) Convert.ToString(r("OverlapAck")))))
            ' The second booking's overlap detail must name the first by "#" and its id.
            Assert.Contains("#" & ids(0), Convert.ToString(rows(1)("OverlapDetail")))
        Finally
            schedule.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MovementReportsAndTheDoctorsDailyShowTheOperationAndServiceInvoiceOfTheirPatient()
        Dim main = SignedInMain()
        Dim patient(0) As String
        ' Operated returns the open operation screen, which is closed at once here.
        Operated(main, "Ward H", {"Sami", "Nuri", "Ali", "Hasi"}, "0920123456", "Dr. Bashir Cutter", "Dr. Lina Sleep", patient).Close()
        ' A service invoice of the same patient by a priced doctor of the clinics (as the service invoice test makes one).
        PricedDoctor(main, "Dr. Wafa Clinic", "General practice", "Day surgery", "5")
        Dim unit = Linked(main, "Dr. Wafa Clinic")
        Dim bill = Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
        Dim service As String, invoice As String
        Try
            Field(bill, "SickNo").Text = patient(0)
            Key(bill, "SickNo_KeyDown")
            CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Picking(bill, "EiadaTypeName_ButtonClick", unit(0))
            Picking(bill, "EiadaName_ButtonClick", unit(1))
            Picking(bill, "DocName_ButtonClick", "Dr. Wafa Clinic")
            Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
            Dim line = CType(quick.Properties.DataSource, DataTable).Rows(0)
            service = CStr(line("ItemName"))
            quick.EditValue = line("ItemID")
            Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing))
            ' The save's result is not asserted; the invoice number read next stays empty if it
            ' failed.
            Boxes(AddressOf CType(Field(bill, "BtnSave"), Button).PerformClick, Function(box) TypeOf box Is FrmSadad AndAlso Boxes(AddressOf CType(Field(box, "BtnOk"), Button).PerformClick) = "")
            invoice = Field(bill, "FatoraID").Text
        Finally
            bill.Close()
        End Try
        Dim found As New List(Of String)
        ' Reception movement (today): the invoice with its patient and doctor.
        Dim report As Form = Open(Of FrmHarakatEsteqbal)(main, "BarHospitalEsteqbalHaraka")
        Try
            Click(report, "btn_Search")
            Dim rows = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Only rows of this invoice are kept.
            found.Add(String.Join(", ", Enumerable.Range(0, rows.RowCount).Where(Function(r) CStr(rows.GetRowCellValue(r, "FatoraID")) = invoice).Select(Function(r) rows.GetRowCellValue(r, "SickName") & " / " & rows.GetRowCellValue(r, "DocName"))))
        Finally
            report.Close()
        End Try
        ' Services movement by the patient: the invoice's line.
        report = Open(Of FrmHarakatKhedma)(main, "BarHospitalKhedmaHaraka")
        Try
            Field(report, "SickNo").Text = patient(0)
            Click(report, "btn_Search")
            Dim rows = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            found.Add(String.Join(", ", Enumerable.Range(0, rows.RowCount).Select(Function(r) rows.GetRowCellValue(r, "ItemName") & " / " & rows.GetRowCellValue(r, "DocName") & " / " & rows.GetRowCellValue(r, "FatoraID"))))
        Finally
            report.Close()
        End Try
        ' Operations movement by the patient: both doctors' lines of his operation.
        report = Open(Of FrmHarakatAmalyat)(main, "BarHospitalAmalyaHaraka")
        Try
            Field(report, "SickNo").Text = patient(0)
            Key(report, "SickNo_KeyDown")
            Click(report, "btn_Search")
            Dim rows = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Sorted so the Anaesthetist line precedes the Surgeon line; shares are compared as
            ' the grid formats them, with three decimals.
            found.Add(String.Join(", ", Enumerable.Range(0, rows.RowCount).Select(Function(r) rows.GetRowCellValue(r, "SickName") & " / " & rows.GetRowCellValue(r, "DocType") & " / " & rows.GetRowCellValue(r, "DocName") & " / " & rows.GetRowCellValue(r, "DocAlqema")).OrderBy(Function(t) t)))
        Finally
            report.Close()
        End Try
        ' The doctors' daily for the invoice's doctor: today's line of his department.
        report = Open(Of FrmDoctorMelsavel)(main, "BarHospitalDoctorReport")
        Try
            Picking(report, "EiadaTypeName_ButtonClick", unit(0))
            Picking(report, "EiadaName_ButtonClick", unit(1))
            Picking(report, "DocName_ButtonClick", "Dr. Wafa Clinic")
            Click(report, "btn_Search")
            Dim rows = CType(Member(report, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            found.Add(String.Join(", ", Enumerable.Range(0, rows.RowCount).Select(Function(r) rows.GetRowCellValue(r, "EiadaName") & " / " & rows.GetRowCellValue(r, "DocName") & " / " & rows.GetRowCellValue(r, "VisitFatra"))))
        Finally
            report.Close()
            Licence(Nothing)
        End Try
        ' All four findings are compared at once, after every report has closed and the licence
        ' has been reset, so a failure shows each of them.
        Assert.Equal({"Sami Nuri Ali Hasi / Dr. Wafa Clinic",
                      service & " / Dr. Wafa Clinic / " & invoice,
                      "Sami Nuri Ali Hasi / Anaesthetist / Dr. Lina Sleep / 400.000, Sami Nuri Ali Hasi / Surgeon / Dr. Bashir Cutter / 900.000",
                      unit(1) & " / Dr. Wafa Clinic / صباحية"}, found)
    End Sub

    <Fact>
    Public Sub PatientDoctorAndClinicStatementsShowTheServiceInvoiceOfAnAdmittedPatient()
        Dim main = SignedInMain()
        Dim unit As String() = Nothing
        Dim file = Admitted(main, "Ward S", "120", {"Nadia", "Salem", "Ali", "Tajouri"}, "0929876543", "Dr. Hani Ward", unit)
        Dim admission = Field(file, "EnterNo").Text
        file.Close()
        ' The invoice's doctor: priced (the invoice lists only priced doctors), linked to the department.
        PricedDoctor(main, "Dr. Reem Ledger", "Cardiology", "Inpatient", "15", "20")
        ' The doctor is linked to the admission's own type and department, by name.
        Linked(main, "Dr. Reem Ledger", unit(0), unit(1))
        ' The admission's invoice is deferred: what the patient owes goes to his file's account (the cash customers' until a
        ' receipt opens one of his own), the department's share to its account; a cash one would go to the box.
        Dim bill = Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
        Dim invoice As String, total As Decimal
        Try
            Field(bill, "EnterNo").Text = admission
            Key(bill, "EnterNo_KeyDown")
            CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Picking(bill, "EiadaTypeName_ButtonClick", unit(0))
            Picking(bill, "EiadaName_ButtonClick", unit(1))
            Picking(bill, "DocName_ButtonClick", "Dr. Reem Ledger")
            Assert.Equal("Dr. Reem Ledger", Field(bill, "DocName").Text)
            Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
            quick.EditValue = CType(quick.Properties.DataSource, DataTable).Rows(0)("ItemID")
            Assert.Equal("", Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing)))
            ' The catalogue's services come unpriced: the line's price is typed in (the admin may change it).
            CType(Member(bill, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView).SetRowCellValue(0, "ItemSar", 150D)
            ' The deferred invoice saves with a plain Click, and no payment screen is handled.
            Assert.Equal("", Click(bill, "BtnSave"))
            invoice = Field(bill, "FatoraID").Text
            total = CDec(Field(bill, "Total").Text)
        Finally
            bill.Close()
        End Try
        ' The licence delegate now returns True for a second tag as well, before the statement
        ' screens open.
        Licence(Function(tag) If(tag = "إدارة المستشفيات" OrElse tag = "الحسابات", True, CType(Nothing, Boolean?)))
        Dim found As New List(Of String)
        Try
            ' The patients' statement (BarHospitalTreeHaraka): a wrong admission number is refused, his own brings his account.
            Dim statement = Open(Of FrmTreeHaraka)(main, "BarHospitalTreeHaraka")
            Try
                Field(statement, "FromEnterNo").Text = "987654"
                ' An admission number that does not exist must raise the screen's message on
                ' Enter.
                Assert.Contains("عـذراً... الـرجاء التـأكـد مـن رقـم مـلـف الـدخـول", Key(statement, "FromEnterNo_KeyDown"))
                Field(statement, "FromEnterNo").Text = admission
                found.Add(Posted(statement, Sub() Key(statement, "FromEnterNo_KeyDown"), invoice))
            Finally
                statement.Close()
            End Try
            ' The doctors' statement takes his account from the search of the doctors' part of the tree and shows his 20 % of
            ' the invoice as a credit; the clinics' statement the department's, with the rest.
            statement = Open(Of FrmTreeHaraka)(main, "BarHospitalDoctorHaraka")
            Try
                Picking(statement, "TreeName_ButtonClick", "Dr. Reem Ledger")
                found.Add(Posted(statement, Sub() Click(statement, "BtnSearch"), invoice))
            Finally
                statement.Close()
            End Try
            statement = Open(Of FrmTreeHaraka)(main, "BarHospitalEiadaHaraka")
            Try
                Picking(statement, "TreeName_ButtonClick", unit(1))
                found.Add(Posted(statement, Sub() Click(statement, "BtnSearch"), invoice))
            Finally
                statement.Close()
            End Try
        Finally
            Licence(Nothing)
        End Try
        ' With a Total of 150, the expected lines are "ma 150.000", then "da 30.000" for the
        ' doctor's 20 %, then "da 120.000" for the department's 80 %.
        Assert.Equal({"ma " & total.ToString("0.000"), "da " & (total * 0.2D).ToString("0.000"), "da " & (total * 0.8D).ToString("0.000")}, found)
    End Sub

    <Fact>
    Public Sub InsurersStatementShowsTheInsurersShareOfItsPatientsServiceInvoice()
        Dim main = SignedInMain()
        Dim screen = Open(Of FrmCompany)(main, "BarHospitalCompany")
        Try
            For Each c In {({"com_tamen_name", "Jasmine Assurance"}), ({"ComName", "Desert Mills"}), ({"mobile", "0213335555"}), ({"mandob_name", "Omar Taher"}), ({"mandob_mobile", "0913335555"})}
                CType(Member(screen, c(0)), Control).Text = c(1)
            Next
            ' The company's save boxes are not checked.
            Click(screen, "BtnSave")
        Finally
            screen.Close()
        End Try
        PricedDoctor(main, "Dr. Huda Cover", "Family medicine", "Insured", "25")
        Dim unit = Linked(main, "Dr. Huda Cover")
        ' The company price list: each service of the department at 200, 80 % of it carried by the company.
        Dim prices = Open(Of FrmPriceExam)(main, "BarHospitalCompanyNisba")
        Try
            Picking(prices, "com_tamen_name_ButtonClick", "Jasmine Assurance")
            Picking(prices, "com_name_ButtonClick", "Desert Mills")
            Click(prices, "btn_allow_edit")
            Field(prices, "PriceExamName").Text = "Desert Mills staff"
            Key(prices, "price_exam_name_KeyDown")
            Picking(prices, "EiadaTypeName_ButtonClick", unit(0))
            Picking(prices, "EiadaName_ButtonClick", unit(1))
            Field(prices, "alnisba").Text = "80"
            ' The percentage is entered with Enter on its field before the prices are typed.
            Key(prices, "alnisba_KeyDown")
            Dim list = CType(Member(prices, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            For r = 0 To list.RowCount - 1
                ' Every row of the list gets 200.
                list.SetRowCellValue(r, "ItemSar", "200.000")
            Next
            Assert.Equal("", Click(prices, "BtnSave"))
        Finally
            prices.Close()
        End Try
        ' The patient's insurance card (FrmCompanyCard, as the patient card's button opens it for a saved patient).
        Dim patient = Registered(main, {"Aisha", "Nuri", "Saad", "Kikhia"}, "0923334444")
        Using card As New FrmCompanyCard()
            ' SickNo is set before Show, so the card has the patient's number when it opens.
            Field(card, "SickNo").Text = patient
            Boxes(AddressOf card.Show)
            Picking(card, "com_tamen_name_ButtonClick", "Jasmine Assurance")
            Picking(card, "com_name_ButtonClick", "Desert Mills")
            Picking(card, "price_exam_name_ButtonClick", "Desert Mills staff")
            Field(card, "SickComID").Text = "4471"
            Field(card, "EmpID").Text = "318"
            ' Without CardType the save must be refused.
            Assert.Contains("يجب إختيار صـلة الـقرابة أولاً", Click(card, "BtnSave"))
            CType(Field(card, "CardType"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Assert.Equal("", Click(card, "BtnSave"))
        End Using
        Dim bill = Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
        Dim invoice As String
        Try
            Field(bill, "SickNo").Text = patient
            Key(bill, "SickNo_KeyDown")
            CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Picking(bill, "EiadaTypeName_ButtonClick", unit(0))
            Picking(bill, "EiadaName_ButtonClick", unit(1))
            Picking(bill, "DocName_ButtonClick", "Dr. Huda Cover")
            Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
            quick.EditValue = CType(quick.Properties.DataSource, DataTable).Rows(0)("ItemID")
            Assert.Equal("", Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing)))
            ' The patient pays his 40 on the payment screen; the company's 160 is owed by its account.
            Assert.Equal("", Boxes(AddressOf CType(Field(bill, "BtnSave"), Button).PerformClick,
                                   Function(box) TypeOf box Is FrmSadad AndAlso Boxes(AddressOf CType(Field(box, "BtnOk"), Button).PerformClick) = ""))
            ' For the 200 total the patient pays 20 %, 40, leaving 160 to the company's account.
            Assert.Equal("200.000 40.000", CDec(Field(bill, "Total").Text).ToString("0.000") & " " & CDec(Field(bill, "TotalAlmadfo").Text).ToString("0.000"))
            invoice = Field(bill, "FatoraID").Text
        Finally
            bill.Close()
        End Try
        Licence(Function(tag) If(tag = "إدارة المستشفيات" OrElse tag = "الحسابات", True, CType(Nothing, Boolean?)))
        Dim statement = Open(Of FrmTreeHaraka)(main, "BarHospitalCompanyHaraka")
        Try
            Picking(statement, "TreeName_ButtonClick", "Jasmine Assurance")
            ' The insurer's statement must show the invoice as "ma 160.000".
            Assert.Equal("ma 160.000", Posted(statement, AddressOf CType(Field(statement, "BtnSearch"), Button).PerformClick, invoice))
        Finally
            statement.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub InsuranceCardDeletedOnALoadedPatientUpdatesThatPatientAndKeepsHisName()
        Dim main = SignedInMain()
        Dim patient = Registered(main, {"Mona", "Ali", "Saad", "Zawi"}, "0925556666")
        Dim name As String
        Using card As New FrmCompanyCard()
            Field(card, "SickNo").Text = patient
            Boxes(AddressOf card.Show)
            name = Field(card, "SickName").Text
            Assert.NotEqual("", name)
            ' The confirmation is answered Yes; the update must find the loaded patient, not patient zero.
            Assert.DoesNotContain("تعذر تأكيد نتيجة العملية", Click(card, "BtnDelete"))
        End Using
        ' A new card on the same patient must still show the name read before the delete.
        Using card As New FrmCompanyCard()
            Field(card, "SickNo").Text = patient
            Boxes(AddressOf card.Show)
            Assert.Equal(name, Field(card, "SickName").Text)
        End Using
    End Sub

    ''' <summary>Runs search on the statement and waits (up to a minute) for the invoice's line; returns its side and amount.</summary>
    Private Shared Function Posted(statement As FrmTreeHaraka, search As Action, invoice As String) As String
        Dim rows = CType(Member(statement, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        ' line gives the row index whose DocumentID equals the invoice number, or -1.
        Dim line = Function() Enumerable.Range(0, rows.RowCount).Where(Function(r) Convert.ToString(rows.GetRowCellValue(r, "DocumentID")) = invoice).DefaultIfEmpty(-1).First()
        ' The search and the wait run inside Boxes, so boxes the search raises are answered.
        Boxes(Sub()
                  search()
                  Dim giveUp = Now.AddSeconds(60)
                  ' Polls every 20 ms with DoEvents for up to 60 seconds.
                  Do While line() < 0 AndAlso Now < giveUp
                      Application.DoEvents() : Threading.Thread.Sleep(20)
                  Loop
              End Sub)
        ' When the line is not found, the account name and row count are returned and end up in
        ' the test's failure message.
        If line() < 0 Then Return statement.Controls.Find("TreeName", True).First().Text & ": " & rows.RowCount & " rows"
        Dim ma = CDec(rows.GetRowCellValue(line(), "ma"))
        ' ma is returned when it is non-zero, otherwise da; each is prefixed with its column name
        ' and formatted with three decimals.
        Return If(ma <> 0, "ma " & ma.ToString("0.000"), "da " & CDec(rows.GetRowCellValue(line(), "da")).ToString("0.000"))
    End Function

    ''' <summary>Switches the automatic room invoice (the settings' hospital page, BarSetting) on or off and saves.</summary>
    Private Shared Function Setting(main As FrmMain, roomInvoice As Boolean) As String
        Dim screen = Open(Of FrmSetting)(main, "BarSetting")
        Try
            ' IsOn is set to the requested state, and the save's box texts are returned.
            CType(Field(screen, "HospitalAutoRoomInvoiceToggle"), DevExpress.XtraEditors.ToggleSwitch).IsOn = roomInvoice
            Return Click(screen, "btn_save")
        Finally
            screen.Close()
        End Try
    End Function
End Class
